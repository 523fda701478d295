' Declares an asynchronous remote-service contract on RemObjects Data Abstract. It covers custom
' SQL reads and commands, server-side file listing, download and removal, many license and
' feature-switch queries, approval requests and responses, database backup, and e-invoice record
' reads and updates. Every operation except BackupDatabase and DoEInvoiceGetDocumentStatus is
' declared three ways: a Begin method that starts the call and returns an IAsyncResult, an End
' method that takes that IAsyncResult and yields the result, and a Task-returning Async method. A
' Begin must precede its matching End, and End must receive the IAsyncResult produced by that same
' Begin.
Imports RemObjects.SDK
Imports RemObjects.SDK.Types
Imports System.Xml

Namespace SmartIMSLibrary

  ''' <summary>
  ''' Inherits pulls in the whole of IDataAbstractService_Async, so an implementing class must
  ''' supply that base contract as well as every declaration here. Adding an operation means adding
  ''' its Begin and End (and Task form where one exists) to every implementing class at the same
  ''' time, or those classes stop compiling.
  ''' </summary>
  Public Interface ISmartIMSService_Async
    Inherits RemObjects.DataAbstract.Server.IDataAbstractService_Async

    ''' <summary>
    ''' Rows come back packed in a Binary rather than as typed objects, so the caller must unpack
    ''' that stream itself. The query goes as plain aSQLText, with aIncludeSchema and aMaxRecords
    ''' beside it. Callback and UserData follow the query arguments. By the .NET asynchronous
    ''' pattern, the callback fires when the call completes and UserData returns as the
    ''' IAsyncResult's AsyncState, which lets one callback serve several pending calls.
    ''' </summary>
    Function BeginCustomSQLGetData(aSQLText As String, aIncludeSchema As Boolean, aMaxRecords As Integer, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    ''' <summary>
    ''' Must receive the exact IAsyncResult returned by BeginCustomSQLGetData. By the .NET pattern
    ''' it blocks until the call finishes and rethrows a failure at this point, so calling it on a
    ''' UI thread before completion freezes that thread.
    ''' </summary>
    Function EndCustomSQLGetData(ByVal AsyncResult As System.IAsyncResult) As RemObjects.SDK.Types.Binary
    ''' <summary>
    ''' The Task form needs no IAsyncResult or callback: awaiting it yields the Binary or raises the
    ''' failure. Each Async call is its own request, independent of any Begin already issued.
    ''' </summary>
    Function CustomSQLGetDataAsync(aSQLText As String, aIncludeSchema As Boolean, aMaxRecords As Integer) As Task(Of RemObjects.SDK.Types.Binary)

    ''' <summary>
    ''' Both compress operations carry their own connection string per call rather than relying on a
    ''' shared one, and they report only a Boolean. A False result carries no reason through this
    ''' contract, so a caller can only branch on success or failure.
    ''' </summary>
    Function BeginCompressDataToFile(aSQLText As String, aFileName As String, aConnectionString As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCompressDataToFile(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CompressDataToFileAsync(aSQLText As String, aFileName As String, aConnectionString As String) As Task(Of Boolean)

    ''' <summary>
    ''' Same shape as CompressDataToFile, with aFileSource inserted between the file name and the
    ''' connection string. All four arguments are Strings, so swapping two still compiles. Keep the
    ''' order aSQLText, aFileName, aFileSource, aConnectionString when calling or implementing.
    ''' </summary>
    Function BeginCompressDataToRecord(aSQLText As String, aFileName As String, aFileSource As String, aConnectionString As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCompressDataToRecord(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CompressDataToRecordAsync(aSQLText As String, aFileName As String, aFileSource As String, aConnectionString As String) As Task(Of Boolean)

    ''' <summary>
    ''' A command rather than a read, so the End and Async forms yield an Integer instead of a
    ''' Binary. The signature alone does not say what that Integer counts, so do not assume it is a
    ''' row count.
    ''' </summary>
    Function BeginCustomSQLExecuteCommand(aSQLText As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCustomSQLExecuteCommand(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CustomSQLExecuteCommandAsync(aSQLText As String) As Task(Of Integer)

    ''' <summary>
    ''' The listing takes no arguments, so the caller has no say in which folder is listed. The
    ''' result is an array of TFileInfo, and the signature allows Nothing as well as an empty array,
    ''' so guard both before iterating.
    ''' </summary>
    Function BeginGetFileList(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndGetFileList(ByVal AsyncResult As System.IAsyncResult) As TFileInfo()
    Function GetFileListAsync() As Task(Of TFileInfo())

    ''' <summary>
    ''' Fetches one piece of a named file, with FileName, PartNo and PartSize passed exactly as
    ''' given. The contract sets no base for PartNo and no bound for PartSize, and it reports no
    ''' total length. A caller looping over parts therefore needs its own way to know when to stop.
    ''' </summary>
    Function BeginDownloadFilePart(FileName As String, PartNo As Integer, PartSize As Integer, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDownloadFilePart(ByVal AsyncResult As System.IAsyncResult) As RemObjects.SDK.Types.Binary
    Function DownloadFilePartAsync(FileName As String, PartNo As Integer, PartSize As Integer) As Task(Of RemObjects.SDK.Types.Binary)

    ''' <summary>
    ''' Whole-file counterpart of DownloadFilePart: one call returns the full content in a single
    ''' Binary, so the entire file sits in the caller's memory at once. DownloadFilePart in the same
    ''' contract fetches smaller pieces instead.
    ''' </summary>
    Function BeginDownloadFile(FileName As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDownloadFile(ByVal AsyncResult As System.IAsyncResult) As RemObjects.SDK.Types.Binary
    Function DownloadFileAsync(FileName As String) As Task(Of RemObjects.SDK.Types.Binary)

    ''' <summary>
    ''' Removal returns nothing, so End is a Sub and the Async form a plain Task. A failure can only
    ''' surface as an exception from EndRemoveFile or carried by the Task. Code that never calls End
    ''' or never awaits the Task will not see it.
    ''' </summary>
    Function BeginRemoveFile(FileName As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Sub EndRemoveFile(ByVal AsyncResult As System.IAsyncResult)
    Function RemoveFileAsync(FileName As String) As Task

    ''' <summary>
    ''' Version text comes back as an unparsed String and the signature fixes no format, so compare
    ''' it as text or parse it explicitly.
    ''' </summary>
    Function BeginGetSystemVersion(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndGetSystemVersion(ByVal AsyncResult As System.IAsyncResult) As String
    Function GetSystemVersionAsync() As Task(Of String)

    ''' <summary>
    ''' A long run of parameterless queries starts here, each reading one license or product fact.
    ''' Their Begin forms take only Callback and UserData and their Async forms take nothing, so the
    ''' answers depend on the service's own state, not on anything the caller passes.
    ''' </summary>
    Function BeginCheckProductIsActivate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductIsActivate(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductIsActivateAsync() As Task(Of Boolean)

    ''' <summary>
    ''' Registration details come back as raw Strings. The signature allows both an empty string and
    ''' Nothing, so display code should handle both.
    ''' </summary>
    Function BeginCheckProductRegisteredToCompanyName(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductRegisteredToCompanyName(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckProductRegisteredToCompanyNameAsync() As Task(Of String)

    Function BeginCheckProductRegisteredToCompanyROC(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductRegisteredToCompanyROC(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckProductRegisteredToCompanyROCAsync() As Task(Of String)

    Function BeginCheckProductSerialKey(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductSerialKey(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckProductSerialKeyAsync() As Task(Of String)

    ''' <summary>
    ''' These come back as Date, a non-nullable value type, so a missing value cannot be Nothing. If
    ''' no real date exists, the returned value must be some placeholder such as DateTime.MinValue,
    ''' which callers need to recognise before showing it.
    ''' </summary>
    Function BeginCheckProductActivationDate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductActivationDate(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductActivationDateAsync() As Task(Of Date)

    Function BeginCheckProductExpiryDate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductExpiryDate(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductExpiryDateAsync() As Task(Of Date)

    ''' <summary>
    ''' IsExpired is its own Boolean query, not computed on this side from CheckProductExpiryDate.
    ''' The two arrive in separate round trips, so a caller comparing them can see a state that
    ''' changed between the calls.
    ''' </summary>
    Function BeginCheckProductIsExpired(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductIsExpired(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductIsExpiredAsync() As Task(Of Boolean)

    Function BeginCheckProductLicenseType(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductLicenseType(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckProductLicenseTypeAsync() As Task(Of String)

    Function BeginCheckProductCountryName(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductCountryName(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckProductCountryNameAsync() As Task(Of String)

    ''' <summary>
    ''' User counts are plain Integers, and the signature gives zero or negative values no special
    ''' meaning. Any such convention has to be confirmed before code branches on it.
    ''' </summary>
    Function BeginCheckProductLicenseUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductLicenseUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckProductLicenseUserCountAsync() As Task(Of Integer)

    ''' <summary>
    ''' Feature switches like this one come back as Booleans, one remote call per switch. A screen
    ''' needing many of them pays a round trip each, so reading them once per session and keeping
    ''' the answers avoids repeated traffic.
    ''' </summary>
    Function BeginCheckProductAllow_Business_Intelligence(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Business_Intelligence(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Business_IntelligenceAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Promotion(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Promotion(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_PromotionAsync() As Task(Of Boolean)

    ''' <summary>
    ''' The block state is spread over three calls: IsBlock, BlockFromDate and BlockMessage.
    ''' BlockFromDate still returns a Date when IsBlock is False, because Date cannot be Nothing.
    ''' Read IsBlock first and only trust the date and message when it is True.
    ''' </summary>
    Function BeginCheckProductIsBlock(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductIsBlock(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductIsBlockAsync() As Task(Of Boolean)

    Function BeginCheckProductBlockFromDate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductBlockFromDate(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductBlockFromDateAsync() As Task(Of Date)

    Function BeginCheckProductBlockMessage(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductBlockMessage(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckProductBlockMessageAsync() As Task(Of String)

    ''' <summary>
    ''' These cover queries mirror the product ones: a Boolean subscription flag, a serial key
    ''' String, and activation and expiry Dates. Each is fetched on its own, so the values can come
    ''' from different moments.
    ''' </summary>
    Function BeginCheckCoverIsSubscribe(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckCoverIsSubscribe(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckCoverIsSubscribeAsync() As Task(Of Boolean)

    Function BeginCheckCoverSerialKey(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckCoverSerialKey(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckCoverSerialKeyAsync() As Task(Of String)

    Function BeginCheckCoverActivateDate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckCoverActivateDate(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckCoverActivateDateAsync() As Task(Of Date)

    Function BeginCheckCoverExpiryDate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckCoverExpiryDate(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckCoverExpiryDateAsync() As Task(Of Date)

    ''' <summary>
    ''' Days to expiry arrives already counted as an Integer, separately from CheckCoverExpiryDate.
    ''' The type permits negative values, so do not assume the count stops at zero.
    ''' </summary>
    Function BeginCheckCoverDaysToExpire(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckCoverDaysToExpire(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckCoverDaysToExpireAsync() As Task(Of Integer)

    Function BeginCheckCoverYearVersion(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckCoverYearVersion(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckCoverYearVersionAsync() As Task(Of Integer)

    ''' <summary>
    ''' Service-provider contact details are six separate String queries. A form showing all of them
    ''' makes six remote calls, which can be started together through the Begin or Async forms and
    ''' collected afterwards instead of waiting on each in turn.
    ''' </summary>
    Function BeginCheckServiceProviderName(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckServiceProviderName(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckServiceProviderNameAsync() As Task(Of String)

    Function BeginCheckServiceProviderContactPerson(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckServiceProviderContactPerson(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckServiceProviderContactPersonAsync() As Task(Of String)

    Function BeginCheckServiceProviderTelephone(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckServiceProviderTelephone(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckServiceProviderTelephoneAsync() As Task(Of String)

    Function BeginCheckServiceProviderFax(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckServiceProviderFax(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckServiceProviderFaxAsync() As Task(Of String)

    Function BeginCheckServiceProviderEmail(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckServiceProviderEmail(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckServiceProviderEmailAsync() As Task(Of String)

    Function BeginCheckServiceProviderWebSite(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckServiceProviderWebSite(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckServiceProviderWebSiteAsync() As Task(Of String)

    ''' <summary>
    ''' The site text comes back as a String with no validation in the contract, so it is not
    ''' guaranteed to be a well-formed address before being opened.
    ''' </summary>
    Function BeginCheckSmartAccWebSite(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckSmartAccWebSite(ByVal AsyncResult As System.IAsyncResult) As String
    Function CheckSmartAccWebSiteAsync() As Task(Of String)

    ''' <summary>
    ''' Cover-date validity comes back as a single Boolean. A caller need not compare the cover
    ''' activation and expiry dates against its own clock, which may differ from the one that
    ''' decided this answer.
    ''' </summary>
    Function BeginCheckCoverDateIsValid(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckCoverDateIsValid(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckCoverDateIsValidAsync() As Task(Of Boolean)

    ''' <summary>
    ''' Returns an Integer status rather than a Boolean, and this contract fixes no meaning for its
    ''' values. Do not treat it as a flag where non-zero means valid without confirming the codes
    ''' first.
    ''' </summary>
    Function BeginCheckLicense(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicense(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicenseAsync() As Task(Of Integer)

    ''' <summary>
    ''' Several user-count queries exist: this one, CheckProductLicenseUserCount, the tier counts
    ''' below and the Lite counts at the end. They are separate calls, and nothing here ties them
    ''' together or says which limit applies.
    ''' </summary>
    Function BeginCheckLicenseUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicenseUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicenseUserCountAsync() As Task(Of Integer)

    Function BeginCheckLicenseExpiryDate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicenseExpiryDate(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckLicenseExpiryDateAsync() As Task(Of Date)

    ''' <summary>
    ''' Session users come as a TUserInfo array, and a single-String variant follows. If both are
    ''' fetched, they are separate round trips and need not agree.
    ''' </summary>
    Function BeginGetSessionUserList(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndGetSessionUserList(ByVal AsyncResult As System.IAsyncResult) As TUserInfo()
    Function GetSessionUserListAsync() As Task(Of TUserInfo())

    ''' <summary>
    ''' The contract fixes no delimiter or layout for this String, so any splitting depends on the
    ''' format the serving side produces.
    ''' </summary>
    Function BeginGetSessionUserStringList(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndGetSessionUserStringList(ByVal AsyncResult As System.IAsyncResult) As String
    Function GetSessionUserStringListAsync() As Task(Of String)

    ''' <summary>
    ''' Approval calls take only a transaction ID and return nothing, so End is a Sub and the Async
    ''' form a plain Task. Completing End or awaiting the Task is the only way to learn that the
    ''' call failed, since no status value comes back.
    ''' </summary>
    Function BeginSendRequestForApproval(aTransactionID As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Sub EndSendRequestForApproval(ByVal AsyncResult As System.IAsyncResult)
    Function SendRequestForApprovalAsync(aTransactionID As String) As Task

    ''' <summary>
    ''' The supplier-credit-limit variant has exactly the same signature as the general one, so
    ''' calling the wrong method still compiles. The method name is the only thing that tells the
    ''' two requests apart.
    ''' </summary>
    Function BeginSendRequestForApprovalForSupplierCreditLimit(aTransactionID As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Sub EndSendRequestForApprovalForSupplierCreditLimit(ByVal AsyncResult As System.IAsyncResult)
    Function SendRequestForApprovalForSupplierCreditLimitAsync(aTransactionID As String) As Task

    ''' <summary>
    ''' Respond mirrors Request: a single aTransactionID and no result, with its own
    ''' supplier-credit-limit form just below.
    ''' </summary>
    Function BeginSendRespondForApproval(aTransactionID As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Sub EndSendRespondForApproval(ByVal AsyncResult As System.IAsyncResult)
    Function SendRespondForApprovalAsync(aTransactionID As String) As Task

    Function BeginSendRespondForApprovalForSupplierCreditLimit(aTransactionID As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Sub EndSendRespondForApprovalForSupplierCreditLimit(ByVal AsyncResult As System.IAsyncResult)
    Function SendRespondForApprovalForSupplierCreditLimitAsync(aTransactionID As String) As Task

    ''' <summary>
    ''' XML reads take a query plus an explicit connection string and return an XmlNode, which is
    ''' why System.Xml is imported. The String variant below returns text instead, which is easier
    ''' to store or pass on unchanged.
    ''' </summary>
    Function BeginCustomSQLGetXML(aSQLText As String, aConnectionString As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCustomSQLGetXML(ByVal AsyncResult As System.IAsyncResult) As XmlNode
    Function CustomSQLGetXMLAsync(aSQLText As String, aConnectionString As String) As Task(Of XmlNode)

    Function BeginCustomSQLGetXMLString(aSQLText As String, aConnectionString As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCustomSQLGetXMLString(ByVal AsyncResult As System.IAsyncResult) As String
    Function CustomSQLGetXMLStringAsync(aSQLText As String, aConnectionString As String) As Task(Of String)

    ''' <summary>
    ''' Client commands also take an explicit connection string, but answer with a String instead of
    ''' the Integer that CustomSQLExecuteCommand returns. Callers cannot swap one for the other
    ''' without changing how they read the result.
    ''' </summary>
    Function BeginCustomSQLClientCommand(aSQLText As String, aConnectionString As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCustomSQLClientCommand(ByVal AsyncResult As System.IAsyncResult) As String
    Function CustomSQLClientCommandAsync(aSQLText As String, aConnectionString As String) As Task(Of String)

    ''' <summary>
    ''' Twelve tier-by-module counts follow, one for each pairing of STD, PRO, ENT and LITE with
    ''' Accounting, Inventory and Full. Each is its own Integer call, so reading the whole grid
    ''' costs twelve round trips.
    ''' </summary>
    Function BeginCheckLicenseSTDAccountingUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicenseSTDAccountingUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicenseSTDAccountingUserCountAsync() As Task(Of Integer)

    Function BeginCheckLicenseSTDInventoryUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicenseSTDInventoryUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicenseSTDInventoryUserCountAsync() As Task(Of Integer)

    Function BeginCheckLicenseSTDFullUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicenseSTDFullUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicenseSTDFullUserCountAsync() As Task(Of Integer)

    Function BeginCheckLicensePROAccountingUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicensePROAccountingUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicensePROAccountingUserCountAsync() As Task(Of Integer)

    Function BeginCheckLicensePROInventoryUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicensePROInventoryUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicensePROInventoryUserCountAsync() As Task(Of Integer)

    Function BeginCheckLicensePROFullUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicensePROFullUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicensePROFullUserCountAsync() As Task(Of Integer)

    Function BeginCheckLicenseENTAccountingUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicenseENTAccountingUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicenseENTAccountingUserCountAsync() As Task(Of Integer)

    Function BeginCheckLicenseENTInventoryUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicenseENTInventoryUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicenseENTInventoryUserCountAsync() As Task(Of Integer)

    Function BeginCheckLicenseENTFullUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicenseENTFullUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicenseENTFullUserCountAsync() As Task(Of Integer)

    Function BeginCheckLicenseLITEAccountingUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicenseLITEAccountingUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicenseLITEAccountingUserCountAsync() As Task(Of Integer)

    Function BeginCheckLicenseLITEInventoryUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicenseLITEInventoryUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicenseLITEInventoryUserCountAsync() As Task(Of Integer)

    Function BeginCheckLicenseLITEFullUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckLicenseLITEFullUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckLicenseLITEFullUserCountAsync() As Task(Of Integer)

    ''' <summary>
    ''' Another run of Boolean feature switches begins. Adding one means declaring its Begin, End
    ''' and Async forms together and implementing all three wherever this interface is implemented.
    ''' </summary>
    Function BeginCheckProductAllow_Stock_Matrix(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Stock_Matrix(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Stock_MatrixAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Serial_Number(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Serial_Number(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Serial_NumberAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Subsidiary_Company(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Subsidiary_Company(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Subsidiary_CompanyAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_PurchaseGroupControl(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_PurchaseGroupControl(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_PurchaseGroupControlAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_PurchaseRequestControl(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_PurchaseRequestControl(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_PurchaseRequestControlAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_LocationControl(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_LocationControl(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_LocationControlAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_AdvanceMultiCurrency(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_AdvanceMultiCurrency(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_AdvanceMultiCurrencyAsync() As Task(Of Boolean)

    ''' <summary>
    ''' Ten marketplace switches follow, one Boolean per channel and each its own call. Nothing in
    ''' the interface groups them, so code that needs to know whether any channel is enabled must
    ''' query them one by one and combine the results.
    ''' </summary>
    Function BeginCheckProductAllow_MarketplaceShopify(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_MarketplaceShopify(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_MarketplaceShopifyAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_MarketplaceSmartShoppe(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_MarketplaceSmartShoppe(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_MarketplaceSmartShoppeAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_MarketplaceLazada(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_MarketplaceLazada(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_MarketplaceLazadaAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_MarketplaceShopee(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_MarketplaceShopee(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_MarketplaceShopeeAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Marketplace11Street(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Marketplace11Street(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Marketplace11StreetAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_MarketplaceSiteGiant(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_MarketplaceSiteGiant(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_MarketplaceSiteGiantAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_MarketplaceOnlineStore(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_MarketplaceOnlineStore(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_MarketplaceOnlineStoreAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_MarketplaceShoppe2GoBasic(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_MarketplaceShoppe2GoBasic(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_MarketplaceShoppe2GoBasicAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_MarketplaceShoppe2GoPlus(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_MarketplaceShoppe2GoPlus(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_MarketplaceShoppe2GoPlusAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_MarketplaceShoppe2GoPremium(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_MarketplaceShoppe2GoPremium(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_MarketplaceShoppe2GoPremiumAsync() As Task(Of Boolean)

    ''' <summary>
    ''' One of the two operations with no Task form. EndBackupDatabase returns a Boolean and also
    ''' fills DatabaseFileName and ErrorMessage through ByRef, which a single Task(Of Boolean) could
    ''' not carry. Pass writable variables to End and read them only after it returns;
    ''' ConnectionName is given only to Begin.
    ''' </summary>
    Function BeginBackupDatabase(ConnectionName As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndBackupDatabase(ByVal AsyncResult As System.IAsyncResult, ByRef DatabaseFileName As String, ByRef ErrorMessage As String) As Boolean

    ''' <summary>
    ''' The directory comes back as a String, and the signature says nothing about which machine
    ''' that path belongs to. Do not assume the caller can open it locally.
    ''' </summary>
    Function BeginDatabaseBackupDirectory(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDatabaseBackupDirectory(ByVal AsyncResult As System.IAsyncResult) As String
    Function DatabaseBackupDirectoryAsync() As Task(Of String)

    ''' <summary>
    ''' Progress is a separate Integer query, apart from the backup pair. It can be called, for
    ''' instance from a timer, while a backup call is outstanding. The contract fixes neither the
    ''' scale nor the value that means finished.
    ''' </summary>
    Function BeginDatabaseBackupProgress(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDatabaseBackupProgress(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function DatabaseBackupProgressAsync() As Task(Of Integer)

    ''' <summary>
    ''' One call returns a whole TDynamodLicenseInfo object, while the CheckDynaMod_ methods below
    ''' fetch single values one at a time. The signatures do not say whether the two routes read
    ''' from the same source.
    ''' </summary>
    Function BeginGetDynamodLicenseInfo(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndGetDynamodLicenseInfo(ByVal AsyncResult As System.IAsyncResult) As TDynamodLicenseInfo
    Function GetDynamodLicenseInfoAsync() As Task(Of TDynamodLicenseInfo)

    ''' <summary>
    ''' These return DateTime while neighbouring methods return Date. In Visual Basic, Date is
    ''' System.DateTime, so the types are identical and callers need no conversion between them.
    ''' </summary>
    Function BeginCheckDynaMod_MarketPlace_ExpiryDate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckDynaMod_MarketPlace_ExpiryDate(ByVal AsyncResult As System.IAsyncResult) As DateTime
    Function CheckDynaMod_MarketPlace_ExpiryDateAsync() As Task(Of DateTime)

    ''' <summary>
    ''' Each DynaMod area offers a store count and an expiry date as two separate calls. A caller
    ''' needing both makes two round trips and may see values from different moments.
    ''' </summary>
    Function BeginCheckDynaMod_MarketPlace_StoreCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckDynaMod_MarketPlace_StoreCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckDynaMod_MarketPlace_StoreCountAsync() As Task(Of Integer)

    Function BeginCheckDynaMod_Online_Store_ExpiryDate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckDynaMod_Online_Store_ExpiryDate(ByVal AsyncResult As System.IAsyncResult) As DateTime
    Function CheckDynaMod_Online_Store_ExpiryDateAsync() As Task(Of DateTime)

    Function BeginCheckDynaMod_Online_Store_StoreCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckDynaMod_Online_Store_StoreCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckDynaMod_Online_Store_StoreCountAsync() As Task(Of Integer)

    Function BeginCheckShowLicenseInfo(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckShowLicenseInfo(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckShowLicenseInfoAsync() As Task(Of Boolean)

    ''' <summary>
    ''' Integration switches come in pairs: a Boolean saying whether the integration is allowed and
    ''' a Date for its expiry. The Date still arrives when the Boolean is False, so read the expiry
    ''' only after the switch says True.
    ''' </summary>
    Function BeginCheckProductAllow_Adidas_Integration(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Adidas_Integration(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Adidas_IntegrationAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Adidas_Integration_Expiry_Date(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Adidas_Integration_Expiry_Date(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductAllow_Adidas_Integration_Expiry_DateAsync() As Task(Of Date)

    Function BeginCheckProductAllow_Karl_Lagerfeld_Integration(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Karl_Lagerfeld_Integration(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Karl_Lagerfeld_IntegrationAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductAllow_Karl_Lagerfeld_Integration_Expiry_DateAsync() As Task(Of Date)

    Function BeginCheckProductAllow_i_Bank_Integration(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_i_Bank_Integration(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_i_Bank_IntegrationAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_i_Bank_Integration_Expiry_Date(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_i_Bank_Integration_Expiry_Date(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductAllow_i_Bank_Integration_Expiry_DateAsync() As Task(Of Date)

    Function BeginCheckProductAllow_SQL_Accounting_Integration(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_SQL_Accounting_Integration(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_SQL_Accounting_IntegrationAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_SQL_Accounting_Integration_Expiry_Date(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_SQL_Accounting_Integration_Expiry_Date(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductAllow_SQL_Accounting_Integration_Expiry_DateAsync() As Task(Of Date)

    Function BeginCheckProductAllow_WMS_BCS_Integration(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_WMS_BCS_Integration(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_WMS_BCS_IntegrationAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_WMS_BCS_Integration_Expiry_Date(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_WMS_BCS_Integration_Expiry_Date(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductAllow_WMS_BCS_Integration_Expiry_DateAsync() As Task(Of Date)

    Function BeginCheckProductAllow_Web_API(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Web_API(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Web_APIAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Web_API_Expiry_Date(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Web_API_Expiry_Date(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductAllow_Web_API_Expiry_DateAsync() As Task(Of Date)

    ''' <summary>
    ''' Unlike the other integration pairs, the expiry query just below drops the word Integration
    ''' from its name. A search on the pattern _Integration_Expiry_Date misses it.
    ''' </summary>
    Function BeginCheckProductAllow_AutoCount_Integration(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_AutoCount_Integration(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_AutoCount_IntegrationAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_AutoCount_Expiry_Date(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_AutoCount_Expiry_Date(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductAllow_AutoCount_Expiry_DateAsync() As Task(Of Date)

    Function BeginCheckProductAllow_BatchEmail(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_BatchEmail(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_BatchEmailAsync() As Task(Of Boolean)

    ''' <summary>
    ''' Business_Intelligence, Business_Intelligence_Plus, _Plus_Standard and _Plus_Enterprise are
    ''' four independent switches, and the contract does not make one imply another. PriceBook sits
    ''' between them with no expiry partner.
    ''' </summary>
    Function BeginCheckProductAllow_Business_Intelligence_Plus(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Business_Intelligence_Plus(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Business_Intelligence_PlusAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Business_Intelligence_Plus_Expiry_Date(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Business_Intelligence_Plus_Expiry_Date(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductAllow_Business_Intelligence_Plus_Expiry_DateAsync() As Task(Of Date)

    Function BeginCheckProductAllow_PriceBook(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_PriceBook(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_PriceBookAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Business_Intelligence_Plus_Standard(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Business_Intelligence_Plus_Standard(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Business_Intelligence_Plus_StandardAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_DateAsync() As Task(Of Date)

    Function BeginCheckProductAllow_Business_Intelligence_Plus_Enterprise(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Business_Intelligence_Plus_Enterprise(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Business_Intelligence_Plus_EnterpriseAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_DateAsync() As Task(Of Date)

    ''' <summary>
    ''' The switches from here down to the optical one have no expiry Date partner, unlike the
    ''' integration switches above, so only their Boolean state is available.
    ''' </summary>
    Function BeginCheckProductAllow_Extended_Field(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Extended_Field(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Extended_FieldAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_OEM(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_OEM(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_OEMAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_SiteGiantERPSerialNumber(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_SiteGiantERPSerialNumber(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_SiteGiantERPSerialNumberAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Meter_Reading(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Meter_Reading(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Meter_ReadingAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Batch_Number(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Batch_Number(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Batch_NumberAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Workshop(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Workshop(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_WorkshopAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Warranty(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Warranty(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_WarrantyAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Advance_Cost(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Advance_Cost(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_Advance_CostAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_SupplyChain(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_SupplyChain(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_SupplyChainAsync() As Task(Of Boolean)

    Function BeginCheckProductAllow_Optical(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductAllow_Optical(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductAllow_OpticalAsync() As Task(Of Boolean)

    ''' <summary>
    ''' The DynaMod count-then-expiry pairs continue here, but the expiry is typed Date rather than
    ''' DateTime. These are the same type in Visual Basic, so values from both kinds of call compare
    ''' directly.
    ''' </summary>
    Function BeginCheckDynaMod_Online_Store_SiteGiantERP_StoreCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckDynaMod_Online_Store_SiteGiantERP_StoreCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckDynaMod_Online_Store_SiteGiantERP_StoreCountAsync() As Task(Of Integer)

    Function BeginCheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckDynaMod_Online_Store_SiteGiantERP_ExpiryDateAsync() As Task(Of Date)

    Function BeginCheckDynaMod_Online_Store_O2OECommerce_StoreCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckDynaMod_Online_Store_O2OECommerce_StoreCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckDynaMod_Online_Store_O2OECommerce_StoreCountAsync() As Task(Of Integer)

    Function BeginCheckDynaMod_Online_Store_O2OECommerce_ExpiryDate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckDynaMod_Online_Store_O2OECommerce_ExpiryDate(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckDynaMod_Online_Store_O2OECommerce_ExpiryDateAsync() As Task(Of Date)

    Function BeginCheckDynaMod_Price_Checker_StoreCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckDynaMod_Price_Checker_StoreCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckDynaMod_Price_Checker_StoreCountAsync() As Task(Of Integer)

    Function BeginCheckDynaMod_Price_Checker_ExpiryDate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckDynaMod_Price_Checker_ExpiryDate(ByVal AsyncResult As System.IAsyncResult) As Date
    Function CheckDynaMod_Price_Checker_ExpiryDateAsync() As Task(Of Date)

    ''' <summary>
    ''' Server time returns as a DateTime, and the signature fixes no zone or Kind. Do not mix it
    ''' with the caller's own clock without knowing the offset between them.
    ''' </summary>
    Function BeginGetServerDate(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndGetServerDate(ByVal AsyncResult As System.IAsyncResult) As DateTime
    Function GetServerDateAsync() As Task(Of DateTime)

    ''' <summary>
    ''' Takes only the SQL text, with none of CustomSQLGetData's schema and row-limit arguments and
    ''' none of the XML reads' connection string. The result is again a Binary that the caller must
    ''' unpack.
    ''' </summary>
    Function BeginCustomSQLGetDataset(aSQLText As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCustomSQLGetDataset(ByVal AsyncResult As System.IAsyncResult) As RemObjects.SDK.Types.Binary
    Function CustomSQLGetDatasetAsync(aSQLText As String) As Task(Of RemObjects.SDK.Types.Binary)

    ''' <summary>
    ''' Company details arrive as an XmlNode, so callers read fields by element or attribute name.
    ''' The contract does not fix those names, so readers must tolerate a missing node.
    ''' </summary>
    Function BeginCheckCompanyInfo(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckCompanyInfo(ByVal AsyncResult As System.IAsyncResult) As XmlNode
    Function CheckCompanyInfoAsync() As Task(Of XmlNode)
    ''' <summary>
    ''' Takes twenty-one Strings in a fixed order, then Callback and UserData. Because every
    ''' parameter is a String, a shifted argument still compiles and silently lands in the wrong
    ''' field, so use named arguments (name:=value). Flags such as EInvoiceIsMalaysian are Strings
    ''' too, and the contract does not fix which text means true.
    ''' </summary>
    Function BeginDoEInvoiceUpdateBuyerInfo(DocumentType As String, DocumentNumber As String, EInvoiceRegName As String, EInvoiceRegTIN As String, EInvoiceRegNumber As String, EInvoiceIsMalaysian As String, EInvoiceRegType As String, EInvoiceRegNumber_NRIC As String, EInvoiceRegNumber_PASSPORT As String, EInvoiceRegNumber_BRN As String, EInvoiceRegNumber_ARMY As String, EInvoiceRegSSTNumber As String, EInvoiceRegEmail As String, EInvoiceRegContactNumber As String, EInvoiceAddressLine0 As String, EInvoiceAddressLine1 As String, EInvoiceAddressLine2 As String, EInvoiceAddressPostalZone As String, EInvoiceAddressCityName As String, AcEInvoiceAddressStateID As String, AcEInvoiceAddressCountryID As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDoEInvoiceUpdateBuyerInfo(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function DoEInvoiceUpdateBuyerInfoAsync(DocumentType As String, DocumentNumber As String, EInvoiceRegName As String, EInvoiceRegTIN As String, EInvoiceRegNumber As String, EInvoiceIsMalaysian As String, EInvoiceRegType As String, EInvoiceRegNumber_NRIC As String, EInvoiceRegNumber_PASSPORT As String, EInvoiceRegNumber_BRN As String, EInvoiceRegNumber_ARMY As String, EInvoiceRegSSTNumber As String, EInvoiceRegEmail As String, EInvoiceRegContactNumber As String, EInvoiceAddressLine0 As String, EInvoiceAddressLine1 As String, EInvoiceAddressLine2 As String, EInvoiceAddressPostalZone As String, EInvoiceAddressCityName As String, AcEInvoiceAddressStateID As String, AcEInvoiceAddressCountryID As String) As Task(Of Boolean)
    ''' <summary>
    ''' Report data for one document is chosen by the DocumentType and DocumentNumber pair and comes
    ''' back as a Binary. The same two keys pick a document in each e-invoice call that takes them.
    ''' </summary>
    Function BeginDoEInvoiceGetEInvoiceReportData(DocumentType As String, DocumentNumber As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDoEInvoiceGetEInvoiceReportData(ByVal AsyncResult As System.IAsyncResult) As RemObjects.SDK.Types.Binary
    Function DoEInvoiceGetEInvoiceReportDataAsync(DocumentType As String, DocumentNumber As String) As Task(Of RemObjects.SDK.Types.Binary)
    ''' <summary>
    ''' The second operation with no Task form. End returns a Boolean and fills four ByRef Strings:
    ''' the flow ID, status ID, overall status ID and validation link. Pass writable variables to
    ''' EndDoEInvoiceGetDocumentStatus and read them only after it returns; what they hold when the
    ''' Boolean is False is not fixed here.
    ''' </summary>
    Function BeginDoEInvoiceGetDocumentStatus(DocumentType As String, DocumentNumber As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDoEInvoiceGetDocumentStatus(ByVal AsyncResult As System.IAsyncResult, ByRef AcEInvoiceDocumentFlowID As String, ByRef AcEInvoiceDocumentStatusID As String, ByRef AcEInvoiceDocumentOverallStatusID As String, ByRef EInvoiceValidationLink As String) As Boolean
    ''' <summary>
    ''' Sets the flow ID of one document identified by DocumentType and DocumentNumber. The Boolean
    ''' result is the only sign of success, and there is no matching way in this contract to undo
    ''' the change.
    ''' </summary>
    Function BeginDoEInvoiceTestSetDocumentFlow(DocumentType As String, DocumentNumber As String, AcEInvoiceDocumentFlowID As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDoEInvoiceTestSetDocumentFlow(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function DoEInvoiceTestSetDocumentFlowAsync(DocumentType As String, DocumentNumber As String, AcEInvoiceDocumentFlowID As String) As Task(Of Boolean)
    ''' <summary>
    ''' Records a submission outcome in one call of thirty values, starting with
    ''' AcEInvoiceTransactionMID and ending with the process-log fields. Dates are non-nullable, so
    ''' a step that never happened still needs a value; Nothing becomes DateTime.MinValue. Yes/no
    ''' fields such as EInvoiceSubmissionDocumentIsRejected and EInvoiceSubmissionResponseIsError
    ''' are Strings whose encoding is left open.
    ''' </summary>
    Function BeginDoEInvoiceActions_SubmitDocument_UpdateData(AcEInvoiceTransactionMID As String, AcEInvoiceDocumentFlowID As String, AcEInvoiceDocumentStatusID As String, AcEInvoiceDocumentOverallStatusID As String, EInvoiceSubmissionUUID As String, EInvoiceValidationUUID As String, EInvoiceSubmissionDocumentUUID As String, EInvoiceSubmissionDocumentInvoiceCodeNumber As String, EInvoiceSubmissionDocumentIsRejected As String, EInvoiceSubmissionDocumentRejectedErrorCode As String, EInvoiceSubmissionDocumentRejectedErrorMessage As String, EInvoiceSubmissionDocumentRejectedErrorTarget As String, EInvoiceSubmissionDocumentRejectedErrorDetails As String, EInvoiceSubmissionRequestDate As Date, EInvoiceSubmissionRequestBy As String, EInvoiceSubmissionRequestBody As String, EInvoiceSubmissionResponseDate As Date, EInvoiceSubmissionResponseBy As String, EInvoiceSubmissionResponseBody As String, EInvoiceSubmissionResponseIsError As String, EInvoiceSubmissionResponseErrorHttpStatusCode As String, EInvoiceSubmissionResponseErrorCode As String, EInvoiceSubmissionResponseErrorMessage As String, EInvoiceSubmissionResponseErrorTarget As String, EInvoiceSubmissionResponseErrorDetails As String, EInvoiceProcessLog As String, EInvoiceProcessBy As String, EInvoiceProcessName As String, EInvoiceProcessStartDate As Date, EInvoiceProcessEndDate As Date, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDoEInvoiceActions_SubmitDocument_UpdateData(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function DoEInvoiceActions_SubmitDocument_UpdateDataAsync(AcEInvoiceTransactionMID As String, AcEInvoiceDocumentFlowID As String, AcEInvoiceDocumentStatusID As String, AcEInvoiceDocumentOverallStatusID As String, EInvoiceSubmissionUUID As String, EInvoiceValidationUUID As String, EInvoiceSubmissionDocumentUUID As String, EInvoiceSubmissionDocumentInvoiceCodeNumber As String, EInvoiceSubmissionDocumentIsRejected As String, EInvoiceSubmissionDocumentRejectedErrorCode As String, EInvoiceSubmissionDocumentRejectedErrorMessage As String, EInvoiceSubmissionDocumentRejectedErrorTarget As String, EInvoiceSubmissionDocumentRejectedErrorDetails As String, EInvoiceSubmissionRequestDate As Date, EInvoiceSubmissionRequestBy As String, EInvoiceSubmissionRequestBody As String, EInvoiceSubmissionResponseDate As Date, EInvoiceSubmissionResponseBy As String, EInvoiceSubmissionResponseBody As String, EInvoiceSubmissionResponseIsError As String, EInvoiceSubmissionResponseErrorHttpStatusCode As String, EInvoiceSubmissionResponseErrorCode As String, EInvoiceSubmissionResponseErrorMessage As String, EInvoiceSubmissionResponseErrorTarget As String, EInvoiceSubmissionResponseErrorDetails As String, EInvoiceProcessLog As String, EInvoiceProcessBy As String, EInvoiceProcessName As String, EInvoiceProcessStartDate As Date, EInvoiceProcessEndDate As Date) As Task(Of Boolean)
    ''' <summary>
    ''' Carries fifty-two values: status IDs, UUIDs, validation data, request and response details,
    ''' the returned document fields and the process-log fields. There are four Decimal amounts, one
    ''' Integer document count, and many Date fields. EInvoiceValidationDateTime and
    ''' EInvoiceValidationDate are both Date, so swapping them compiles unnoticed. Named arguments
    ''' guard against slips in a list this long.
    ''' </summary>
    Function BeginDoEInvoiceActions_GetSubmission_UpdateData(AcEInvoiceTransactionMID As String, AcEInvoiceDocumentFlowID As String, AcEInvoiceDocumentStatusID As String, AcEInvoiceDocumentOverallStatusID As String, EInvoiceSubmissionUUID As String, EInvoiceValidationUUID As String, EInvoiceValidationDateTime As Date, EInvoiceValidationDate As Date, EInvoiceValidationLink As String, EInvoiceGetSubmissionRequestDate As Date, EInvoiceGetSubmissionRequestBy As String, EInvoiceGetSubmissionRequestBody As String, EInvoiceGetSubmissionResponseDate As Date, EInvoiceGetSubmissionResponseBy As String, EInvoiceGetSubmissionResponseBody As String, EInvoiceGetSubmissionResponseIsError As String, EInvoiceGetSubmissionResponseErrorHttpStatusCode As String, EInvoiceGetSubmissionResponseErrorCode As String, EInvoiceGetSubmissionResponseErrorMessage As String, EInvoiceGetSubmissionResponseErrorTarget As String, EInvoiceGetSubmissionResponseErrorDetails As String, EInvoiceGetSubmissionOutputSubmissionUUID As String, EInvoiceGetSubmissionOutputDocumentCount As Integer, EInvoiceGetSubmissionOutputDateTimeReceived As Date, EInvoiceGetSubmissionOutputOverallStatus As String, EInvoiceGetSubmissionOutputDocumentUUID As String, EInvoiceGetSubmissionOutputDocumentSubmissionUUID As String, EInvoiceGetSubmissionOutputDocumentLongID As String, EInvoiceGetSubmissionOutputDocumentInternalID As String, EInvoiceGetSubmissionOutputDocumentTypeName As String, EInvoiceGetSubmissionOutputDocumentTypeVersionName As String, EInvoiceGetSubmissionOutputDocumentIssuerTIN As String, EInvoiceGetSubmissionOutputDocumentIssuerName As String, EInvoiceGetSubmissionOutputDocumentReceiverID As String, EInvoiceGetSubmissionOutputDocumentReceiverName As String, EInvoiceGetSubmissionOutputDocumentDateTimeIssued As Date, EInvoiceGetSubmissionOutputDocumentDateTimeReceived As Date, EInvoiceGetSubmissionOutputDocumentDateTimeValidated As Date, EInvoiceGetSubmissionOutputDocumentTotalSales As Decimal, EInvoiceGetSubmissionOutputDocumentTotalDiscount As Decimal, EInvoiceGetSubmissionOutputDocumentNetAmount As Decimal, EInvoiceGetSubmissionOutputDocumentTotal As Decimal, EInvoiceGetSubmissionOutputDocumentStatus As String, EInvoiceGetSubmissionOutputCancelDateTime As Date, EInvoiceGetSubmissionOutputRejectRequestDateTime As Date, EInvoiceGetSubmissionOutputDocumentStatusReason As String, EInvoiceGetSubmissionOutputDocumentCreatedByUserID As String, EInvoiceProcessLog As String, EInvoiceProcessBy As String, EInvoiceProcessName As String, EInvoiceProcessStartDate As Date, EInvoiceProcessEndDate As Date, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDoEInvoiceActions_GetSubmission_UpdateData(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function DoEInvoiceActions_GetSubmission_UpdateDataAsync(AcEInvoiceTransactionMID As String, AcEInvoiceDocumentFlowID As String, AcEInvoiceDocumentStatusID As String, AcEInvoiceDocumentOverallStatusID As String, EInvoiceSubmissionUUID As String, EInvoiceValidationUUID As String, EInvoiceValidationDateTime As Date, EInvoiceValidationDate As Date, EInvoiceValidationLink As String, EInvoiceGetSubmissionRequestDate As Date, EInvoiceGetSubmissionRequestBy As String, EInvoiceGetSubmissionRequestBody As String, EInvoiceGetSubmissionResponseDate As Date, EInvoiceGetSubmissionResponseBy As String, EInvoiceGetSubmissionResponseBody As String, EInvoiceGetSubmissionResponseIsError As String, EInvoiceGetSubmissionResponseErrorHttpStatusCode As String, EInvoiceGetSubmissionResponseErrorCode As String, EInvoiceGetSubmissionResponseErrorMessage As String, EInvoiceGetSubmissionResponseErrorTarget As String, EInvoiceGetSubmissionResponseErrorDetails As String, EInvoiceGetSubmissionOutputSubmissionUUID As String, EInvoiceGetSubmissionOutputDocumentCount As Integer, EInvoiceGetSubmissionOutputDateTimeReceived As Date, EInvoiceGetSubmissionOutputOverallStatus As String, EInvoiceGetSubmissionOutputDocumentUUID As String, EInvoiceGetSubmissionOutputDocumentSubmissionUUID As String, EInvoiceGetSubmissionOutputDocumentLongID As String, EInvoiceGetSubmissionOutputDocumentInternalID As String, EInvoiceGetSubmissionOutputDocumentTypeName As String, EInvoiceGetSubmissionOutputDocumentTypeVersionName As String, EInvoiceGetSubmissionOutputDocumentIssuerTIN As String, EInvoiceGetSubmissionOutputDocumentIssuerName As String, EInvoiceGetSubmissionOutputDocumentReceiverID As String, EInvoiceGetSubmissionOutputDocumentReceiverName As String, EInvoiceGetSubmissionOutputDocumentDateTimeIssued As Date, EInvoiceGetSubmissionOutputDocumentDateTimeReceived As Date, EInvoiceGetSubmissionOutputDocumentDateTimeValidated As Date, EInvoiceGetSubmissionOutputDocumentTotalSales As Decimal, EInvoiceGetSubmissionOutputDocumentTotalDiscount As Decimal, EInvoiceGetSubmissionOutputDocumentNetAmount As Decimal, EInvoiceGetSubmissionOutputDocumentTotal As Decimal, EInvoiceGetSubmissionOutputDocumentStatus As String, EInvoiceGetSubmissionOutputCancelDateTime As Date, EInvoiceGetSubmissionOutputRejectRequestDateTime As Date, EInvoiceGetSubmissionOutputDocumentStatusReason As String, EInvoiceGetSubmissionOutputDocumentCreatedByUserID As String, EInvoiceProcessLog As String, EInvoiceProcessBy As String, EInvoiceProcessName As String, EInvoiceProcessStartDate As Date, EInvoiceProcessEndDate As Date) As Task(Of Boolean)
    ''' <summary>
    ''' Sends only the transaction ID and the five process-log values. Unlike the submit and
    ''' get-submission updates, it carries no status, UUID or response fields.
    ''' </summary>
    Function BeginDoEInvoiceActions_GetDocumentDetails_UpdateData(AcEInvoiceTransactionMID As String, EInvoiceProcessLog As String, EInvoiceProcessBy As String, EInvoiceProcessName As String, EInvoiceProcessStartDate As Date, EInvoiceProcessEndDate As Date, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDoEInvoiceActions_GetDocumentDetails_UpdateData(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function DoEInvoiceActions_GetDocumentDetails_UpdateDataAsync(AcEInvoiceTransactionMID As String, EInvoiceProcessLog As String, EInvoiceProcessBy As String, EInvoiceProcessName As String, EInvoiceProcessStartDate As Date, EInvoiceProcessEndDate As Date) As Task(Of Boolean)
    ''' <summary>
    ''' Existence check by DocumentType and DocumentNumber. Because it is a separate call, the
    ''' record can appear or vanish before a following read, so that read must still handle a
    ''' missing record.
    ''' </summary>
    Function BeginDoEInvoiceGet_IsRecordExists(DocumentType As String, DocumentNumber As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDoEInvoiceGet_IsRecordExists(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function DoEInvoiceGet_IsRecordExistsAsync(DocumentType As String, DocumentNumber As String) As Task(Of Boolean)
    ''' <summary>
    ''' Unlike the document-keyed calls, this one is selected by AcCompanyID alone. Its Binary
    ''' result needs unpacking just like the other Binary returns.
    ''' </summary>
    Function BeginDoEInvoiceGet_EInvoiceStoreForEInvoiceProcess(AcCompanyID As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDoEInvoiceGet_EInvoiceStoreForEInvoiceProcess(ByVal AsyncResult As System.IAsyncResult) As RemObjects.SDK.Types.Binary
    Function DoEInvoiceGet_EInvoiceStoreForEInvoiceProcessAsync(AcCompanyID As String) As Task(Of RemObjects.SDK.Types.Binary)
    ''' <summary>
    ''' Uses the same DocumentType and DocumentNumber pair as the report and existence calls and
    ''' returns a Binary. Running DoEInvoiceGet_IsRecordExists first does not remove the need to
    ''' check this result on its own.
    ''' </summary>
    Function BeginDoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess(DocumentType As String, DocumentNumber As String, ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndDoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess(ByVal AsyncResult As System.IAsyncResult) As RemObjects.SDK.Types.Binary
    Function DoEInvoiceGet_EInvoiceTransactionForEInvoiceProcessAsync(DocumentType As String, DocumentNumber As String) As Task(Of RemObjects.SDK.Types.Binary)

    ''' <summary>
    ''' The key checks at the end are Booleans. LiteKey and MiddlewareKey are independent calls, and
    ''' nothing here says whether both can be True at once.
    ''' </summary>
    Function BeginCheckProductLiteKey(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductLiteKey(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductLiteKeyAsync() As Task(Of Boolean)

    Function BeginCheckProductMiddlewareKey(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductMiddlewareKey(ByVal AsyncResult As System.IAsyncResult) As Boolean
    Function CheckProductMiddlewareKeyAsync() As Task(Of Boolean)

    ''' <summary>
    ''' These Lite counts sit beside the earlier CheckLicenseLITE counts but have different names
    ''' and casing. They are distinct methods, so choose by exact name; the contract does not say
    ''' whether their values match.
    ''' </summary>
    Function BeginCheckProductLiteAccountingUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductLiteAccountingUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckProductLiteAccountingUserCountAsync() As Task(Of Integer)

    Function BeginCheckProductLiteInventoryUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductLiteInventoryUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckProductLiteInventoryUserCountAsync() As Task(Of Integer)

    Function BeginCheckProductLiteFullUserCount(ByVal Callback As System.AsyncCallback, ByVal UserData As Object) As System.IAsyncResult
    Function EndCheckProductLiteFullUserCount(ByVal AsyncResult As System.IAsyncResult) As Integer
    Function CheckProductLiteFullUserCountAsync() As Task(Of Integer)

  End Interface

End Namespace
