/*
 * Reads license details for a program named on the command line and writes them to an XML file
 * beside the executable. Main splits each argument on ';' into name=value pairs, taking
 * ProgramName and LicenseFileName, then has SLR.SmartLicenseReader look the license up by that
 * name. Only when the reader reports the product as activated are its values copied, field by
 * field, into SmartLicenseData.Instance, with placeholder expiry dates rewritten and Enterprise
 * user counts switching on a set of special modules. SmartLicenseData.Instance is serialized
 * afterwards whether or not that copy ran. Main opens no form, and a serialization error appears
 * in a message box.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;

using SmartLicenseReaderProgramArg.lib;

namespace SmartLicenseReaderProgramArg
{
    /// <summary>
    /// Holds the entry point and two generic XmlSerializer helpers; Main writes its file through
    /// SerializeToFile, and DeserializeFromFile reads XML of a given type T back from a path.
    /// </summary>
    internal static class Program
    {
        /// <summary>
        /// Windows Forms needs a single-threaded apartment on the UI thread, which the error
        /// MessageBox in Main relies on.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            // Both calls must come before any window is created, because
            // SetCompatibleTextRenderingDefault throws InvalidOperationException once a window
            // exists, so they stay first in Main.
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            // Stays empty when no ProgramName pair is given, and the empty name is still passed to
            // FindLicenseByNameReadOnly.
            String vcProgramName = string.Empty;
            // Default base name of the output file, giving License.xml unless a LicenseFileName
            // pair overrides it.
            string fcLicenseFileName = "License";
            // Filled from Application.StartupPath inside the try block below.
            string exeDirectory = string.Empty;

            // Pairs may arrive in one argument or spread over several:
            // "ProgramName=A;LicenseFileName=B" as one argument and the two halves as separate
            // arguments give the same result. When a name repeats, the later value wins because
            // each match simply overwrites.
            foreach (string line in args)
            {
                foreach (string line2 in line.Split(';'))
                {
                    // Splitting on every '=' means only the text between the first and second '='
                    // becomes the value, so "ProgramName=A=B" yields "A".
                    string[] sub = line2.Split('=');
                    // Tokens without '=', including the empty ones produced by ";;" or a trailing
                    // ';', are skipped.
                    if (sub.Length < 2) { continue; }
                    string name = sub[0].Trim();
                    string value = sub[1].Trim();
                    // Names are matched case-sensitively after trimming, so "programname=A" is
                    // ignored, as are unknown names.
                    if (name.Equals("ProgramName")) { vcProgramName = value; }
                    if (name.Equals("LicenseFileName")) { fcLicenseFileName = value; }
                }
            }
            // The lookup must run before ProductIsActivate and every getter below, since they
            // report on the license this call found.
            SLR.SmartLicenseReader oSLR = new SLR.SmartLicenseReader();
            oSLR.FindLicenseByNameReadOnly(vcProgramName);
            bool blnProductIsActivate = oSLR.ProductIsActivate();

            // When the product is not activated nothing is copied, so the file written below
            // carries whatever SmartLicenseData.Instance already held.
            if (blnProductIsActivate)
            {
                // Inside this branch the stored flag is always true.
                SmartLicenseData.Instance.ProductIsActivate = blnProductIsActivate;
                SmartLicenseData.Instance.ProductRegisteredToCompanyName = oSLR.ProductRegisteredToCompanyName();
                SmartLicenseData.Instance.ProductRegisteredToCompanyROC = oSLR.ProductRegisteredToCompanyROC();
                SmartLicenseData.Instance.ProductSerialKey = oSLR.ProductSerialKey();
                SmartLicenseData.Instance.ProductActivationDate = oSLR.ProductActivationDate();
                SmartLicenseData.Instance.ProductLicenseType = oSLR.ProductLicenseType();
                SmartLicenseData.Instance.ProductLicenseUserCount = oSLR.ProductLicenseUserCount();
                SmartLicenseData.Instance.ProductIsBlock = oSLR.ProductIsBlock();
                SmartLicenseData.Instance.ProductBlockFromDate = oSLR.ProductBlockFromDate();
                SmartLicenseData.Instance.ProductBlockMessage = oSLR.ProductBlockMessage();
                SmartLicenseData.Instance.ProductCountryName = oSLR.ProductCountryName();
                SmartLicenseData.Instance.ProductTwoInOneKey = oSLR.ProductTwoInOneKey();

                SmartLicenseData.Instance.ServiceProviderName = oSLR.ServiceProviderName();
                SmartLicenseData.Instance.ServiceProviderContactPerson = oSLR.ServiceProviderContactPerson();
                SmartLicenseData.Instance.ServiceProviderTelephone = oSLR.ServiceProviderTelephone();
                SmartLicenseData.Instance.ServiceProviderFax = oSLR.ServiceProviderFax();
                SmartLicenseData.Instance.ServiceProviderEmail = oSLR.ServiceProviderEmail();
                SmartLicenseData.Instance.ServiceProviderWebSite = oSLR.ServiceProviderWebSite();

                // User counts per edition (STD, PRO, ENT) and module; the ENT Full and Inventory
                // counts are tested again in the override block further down.
                SmartLicenseData.Instance.DynaMod_STD_Accounting_UserCount = oSLR.DynaMod_STD_Accounting_UserCount();
                SmartLicenseData.Instance.DynaMod_STD_Inventory_UserCount = oSLR.DynaMod_STD_Inventory_UserCount();
                SmartLicenseData.Instance.DynaMod_STD_Full_UserCount = oSLR.DynaMod_STD_Full_UserCount();

                SmartLicenseData.Instance.DynaMod_PRO_Accounting_UserCount = oSLR.DynaMod_PRO_Accounting_UserCount();
                SmartLicenseData.Instance.DynaMod_PRO_Inventory_UserCount = oSLR.DynaMod_PRO_Inventory_UserCount();
                SmartLicenseData.Instance.DynaMod_PRO_Full_UserCount = oSLR.DynaMod_PRO_Full_UserCount();

                SmartLicenseData.Instance.DynaMod_ENT_Accounting_UserCount = oSLR.DynaMod_ENT_Accounting_UserCount();
                SmartLicenseData.Instance.DynaMod_ENT_Inventory_UserCount = oSLR.DynaMod_ENT_Inventory_UserCount();
                SmartLicenseData.Instance.DynaMod_ENT_Full_UserCount = oSLR.DynaMod_ENT_Full_UserCount();

                SmartLicenseData.Instance.DynaMod_SpecialModule_BusinessIntelligence = oSLR.DynaMod_SpecialModule_BusinessIntelligence();
                SmartLicenseData.Instance.DynaMod_SpecialModule_StockMatrix = oSLR.DynaMod_SpecialModule_StockMatrix();
                SmartLicenseData.Instance.DynaMod_SpecialModule_SubsidiaryCompany = oSLR.DynaMod_SpecialModule_SubsidiaryCompany();
                SmartLicenseData.Instance.DynaMod_SpecialModule_SerialNumber = oSLR.DynaMod_SpecialModule_SerialNumber();
                SmartLicenseData.Instance.DynaMod_SpecialModule_PurchaseGroupControl = oSLR.DynaMod_SpecialModule_PurchaseGroupControl();
                SmartLicenseData.Instance.DynaMod_SpecialModule_PurchaseRequestControl = oSLR.DynaMod_SpecialModule_PurchaseRequestControl();
                SmartLicenseData.Instance.DynaMod_SpecialModule_LocationControl = oSLR.DynaMod_SpecialModule_LocationControl();
                // Destination names carry an underscore the reader method names lack, e.g.
                // Marketplace_Shopify is filled from MarketplaceShopify.
                SmartLicenseData.Instance.DynaMod_SpecialModule_Marketplace_Shopify = oSLR.DynaMod_SpecialModule_MarketplaceShopify();
                SmartLicenseData.Instance.DynaMod_SpecialModule_Marketplace_Lazada = oSLR.DynaMod_SpecialModule_MarketplaceLazada();
                SmartLicenseData.Instance.DynaMod_SpecialModule_Marketplace_11Street = oSLR.DynaMod_SpecialModule_Marketplace11Street();
                SmartLicenseData.Instance.DynaMod_SpecialModule_BatchEmail = oSLR.DynaMod_SpecialModule_BatchEmail();
                SmartLicenseData.Instance.DynaMod_SpecialModule_PriceBook = oSLR.DynaMod_SpecialModule_PriceBook();
                SmartLicenseData.Instance.DynaMod_SpecialModule_ExtendedField = oSLR.DynaMod_SpecialModule_ExtendedField();

                // A returned date whose yyyyMMdd text is 00010101 (the date part of
                // DateTime.MinValue) is stored as 1 January 1899 instead, and any other date is
                // copied unchanged. Only the date part is tested, so 0001-01-01 at noon also
                // matches. The reader is queried twice, once to test and once to copy, and every
                // ExpiryDate below follows the same pattern.
                if (oSLR.DynaMod_Online_Store_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_Online_Store_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_Online_Store_ExpiryDate = oSLR.DynaMod_Online_Store_ExpiryDate();
                }
                // The store count is copied as-is, independent of the expiry date rewrite above.
                SmartLicenseData.Instance.DynaMod_Online_Store_StoreCount = oSLR.DynaMod_Online_Store_StoreCount();

                if (oSLR.DynaMod_MarketPlace_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_MarketPlace_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_MarketPlace_ExpiryDate = oSLR.DynaMod_MarketPlace_ExpiryDate();
                }
                SmartLicenseData.Instance.DynaMod_MarketPlace_StoreCount = oSLR.DynaMod_MarketPlace_StoreCount();

                if (oSLR.DynaMod_SiteGiant_ERP_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_SiteGiant_ERP_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_SiteGiant_ERP_ExpiryDate = oSLR.DynaMod_SiteGiant_ERP_ExpiryDate();
                }
                SmartLicenseData.Instance.DynaMod_SiteGiant_ERP_StoreCount = oSLR.DynaMod_SiteGiant_ERP_StoreCount();

                if (oSLR.DynaMod_O2O_ECOM_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_O2O_ECOM_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_O2O_ECOM_ExpiryDate = oSLR.DynaMod_O2O_ECOM_ExpiryDate();
                }
                SmartLicenseData.Instance.DynaMod_O2O_ECOM_StoreCount = oSLR.DynaMod_O2O_ECOM_StoreCount();

                if (oSLR.DynaMod_Price_Checker_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_Price_Checker_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_Price_Checker_ExpiryDate = oSLR.DynaMod_Price_Checker_ExpiryDate();
                }
                SmartLicenseData.Instance.DynaMod_Price_Checker_StoreCount = oSLR.DynaMod_Price_Checker_StoreCount();

                if (oSLR.DynaMod_Adidas_Integration_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_Adidas_Integration_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_Adidas_Integration_ExpiryDate = oSLR.DynaMod_Adidas_Integration_ExpiryDate();
                }
                // The reader returns a number here: any positive value turns the flag on, while
                // zero or a negative value leaves the flag at whatever it already held rather than
                // setting it false. Each later integration block follows the same rule.
                if (oSLR.DynaMod_Adidas_Integration() > 0)
                {
                    SmartLicenseData.Instance.DynaMod_Adidas_Integration = true;
                }

                if (oSLR.DynaMod_Karl_Lagerfeld_Integration_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_Karl_Lagerfeld_Integration_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_Karl_Lagerfeld_Integration_ExpiryDate = oSLR.DynaMod_Karl_Lagerfeld_Integration_ExpiryDate();
                }
                if (oSLR.DynaMod_Karl_Lagerfeld_Integration() > 0)
                {
                    SmartLicenseData.Instance.DynaMod_Karl_Lagerfeld_Integration = true;
                }

                if (oSLR.DynaMod_i_Bank_Integration_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_i_Bank_Integration_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_i_Bank_Integration_ExpiryDate = oSLR.DynaMod_i_Bank_Integration_ExpiryDate();
                }
                if (oSLR.DynaMod_i_Bank_Integration() > 0)
                {
                    SmartLicenseData.Instance.DynaMod_i_Bank_Integration = true;
                }

                if (oSLR.DynaMod_SQL_Accounting_Integration_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_SQL_Accounting_Integration_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_SQL_Accounting_Integration_ExpiryDate = oSLR.DynaMod_SQL_Accounting_Integration_ExpiryDate();
                }
                if (oSLR.DynaMod_SQL_Accounting_Integration() > 0)
                {
                    SmartLicenseData.Instance.DynaMod_SQL_Accounting_Integration = true;
                }

                if (oSLR.DynaMod_WMS_BCS_Integration_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_WMS_BCS_Integration_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_WMS_BCS_Integration_ExpiryDate = oSLR.DynaMod_WMS_BCS_Integration_ExpiryDate();
                }
                if (oSLR.DynaMod_WMS_BCS_Integration() > 0)
                {
                    SmartLicenseData.Instance.DynaMod_WMS_BCS_Integration = true;
                }

                if (oSLR.DynaMod_Web_API_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_Web_API_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_Web_API_ExpiryDate = oSLR.DynaMod_Web_API_ExpiryDate();
                }
                if (oSLR.DynaMod_Web_API() > 0)
                {
                    SmartLicenseData.Instance.DynaMod_Web_API = true;
                }

                if (oSLR.DynaMod_BI_Plus_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_BI_Plus_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_BI_Plus_ExpiryDate = oSLR.DynaMod_BI_Plus_ExpiryDate();
                }
                if (oSLR.DynaMod_BI_Plus() > 0)
                {
                    SmartLicenseData.Instance.DynaMod_BI_Plus = true;
                }

                if (oSLR.DynaMod_AutoCount_Integration_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_AutoCount_Integration_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_AutoCount_Integration_ExpiryDate = oSLR.DynaMod_AutoCount_Integration_ExpiryDate();
                }
                if (oSLR.DynaMod_AutoCount_Integration() > 0)
                {
                    SmartLicenseData.Instance.DynaMod_AutoCount_Integration = true;
                }

                if (oSLR.DynaMod_BI_Plus_Standard_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_BI_Plus_Standard_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_BI_Plus_Standard_ExpiryDate = oSLR.DynaMod_BI_Plus_Standard_ExpiryDate();
                }
                if (oSLR.DynaMod_BI_Plus_Standard() > 0)
                {
                    SmartLicenseData.Instance.DynaMod_BI_Plus_Standard = true;
                }

                if (oSLR.DynaMod_BI_Plus_Enterprise_ExpiryDate().ToString("yyyyMMdd").Equals("00010101"))
                {
                    SmartLicenseData.Instance.DynaMod_BI_Plus_Enterprise_ExpiryDate = new DateTime(1899, 1, 1);
                }
                else
                {
                    SmartLicenseData.Instance.DynaMod_BI_Plus_Enterprise_ExpiryDate = oSLR.DynaMod_BI_Plus_Enterprise_ExpiryDate();
                }
                if (oSLR.DynaMod_BI_Plus_Enterprise() > 0)
                {
                    SmartLicenseData.Instance.DynaMod_BI_Plus_Enterprise = true;
                }

                // The OnlineStore property takes its value from the reader's MarketplaceHub
                // method, not from a method of matching name, so renaming either side must keep
                // this pairing.
                SmartLicenseData.Instance.DynaMod_SpecialModule_Marketplace_OnlineStore = oSLR.DynaMod_SpecialModule_MarketplaceHub();
                SmartLicenseData.Instance.DynaMod_SpecialModule_Marketplace_Shoppe2Go_Basic = oSLR.DynaMod_SpecialModule_Shoppe2GoBasic();
                SmartLicenseData.Instance.DynaMod_SpecialModule_Marketplace_Shoppe2Go_Plus = oSLR.DynaMod_SpecialModule_Shoppe2GoPlus();
                SmartLicenseData.Instance.DynaMod_SpecialModule_Marketplace_Shoppe2Go_Premium = oSLR.DynaMod_SpecialModule_Shoppe2GoPremium();
                SmartLicenseData.Instance.DynaMod_SpecialModule_Marketplace_SmartShoppe = oSLR.DynaMod_SpecialModule_MarketplaceSmartShoppe();
                // AdvanceMultiCurrency is read here, before the ENT block, so the override below
                // can still force it on.
                SmartLicenseData.Instance.DynaMod_SpecialModule_AdvanceMultiCurrency = oSLR.DynaMod_SpecialModule_AdvanceMultiCurrency();

                // Runs after every special-module value has been read, so a positive ENT Full or
                // ENT Inventory count forces these ten modules on over what the license said;
                // moving this block above those reads would let them switch the modules back off.
                // For example, ENT_Full_UserCount 0 with ENT_Inventory_UserCount 3 still
                // qualifies. Marketplace, Shoppe2Go, SmartShoppe and ExtendedField values are left
                // as read.
                if (SmartLicenseData.Instance.DynaMod_ENT_Full_UserCount > 0 || SmartLicenseData.Instance.DynaMod_ENT_Inventory_UserCount > 0)
                {
                    SmartLicenseData.Instance.DynaMod_SpecialModule_BusinessIntelligence = true;
                    SmartLicenseData.Instance.DynaMod_SpecialModule_StockMatrix = true;
                    SmartLicenseData.Instance.DynaMod_SpecialModule_SubsidiaryCompany = true;
                    SmartLicenseData.Instance.DynaMod_SpecialModule_SerialNumber = true;
                    SmartLicenseData.Instance.DynaMod_SpecialModule_PurchaseGroupControl = true;
                    SmartLicenseData.Instance.DynaMod_SpecialModule_PurchaseRequestControl = true;
                    SmartLicenseData.Instance.DynaMod_SpecialModule_LocationControl = true;
                    SmartLicenseData.Instance.DynaMod_SpecialModule_AdvanceMultiCurrency = true;
                    SmartLicenseData.Instance.DynaMod_SpecialModule_PriceBook = true;
                    SmartLicenseData.Instance.DynaMod_SpecialModule_BatchEmail = true;
                }

                // Cover values are copied straight, with no placeholder-date rewrite like the
                // module expiry dates above.
                SmartLicenseData.Instance.SmartAccWebSite = oSLR.SmartAccWebSite();
                SmartLicenseData.Instance.CoverIsSubscribe = oSLR.CoverIsSubscribe();
                SmartLicenseData.Instance.CoverSerialKey = oSLR.CoverSerialKey();
                SmartLicenseData.Instance.CoverProductSerialKey = oSLR.CoverProductSerialKey();
                SmartLicenseData.Instance.CoverActivationDate = oSLR.CoverActivationDate();
                SmartLicenseData.Instance.CoverExpiryDate = oSLR.CoverExpiryDate();
                SmartLicenseData.Instance.CoverDaysToExpire = oSLR.CoverDaysToExpire();
                SmartLicenseData.Instance.CoverYearVersion = oSLR.CoverYearVersion();
            }

            // Only building the path and writing the file are guarded, so an exception from the
            // reader calls above is not caught here.
            try
            {
                // StartupPath is the folder of the executable, so the file lands next to it rather
                // than in the working directory.
                exeDirectory = Application.StartupPath;
                // With the default name this gives "<startup folder>\License.xml", and a
                // LicenseFileName of "Custom" gives "<startup folder>\Custom.xml". ".xml" is
                // always appended, so an argument of "X.xml" becomes "X.xml.xml".
                var dataFilePath = string.Format("{0}\\{1}.xml", exeDirectory, fcLicenseFileName);
                // T is inferred from the static type of SmartLicenseData.Instance, which sets the
                // XmlSerializer's root type.
                SerializeToFile(SmartLicenseData.Instance, dataFilePath);
            }
            catch (Exception ex)
            {
                // After the dialog is closed Main returns and the process ends without a complete
                // file.
                MessageBox.Show(ex.Message, "SerializeToFile", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// FileMode.Create replaces an existing file or creates a new one; old content is truncated
        /// before serializing starts, so a failure inside Serialize leaves an incomplete file
        /// behind. The using block closes the stream on success and on exception.
        /// </summary>
        public static void SerializeToFile<T>(T obj, string filePath)
        {
            using (var fileStream = new FileStream(filePath, FileMode.Create))
            {
                // The serializer is built from typeof(T), not from obj's runtime type, so the
                // compile-time type at the call site decides the root element and the members
                // written.
                var serializer = new XmlSerializer(typeof(T));
                serializer.Serialize(fileStream, obj);
            }
        }

        /// <summary>
        /// Counterpart of SerializeToFile that reads XML written for type T. FileMode.Open throws
        /// FileNotFoundException when the file is absent, and a document not matching T makes
        /// Deserialize throw InvalidOperationException; neither is caught here.
        /// </summary>
        public static T DeserializeFromFile<T>(string filePath)
        {
            using (var fileStream = new FileStream(filePath, FileMode.Open))
            {
                var deserializer = new XmlSerializer(typeof(T));
                // The cast is needed because Deserialize returns object.
                return (T)deserializer.Deserialize(fileStream);
            }
        }

    }
}
