Imports RemObjects.SDK
Imports RemObjects.SDK.Types

Namespace SmartIMSLibrary

    '- TDynamodLicenseInfo - Complex Type
    <System.Serializable>
    <Remotable(ActivatorClass:=GetType(TDynamodLicenseInfo_Activator))>
    <System.Reflection.Obfuscation(Exclude:=True)>
    Public Class TDynamodLicenseInfo
        Inherits Types.ComplexType

        ''' <summary>
        ''' The empty constructor leaves every backing field at its .NET default: False for the
        ''' Booleans, 0 for the Int32 counts, Nothing for the strings and DateTime.MinValue for the
        ''' dates. The activator at the end of the file uses this constructor, and such an instance
        ''' keeps those defaults until ReadComplex or the setters fill it.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Every property in the class has the same shape: a private triple-underscore backing
        ''' field and a getter that returns it. The setter stores the new value first and then calls
        ''' TriggerPropertyChanged with the property's own name, so a listener that reads the
        ''' property inside its handler already sees the new value.
        ''' </summary>
        Private ___ProductIsActive As Boolean

        ''' <summary>
        ''' The setter does not compare old and new values, so assigning the same value again still
        ''' raises a change notification. Because the property is Overridable, a subclass can
        ''' replace this behaviour.
        ''' </summary>
        Public Overridable Property ProductIsActive As Boolean
            Get
                Return Me.___ProductIsActive
            End Get
            Set(ByVal aValue As Boolean)
                Me.___ProductIsActive = aValue
                ' The string passed to TriggerPropertyChanged must match the property name
                ' exactly. A mismatch would notify listeners about a property that does not exist
                ' and leave bindings on this one stale.
                Me.TriggerPropertyChanged("ProductIsActive")
            End Set
        End Property

        Private ___ProductRegisteredToCompanyName As String

        ''' <summary>
        ''' StreamAs(AnsiString) marks this string as ANSI text rather than wide text, which agrees
        ''' with the ReadAnsiString and WriteAnsiString calls used for it in ReadComplex and
        ''' WriteComplex. The chat event invoker, by contrast, reads its strings with
        ''' ReadWideString. Characters outside the ANSI code page may not survive the round trip.
        ''' </summary>
        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ProductRegisteredToCompanyName As String
            Get
                Return Me.___ProductRegisteredToCompanyName
            End Get
            Set(ByVal aValue As String)
                Me.___ProductRegisteredToCompanyName = aValue
                Me.TriggerPropertyChanged("ProductRegisteredToCompanyName")
            End Set
        End Property

        Private ___ProductRegisteredToCompanyROC As String

        ''' <summary>
        ''' Same ANSI streaming rule as the company name. The value is kept and streamed as an
        ''' opaque string, with no format check here.
        ''' </summary>
        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ProductRegisteredToCompanyROC As String
            Get
                Return Me.___ProductRegisteredToCompanyROC
            End Get
            Set(ByVal aValue As String)
                Me.___ProductRegisteredToCompanyROC = aValue
                Me.TriggerPropertyChanged("ProductRegisteredToCompanyROC")
            End Set
        End Property

        Private ___ProductSerialKey As String

        ''' <summary>
        ''' The serial key is stored exactly as given: no trimming, casing or validation happens in
        ''' this class, so any checking has to happen where the value is produced or consumed.
        ''' </summary>
        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ProductSerialKey As String
            Get
                Return Me.___ProductSerialKey
            End Get
            Set(ByVal aValue As String)
                Me.___ProductSerialKey = aValue
                Me.TriggerPropertyChanged("ProductSerialKey")
            End Set
        End Property

        Private ___ProductActivationDate As DateTime

        ''' <summary>
        ''' Dates are streamed with ReadDateTime and WriteDateTime. An unset date reads as
        ''' DateTime.MinValue, which cannot be told apart from an explicit MinValue.
        ''' </summary>
        Public Overridable Property ProductActivationDate As DateTime
            Get
                Return Me.___ProductActivationDate
            End Get
            Set(ByVal aValue As DateTime)
                Me.___ProductActivationDate = aValue
                Me.TriggerPropertyChanged("ProductActivationDate")
            End Set
        End Property

        Private ___ProductCountryName As String

        ''' <summary>
        ''' Country name is plain ANSI text. No lookup or code conversion happens here.
        ''' </summary>
        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ProductCountryName As String
            Get
                Return Me.___ProductCountryName
            End Get
            Set(ByVal aValue As String)
                Me.___ProductCountryName = aValue
                Me.TriggerPropertyChanged("ProductCountryName")
            End Set
        End Property

        Private ___ProductLicenseType As String

        ''' <summary>
        ''' License type is a free string, not an enumeration, so the class accepts any text and
        ''' imposes no set of allowed values.
        ''' </summary>
        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ProductLicenseType As String
            Get
                Return Me.___ProductLicenseType
            End Get
            Set(ByVal aValue As String)
                Me.___ProductLicenseType = aValue
                Me.TriggerPropertyChanged("ProductLicenseType")
            End Set
        End Property

        Private ___ProductLicenseUserCount As Int32

        ''' <summary>
        ''' The user counts in this class are plain Int32 values with no range check in the setter.
        ''' Negative numbers are accepted and stored, and an unset count reads as 0.
        ''' </summary>
        Public Overridable Property ProductLicenseUserCount As Int32
            Get
                Return Me.___ProductLicenseUserCount
            End Get
            Set(ByVal aValue As Int32)
                Me.___ProductLicenseUserCount = aValue
                Me.TriggerPropertyChanged("ProductLicenseUserCount")
            End Set
        End Property

        Private ___ProductTwoInOneKey As Boolean

        ''' <summary>
        ''' ProductTwoInOneKey is an independent Boolean. Nothing in the class ties it to the
        ''' license type string or to any user count.
        ''' </summary>
        Public Overridable Property ProductTwoInOneKey As Boolean
            Get
                Return Me.___ProductTwoInOneKey
            End Get
            Set(ByVal aValue As Boolean)
                Me.___ProductTwoInOneKey = aValue
                Me.TriggerPropertyChanged("ProductTwoInOneKey")
            End Set
        End Property

        Private ___LicenseSTDAccountingUserCount As Int32

        ''' <summary>
        ''' The nine License*UserCount properties form a grid of three prefixes (STD, PRO, ENT) by
        ''' three kinds (Accounting, Inventory, Full). They are separate fields with no total or
        ''' cross-check; for example, setting LicenseSTDFullUserCount to 5 leaves
        ''' ProductLicenseUserCount unchanged.
        ''' </summary>
        Public Overridable Property LicenseSTDAccountingUserCount As Int32
            Get
                Return Me.___LicenseSTDAccountingUserCount
            End Get
            Set(ByVal aValue As Int32)
                Me.___LicenseSTDAccountingUserCount = aValue
                Me.TriggerPropertyChanged("LicenseSTDAccountingUserCount")
            End Set
        End Property

        Private ___LicenseSTDInventoryUserCount As Int32

        Public Overridable Property LicenseSTDInventoryUserCount As Int32
            Get
                Return Me.___LicenseSTDInventoryUserCount
            End Get
            Set(ByVal aValue As Int32)
                Me.___LicenseSTDInventoryUserCount = aValue
                Me.TriggerPropertyChanged("LicenseSTDInventoryUserCount")
            End Set
        End Property

        Private ___LicenseSTDFullUserCount As Int32

        Public Overridable Property LicenseSTDFullUserCount As Int32
            Get
                Return Me.___LicenseSTDFullUserCount
            End Get
            Set(ByVal aValue As Int32)
                Me.___LicenseSTDFullUserCount = aValue
                Me.TriggerPropertyChanged("LicenseSTDFullUserCount")
            End Set
        End Property

        Private ___LicensePROAccountingUserCount As Int32

        Public Overridable Property LicensePROAccountingUserCount As Int32
            Get
                Return Me.___LicensePROAccountingUserCount
            End Get
            Set(ByVal aValue As Int32)
                Me.___LicensePROAccountingUserCount = aValue
                Me.TriggerPropertyChanged("LicensePROAccountingUserCount")
            End Set
        End Property

        Private ___LicensePROInventoryUserCount As Int32

        Public Overridable Property LicensePROInventoryUserCount As Int32
            Get
                Return Me.___LicensePROInventoryUserCount
            End Get
            Set(ByVal aValue As Int32)
                Me.___LicensePROInventoryUserCount = aValue
                Me.TriggerPropertyChanged("LicensePROInventoryUserCount")
            End Set
        End Property

        Private ___LicensePROFullUserCount As Int32

        ''' <summary>
        ''' As with the other tier counts, the full-user count has no link to its Accounting and
        ''' Inventory siblings; for instance, 3, 2 and 0 are all accepted together.
        ''' </summary>
        Public Overridable Property LicensePROFullUserCount As Int32
            Get
                Return Me.___LicensePROFullUserCount
            End Get
            Set(ByVal aValue As Int32)
                Me.___LicensePROFullUserCount = aValue
                Me.TriggerPropertyChanged("LicensePROFullUserCount")
            End Set
        End Property

        Private ___LicenseENTAccountingUserCount As Int32

        Public Overridable Property LicenseENTAccountingUserCount As Int32
            Get
                Return Me.___LicenseENTAccountingUserCount
            End Get
            Set(ByVal aValue As Int32)
                Me.___LicenseENTAccountingUserCount = aValue
                Me.TriggerPropertyChanged("LicenseENTAccountingUserCount")
            End Set
        End Property

        Private ___LicenseENTInventoryUserCount As Int32

        Public Overridable Property LicenseENTInventoryUserCount As Int32
            Get
                Return Me.___LicenseENTInventoryUserCount
            End Get
            Set(ByVal aValue As Int32)
                Me.___LicenseENTInventoryUserCount = aValue
                Me.TriggerPropertyChanged("LicenseENTInventoryUserCount")
            End Set
        End Property

        Private ___LicenseENTFullUserCount As Int32

        ''' <summary>
        ''' This is the last of the tier counts. Like the others it streams as Int32 and defaults to
        ''' 0.
        ''' </summary>
        Public Overridable Property LicenseENTFullUserCount As Int32
            Get
                Return Me.___LicenseENTFullUserCount
            End Get
            Set(ByVal aValue As Int32)
                Me.___LicenseENTFullUserCount = aValue
                Me.TriggerPropertyChanged("LicenseENTFullUserCount")
            End Set
        End Property

        Private ___ProductIsBlock As Boolean

        ''' <summary>
        ''' ProductIsBlock, ProductBlockFromDate and ProductBlockMessage are stored independently.
        ''' Setting the flag does not set a date or message, and clearing it leaves the old date and
        ''' message in place.
        ''' </summary>
        Public Overridable Property ProductIsBlock As Boolean
            Get
                Return Me.___ProductIsBlock
            End Get
            Set(ByVal aValue As Boolean)
                Me.___ProductIsBlock = aValue
                Me.TriggerPropertyChanged("ProductIsBlock")
            End Set
        End Property

        Private ___ProductBlockFromDate As DateTime

        Public Overridable Property ProductBlockFromDate As DateTime
            Get
                Return Me.___ProductBlockFromDate
            End Get
            Set(ByVal aValue As DateTime)
                Me.___ProductBlockFromDate = aValue
                Me.TriggerPropertyChanged("ProductBlockFromDate")
            End Set
        End Property

        Private ___ProductBlockMessage As String

        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ProductBlockMessage As String
            Get
                Return Me.___ProductBlockMessage
            End Get
            Set(ByVal aValue As String)
                Me.___ProductBlockMessage = aValue
                Me.TriggerPropertyChanged("ProductBlockMessage")
            End Set
        End Property

        ''' <summary>
        ''' CoverExpiryDate and CoverActivateDate are set independently. The class does not check
        ''' that activation comes before expiry, so an expiry earlier than activation is stored as
        ''' given.
        ''' </summary>
        Private ___CoverExpiryDate As DateTime

        Public Overridable Property CoverExpiryDate As DateTime
            Get
                Return Me.___CoverExpiryDate
            End Get
            Set(ByVal aValue As DateTime)
                Me.___CoverExpiryDate = aValue
                Me.TriggerPropertyChanged("CoverExpiryDate")
            End Set
        End Property

        Private ___ProductIsExpired As Boolean

        ''' <summary>
        ''' ProductIsExpired is a stored flag, not computed from CoverExpiryDate or
        ''' CoverDaysToExpire, and nothing here reconciles the three. For example, CoverDaysToExpire
        ''' can hold 10 while ProductIsExpired is True.
        ''' </summary>
        Public Overridable Property ProductIsExpired As Boolean
            Get
                Return Me.___ProductIsExpired
            End Get
            Set(ByVal aValue As Boolean)
                Me.___ProductIsExpired = aValue
                Me.TriggerPropertyChanged("ProductIsExpired")
            End Set
        End Property

        Private ___CoverIsSubscribe As Boolean

        ''' <summary>
        ''' CoverIsSubscribe is stored on its own and is not tied to CoverSerialKey having a value;
        ''' either can be set without the other.
        ''' </summary>
        Public Overridable Property CoverIsSubscribe As Boolean
            Get
                Return Me.___CoverIsSubscribe
            End Get
            Set(ByVal aValue As Boolean)
                Me.___CoverIsSubscribe = aValue
                Me.TriggerPropertyChanged("CoverIsSubscribe")
            End Set
        End Property

        Private ___CoverSerialKey As String

        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property CoverSerialKey As String
            Get
                Return Me.___CoverSerialKey
            End Get
            Set(ByVal aValue As String)
                Me.___CoverSerialKey = aValue
                Me.TriggerPropertyChanged("CoverSerialKey")
            End Set
        End Property

        Private ___CoverActivateDate As DateTime

        Public Overridable Property CoverActivateDate As DateTime
            Get
                Return Me.___CoverActivateDate
            End Get
            Set(ByVal aValue As DateTime)
                Me.___CoverActivateDate = aValue
                Me.TriggerPropertyChanged("CoverActivateDate")
            End Set
        End Property

        Private ___CoverDaysToExpire As Int32

        ''' <summary>
        ''' CoverDaysToExpire is a stored count, not derived from the current date, so it does not
        ''' decrease over time on an instance that is kept.
        ''' </summary>
        Public Overridable Property CoverDaysToExpire As Int32
            Get
                Return Me.___CoverDaysToExpire
            End Get
            Set(ByVal aValue As Int32)
                Me.___CoverDaysToExpire = aValue
                Me.TriggerPropertyChanged("CoverDaysToExpire")
            End Set
        End Property

        ''' <summary>
        ''' CoverYearVersion is an Int32 with no range check, so any value is accepted, including 0
        ''' when it is unset.
        ''' </summary>
        Private ___CoverYearVersion As Int32

        Public Overridable Property CoverYearVersion As Int32
            Get
                Return Me.___CoverYearVersion
            End Get
            Set(ByVal aValue As Int32)
                Me.___CoverYearVersion = aValue
                Me.TriggerPropertyChanged("CoverYearVersion")
            End Set
        End Property

        Private ___ServiceProviderName As String

        ''' <summary>
        ''' The ServiceProvider* strings are streamed as ANSI text like the other strings. The class
        ''' treats them as opaque and does no formatting.
        ''' </summary>
        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ServiceProviderName As String
            Get
                Return Me.___ServiceProviderName
            End Get
            Set(ByVal aValue As String)
                Me.___ServiceProviderName = aValue
                Me.TriggerPropertyChanged("ServiceProviderName")
            End Set
        End Property

        Private ___ServiceProviderContactPerson As String

        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ServiceProviderContactPerson As String
            Get
                Return Me.___ServiceProviderContactPerson
            End Get
            Set(ByVal aValue As String)
                Me.___ServiceProviderContactPerson = aValue
                Me.TriggerPropertyChanged("ServiceProviderContactPerson")
            End Set
        End Property

        Private ___ServiceProviderTelephone As String

        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ServiceProviderTelephone As String
            Get
                Return Me.___ServiceProviderTelephone
            End Get
            Set(ByVal aValue As String)
                Me.___ServiceProviderTelephone = aValue
                Me.TriggerPropertyChanged("ServiceProviderTelephone")
            End Set
        End Property

        Private ___ServiceProviderFax As String

        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ServiceProviderFax As String
            Get
                Return Me.___ServiceProviderFax
            End Get
            Set(ByVal aValue As String)
                Me.___ServiceProviderFax = aValue
                Me.TriggerPropertyChanged("ServiceProviderFax")
            End Set
        End Property

        Private ___ServiceProviderEmail As String

        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ServiceProviderEmail As String
            Get
                Return Me.___ServiceProviderEmail
            End Get
            Set(ByVal aValue As String)
                Me.___ServiceProviderEmail = aValue
                Me.TriggerPropertyChanged("ServiceProviderEmail")
            End Set
        End Property

        Private ___ServiceProviderWebsite As String

        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ServiceProviderWebsite As String
            Get
                Return Me.___ServiceProviderWebsite
            End Get
            Set(ByVal aValue As String)
                Me.___ServiceProviderWebsite = aValue
                Me.TriggerPropertyChanged("ServiceProviderWebsite")
            End Set
        End Property

        Private ___ServiceProviderEldeNixWebsite As String

        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property ServiceProviderEldeNixWebsite As String
            Get
                Return Me.___ServiceProviderEldeNixWebsite
            End Get
            Set(ByVal aValue As String)
                Me.___ServiceProviderEldeNixWebsite = aValue
                Me.TriggerPropertyChanged("ServiceProviderEldeNixWebsite")
            End Set
        End Property

        Private ___ProductAllow_Business_Intelligence As Boolean

        ''' <summary>
        ''' The four ProductAllow_* flags default to False, so an instance created by the activator
        ''' and never filled reports each of them as off.
        ''' </summary>
        Public Overridable Property ProductAllow_Business_Intelligence As Boolean
            Get
                Return Me.___ProductAllow_Business_Intelligence
            End Get
            Set(ByVal aValue As Boolean)
                Me.___ProductAllow_Business_Intelligence = aValue
                Me.TriggerPropertyChanged("ProductAllow_Business_Intelligence")
            End Set
        End Property

        Private ___ProductAllow_Stock_Matrix As Boolean

        Public Overridable Property ProductAllow_Stock_Matrix As Boolean
            Get
                Return Me.___ProductAllow_Stock_Matrix
            End Get
            Set(ByVal aValue As Boolean)
                Me.___ProductAllow_Stock_Matrix = aValue
                Me.TriggerPropertyChanged("ProductAllow_Stock_Matrix")
            End Set
        End Property

        Private ___ProductAllow_Serial_Number As Boolean

        Public Overridable Property ProductAllow_Serial_Number As Boolean
            Get
                Return Me.___ProductAllow_Serial_Number
            End Get
            Set(ByVal aValue As Boolean)
                Me.___ProductAllow_Serial_Number = aValue
                Me.TriggerPropertyChanged("ProductAllow_Serial_Number")
            End Set
        End Property

        Private ___ProductAllow_Subsisiary_Company As Boolean

        ''' <summary>
        ''' As with the other ProductAllow_* properties, the property name here is also the exact
        ''' key string used in ReadComplex and WriteComplex. Renaming the property without touching
        ''' those keys keeps the wire name, while changing a key breaks compatibility with peers
        ''' that still use the old one.
        ''' </summary>
        Public Overridable Property ProductAllow_Subsisiary_Company As Boolean
            Get
                Return Me.___ProductAllow_Subsisiary_Company
            End Get
            Set(ByVal aValue As Boolean)
                Me.___ProductAllow_Subsisiary_Company = aValue
                Me.TriggerPropertyChanged("ProductAllow_Subsisiary_Company")
            End Set
        End Property

        ''' <summary>
        ''' ReadComplex fills the object field by field, assigning through the properties rather
        ''' than the backing fields. Each of the 39 assignments therefore goes through a setter and
        ''' raises its change notification, unless a subclass overrides that setter. Each key must
        ''' match the key WriteComplex uses on the other side, and each Read call must use the same
        ''' kind (AnsiString, Int32, Boolean, DateTime) as its Write call.
        ''' </summary>
        Public Overrides Sub ReadComplex(ByVal serializer As Serializer)
            ' The fields are read in exactly the order WriteComplex writes them. A message format
            ' that streams values by position rather than by name would shift every later field if
            ' the two lists drifted apart, so a new field must go at the same position in both
            ' methods.
            Me.ProductIsActive = serializer.ReadBoolean("ProductIsActive")
            Me.ProductRegisteredToCompanyName = serializer.ReadAnsiString("ProductRegisteredToCompanyName")
            Me.ProductRegisteredToCompanyROC = serializer.ReadAnsiString("ProductRegisteredToCompanyROC")
            Me.ProductSerialKey = serializer.ReadAnsiString("ProductSerialKey")
            Me.ProductActivationDate = serializer.ReadDateTime("ProductActivationDate")
            Me.ProductCountryName = serializer.ReadAnsiString("ProductCountryName")
            Me.ProductLicenseType = serializer.ReadAnsiString("ProductLicenseType")
            ' ProductLicenseUserCount is read separately from the nine tier counts that follow,
            ' and ReadComplex does not sum or compare them.
            Me.ProductLicenseUserCount = serializer.ReadInt32("ProductLicenseUserCount")
            Me.ProductTwoInOneKey = serializer.ReadBoolean("ProductTwoInOneKey")
            Me.LicenseSTDAccountingUserCount = serializer.ReadInt32("LicenseSTDAccountingUserCount")
            Me.LicenseSTDInventoryUserCount = serializer.ReadInt32("LicenseSTDInventoryUserCount")
            Me.LicenseSTDFullUserCount = serializer.ReadInt32("LicenseSTDFullUserCount")
            Me.LicensePROAccountingUserCount = serializer.ReadInt32("LicensePROAccountingUserCount")
            Me.LicensePROInventoryUserCount = serializer.ReadInt32("LicensePROInventoryUserCount")
            Me.LicensePROFullUserCount = serializer.ReadInt32("LicensePROFullUserCount")
            Me.LicenseENTAccountingUserCount = serializer.ReadInt32("LicenseENTAccountingUserCount")
            Me.LicenseENTInventoryUserCount = serializer.ReadInt32("LicenseENTInventoryUserCount")
            Me.LicenseENTFullUserCount = serializer.ReadInt32("LicenseENTFullUserCount")
            Me.ProductIsBlock = serializer.ReadBoolean("ProductIsBlock")
            Me.ProductBlockFromDate = serializer.ReadDateTime("ProductBlockFromDate")
            ' Strings are read as ANSI, matching the StreamAs attributes on the string properties.
            ' Switching one side to wide strings without the other would break the round trip.
            Me.ProductBlockMessage = serializer.ReadAnsiString("ProductBlockMessage")
            Me.CoverExpiryDate = serializer.ReadDateTime("CoverExpiryDate")
            Me.ProductIsExpired = serializer.ReadBoolean("ProductIsExpired")
            Me.CoverIsSubscribe = serializer.ReadBoolean("CoverIsSubscribe")
            Me.CoverSerialKey = serializer.ReadAnsiString("CoverSerialKey")
            Me.CoverActivateDate = serializer.ReadDateTime("CoverActivateDate")
            Me.CoverDaysToExpire = serializer.ReadInt32("CoverDaysToExpire")
            Me.CoverYearVersion = serializer.ReadInt32("CoverYearVersion")
            Me.ServiceProviderName = serializer.ReadAnsiString("ServiceProviderName")
            Me.ServiceProviderContactPerson = serializer.ReadAnsiString("ServiceProviderContactPerson")
            Me.ServiceProviderTelephone = serializer.ReadAnsiString("ServiceProviderTelephone")
            Me.ServiceProviderFax = serializer.ReadAnsiString("ServiceProviderFax")
            Me.ServiceProviderEmail = serializer.ReadAnsiString("ServiceProviderEmail")
            Me.ServiceProviderWebsite = serializer.ReadAnsiString("ServiceProviderWebsite")
            Me.ServiceProviderEldeNixWebsite = serializer.ReadAnsiString("ServiceProviderEldeNixWebsite")
            Me.ProductAllow_Business_Intelligence = serializer.ReadBoolean("ProductAllow_Business_Intelligence")
            Me.ProductAllow_Stock_Matrix = serializer.ReadBoolean("ProductAllow_Stock_Matrix")
            Me.ProductAllow_Serial_Number = serializer.ReadBoolean("ProductAllow_Serial_Number")
            ' This is the last field read, so it must stay the last field written in WriteComplex.
            Me.ProductAllow_Subsisiary_Company = serializer.ReadBoolean("ProductAllow_Subsisiary_Company")
        End Sub

        ''' <summary>
        ''' WriteComplex mirrors ReadComplex. It reads each value through its getter and writes it
        ''' under the same key and kind, in the same order. A value written from one instance and
        ''' read into a fresh one from the activator therefore ends with equal property values,
        ''' given text that fits ANSI.
        ''' </summary>
        Public Overrides Sub WriteComplex(ByVal serializer As Serializer)
            ' Unset fields are written with their defaults (False, 0, DateTime.MinValue), so the
            ' reader cannot tell an unset value from a real one.
            serializer.WriteBoolean("ProductIsActive", Me.ProductIsActive)
            serializer.WriteAnsiString("ProductRegisteredToCompanyName", Me.ProductRegisteredToCompanyName)
            serializer.WriteAnsiString("ProductRegisteredToCompanyROC", Me.ProductRegisteredToCompanyROC)
            serializer.WriteAnsiString("ProductSerialKey", Me.ProductSerialKey)
            serializer.WriteDateTime("ProductActivationDate", Me.ProductActivationDate)
            serializer.WriteAnsiString("ProductCountryName", Me.ProductCountryName)
            serializer.WriteAnsiString("ProductLicenseType", Me.ProductLicenseType)
            serializer.WriteInt32("ProductLicenseUserCount", Me.ProductLicenseUserCount)
            serializer.WriteBoolean("ProductTwoInOneKey", Me.ProductTwoInOneKey)
            serializer.WriteInt32("LicenseSTDAccountingUserCount", Me.LicenseSTDAccountingUserCount)
            serializer.WriteInt32("LicenseSTDInventoryUserCount", Me.LicenseSTDInventoryUserCount)
            serializer.WriteInt32("LicenseSTDFullUserCount", Me.LicenseSTDFullUserCount)
            serializer.WriteInt32("LicensePROAccountingUserCount", Me.LicensePROAccountingUserCount)
            serializer.WriteInt32("LicensePROInventoryUserCount", Me.LicensePROInventoryUserCount)
            serializer.WriteInt32("LicensePROFullUserCount", Me.LicensePROFullUserCount)
            serializer.WriteInt32("LicenseENTAccountingUserCount", Me.LicenseENTAccountingUserCount)
            serializer.WriteInt32("LicenseENTInventoryUserCount", Me.LicenseENTInventoryUserCount)
            serializer.WriteInt32("LicenseENTFullUserCount", Me.LicenseENTFullUserCount)
            serializer.WriteBoolean("ProductIsBlock", Me.ProductIsBlock)
            ' The block date is written even when ProductIsBlock is False, so the reader receives
            ' whatever date was last stored.
            serializer.WriteDateTime("ProductBlockFromDate", Me.ProductBlockFromDate)
            serializer.WriteAnsiString("ProductBlockMessage", Me.ProductBlockMessage)
            serializer.WriteDateTime("CoverExpiryDate", Me.CoverExpiryDate)
            serializer.WriteBoolean("ProductIsExpired", Me.ProductIsExpired)
            serializer.WriteBoolean("CoverIsSubscribe", Me.CoverIsSubscribe)
            serializer.WriteAnsiString("CoverSerialKey", Me.CoverSerialKey)
            serializer.WriteDateTime("CoverActivateDate", Me.CoverActivateDate)
            ' CoverDaysToExpire and CoverYearVersion go out as Int32, matching ReadInt32 on the
            ' read side. Changing either to another integer size has to be done in both methods
            ' and on the remote peer.
            serializer.WriteInt32("CoverDaysToExpire", Me.CoverDaysToExpire)
            serializer.WriteInt32("CoverYearVersion", Me.CoverYearVersion)
            serializer.WriteAnsiString("ServiceProviderName", Me.ServiceProviderName)
            serializer.WriteAnsiString("ServiceProviderContactPerson", Me.ServiceProviderContactPerson)
            serializer.WriteAnsiString("ServiceProviderTelephone", Me.ServiceProviderTelephone)
            serializer.WriteAnsiString("ServiceProviderFax", Me.ServiceProviderFax)
            serializer.WriteAnsiString("ServiceProviderEmail", Me.ServiceProviderEmail)
            serializer.WriteAnsiString("ServiceProviderWebsite", Me.ServiceProviderWebsite)
            serializer.WriteAnsiString("ServiceProviderEldeNixWebsite", Me.ServiceProviderEldeNixWebsite)
            ' The ProductAllow_* flags are written as the final four Booleans, in the same
            ' sequence ReadComplex reads them.
            serializer.WriteBoolean("ProductAllow_Business_Intelligence", Me.ProductAllow_Business_Intelligence)
            serializer.WriteBoolean("ProductAllow_Stock_Matrix", Me.ProductAllow_Stock_Matrix)
            serializer.WriteBoolean("ProductAllow_Serial_Number", Me.ProductAllow_Serial_Number)
            serializer.WriteBoolean("ProductAllow_Subsisiary_Company", Me.ProductAllow_Subsisiary_Company)
        End Sub

    End Class

    '- TDynamodLicenseInfo type Activator
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)>
    Public Class TDynamodLicenseInfo_Activator
        Implements RemObjects.SDK.ITypeActivator

        ''' <summary>
        ''' The Remotable attribute on the class names this activator as the way to create
        ''' instances. CreateInstance returns a new object with every field at its default, which
        ''' ReadComplex can then populate.
        ''' </summary>
        Public Function CreateInstance() As Object Implements RemObjects.SDK.ITypeActivator.CreateInstance
            Return New TDynamodLicenseInfo()
        End Function
    End Class

End Namespace
