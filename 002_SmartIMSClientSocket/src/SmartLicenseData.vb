''' <summary>
''' Holds one process-wide set of licence values and loads them from an XML file that an external
''' helper program writes. A private constructor and the shared _instance field make Instance the
''' single access point. Every property is a plain get/set over a backing field, with no validation
''' and no derived values. FindLicenseInfo runs the helper hidden and waits for it to exit. It then
''' resets Instance to a blank object and replaces it with one that XmlSerializer builds from
''' License.xml in the helper's folder. XmlSerializer matches XML elements to public read/write
''' property names, so renaming or retyping a property changes which file value it receives.
''' </summary>
Public Class SmartLicenseData

#Region "Class Property"

    ''' <summary>
    ''' Private, so outside code cannot create copies. The only objects come from the shared field
    ''' initializer, from DoInitLicense() and from the deserialized object that FindLicenseInfo
    ''' installs.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns whatever _instance refers to at the moment of the call. Because it is shared and
    ''' read-only, XmlSerializer neither reads nor writes it. Each reload puts a new object behind
    ''' it, so code that stored an earlier result keeps reading the old values.
    ''' </summary>
    Public Shared ReadOnly Property Instance As SmartLicenseData
        Get
            Return _instance
        End Get
    End Property

    '----------------- Main License Module -----------------------------
    Public Property AcLicenseModuleHID() As String
        Get
            ' As with every property in this class, Get returns the backing field unchanged and
            ' Set stores the value without checks. A string with no element in License.xml stays
            ' Nothing after a load, because FindLicenseInfo deserializes into a freshly reset
            ' object.
            Return _AcLicenseModuleHID
        End Get
        Set(ByVal Value As String)
            _AcLicenseModuleHID = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored flag only. Nothing in this class derives it from the serial key or the dates, so it
    ''' is True only when License.xml or a caller sets it.
    ''' </summary>
    Public Property ProductIsActivate() As Boolean
        Get
            Return _ProductIsActivate
        End Get
        Set(ByVal Value As Boolean)
            _ProductIsActivate = Value
        End Set
    End Property

    ''' <summary>
    ''' Free-text registration fields. They are not trimmed, validated or compared with each other,
    ''' so an empty or missing value reaches callers as read.
    ''' </summary>
    Public Property ProductRegisteredToCompanyName() As String
        Get
            Return _ProductRegisteredToCompanyName
        End Get
        Set(ByVal Value As String)
            _ProductRegisteredToCompanyName = Value
        End Set
    End Property

    Public Property ProductRegisteredToCompanyROC() As String
        Get
            Return _ProductRegisteredToCompanyROC
        End Get
        Set(ByVal Value As String)
            _ProductRegisteredToCompanyROC = Value
        End Set
    End Property

    Public Property ProductSerialKey() As String
        Get
            Return _ProductSerialKey
        End Get
        Set(ByVal Value As String)
            _ProductSerialKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Date properties hold Date.MinValue (midnight, 1 January of year 1) when the XML has no
    ''' element for them. Callers comparing dates see that value rather than an error.
    ''' </summary>
    Public Property ProductActivationDate() As Date
        Get
            Return _ProductActivationDate
        End Get
        Set(ByVal Value As Date)
            _ProductActivationDate = Value
        End Set
    End Property

    Public Property ProductLicenseType() As String
        Get
            Return _ProductLicenseType
        End Get
        Set(ByVal Value As String)
            _ProductLicenseType = Value
        End Set
    End Property

    ''' <summary>
    ''' Counts start at 0 after a reset and accept any Integer, including negatives. No upper or
    ''' lower limit is enforced, and nothing here compares this with the per-module user counts
    ''' further down.
    ''' </summary>
    Public Property ProductLicenseUserCount() As Integer
        Get
            Return _ProductLicenseUserCount
        End Get
        Set(ByVal Value As Integer)
            _ProductLicenseUserCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from CoverSerialKey in the cover section. Neither property reads or writes the
    ''' other, so the two can hold different keys.
    ''' </summary>
    Public Property CoverProductSerialKey() As String
        Get
            Return _CoverProductSerialKey
        End Get
        Set(ByVal Value As String)
            _CoverProductSerialKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Set independently of ProductBlockFromDate and ProductBlockMessage. The class never compares
    ''' the block date with the current date, so deciding whether a block applies is left to the
    ''' caller.
    ''' </summary>
    Public Property ProductIsBlock() As Boolean
        Get
            Return _ProductIsBlock
        End Get
        Set(ByVal Value As Boolean)
            _ProductIsBlock = Value
        End Set
    End Property

    Public Property ProductBlockFromDate() As Date
        Get
            Return _ProductBlockFromDate
        End Get
        Set(ByVal Value As Date)
            _ProductBlockFromDate = Value
        End Set
    End Property

    Public Property ProductBlockMessage() As String
        Get
            Return _ProductBlockMessage
        End Get
        Set(ByVal Value As String)
            _ProductBlockMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag read from the file. No property in this class changes behaviour based on it.
    ''' </summary>
    Public Property ProductTwoInOneKey() As Boolean
        Get
            Return _ProductTwoInOneKey
        End Get
        Set(ByVal Value As Boolean)
            _ProductTwoInOneKey = Value
        End Set
    End Property

    Public Property ProductExpiryDate() As Date
        Get
            Return _ProductExpiryDate
        End Get
        Set(ByVal Value As Date)
            _ProductExpiryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored separately from ProductExpiryDate. Changing the date does not update this flag, and
    ''' the reverse also holds, so the two can disagree when only one comes from the XML.
    ''' </summary>
    Public Property ProductIsExpired() As Boolean
        Get
            Return _ProductIsExpired
        End Get
        Set(ByVal Value As Boolean)
            _ProductIsExpired = Value
        End Set
    End Property

    '----------------- Cover License Module -----------------------------
    Public Property ShowLicenseInfo() As Boolean
        Get
            ' Display flag carried through unchanged. No other member of this class reads it.
            Return _ShowLicenseInfo
        End Get
        Set(ByVal Value As Boolean)
            _ShowLicenseInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' The service-provider strings that follow are free text. No format is checked on the
    ''' telephone, fax, e-mail or web address values.
    ''' </summary>
    Public Property ServiceProviderName() As String
        Get
            Return _ServiceProviderName
        End Get
        Set(ByVal Value As String)
            _ServiceProviderName = Value
        End Set
    End Property

    Public Property ServiceProviderContactPerson() As String
        Get
            Return _ServiceProviderContactPerson
        End Get
        Set(ByVal Value As String)
            _ServiceProviderContactPerson = Value
        End Set
    End Property

    Public Property ServiceProviderTelephone() As String
        Get
            Return _ServiceProviderTelephone
        End Get
        Set(ByVal Value As String)
            _ServiceProviderTelephone = Value
        End Set
    End Property

    Public Property ServiceProviderFax() As String
        Get
            Return _ServiceProviderFax
        End Get
        Set(ByVal Value As String)
            _ServiceProviderFax = Value
        End Set
    End Property

    Public Property ServiceProviderEmail() As String
        Get
            Return _ServiceProviderEmail
        End Get
        Set(ByVal Value As String)
            _ServiceProviderEmail = Value
        End Set
    End Property

    Public Property ServiceProviderWebSite() As String
        Get
            Return _ServiceProviderWebSite
        End Get
        Set(ByVal Value As String)
            _ServiceProviderWebSite = Value
        End Set
    End Property

    Public Property SmartAccWebSite() As String
        Get
            Return _SmartAccWebSite
        End Get
        Set(ByVal Value As String)
            _SmartAccWebSite = Value
        End Set
    End Property

    ''' <summary>
    ''' Subscription flag stored as read. It is not derived from CoverExpiryDate or
    ''' CoverDaysToExpire.
    ''' </summary>
    Public Property CoverIsSubscribe() As Boolean
        Get
            Return _CoverIsSubscribe
        End Get
        Set(ByVal Value As Boolean)
            _CoverIsSubscribe = Value
        End Set
    End Property

    Public Property CoverSerialKey() As String
        Get
            Return _CoverSerialKey
        End Get
        Set(ByVal Value As String)
            _CoverSerialKey = Value
        End Set
    End Property

    ''' <summary>
    ''' CoverActivationDate and CoverExpiryDate are independent values. No ordering between them is
    ''' enforced, so an expiry earlier than the activation passes through.
    ''' </summary>
    Public Property CoverActivationDate() As Date
        Get
            Return _CoverActivationDate
        End Get
        Set(ByVal Value As Date)
            _CoverActivationDate = Value
        End Set
    End Property

    Public Property CoverExpiryDate() As Date
        Get
            Return _CoverExpiryDate
        End Get
        Set(ByVal Value As Date)
            _CoverExpiryDate = Value
        End Set
    End Property

    Public Property CoverDaysToExpire() As Integer
        Get
            ' Holds whatever number the file or a caller supplies. It is not counted from
            ' CoverExpiryDate, so it can go stale once the process runs past the day the file was
            ' written.
            Return _CoverDaysToExpire
        End Get
        Set(ByVal Value As Integer)
            _CoverDaysToExpire = Value
        End Set
    End Property

    Public Property CoverYearVersion() As Integer
        Get
            ' Integer year value with a default of 0 when absent. No range is checked.
            Return _CoverYearVersion
        End Get
        Set(ByVal Value As Integer)
            _CoverYearVersion = Value
        End Set
    End Property

    Public Property SmartBizModuleName() As String
        Get
            ' Free-text module name. Nothing in this class matches it against the DynaMod flags.
            Return _SmartBizModuleName
        End Get
        Set(ByVal Value As String)
            _SmartBizModuleName = Value
        End Set
    End Property

    '----------------- Country Setting -----------------------------
    Public Property ProductCountryName() As String
        Get
            ' Country name string. Nothing in this class switches on it.
            Return _ProductCountryName
        End Get
        Set(ByVal Value As String)
            _ProductCountryName = Value
        End Set
    End Property

    '----------------- SmartICenter Promotion -----------------------------
    Public Property ICenter_Allow_Business_Intelligence() As Boolean
        Get
            ' The two promotion flags are independent Booleans. Either, both or neither may be
            ' True.
            Return _ICenter_Allow_Business_Intelligence
        End Get
        Set(ByVal Value As Boolean)
            _ICenter_Allow_Business_Intelligence = Value
        End Set
    End Property

    Public Property ICenter_Allow_Promotion() As Boolean
        Get
            Return _ICenter_Allow_Promotion
        End Get
        Set(ByVal Value As Boolean)
            _ICenter_Allow_Promotion = Value
        End Set
    End Property

    '----------------- SmartPOS Integration -----------------------------
    Public Property POS_CCTV_Integration() As Boolean
        Get
            ' Integration flags for the point-of-sale section. Each defaults to False when its
            ' element is absent from the XML.
            Return _POS_CCTV_Integration
        End Get
        Set(ByVal Value As Boolean)
            _POS_CCTV_Integration = Value
        End Set
    End Property

    Public Property POS_INCard_Integration() As Boolean
        Get
            Return _POS_INCard_Integration
        End Get
        Set(ByVal Value As Boolean)
            _POS_INCard_Integration = Value
        End Set
    End Property

    '----------------- DynaMod Standard Accounting -----------------------------
    Public Property DynaMod_STD_Accounting_UserCount() As Integer
        Get
            ' The standard, professional and enterprise tiers each keep three separate counts:
            ' accounting, inventory and full. The class neither sums them nor checks them against
            ' ProductLicenseUserCount, and counts in different tiers may all be non-zero at once.
            Return _DynaMod_STD_Accounting_UserCount
        End Get
        Set(value As Integer)
            _DynaMod_STD_Accounting_UserCount = value
        End Set
    End Property

    Public Property DynaMod_STD_Inventory_UserCount() As Integer
        Get
            Return _DynaMod_STD_Inventory_UserCount
        End Get
        Set(value As Integer)
            _DynaMod_STD_Inventory_UserCount = value
        End Set
    End Property

    Public Property DynaMod_STD_Full_UserCount() As Integer
        Get
            Return _DynaMod_STD_Full_UserCount
        End Get
        Set(value As Integer)
            _DynaMod_STD_Full_UserCount = value
        End Set
    End Property

    '----------------- DynaMod Professional Accounting -----------------------------
    Public Property DynaMod_PRO_Accounting_UserCount() As Integer
        Get
            ' Professional-tier counts follow the same rules as the standard tier: a plain Integer
            ' that stays 0 when missing from the file.
            Return _DynaMod_PRO_Accounting_UserCount
        End Get
        Set(value As Integer)
            _DynaMod_PRO_Accounting_UserCount = value
        End Set
    End Property

    Public Property DynaMod_PRO_Inventory_UserCount() As Integer
        Get
            Return _DynaMod_PRO_Inventory_UserCount
        End Get
        Set(value As Integer)
            _DynaMod_PRO_Inventory_UserCount = value
        End Set
    End Property

    Public Property DynaMod_PRO_Full_UserCount() As Integer
        Get
            Return _DynaMod_PRO_Full_UserCount
        End Get
        Set(value As Integer)
            _DynaMod_PRO_Full_UserCount = value
        End Set
    End Property

    '----------------- DynaMod Enterprise Accounting -----------------------------
    Public Property DynaMod_ENT_Accounting_UserCount() As Integer
        Get
            ' Enterprise-tier counts, again independent of the other two tiers and of each other.
            Return _DynaMod_ENT_Accounting_UserCount
        End Get
        Set(value As Integer)
            _DynaMod_ENT_Accounting_UserCount = value
        End Set
    End Property

    Public Property DynaMod_ENT_Inventory_UserCount() As Integer
        Get
            Return _DynaMod_ENT_Inventory_UserCount
        End Get
        Set(value As Integer)
            _DynaMod_ENT_Inventory_UserCount = value
        End Set
    End Property

    Public Property DynaMod_ENT_Full_UserCount() As Integer
        Get
            Return _DynaMod_ENT_Full_UserCount
        End Get
        Set(value As Integer)
            _DynaMod_ENT_Full_UserCount = value
        End Set
    End Property

    '----------------- DynaMod Special Module -----------------------------
    Public Property DynaMod_SpecialModule_BusinessIntelligence() As Boolean
        Get
            ' Each special-module flag is its own Boolean. No property here makes one flag imply
            ' or exclude another.
            Return _DynaMod_SpecialModule_BusinessIntelligence
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_BusinessIntelligence = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_StockMatrix() As Boolean
        Get
            Return _DynaMod_SpecialModule_StockMatrix
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_StockMatrix = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_SerialNumber() As Boolean
        Get
            Return _DynaMod_SpecialModule_SerialNumber
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_SerialNumber = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_SubsidiaryCompany() As Boolean
        Get
            Return _DynaMod_SpecialModule_SubsidiaryCompany
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_SubsidiaryCompany = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_PurchaseGroupControl() As Boolean
        Get
            Return _DynaMod_SpecialModule_PurchaseGroupControl
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_PurchaseGroupControl = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_PurchaseRequestControl() As Boolean
        Get
            Return _DynaMod_SpecialModule_PurchaseRequestControl
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_PurchaseRequestControl = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_LocationControl() As Boolean
        Get
            Return _DynaMod_SpecialModule_LocationControl
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_LocationControl = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_BatchEmail() As Boolean
        Get
            Return _DynaMod_SpecialModule_BatchEmail
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_BatchEmail = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_PriceBook() As Boolean
        Get
            Return _DynaMod_SpecialModule_PriceBook
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_PriceBook = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_ExtendedField() As Boolean
        Get
            Return _DynaMod_SpecialModule_ExtendedField
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_ExtendedField = value
        End Set
    End Property

    ''' <summary>
    ''' The marketplace flags are likewise independent. Several may be True together, and none is
    ''' tied to the store counts or expiry dates below.
    ''' </summary>
    Public Property DynaMod_SpecialModule_Marketplace_Shopify() As Boolean
        Get
            Return _DynaMod_SpecialModule_Marketplace_Shopify
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_Marketplace_Shopify = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_Lazada() As Boolean
        Get
            Return _DynaMod_SpecialModule_Marketplace_Lazada
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_Marketplace_Lazada = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_Shopee() As Boolean
        Get
            Return _DynaMod_SpecialModule_Marketplace_Shopee
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_Marketplace_Shopee = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_11Street() As Boolean
        Get
            Return _DynaMod_SpecialModule_Marketplace_11Street
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_Marketplace_11Street = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_SiteGiant() As Boolean
        Get
            Return _DynaMod_SpecialModule_Marketplace_SiteGiant
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_Marketplace_SiteGiant = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_OnlineStore() As Boolean
        Get
            Return _DynaMod_SpecialModule_Marketplace_OnlineStore
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_Marketplace_OnlineStore = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_Shoppe2Go_Basic() As Boolean
        Get
            ' The Basic, Plus and Premium tier flags can all be True at once. The class does not
            ' enforce that only one tier is chosen.
            Return _DynaMod_SpecialModule_Marketplace_Shoppe2Go_Basic
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_Marketplace_Shoppe2Go_Basic = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_Shoppe2Go_Plus() As Boolean
        Get
            Return _DynaMod_SpecialModule_Marketplace_Shoppe2Go_Plus
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_Marketplace_Shoppe2Go_Plus = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_Shoppe2Go_Premium() As Boolean
        Get
            Return _DynaMod_SpecialModule_Marketplace_Shoppe2Go_Premium
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_Marketplace_Shoppe2Go_Premium = value
        End Set
    End Property

    Public Property DynaMod_Online_Store_ExpiryDate() As Date
        Get
            ' Each Online_Store expiry date is paired in name with a store count. The two are
            ' filled separately, so a future date with a count of 0, or the reverse, passes
            ' through unchanged.
            Return _DynaMod_Online_Store_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_Online_Store_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_Online_Store_StoreCount() As Integer
        Get
            Return _DynaMod_Online_Store_StoreCount
        End Get
        Set(value As Integer)
            _DynaMod_Online_Store_StoreCount = value
        End Set
    End Property

    Public Property DynaMod_MarketPlace_ExpiryDate() As Date
        Get
            ' The marketplace expiry date and store count follow the same pattern. Neither is
            ' checked against the marketplace flags above.
            Return _DynaMod_MarketPlace_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_MarketPlace_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_MarketPlace_StoreCount() As Integer
        Get
            Return _DynaMod_MarketPlace_StoreCount
        End Get
        Set(value As Integer)
            _DynaMod_MarketPlace_StoreCount = value
        End Set
    End Property
    Public Property DynaMod_SiteGiant_ERP_StoreCount() As Integer
        Get
            ' Store counts for these modules sit apart from their expiry dates further down. The
            ' two are not linked in code.
            Return _DynaMod_SiteGiant_ERP_StoreCount
        End Get
        Set(value As Integer)
            _DynaMod_SiteGiant_ERP_StoreCount = value
        End Set
    End Property

    Public Property DynaMod_O2O_ECOM_StoreCount() As Integer
        Get
            Return _DynaMod_O2O_ECOM_StoreCount
        End Get
        Set(value As Integer)
            _DynaMod_O2O_ECOM_StoreCount = value
        End Set
    End Property

    Public Property DynaMod_Price_Checker_StoreCount() As Integer
        Get
            Return _DynaMod_Price_Checker_StoreCount
        End Get
        Set(value As Integer)
            _DynaMod_Price_Checker_StoreCount = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_SmartShoppe() As Boolean
        Get
            ' More independent special-module flags. Each defaults to False when its element is
            ' absent.
            Return _DynaMod_SpecialModule_Marketplace_SmartShoppe
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_Marketplace_SmartShoppe = value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_AdvanceMultiCurrency() As Boolean
        Get
            Return _DynaMod_SpecialModule_AdvanceMultiCurrency
        End Get
        Set(value As Boolean)
            _DynaMod_SpecialModule_AdvanceMultiCurrency = value
        End Set
    End Property

    Public Property DynaMod_Adidas_Integration_ExpiryDate() As Date
        Get
            ' Each integration has an expiry date here and a matching Boolean further down.
            ' Because the pairs are filled separately, a True flag with a past date, or a False
            ' flag with a future date, reaches callers unchanged.
            Return _DynaMod_Adidas_Integration_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_Adidas_Integration_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_Karl_Lagerfeld_Integration_ExpiryDate() As Date
        Get
            Return _DynaMod_Karl_Lagerfeld_Integration_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_Karl_Lagerfeld_Integration_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_i_Bank_Integration_ExpiryDate() As Date
        Get
            Return _DynaMod_i_Bank_Integration_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_i_Bank_Integration_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_SQL_Accounting_Integration_ExpiryDate() As Date
        Get
            Return _DynaMod_SQL_Accounting_Integration_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_SQL_Accounting_Integration_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_WMS_BCS_Integration_ExpiryDate() As Date
        Get
            Return _DynaMod_WMS_BCS_Integration_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_WMS_BCS_Integration_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_Web_API_ExpiryDate() As Date
        Get
            ' Expiry for the Web API module. Like the other dates, it stays Date.MinValue when the
            ' XML omits it.
            Return _DynaMod_Web_API_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_Web_API_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_AutoCount_Integration_ExpiryDate() As Date
        Get
            Return _DynaMod_AutoCount_Integration_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_AutoCount_Integration_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_BI_Plus_Standard_ExpiryDate() As Date
        Get
            ' BI Plus keeps separate dates for its Standard and Enterprise variants and a third
            ' date for the plain BI Plus flag. None of the three is derived from another.
            Return _DynaMod_BI_Plus_Standard_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_BI_Plus_Standard_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_BI_Plus_Enterprise_ExpiryDate() As Date
        Get
            Return _DynaMod_BI_Plus_Enterprise_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_BI_Plus_Enterprise_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_SiteGiant_ERP_ExpiryDate() As Date
        Get
            ' These expiry dates belong to the same modules as the store counts above. The date
            ' and the count come from different XML elements.
            Return _DynaMod_SiteGiant_ERP_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_SiteGiant_ERP_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_O2O_ECOM_ExpiryDate() As Date
        Get
            Return _DynaMod_O2O_ECOM_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_O2O_ECOM_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_Price_Checker_ExpiryDate() As Date
        Get
            Return _DynaMod_Price_Checker_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_Price_Checker_ExpiryDate = value
        End Set
    End Property

    Public Property DynaMod_Adidas_Integration() As Boolean
        Get
            ' Integration flags matching the expiry dates above by name. A flag does not become
            ' False when its date passes, because nothing here reads the date.
            Return _DynaMod_Adidas_Integration
        End Get
        Set(value As Boolean)
            _DynaMod_Adidas_Integration = value
        End Set
    End Property

    Public Property DynaMod_Karl_Lagerfeld_Integration() As Boolean
        Get
            Return _DynaMod_Karl_Lagerfeld_Integration
        End Get
        Set(value As Boolean)
            _DynaMod_Karl_Lagerfeld_Integration = value
        End Set
    End Property

    Public Property DynaMod_i_Bank_Integration() As Boolean
        Get
            Return _DynaMod_i_Bank_Integration
        End Get
        Set(value As Boolean)
            _DynaMod_i_Bank_Integration = value
        End Set
    End Property

    Public Property DynaMod_SQL_Accounting_Integration() As Boolean
        Get
            Return _DynaMod_SQL_Accounting_Integration
        End Get
        Set(value As Boolean)
            _DynaMod_SQL_Accounting_Integration = value
        End Set
    End Property

    Public Property DynaMod_WMS_BCS_Integration() As Boolean
        Get
            Return _DynaMod_WMS_BCS_Integration
        End Get
        Set(value As Boolean)
            _DynaMod_WMS_BCS_Integration = value
        End Set
    End Property

    Public Property DynaMod_Web_API() As Boolean
        Get
            ' Web API flag, stored independently of DynaMod_Web_API_ExpiryDate.
            Return _DynaMod_Web_API
        End Get
        Set(value As Boolean)
            _DynaMod_Web_API = value
        End Set
    End Property

    Public Property DynaMod_AutoCount_Integration() As Boolean
        Get
            Return _DynaMod_AutoCount_Integration
        End Get
        Set(value As Boolean)
            _DynaMod_AutoCount_Integration = value
        End Set
    End Property

    Public Property DynaMod_BI_Plus_Standard() As Boolean
        Get
            ' BI Plus Standard and Enterprise flags can both be True. No exclusivity is enforced.
            Return _DynaMod_BI_Plus_Standard
        End Get
        Set(value As Boolean)
            _DynaMod_BI_Plus_Standard = value
        End Set
    End Property

    Public Property DynaMod_BI_Plus_Enterprise() As Boolean
        Get
            Return _DynaMod_BI_Plus_Enterprise
        End Get
        Set(value As Boolean)
            _DynaMod_BI_Plus_Enterprise = value
        End Set
    End Property

    Public Property DynaMod_BI_Plus() As Boolean
        Get
            ' A third BI Plus flag alongside the Standard and Enterprise ones, with its own expiry
            ' date below. No code in this class links the three.
            Return _DynaMod_BI_Plus
        End Get
        Set(value As Boolean)
            _DynaMod_BI_Plus = value
        End Set
    End Property

    Public Property DynaMod_BI_Plus_ExpiryDate() As Date
        Get
            ' Expiry for the plain BI Plus flag. It is kept separate from the Standard and
            ' Enterprise dates.
            Return _DynaMod_BI_Plus_ExpiryDate
        End Get
        Set(value As Date)
            _DynaMod_BI_Plus_ExpiryDate = value
        End Set
    End Property

#End Region

#Region "Class Members"

    ''' <summary>
    ''' Backing fields for the properties above. Their type defaults (Nothing, False, 0,
    ''' Date.MinValue) are what a fresh object holds, and what every element absent from License.xml
    ''' keeps after a load.
    ''' </summary>
    Private _AcLicenseModuleHID As String
    Private _ProductIsActivate As Boolean
    Private _ProductRegisteredToCompanyName As String
    Private _ProductRegisteredToCompanyROC As String
    Private _ProductSerialKey As String
    Private _ProductActivationDate As Date
    Private _ProductLicenseType As String
    Private _ProductLicenseUserCount As Integer
    Private _CoverProductSerialKey As String
    Private _ProductIsBlock As Boolean
    Private _ProductBlockFromDate As Date
    Private _ProductBlockMessage As String
    Private _ProductTwoInOneKey As Boolean
    Private _ProductExpiryDate As Date
    Private _ProductIsExpired As Boolean

    '----Cover Licemse Module ------
    Private _ShowLicenseInfo As Boolean
    Private _ServiceProviderName As String
    Private _ServiceProviderContactPerson As String
    Private _ServiceProviderTelephone As String
    Private _ServiceProviderFax As String
    Private _ServiceProviderEmail As String
    Private _ServiceProviderWebSite As String

    Private _SmartAccWebSite As String
    Private _CoverIsSubscribe As Boolean
    Private _CoverSerialKey As String
    Private _CoverActivationDate As Date
    Private _CoverExpiryDate As Date
    Private _CoverDaysToExpire As Integer
    Private _CoverYearVersion As Integer
    Private _SmartBizModuleName As String

    '----Country Setting Licemse Module ------
    Private _ProductCountryName As String

    '----SmartICenter Promotion Licemse Module ------
    Private _ICenter_Allow_Business_Intelligence As Boolean
    Private _ICenter_Allow_Promotion As Boolean

    '----SmartPOS Integration Licemse Module ------
    Private _POS_CCTV_Integration As Boolean
    Private _POS_INCard_Integration As Boolean

    '----DynaMod Standard Accounting Licemse Module ------
    Private _DynaMod_STD_Accounting_UserCount As Integer
    Private _DynaMod_STD_Inventory_UserCount As Integer
    Private _DynaMod_STD_Full_UserCount As Integer

    '----DynaMod Professional Accounting Licemse Module ------
    Private _DynaMod_PRO_Accounting_UserCount As Integer
    Private _DynaMod_PRO_Inventory_UserCount As Integer
    Private _DynaMod_PRO_Full_UserCount As Integer

    '----DynaMod Enterprise Accounting Licemse Module ------
    Private _DynaMod_ENT_Accounting_UserCount As Integer
    Private _DynaMod_ENT_Inventory_UserCount As Integer
    Private _DynaMod_ENT_Full_UserCount As Integer

    '----DynaMod Special Licemse Module ------
    Private _DynaMod_SpecialModule_BusinessIntelligence As Boolean
    Private _DynaMod_SpecialModule_StockMatrix As Boolean
    Private _DynaMod_SpecialModule_SerialNumber As Boolean
    Private _DynaMod_SpecialModule_SubsidiaryCompany As Boolean
    Private _DynaMod_SpecialModule_PurchaseGroupControl As Boolean
    Private _DynaMod_SpecialModule_PurchaseRequestControl As Boolean
    Private _DynaMod_SpecialModule_LocationControl As Boolean
    Private _DynaMod_SpecialModule_BatchEmail As Boolean
    Private _DynaMod_SpecialModule_PriceBook As Boolean
    Private _DynaMod_SpecialModule_ExtendedField As Boolean

    Private _DynaMod_SpecialModule_Marketplace_Shopify As Boolean
    Private _DynaMod_SpecialModule_Marketplace_Lazada As Boolean
    Private _DynaMod_SpecialModule_Marketplace_Shopee As Boolean
    Private _DynaMod_SpecialModule_Marketplace_11Street As Boolean
    Private _DynaMod_SpecialModule_Marketplace_SiteGiant As Boolean
    Private _DynaMod_SpecialModule_Marketplace_OnlineStore As Boolean

    Private _DynaMod_SpecialModule_Marketplace_Shoppe2Go_Basic As Boolean
    Private _DynaMod_SpecialModule_Marketplace_Shoppe2Go_Plus As Boolean
    Private _DynaMod_SpecialModule_Marketplace_Shoppe2Go_Premium As Boolean

    Private _DynaMod_Online_Store_ExpiryDate As Date
    Private _DynaMod_Online_Store_StoreCount As Integer

    Private _DynaMod_MarketPlace_ExpiryDate As Date
    Private _DynaMod_MarketPlace_StoreCount As Integer

    Private _DynaMod_SiteGiant_ERP_StoreCount As Integer
    Private _DynaMod_O2O_ECOM_StoreCount As Integer
    Private _DynaMod_Price_Checker_StoreCount As Integer

    Private _DynaMod_SpecialModule_Marketplace_SmartShoppe As Boolean
    Private _DynaMod_SpecialModule_AdvanceMultiCurrency As Boolean

    '-- Special Elite Module
    Private _DynaMod_Adidas_Integration_ExpiryDate As Date
    Private _DynaMod_Karl_Lagerfeld_Integration_ExpiryDate As Date
    Private _DynaMod_i_Bank_Integration_ExpiryDate As Date
    Private _DynaMod_SQL_Accounting_Integration_ExpiryDate As Date
    Private _DynaMod_WMS_BCS_Integration_ExpiryDate As Date
    Private _DynaMod_Web_API_ExpiryDate As Date
    Private _DynaMod_AutoCount_Integration_ExpiryDate As Date

    '-- Dynamic Module 
    Private _DynaMod_BI_Plus_Standard_ExpiryDate As Date
    Private _DynaMod_BI_Plus_Enterprise_ExpiryDate As Date
    Private _DynaMod_SiteGiant_ERP_ExpiryDate As Date
    Private _DynaMod_O2O_ECOM_ExpiryDate As Date
    Private _DynaMod_Price_Checker_ExpiryDate As Date

    Private _DynaMod_Adidas_Integration As Boolean
    Private _DynaMod_Karl_Lagerfeld_Integration As Boolean
    Private _DynaMod_i_Bank_Integration As Boolean
    Private _DynaMod_SQL_Accounting_Integration As Boolean
    Private _DynaMod_WMS_BCS_Integration As Boolean
    Private _DynaMod_Web_API As Boolean
    Private _DynaMod_AutoCount_Integration As Boolean
    Private _DynaMod_BI_Plus_Standard As Boolean
    Private _DynaMod_BI_Plus_Enterprise As Boolean
    Private _DynaMod_BI_Plus As Boolean
    Private _DynaMod_BI_Plus_ExpiryDate As Date


    ''' <summary>
    ''' Created by the shared initializer before the class is first used, so Instance refers to a
    ''' blank object even if FindLicenseInfo is never called. It is later reassigned only by the two
    ''' DoInitLicense overloads.
    ''' </summary>
    Private Shared _instance As New SmartLicenseData

#End Region

#Region "Class Methods"

    ''' <summary>
    ''' Although this is an instance method, it replaces the shared object with a blank one. That
    ''' discards every value of the current Instance, including values callers set by hand.
    ''' FindLicenseInfo calls it before deserializing so that a failed parse leaves defaults rather
    ''' than the earlier licence.
    ''' </summary>
    Public Sub DoInitLicense()
        _instance = New SmartLicenseData
    End Sub

    ''' <summary>
    ''' Installs the given object as the shared Instance by reference, without copying or checking
    ''' it. Passing Nothing makes Instance return Nothing until the next call, and every property
    ''' access through Instance then throws.
    ''' </summary>
    Public Sub DoInitLicense(ByVal paramSmartLicenseData As SmartLicenseData)
        _instance = paramSmartLicenseData
    End Sub

    ''' <summary>
    ''' Returns True only when the helper was started, License.xml existed afterwards and it
    ''' deserialized fully. Any exception gives False, including a missing helper executable.
    ''' strLicenseName reaches the helper as the ProgramName value.
    ''' </summary>
    Public Shared Function FindLicenseInfo(ByVal strLicenseName As String) As Boolean

        ' Starts False, so every path that does not reach the end of the successful load returns
        ' False.
        Dim bFindLicenseInfo As Boolean = False
        Try

            '---------------------------------------------------------------------------------------------------------------------
            '-- Prepare And Execute Smart License Reader Program Arg To Load License.xml For License Prepare
            '---------------------------------------------------------------------------------------------------------------------
            Dim arrayPara() As String = {"ProgramName", "LicenseFileName"}
            ' Parallel to arrayPara: element 0 pairs with element 0 and element 1 with element 1
            ' when the argument string is built.
            Dim valuePara() As String = {strLicenseName, "License"}
            Dim myProcess As System.Diagnostics.Process
            Dim myProcessStartInfo As System.Diagnostics.ProcessStartInfo
            Dim programFilePath As String
            Dim startProgramArguments As String

            myProcess = New System.Diagnostics.Process
            myProcessStartInfo = New System.Diagnostics.ProcessStartInfo

            ' The helper path is built from the application's startup folder, so the executable
            ' must sit in the SmartSLRArg subfolder beside the running program. The working
            ' directory does not matter.
            myProcessStartInfo.FileName = String.Format("{0}\SmartSLRArg\SmartLicenseReaderProgramArg.exe", Application.StartupPath)
            ' With strLicenseName = "Acc", this produces: space, quote, " ProgramName = Acc;
            ' LicenseFileName = License", quote, space. The doubled quotes in the format string
            ' become literal quotes, so the helper receives both pairs as a single argument.
            startProgramArguments = String.Format(" "" {0} = {1}; {2} = {3}"" ", arrayPara(0), valuePara(0), arrayPara(1), valuePara(1))
            myProcessStartInfo.Arguments = startProgramArguments
            ' Hidden, so the helper shows no window while it runs.
            myProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden
            myProcess.StartInfo = myProcessStartInfo
            ' Throws if the executable is missing or cannot start. The catch below then returns
            ' False, and Instance keeps its previous object because the reset has not happened
            ' yet.
            myProcess.Start()
            ' Blocks the calling thread, with no timeout, until the helper exits. The file check
            ' below relies on this ordering so that License.xml is complete before it is opened.
            ' The exit code is never read, so success is judged only by whether the file exists.
            myProcess.WaitForExit()
            ' Releases the process handle. The helper has already exited by this point.
            myProcess.Close()
            myProcess = Nothing
            myProcessStartInfo = Nothing
            '---------------------------------------------------------------------------------------------------------------------

            programFilePath = String.Format("{0}\SmartSLRArg\License.xml", Application.StartupPath)
            ' Reads whatever License.xml is present. Nothing here deletes the file, so a file left
            ' by an earlier run is loaded just the same.
            If System.IO.File.Exists(programFilePath) = True Then

                '-- Start Query From Live Xml File or Reader Program Arg Folder ----------------------------------------
                Using sr As New System.IO.StreamReader(programFilePath)
                    ' Resets first. If Deserialize throws, Instance stays this blank object and
                    ' the catch returns False, so values from an earlier load do not survive a
                    ' failed reload. Between this reset and the assignment two lines down, code on
                    ' another thread reading Instance sees the blank object.
                    SmartLicenseData.Instance.DoInitLicense()
                    ' GetType on the fresh instance is SmartLicenseData, so the serializer maps
                    ' the root element to this class and child elements to its public read/write
                    ' properties by name. Shared and read-only members such as Instance are
                    ' skipped.
                    Dim xs As New System.Xml.Serialization.XmlSerializer(SmartLicenseData.Instance.GetType())
                    ' The deserialized object becomes the new Instance by reference, replacing the
                    ' blank one. Any property whose element was absent keeps its type default.
                    SmartLicenseData.Instance.DoInitLicense(CType(xs.Deserialize(sr), SmartLicenseData))
                    ' End Using also disposes the reader, so the file handle is released even when
                    ' Deserialize throws before this line.
                    sr.Close()
                End Using
                ' Reached only after the reader block completes without an exception.
                bFindLicenseInfo = True
                '-- Stop Query From Live Xml File or Reader Program Arg Folder ----------------------------------------
            Else
                ' No file means the helper produced nothing. Instance is left untouched here,
                ' because the reset happens only inside the reader block.
                bFindLicenseInfo = False
            End If

        Catch ex As Exception
            ' The exception is discarded. Depending on where it was thrown, Instance holds either
            ' the previous object (failure before the reset) or the blank one (failure during
            ' deserialization).
            bFindLicenseInfo = False
        End Try
        ' Single exit point, so the result always reflects the last assignment on whichever path
        ' ran.
        Return bFindLicenseInfo

    End Function

#End Region

End Class
