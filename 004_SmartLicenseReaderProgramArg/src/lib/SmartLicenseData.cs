/*
 * Holds the licence values as a flat set of public read/write properties with no logic of its own.
 * The test reads the XML file the program writes back into this type with XmlSerializer, so each
 * property name is an XML element name and its type decides how the element's text is parsed. The
 * test also checks the same names and types against the VB SmartLicenseData class in 002. A
 * property added here must therefore be declared there with the matching type. The static Instance
 * is a separate shared object, and deserializing does not fill it.
 */
using System;

namespace SmartLicenseReaderProgramArg.lib
{
    public class SmartLicenseData
    {
        #region Class Property

        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to build the object. Keep this
        /// one if other constructors are added, because the compiler stops supplying a default
        /// constructor once any constructor is declared.
        /// </summary>
        public SmartLicenseData()
        {
        }

        /// <summary>
        /// Created once when the type is initialized and shared by all callers, with every property
        /// at its default until code sets it. XmlSerializer ignores static members, so this never
        /// appears in the XML. The VB check looks only at instance properties, so it skips this
        /// too.
        /// </summary>
        public static SmartLicenseData Instance { get; } = new SmartLicenseData();

        /// <summary>
        /// A member that is never set keeps its default: false, 0, null for strings and
        /// DateTime.MinValue for dates. XmlSerializer writes no element for a null string, so a
        /// reader finds that element missing rather than empty.
        /// </summary>
        public bool ProductIsActivate { get; set; }
        public string ProductRegisteredToCompanyName { get; set; }
        public string ProductRegisteredToCompanyROC { get; set; }
        public string ProductSerialKey { get; set; }
        /// <summary>
        /// An unset date is written and read back as DateTime.MinValue.
        /// </summary>
        public DateTime ProductActivationDate { get; set; }
        public string ProductLicenseType { get; set; }
        public int ProductLicenseUserCount { get; set; }
        public string CoverProductSerialKey { get; set; }
        public bool ProductIsBlock { get; set; }
        public DateTime ProductBlockFromDate { get; set; }
        public string ProductBlockMessage { get; set; }
        public bool ProductTwoInOneKey { get; set; }
        public string ServiceProviderName { get; set; }
        public string ServiceProviderContactPerson { get; set; }
        public string ServiceProviderTelephone { get; set; }
        public string ServiceProviderFax { get; set; }
        public string ServiceProviderEmail { get; set; }
        public string ServiceProviderWebSite { get; set; }
        public string SmartAccWebSite { get; set; }
        public bool CoverIsSubscribe { get; set; }
        public string CoverSerialKey { get; set; }
        public DateTime CoverActivationDate { get; set; }
        public DateTime CoverExpiryDate { get; set; }
        public int CoverDaysToExpire { get; set; }
        public int CoverYearVersion { get; set; }
        public string ProductCountryName { get; set; }
        /// <summary>
        /// There is one count for each of the 3 × 3 = 9 combinations of STD, PRO and ENT with
        /// Accounting, Inventory and Full. Each is an int, which the VB check requires to be
        /// declared Integer.
        /// </summary>
        public int DynaMod_STD_Accounting_UserCount { get; set; }
        public int DynaMod_STD_Inventory_UserCount { get; set; }
        public int DynaMod_STD_Full_UserCount { get; set; }
        public int DynaMod_PRO_Accounting_UserCount { get; set; }
        public int DynaMod_PRO_Inventory_UserCount { get; set; }
        public int DynaMod_PRO_Full_UserCount { get; set; }
        public int DynaMod_ENT_Accounting_UserCount { get; set; }
        public int DynaMod_ENT_Inventory_UserCount { get; set; }
        public int DynaMod_ENT_Full_UserCount { get; set; }
        public bool DynaMod_SpecialModule_BusinessIntelligence { get; set; }
        public bool DynaMod_SpecialModule_StockMatrix { get; set; }
        public bool DynaMod_SpecialModule_SerialNumber { get; set; }
        public bool DynaMod_SpecialModule_SubsidiaryCompany { get; set; }
        public bool DynaMod_SpecialModule_PurchaseGroupControl { get; set; }
        public bool DynaMod_SpecialModule_PurchaseRequestControl { get; set; }
        public bool DynaMod_SpecialModule_LocationControl { get; set; }
        public bool DynaMod_SpecialModule_BatchEmail { get; set; }
        public bool DynaMod_SpecialModule_PriceBook { get; set; }
        public bool DynaMod_SpecialModule_ExtendedField { get; set; }
        public bool DynaMod_SpecialModule_Marketplace_Shopify { get; set; }
        public bool DynaMod_SpecialModule_Marketplace_Lazada { get; set; }
        public bool DynaMod_SpecialModule_Marketplace_11Street { get; set; }
        public bool DynaMod_SpecialModule_Marketplace_OnlineStore { get; set; }
        public bool DynaMod_SpecialModule_Marketplace_Shoppe2Go_Basic { get; set; }
        public bool DynaMod_SpecialModule_Marketplace_Shoppe2Go_Plus { get; set; }
        public bool DynaMod_SpecialModule_Marketplace_Shoppe2Go_Premium { get; set; }
        /// <summary>
        /// Expiry dates and store counts are separate properties, and nothing here keeps them
        /// consistent. A count can be non-zero while its date is still DateTime.MinValue.
        /// </summary>
        public DateTime DynaMod_Online_Store_ExpiryDate { get; set; }
        public int DynaMod_Online_Store_StoreCount { get; set; }
        public DateTime DynaMod_MarketPlace_ExpiryDate { get; set; }
        public int DynaMod_MarketPlace_StoreCount { get; set; }
        public int DynaMod_SiteGiant_ERP_StoreCount { get; set; }
        public int DynaMod_O2O_ECOM_StoreCount { get; set; }
        public int DynaMod_Price_Checker_StoreCount { get; set; }
        public bool DynaMod_SpecialModule_Marketplace_SmartShoppe { get; set; }
        public bool DynaMod_SpecialModule_AdvanceMultiCurrency { get; set; }
        public DateTime DynaMod_Adidas_Integration_ExpiryDate { get; set; }
        public DateTime DynaMod_Karl_Lagerfeld_Integration_ExpiryDate { get; set; }
        public DateTime DynaMod_i_Bank_Integration_ExpiryDate { get; set; }
        public DateTime DynaMod_SQL_Accounting_Integration_ExpiryDate { get; set; }
        public DateTime DynaMod_WMS_BCS_Integration_ExpiryDate { get; set; }
        public DateTime DynaMod_Web_API_ExpiryDate { get; set; }
        public DateTime DynaMod_AutoCount_Integration_ExpiryDate { get; set; }
        public DateTime DynaMod_BI_Plus_Standard_ExpiryDate { get; set; }
        public DateTime DynaMod_BI_Plus_Enterprise_ExpiryDate { get; set; }
        public DateTime DynaMod_SiteGiant_ERP_ExpiryDate { get; set; }
        public DateTime DynaMod_O2O_ECOM_ExpiryDate { get; set; }
        public DateTime DynaMod_Price_Checker_ExpiryDate { get; set; }
        /// <summary>
        /// These bool flags are separate from their ExpiryDate properties above. The VB check
        /// requires each one to be declared Boolean there, so changing one here to int fails that
        /// test.
        /// </summary>
        public bool DynaMod_Adidas_Integration { get; set; }
        public bool DynaMod_Karl_Lagerfeld_Integration { get; set; }
        public bool DynaMod_i_Bank_Integration { get; set; }
        public bool DynaMod_SQL_Accounting_Integration { get; set; }
        public bool DynaMod_WMS_BCS_Integration { get; set; }
        public bool DynaMod_Web_API { get; set; }
        public bool DynaMod_AutoCount_Integration { get; set; }
        public bool DynaMod_BI_Plus_Standard { get; set; }
        public bool DynaMod_BI_Plus_Enterprise { get; set; }
        public bool DynaMod_BI_Plus { get; set; }
        public DateTime DynaMod_BI_Plus_ExpiryDate { get; set; }

        #endregion
    }
}
