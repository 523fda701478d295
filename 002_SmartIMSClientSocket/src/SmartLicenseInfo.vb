' Loads one license snapshot and exposes it as plain properties. The constructor calls
' SmartConnectionLib.Instance.SmartDynamicSQL.GetDynamodLicenseInfo once and copies the returned
' record into private fields: activation, registration, tier user counts, block and expiry state,
' cover subscription, provider contacts and some module flags. It then fills the remaining module
' flags through separate CheckProductAllow_ calls. Callers normally reach the snapshot through
' Instance, which builds it on first use and then caches it. ResetInstance discards the cache and
' loads again. The properties only read and write the cached fields and never go back to the
' source.
#Region " Imports "

Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors


Imports UltimateFileSystem
Imports UltimateToolkit

Imports Microsoft.Win32

Imports Atp.Sftp
Imports System.Data.SqlClient
Imports System.Drawing

Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.Security.Cryptography

#End Region

''' <summary>
''' Holds the license values in memory for the rest of the client. Each property is a simple getter
''' and setter over its own field, so a value written through a setter lasts only until
''' ResetInstance replaces the cached object.
''' </summary>
Public Class SmartLicenseInfo

#Region " Singleton "
    ''' <summary>
    ''' Cached shared instance that Instance and ResetInstance return. It stays Nothing until one of
    ''' them is first called.
    ''' </summary>
    Private Shared FInstance As SmartLicenseInfo

    ''' <summary>
    ''' Fills every loaded field in one pass. Because the constructor is Public, code can also
    ''' create separate instances, and those instances do not replace the cached one. If any step
    ''' throws, the Catch turns activation off, and fields assigned before the failure keep their
    ''' values.
    ''' </summary>
    Public Sub New()
        Try

            Dim ALicenseInfo As SmartIMSLibrary.TDynamodLicenseInfo


            ' This call is the only source for the fields in the next block. Any exception from
            ' it, or from reading one of the record's members, goes straight to the Catch.
            ALicenseInfo = SmartConnectionLib.Instance.SmartDynamicSQL.GetDynamodLicenseInfo
            FProductIsActivate = ALicenseInfo.ProductIsActive
            FProductRegisteredToCompanyName = ALicenseInfo.ProductRegisteredToCompanyName
            FProductRegisteredToCompanyROC = ALicenseInfo.ProductRegisteredToCompanyROC
            FProductSerialKey = ALicenseInfo.ProductSerialKey
            FProductActivationDate = ALicenseInfo.ProductActivationDate
            FProductCountryName = ALicenseInfo.ProductCountryName
            FProductLicenseType = ALicenseInfo.ProductLicenseType
            FProductLicenseUserCount = ALicenseInfo.ProductLicenseUserCount

            ' Copied as read from the record. It is also one of the two fields the failure path
            ' explicitly sets to False.
            FProductTwoInOneKey = ALicenseInfo.ProductTwoInOneKey

            ' There are nine user counts: Accounting, Inventory and Full for each of the STD, PRO
            ' and ENT tiers. Each count is copied unchanged, and nothing here adds or checks them
            ' against ProductLicenseUserCount.
            Me.FDynaMod_STD_Accounting_UserCount = ALicenseInfo.LicenseSTDAccountingUserCount
            Me.FDynaMod_STD_Inventory_UserCount = ALicenseInfo.LicenseSTDInventoryUserCount
            Me.FDynaMod_STD_Full_UserCount = ALicenseInfo.LicenseSTDFullUserCount

            Me.FDynaMod_PRO_Accounting_UserCount = ALicenseInfo.LicensePROAccountingUserCount
            Me.FDynaMod_PRO_Inventory_UserCount = ALicenseInfo.LicensePROInventoryUserCount
            Me.FDynaMod_PRO_Full_UserCount = ALicenseInfo.LicensePROFullUserCount

            Me.FDynaMod_ENT_Accounting_UserCount = ALicenseInfo.LicenseENTAccountingUserCount
            Me.FDynaMod_ENT_Inventory_UserCount = ALicenseInfo.LicenseENTInventoryUserCount
            Me.FDynaMod_ENT_Full_UserCount = ALicenseInfo.LicenseENTFullUserCount

            ' The block state is stored as three separate values: a flag, a start date and a
            ' message. This class does not compare the date with the current time, so callers
            ' decide whether a block is in effect.
            FProductIsBlock = ALicenseInfo.ProductIsBlock
            FProductBlockFromDate = ALicenseInfo.ProductBlockFromDate
            FProductBlockMessage = ALicenseInfo.ProductBlockMessage
            ' This reads CoverExpiryDate, the same member that FCoverExpiryDate receives a few
            ' lines below. As a result, ProductExpiryDate and CoverExpiryDate start out equal,
            ' while ProductIsExpired comes from its own member.
            FProductExpiryDate = ALicenseInfo.CoverExpiryDate
            FProductIsExpired = ALicenseInfo.ProductIsExpired

            FCoverIsSubscribe = ALicenseInfo.CoverIsSubscribe
            ' The record's CoverSerialKey is stored in FCoverProductSerialKey, which the
            ' CoverProductSerialKey property exposes. The separate FCoverSerialKey field, behind
            ' CoverSerialKey, is not filled here.
            FCoverProductSerialKey = ALicenseInfo.CoverSerialKey
            FCoverActivationDate = ALicenseInfo.CoverActivateDate
            FCoverExpiryDate = ALicenseInfo.CoverExpiryDate
            ' Stored as delivered by the record. This class does not recompute it from
            ' CoverExpiryDate, so it reflects the moment of loading even if the snapshot is kept
            ' for days.
            FCoverDaysToExpire = ALicenseInfo.CoverDaysToExpire

            FCoverYearVersion = ALicenseInfo.CoverYearVersion

            FServiceProviderName = ALicenseInfo.ServiceProviderName

            FServiceProviderContactPerson = ALicenseInfo.ServiceProviderContactPerson
            FServiceProviderTelephone = ALicenseInfo.ServiceProviderTelephone
            FServiceProviderFax = ALicenseInfo.ServiceProviderFax
            FServiceProviderEmail = ALicenseInfo.ServiceProviderEmail
            FServiceProviderWebSite = ALicenseInfo.ServiceProviderWebsite

            FEldeNixWebSite = ALicenseInfo.ServiceProviderEldeNixWebsite

            ' These four module flags come from the same license record as the fields above.
            Me.FDynaMod_SpecialModule_BusinessIntelligence = ALicenseInfo.ProductAllow_Business_Intelligence
            Me.FDynaMod_SpecialModule_StockMatrix = ALicenseInfo.ProductAllow_Stock_Matrix
            Me.FDynaMod_SpecialModule_SerialNumber = ALicenseInfo.ProductAllow_Serial_Number
            Me.FDynaMod_SpecialModule_SubsidiaryCompany = ALicenseInfo.ProductAllow_Subsisiary_Company

            ' Every flag from here down comes from its own CheckProductAllow_ call, each a
            ' separate request to SmartDynamicSQL. They run in order, so if one throws, the flags
            ' after it keep their default of False. For example, a failure in the LocationControl
            ' check leaves both purchase flags set and every marketplace flag and
            ' AdvanceMultiCurrency False.
            Me.FDynaMod_SpecialModule_PurchaseGroupControl = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_PurchaseGroupControl
            Me.FDynaMod_SpecialModule_PurchaseRequestControl = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_PurchaseRequestControl
            Me.FDynaMod_SpecialModule_LocationControl = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_LocationControl
            Me.FDynaMod_SpecialModule_AdvanceMultiCurrency = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_AdvanceMultiCurrency

            Me.FDynaMod_SpecialModule_Marketplace_Shopify = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_MarketplaceShopify
            Me.FDynaMod_SpecialModule_Marketplace_SmartShoppe = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_MarketplaceSmartShoppe

            Me.FDynaMod_SpecialModule_Marketplace_Lazada = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_MarketplaceLazada
            Me.FDynaMod_SpecialModule_Marketplace_Shopee = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_MarketplaceShopee
            Me.FDynaMod_SpecialModule_Marketplace_11Street = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_Marketplace11Street
            Me.FDynaMod_SpecialModule_Marketplace_SiteGiant = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_MarketplaceSiteGiant
            Me.FDynaMod_SpecialModule_Marketplace_OnlineStore = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_MarketplaceOnlineStore
            Me.FDynaMod_SpecialModule_Marketplace_Shoppe2Go_Basic = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_MarketplaceShoppe2GoBasic
            Me.FDynaMod_SpecialModule_Marketplace_Shoppe2Go_Plus = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_MarketplaceShoppe2GoPlus
            Me.FDynaMod_SpecialModule_Marketplace_Shoppe2Go_Premium = SmartConnectionLib.Instance.SmartDynamicSQL.CheckProductAllow_MarketplaceShoppe2GoPremium

            ' Clears only the local reference. The fields already hold their own copies of the
            ' values read.
            ALicenseInfo = Nothing
        Catch ex As Exception
            ' This is the failure path. It forces activation and the two-in-one flag to False so
            ' callers see an inactive product. All other fields keep whatever was assigned before
            ' the exception, or their type defaults: Nothing for strings, False, 0, and
            ' Date.MinValue for dates.
            FProductTwoInOneKey = False
            FProductIsActivate = False
        End Try

    End Sub

    ''' <summary>
    ''' Lazy accessor. The first call runs the constructor, and with it every license query. Later
    ''' calls return the same object without querying again, so changes made at the source are not
    ''' seen until ResetInstance runs.
    ''' </summary>
    Public Shared Function Instance() As SmartLicenseInfo
        If FInstance Is Nothing Then
            FInstance = New SmartLicenseInfo
        End If
        Return FInstance
    End Function

    ''' <summary>
    ''' Forces a fresh load by dropping the cached object and constructing a new one. Any values
    ''' written through setters on the old object are lost, and callers holding a reference to the
    ''' old object keep seeing the stale copy.
    ''' </summary>
    Public Shared Function ResetInstance() As SmartLicenseInfo
        FInstance = Nothing
        ' FInstance was just set to Nothing, so this test always passes and a new instance is
        ' always built.
        If FInstance Is Nothing Then
            FInstance = New SmartLicenseInfo
        End If
        Return FInstance
    End Function

#End Region

#Region " Attributes "
    ''' <summary>
    ''' The constructor does not fill this field. It stays Nothing until code assigns it through
    ''' AcLicenseModuleHID.
    ''' </summary>
    Private FAcLicenseModuleHID As String
    ''' <summary>
    ''' Backing field for ProductIsActivate. It is set from the license record, and the Catch in the
    ''' constructor resets it to False.
    ''' </summary>
    Private FProductIsActivate As Boolean
    Private FProductRegisteredToCompanyName As String
    Private FProductRegisteredToCompanyROC As String
    Private FProductSerialKey As String
    ''' <summary>
    ''' Until the constructor fills them, or if loading fails before they are assigned, Date fields
    ''' hold Date.MinValue rather than Nothing.
    ''' </summary>
    Private FProductActivationDate As DateTime
    Private FProductLicenseType As String
    Private FProductLicenseUserCount As Integer
    ''' <summary>
    ''' Filled from the record's CoverSerialKey and exposed as CoverProductSerialKey.
    ''' </summary>
    Private FCoverProductSerialKey As String
    Private FProductIsBlock As Boolean
    Private FProductBlockFromDate As Date
    Private FProductBlockMessage As String
    Private FProductTwoInOneKey As Boolean
    Private FProductExpiryDate As DateTime
    Private FProductIsExpired As Boolean

    Private FServiceProviderName As String
    Private FServiceProviderContactPerson As String
    Private FServiceProviderTelephone As String
    Private FServiceProviderFax As String
    Private FServiceProviderEmail As String
    Private FServiceProviderWebSite As String
    Private FEldeNixWebSite As String

    Private FCoverIsSubscribe As Boolean
    ''' <summary>
    ''' Separate from FCoverProductSerialKey above. The constructor does not fill it, so
    ''' CoverSerialKey returns Nothing unless a caller has set it.
    ''' </summary>
    Private FCoverSerialKey As String
    Private FCoverActivationDate As DateTime
    Private FCoverExpiryDate As DateTime
    Private FCoverDaysToExpire As Integer
    Private FCoverYearVersion As Integer

    ''' <summary>
    ''' Not loaded by the constructor. Its only source is the SmartBizModuleName setter.
    ''' </summary>
    Private FSmartBizModuleName As String

    Private FProductCountryName As String

    ''' <summary>
    ''' These ICenter and POS flags are not loaded by the constructor. They stay False until a
    ''' caller sets them.
    ''' </summary>
    Private FICenter_Allow_Business_Intelligence As Boolean
    Private FICenter_Allow_Promotion As Boolean

    Private FPOS_CCTV_Integration As Boolean
    Private FPOS_INCard_Integration As Boolean

    ''' <summary>
    ''' Per-tier user counts copied from the license record. A count is 0 when loading failed before
    ''' its assignment.
    ''' </summary>
    Private FDynaMod_STD_Accounting_UserCount As Integer
    Private FDynaMod_STD_Inventory_UserCount As Integer
    Private FDynaMod_STD_Full_UserCount As Integer

    Private FDynaMod_PRO_Accounting_UserCount As Integer
    Private FDynaMod_PRO_Inventory_UserCount As Integer
    Private FDynaMod_PRO_Full_UserCount As Integer

    Private FDynaMod_ENT_Accounting_UserCount As Integer
    Private FDynaMod_ENT_Inventory_UserCount As Integer
    Private FDynaMod_ENT_Full_UserCount As Integer

    ''' <summary>
    ''' Module flags. The first four come from the license record, and the rest come from individual
    ''' CheckProductAllow_ calls in the constructor.
    ''' </summary>
    Private FDynaMod_SpecialModule_BusinessIntelligence As Boolean
    Private FDynaMod_SpecialModule_StockMatrix As Boolean
    Private FDynaMod_SpecialModule_SerialNumber As Boolean
    Private FDynaMod_SpecialModule_SubsidiaryCompany As Boolean
    Private FDynaMod_SpecialModule_PurchaseGroupControl As Boolean
    Private FDynaMod_SpecialModule_PurchaseRequestControl As Boolean
    Private FDynaMod_SpecialModule_LocationControl As Boolean
    Private FDynaMod_SpecialModule_Marketplace_Shopify As Boolean
    Private FDynaMod_SpecialModule_Marketplace_Lazada As Boolean
    Private FDynaMod_SpecialModule_Marketplace_Shopee As Boolean
    Private FDynaMod_SpecialModule_Marketplace_11Street As Boolean
    Private FDynaMod_SpecialModule_Marketplace_SiteGiant As Boolean
    Private FDynaMod_SpecialModule_Marketplace_OnlineStore As Boolean
    Private FDynaMod_SpecialModule_Marketplace_Shoppe2Go_Basic As Boolean
    Private FDynaMod_SpecialModule_Marketplace_Shoppe2Go_Plus As Boolean
    Private FDynaMod_SpecialModule_Marketplace_Shoppe2Go_Premium As Boolean
    Private FDynaMod_SpecialModule_Marketplace_SmartShoppe As Boolean

    Private FDynaMod_SpecialModule_AdvanceMultiCurrency As Boolean

#End Region

#Region "Properites"
    ''' <summary>
    ''' Plain accessor. Nothing in the constructor writes the backing field, so the setter is its
    ''' only source.
    ''' </summary>
    Public Property AcLicenseModuleHID() As String
        Get
            Return FAcLicenseModuleHID
        End Get
        Set(value As String)
            FAcLicenseModuleHID = value
        End Set
    End Property

    ''' <summary>
    ''' A value of False can mean either that the record reported an inactive product or that
    ''' loading threw an exception. This property alone cannot tell the two cases apart.
    ''' </summary>
    Public Property ProductIsActivate() As Boolean
        Get
            Return FProductIsActivate
        End Get
        Set(value As Boolean)
            FProductIsActivate = value
        End Set
    End Property

    Public Property ProductRegisteredToCompanyName() As String
        Get
            Return FProductRegisteredToCompanyName
        End Get
        Set(value As String)
            FProductRegisteredToCompanyName = value
        End Set
    End Property

    Public Property ProductRegisteredToCompanyROC() As String
        Get
            Return FProductRegisteredToCompanyROC
        End Get
        Set(value As String)
            FProductRegisteredToCompanyROC = value
        End Set
    End Property

    Public Property ProductSerialKey() As String
        Get
            Return FProductSerialKey
        End Get
        Set(value As String)
            FProductSerialKey = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the cover key loaded from the record. Compare CoverSerialKey, which reads a
    ''' different field that the constructor does not fill.
    ''' </summary>
    Public Property CoverProductSerialKey() As String
        Get
            Return FCoverProductSerialKey
        End Get
        Set(value As String)
            FCoverProductSerialKey = value
        End Set
    End Property

    ''' <summary>
    ''' Date.MinValue here means the record was never read, because loading threw before this field
    ''' was assigned.
    ''' </summary>
    Public Property ProductActivationDate() As Date
        Get
            Return FProductActivationDate
        End Get
        Set(ByVal Value As Date)
            FProductActivationDate = Value
        End Set
    End Property

    Public Property ProductLicenseType() As String
        Get
            Return FProductLicenseType
        End Get
        Set(ByVal Value As String)
            FProductLicenseType = Value
        End Set
    End Property

    ''' <summary>
    ''' A single overall count copied from the record. It is stored separately from the nine tier
    ''' counts and is not derived from them.
    ''' </summary>
    Public Property ProductLicenseUserCount() As Integer
        Get
            Return FProductLicenseUserCount
        End Get
        Set(ByVal Value As Integer)
            FProductLicenseUserCount = Value
        End Set
    End Property
    ''' <summary>
    ''' Raw flag from the record. Whether a block is in effect on a given day is left to callers,
    ''' which can use ProductBlockFromDate.
    ''' </summary>
    Public Property ProductIsBlock() As Boolean
        Get
            Return FProductIsBlock
        End Get
        Set(ByVal Value As Boolean)
            FProductIsBlock = Value
        End Set
    End Property

    Public Property ProductBlockFromDate() As Date
        Get
            Return FProductBlockFromDate
        End Get
        Set(ByVal Value As Date)
            FProductBlockFromDate = Value
        End Set
    End Property

    Public Property ProductBlockMessage() As String
        Get
            Return FProductBlockMessage
        End Get
        Set(ByVal Value As String)
            FProductBlockMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Initialised from the record's cover expiry date, so it equals CoverExpiryDate until either
    ''' setter changes one of them.
    ''' </summary>
    Public Property ProductExpiryDate() As Date
        Get
            Return FProductExpiryDate
        End Get
        Set(ByVal Value As Date)
            FProductExpiryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied from the record's own ProductIsExpired member. It is not computed from
    ''' ProductExpiryDate.
    ''' </summary>
    Public Property ProductIsExpired() As Boolean
        Get
            Return FProductIsExpired
        End Get
        Set(ByVal Value As Boolean)
            FProductIsExpired = Value
        End Set
    End Property

    ''' <summary>
    ''' Forced to False on the failure path alongside ProductIsActivate.
    ''' </summary>
    Public Property ProductTwoInOneKey() As Boolean
        Get
            Return FProductTwoInOneKey
        End Get
        Set(ByVal Value As Boolean)
            FProductTwoInOneKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Provider contact values are copied as strings from the record with no formatting or
    ''' validation.
    ''' </summary>
    Public Property ServiceProviderName() As String
        Get
            Return FServiceProviderName
        End Get
        Set(ByVal Value As String)
            FServiceProviderName = Value
        End Set
    End Property

    Public Property ServiceProviderContactPerson() As String
        Get
            Return FServiceProviderContactPerson
        End Get
        Set(ByVal Value As String)
            FServiceProviderContactPerson = Value
        End Set
    End Property

    Public Property ServiceProviderTelephone() As String
        Get
            Return FServiceProviderTelephone
        End Get
        Set(ByVal Value As String)
            FServiceProviderTelephone = Value
        End Set
    End Property

    Public Property ServiceProviderFax() As String
        Get
            Return FServiceProviderFax
        End Get
        Set(ByVal Value As String)
            FServiceProviderFax = Value
        End Set
    End Property

    Public Property ServiceProviderEmail() As String
        Get
            Return FServiceProviderEmail
        End Get
        Set(ByVal Value As String)
            FServiceProviderEmail = Value
        End Set
    End Property

    Public Property ServiceProviderWebSite() As String
        Get
            Return FServiceProviderWebSite
        End Get
        Set(ByVal Value As String)
            FServiceProviderWebSite = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled from the record's ServiceProviderEldeNixWebsite member. It is kept apart from
    ''' ServiceProviderWebSite.
    ''' </summary>
    Public Property EldeNixWebSite() As String
        Get
            Return FEldeNixWebSite
        End Get
        Set(ByVal Value As String)
            FEldeNixWebSite = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied from the record's CoverIsSubscribe member.
    ''' </summary>
    Public Property CoverIsSubscribe() As Boolean
        Get
            Return FCoverIsSubscribe
        End Get
        Set(ByVal Value As Boolean)
            FCoverIsSubscribe = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads FCoverSerialKey, which only this setter writes. For the key loaded from the license
    ''' record, use CoverProductSerialKey.
    ''' </summary>
    Public Property CoverSerialKey() As String
        Get
            Return FCoverSerialKey
        End Get
        Set(ByVal Value As String)
            FCoverSerialKey = Value
        End Set
    End Property

    Public Property CoverActivationDate() As Date
        Get
            Return FCoverActivationDate
        End Get
        Set(ByVal Value As Date)
            FCoverActivationDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Initialised from the same record member as ProductExpiryDate.
    ''' </summary>
    Public Property CoverExpiryDate() As Date
        Get
            Return FCoverExpiryDate
        End Get
        Set(ByVal Value As Date)
            FCoverExpiryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Snapshot value from load time. Setting CoverExpiryDate does not change it, and setting it
    ''' does not change CoverExpiryDate.
    ''' </summary>
    Public Property CoverDaysToExpire() As Integer
        Get
            Return FCoverDaysToExpire
        End Get
        Set(ByVal Value As Integer)
            FCoverDaysToExpire = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer copied from the record's CoverYearVersion member.
    ''' </summary>
    Public Property CoverYearVersion() As Integer
        Get
            Return FCoverYearVersion
        End Get
        Set(value As Integer)
            FCoverYearVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Set only by callers. The constructor leaves it Nothing.
    ''' </summary>
    Public Property SmartBizModuleName() As String
        Get
            Return FSmartBizModuleName
        End Get
        Set(ByVal Value As String)
            FSmartBizModuleName = Value
        End Set
    End Property

    Public Property ProductCountryName() As String
        Get
            Return FProductCountryName
        End Get
        Set(ByVal Value As String)
            FProductCountryName = Value
        End Set
    End Property

    ''' <summary>
    ''' The constructor does not load the ICenter and POS properties. Their values exist only if a
    ''' caller has set them on the current instance, and ResetInstance clears them.
    ''' </summary>
    Public Property ICenter_Allow_Business_Intelligence() As Boolean
        Get
            Return FICenter_Allow_Business_Intelligence
        End Get
        Set(ByVal Value As Boolean)
            FICenter_Allow_Business_Intelligence = Value
        End Set
    End Property

    Public Property ICenter_Allow_Promotion() As Boolean
        Get
            Return FICenter_Allow_Promotion
        End Get
        Set(ByVal Value As Boolean)
            FICenter_Allow_Promotion = Value
        End Set
    End Property

    Public Property POS_CCTV_Integration() As Boolean
        Get
            Return FPOS_CCTV_Integration
        End Get
        Set(ByVal Value As Boolean)
            FPOS_CCTV_Integration = Value
        End Set
    End Property

    Public Property POS_INCard_Integration() As Boolean
        Get
            Return FPOS_INCard_Integration
        End Get
        Set(ByVal Value As Boolean)
            FPOS_INCard_Integration = Value
        End Set
    End Property

    ''' <summary>
    ''' Each tier count property returns the value cached at construction. A count of 0 can come
    ''' from the record or from a load that failed before this assignment.
    ''' </summary>
    Public Property DynaMod_STD_Accounting_UserCount() As Integer
        Get
            Return FDynaMod_STD_Accounting_UserCount
        End Get
        Set(ByVal Value As Integer)
            FDynaMod_STD_Accounting_UserCount = Value
        End Set
    End Property

    Public Property DynaMod_STD_Inventory_UserCount() As Integer
        Get
            Return FDynaMod_STD_Inventory_UserCount
        End Get
        Set(ByVal Value As Integer)
            FDynaMod_STD_Inventory_UserCount = Value
        End Set
    End Property

    Public Property DynaMod_STD_Full_UserCount() As Integer
        Get
            Return FDynaMod_STD_Full_UserCount
        End Get
        Set(ByVal Value As Integer)
            FDynaMod_STD_Full_UserCount = Value
        End Set
    End Property

    Public Property DynaMod_PRO_Accounting_UserCount() As Integer
        Get
            Return FDynaMod_PRO_Accounting_UserCount
        End Get
        Set(ByVal Value As Integer)
            FDynaMod_PRO_Accounting_UserCount = Value
        End Set
    End Property

    Public Property DynaMod_PRO_Inventory_UserCount() As Integer
        Get
            Return FDynaMod_PRO_Inventory_UserCount
        End Get
        Set(ByVal Value As Integer)
            FDynaMod_PRO_Inventory_UserCount = Value
        End Set
    End Property

    Public Property DynaMod_PRO_Full_UserCount() As Integer
        Get
            Return FDynaMod_PRO_Full_UserCount
        End Get
        Set(ByVal Value As Integer)
            FDynaMod_PRO_Full_UserCount = Value
        End Set
    End Property

    Public Property DynaMod_ENT_Accounting_UserCount() As Integer
        Get
            Return FDynaMod_ENT_Accounting_UserCount
        End Get
        Set(ByVal Value As Integer)
            FDynaMod_ENT_Accounting_UserCount = Value
        End Set
    End Property

    Public Property DynaMod_ENT_Inventory_UserCount() As Integer
        Get
            Return FDynaMod_ENT_Inventory_UserCount
        End Get
        Set(ByVal Value As Integer)
            FDynaMod_ENT_Inventory_UserCount = Value
        End Set
    End Property

    Public Property DynaMod_ENT_Full_UserCount() As Integer
        Get
            Return FDynaMod_ENT_Full_UserCount
        End Get
        Set(ByVal Value As Integer)
            FDynaMod_ENT_Full_UserCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded from the license record's ProductAllow_Business_Intelligence member, unlike the flags
    ''' filled by CheckProductAllow_ calls.
    ''' </summary>
    Public Property DynaMod_SpecialModule_BusinessIntelligence() As Boolean
        Get
            Return FDynaMod_SpecialModule_BusinessIntelligence
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_BusinessIntelligence = Value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_StockMatrix() As Boolean
        Get
            Return FDynaMod_SpecialModule_StockMatrix
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_StockMatrix = Value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_SerialNumber() As Boolean
        Get
            Return FDynaMod_SpecialModule_SerialNumber
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_SerialNumber = Value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_SubsidiaryCompany() As Boolean
        Get
            Return FDynaMod_SpecialModule_SubsidiaryCompany
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_SubsidiaryCompany = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled by its own CheckProductAllow_ call. If an earlier check in the constructor threw,
    ''' this stays False.
    ''' </summary>
    Public Property DynaMod_SpecialModule_PurchaseGroupControl() As Boolean
        Get
            Return FDynaMod_SpecialModule_PurchaseGroupControl
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_PurchaseGroupControl = Value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_PurchaseRequestControl() As Boolean
        Get
            Return FDynaMod_SpecialModule_PurchaseRequestControl
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_PurchaseRequestControl = Value
        End Set
    End Property
    Public Property DynaMod_SpecialModule_LocationControl() As Boolean
        Get
            Return FDynaMod_SpecialModule_LocationControl
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_LocationControl = Value
        End Set
    End Property
    ''' <summary>
    ''' The marketplace flags each come from a separate CheckProductAllow_ call. They are
    ''' independent of one another, so any combination can be True.
    ''' </summary>
    Public Property DynaMod_SpecialModule_Marketplace_Shopify() As Boolean
        Get
            Return FDynaMod_SpecialModule_Marketplace_Shopify
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_Marketplace_Shopify = Value
        End Set
    End Property
    Public Property DynaMod_SpecialModule_Marketplace_Lazada() As Boolean
        Get
            Return FDynaMod_SpecialModule_Marketplace_Lazada
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_Marketplace_Lazada = Value
        End Set
    End Property
    Public Property DynaMod_SpecialModule_Marketplace_Shopee() As Boolean
        Get
            Return FDynaMod_SpecialModule_Marketplace_Shopee
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_Marketplace_Shopee = Value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_11Street() As Boolean
        Get
            Return FDynaMod_SpecialModule_Marketplace_11Street
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_Marketplace_11Street = Value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_SiteGiant() As Boolean
        Get
            Return FDynaMod_SpecialModule_Marketplace_SiteGiant
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_Marketplace_SiteGiant = Value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_OnlineStore() As Boolean
        Get
            Return FDynaMod_SpecialModule_Marketplace_OnlineStore
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_Marketplace_OnlineStore = Value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_Shoppe2Go_Basic() As Boolean
        Get
            Return FDynaMod_SpecialModule_Marketplace_Shoppe2Go_Basic
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_Marketplace_Shoppe2Go_Basic = Value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_Shoppe2Go_Plus() As Boolean
        Get
            Return FDynaMod_SpecialModule_Marketplace_Shoppe2Go_Plus
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_Marketplace_Shoppe2Go_Plus = Value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_Shoppe2Go_Premium() As Boolean
        Get
            Return FDynaMod_SpecialModule_Marketplace_Shoppe2Go_Premium
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_Marketplace_Shoppe2Go_Premium = Value
        End Set
    End Property

    Public Property DynaMod_SpecialModule_Marketplace_SmartShoppe() As Boolean
        Get
            Return FDynaMod_SpecialModule_Marketplace_SmartShoppe
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_Marketplace_SmartShoppe = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled by the fourth check call in the constructor. It runs before the marketplace checks,
    ''' so a marketplace failure does not reset it.
    ''' </summary>
    Public Property DynaMod_SpecialModule_AdvanceMultiCurrency() As Boolean
        Get
            Return FDynaMod_SpecialModule_AdvanceMultiCurrency
        End Get
        Set(ByVal Value As Boolean)
            FDynaMod_SpecialModule_AdvanceMultiCurrency = Value
        End Set
    End Property

#End Region

End Class
