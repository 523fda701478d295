' Declares the RemObjects SDK contracts for this server: a Data Abstract service with custom SQL,
' file download, licensing, backup and e-invoice record-keeping members; event sinks that push
' approval and chat notices to clients; and a chat service in synchronous and asynchronous form.
' The approval calls pair up across types. The service's Send calls take only a transaction ID,
' while the matching events deliver that ID together with a user ID the caller never supplies.
' Chat works the same way, with Login, SendMessage and Logout on the service and login, message
' and shutdown notices arriving through the event sinks.
Imports System.Reflection

Imports RemObjects.SDK
Imports RemObjects.SDK.Types
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Server
Imports RemObjects.SDK.Server

Namespace SmartIMSLibrary

''' <summary>
''' Sink for approval requests. The Name in EventSinkAttribute identifies the sink between server
''' and clients, and InvokerClass dispatches an incoming event to a local handler, so renaming
''' either or changing a method signature breaks clients built against the current form.
''' </summary>
<Obfuscation(Exclude:=True)>
<EventSinkAttribute(Name:="SmartIMSApprovalEvents", InvokerClass:=GetType(SmartIMSApprovalEvents_EventSinkInvoker))>
Public Interface ISmartIMSApprovalEvents
  Inherits IROEventSink

  ''' <summary>
  ''' The approver user ID arrives with the event even though SendRequestForApproval takes only a
  ''' transaction ID, so it is filled in by whoever raises the event.
  ''' </summary>
  Sub OnRequestApproval(aTransactionID As String, aApproverUserID As String)
  Sub OnRequestApprovalForSupplierCreditLimit(aTransactionID As String, aApproverUserID As String)

End Interface


''' <summary>
''' Return direction of the approval exchange, under its own sink name: these events carry the
''' requestor's user ID back along with the transaction ID.
''' </summary>
<Obfuscation(Exclude:=True)>
<EventSinkAttribute(Name:="SmartIMSApprovalRespondEvents", InvokerClass:=GetType(SmartIMSApprovalRespondEvents_EventSinkInvoker))>
Public Interface ISmartIMSApprovalRespondEvents
  Inherits IROEventSink

  Sub OnRespondApproval(aTransactionID As String, aRequestorID As String)
  Sub OnRespondApprovalForSupplierCreditLimit(aTransactionID As String, aRequestorID As String)

End Interface


''' <summary>
''' Main synchronous service, built on Data Abstract's data service. Each argument-less getter below
''' is a separate remote round trip, so a client that needs several license values makes one call
''' per value.
''' </summary>
Public Interface ISmartIMSService
  Inherits RemObjects.DataAbstract.Server.IDataAbstractService

  ''' <summary>
  ''' Returns the query result packed in a Binary, with aIncludeSchema and aMaxRecords shaping that
  ''' payload.
  ''' </summary>
  Function CustomSQLGetData(
      aSQLText As String, aIncludeSchema As Boolean, aMaxRecords As Int32) As Binary

  ''' <summary>
  ''' CompressDataToRecord differs from CompressDataToFile by the extra aFileSource argument. Both
  ''' take an explicit connection string instead of a connection name.
  ''' </summary>
  Function CompressDataToFile(aSQLText As String, aFileName As String, aConnectionString As String) As Boolean
  Function CompressDataToRecord(aSQLText As String, aFileName As String, aFileSource As String, aConnectionString As String) As Boolean

  Function CustomSQLExecuteCommand(
      aSQLText As String) As Int32

  ''' <summary>
  ''' Lists the files that the three following calls act on by FileName.
  ''' </summary>
  Function GetFileList() As TFileInfo()
  ''' <summary>
  ''' Returns only the piece picked by PartNo and PartSize, so a large file can come over in several
  ''' smaller calls, while DownloadFile returns it whole.
  ''' </summary>
  Function DownloadFilePart(FileName As String, PartNo As Integer, PartSize As Integer) As Binary
  Function DownloadFile(FileName As String) As Binary

  Sub RemoveFile(FileName As String)

  Function GetSystemVersion() As String

  ''' <summary>
  ''' Product license facts come one value per call. The DateTime getters return a value type, so a
  ''' date that does not apply still comes back as some DateTime, never Nothing.
  ''' </summary>
  Function CheckProductIsActivate() As Boolean
  Function CheckProductRegisteredToCompanyName() As String
  Function CheckProductRegisteredToCompanyROC() As String
  Function CheckProductSerialKey() As String
  Function CheckProductActivationDate() As DateTime
  Function CheckProductExpiryDate() As DateTime
  Function CheckProductIsExpired() As Boolean
  Function CheckProductLicenseType() As String
  Function CheckProductCountryName() As String
  Function CheckProductLicenseUserCount() As Int32
  Function CheckProductAllow_Business_Intelligence() As Boolean
  Function CheckProductAllow_Promotion() As Boolean
  Function CheckProductIsBlock() As Boolean
  Function CheckProductBlockFromDate() As DateTime
  Function CheckProductBlockMessage() As String

  ''' <summary>
  ''' Cover and service-provider details follow the same one-value-per-call pattern.
  ''' CheckCoverDateIsValid gives a ready Boolean beside the raw activate and expiry dates.
  ''' </summary>
  Function CheckCoverIsSubscribe() As Boolean
  Function CheckCoverSerialKey() As String
  Function CheckCoverActivateDate() As DateTime
  Function CheckCoverExpiryDate() As DateTime
  Function CheckCoverDaysToExpire() As Int32
  Function CheckCoverYearVersion() As Int32
  Function CheckServiceProviderName() As String
  Function CheckServiceProviderContactPerson() As String
  Function CheckServiceProviderTelephone() As String
  Function CheckServiceProviderFax() As String
  Function CheckServiceProviderEmail() As String
  Function CheckServiceProviderWebSite() As String
  Function CheckSmartAccWebSite() As String
  Function CheckCoverDateIsValid() As Boolean

  Function CheckLicense() As Int32
  Function CheckLicenseUserCount() As Int32
  Function CheckLicenseExpiryDate() As DateTime

  ''' <summary>
  ''' The same session users come back either as a TUserInfo array or flattened into one String.
  ''' </summary>
  Function GetSessionUserList() As TUserInfo()
  Function GetSessionUserStringList() As String

  ''' <summary>
  ''' Each Send call takes only a transaction ID. The matching On event of the approval sinks adds
  ''' the approver or requestor user ID, so the sender never names the addressee.
  ''' </summary>
  Sub SendRequestForApproval(aTransactionID As String)
  Sub SendRequestForApprovalForSupplierCreditLimit(aTransactionID As String)
  Sub SendRespondForApproval(aTransactionID As String)
  Sub SendRespondForApprovalForSupplierCreditLimit(aTransactionID As String)

  ''' <summary>
  ''' Both XML variants run SQL on the connection string given per call. One returns an XmlNode, the
  ''' other a String.
  ''' </summary>
  Function CustomSQLGetXML(aSQLText As String, aConnectionString As String) As System.Xml.XmlNode
  Function CustomSQLGetXMLString(aSQLText As String, aConnectionString As String) As String

  Function CustomSQLClientCommand(aSQLText As String, aConnectionString As String) As String

  ''' <summary>
  ''' User counts form a grid of four tiers (STD, PRO, ENT, LITE) by three scopes (Accounting,
  ''' Inventory, Full), one Int32 per cell, so reading the whole grid takes twelve calls.
  ''' </summary>
  Function CheckLicenseSTDAccountingUserCount() As Int32
  Function CheckLicenseSTDInventoryUserCount() As Int32
  Function CheckLicenseSTDFullUserCount() As Int32

  Function CheckLicensePROAccountingUserCount() As Int32
  Function CheckLicensePROInventoryUserCount() As Int32
  Function CheckLicensePROFullUserCount() As Int32

  Function CheckLicenseENTAccountingUserCount() As Int32
  Function CheckLicenseENTInventoryUserCount() As Int32
  Function CheckLicenseENTFullUserCount() As Int32

  Function CheckLicenseLITEAccountingUserCount() As Int32
  Function CheckLicenseLITEInventoryUserCount() As Int32
  Function CheckLicenseLITEFullUserCount() As Int32

  Function CheckProductAllow_Stock_Matrix() As Boolean
  Function CheckProductAllow_Serial_Number() As Boolean
  Function CheckProductAllow_Subsidiary_Company() As Boolean
  Function CheckProductAllow_PurchaseGroupControl() As Boolean
  Function CheckProductAllow_PurchaseRequestControl() As Boolean
  Function CheckProductAllow_LocationControl() As Boolean
  Function CheckProductAllow_AdvanceMultiCurrency() As Boolean

  ''' <summary>
  ''' Each marketplace or channel has its own Boolean flag. A new channel means a new member, which
  ''' every class implementing this interface must then provide.
  ''' </summary>
  Function CheckProductAllow_MarketplaceShopify() As Boolean
  Function CheckProductAllow_MarketplaceSmartShoppe() As Boolean
  Function CheckProductAllow_MarketplaceLazada() As Boolean
  Function CheckProductAllow_MarketplaceShopee() As Boolean
  Function CheckProductAllow_Marketplace11Street() As Boolean
  Function CheckProductAllow_MarketplaceSiteGiant() As Boolean
  Function CheckProductAllow_MarketplaceOnlineStore() As Boolean
  Function CheckProductAllow_MarketplaceShoppe2GoBasic() As Boolean
  Function CheckProductAllow_MarketplaceShoppe2GoPlus() As Boolean
  Function CheckProductAllow_MarketplaceShoppe2GoPremium() As Boolean

  ''' <summary>
  ''' Reports success as the Boolean and hands back the produced file name and any error text
  ''' through the two ByRef arguments, which callers read after the call returns.
  ''' </summary>
  Function BackupDatabase(ConnectionName As String, ByRef DatabaseFileName As String, ByRef ErrorMessage As String) As Boolean
  ''' <summary>
  ''' DatabaseBackupDirectory and DatabaseBackupProgress take no arguments, so neither identifies
  ''' which ConnectionName a backup used.
  ''' </summary>
  Function DatabaseBackupDirectory() As String
  Function DatabaseBackupProgress() As Int32

  ''' <summary>
  ''' GetDynamodLicenseInfo returns one TDynamodLicenseInfo object, while the CheckDynaMod getters
  ''' that follow each fetch a single value in its own remote call.
  ''' </summary>
  Function GetDynamodLicenseInfo() As TDynamodLicenseInfo
  Function CheckDynaMod_MarketPlace_ExpiryDate() As DateTime
  Function CheckDynaMod_MarketPlace_StoreCount() As Int32
  Function CheckDynaMod_Online_Store_ExpiryDate() As DateTime
  Function CheckDynaMod_Online_Store_StoreCount() As Int32
  Function CheckShowLicenseInfo() As Boolean

  ''' <summary>
  ''' Several integrations pair a Boolean flag with an expiry-date getter. The flag and its date are
  ''' separate calls, so a client reads them at two different moments.
  ''' </summary>
  Function CheckProductAllow_Adidas_Integration() As Boolean
  Function CheckProductAllow_Adidas_Integration_Expiry_Date() As DateTime
  Function CheckProductAllow_Karl_Lagerfeld_Integration() As Boolean
  Function CheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date() As DateTime
  Function CheckProductAllow_i_Bank_Integration() As Boolean
  Function CheckProductAllow_i_Bank_Integration_Expiry_Date() As DateTime
  Function CheckProductAllow_SQL_Accounting_Integration() As Boolean
  Function CheckProductAllow_SQL_Accounting_Integration_Expiry_Date() As DateTime
  Function CheckProductAllow_WMS_BCS_Integration() As Boolean
  Function CheckProductAllow_WMS_BCS_Integration_Expiry_Date() As DateTime
  Function CheckProductAllow_Web_API() As Boolean
  Function CheckProductAllow_Web_API_Expiry_Date() As DateTime
  Function CheckProductAllow_AutoCount_Integration() As Boolean
  Function CheckProductAllow_AutoCount_Expiry_Date() As DateTime
  Function CheckProductAllow_BatchEmail() As Boolean
  Function CheckProductAllow_Business_Intelligence_Plus() As Boolean
  Function CheckProductAllow_Business_Intelligence_Plus_Expiry_Date() As DateTime
  Function CheckProductAllow_PriceBook() As Boolean
  Function CheckProductAllow_Business_Intelligence_Plus_Standard() As Boolean
  Function CheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date() As DateTime
  Function CheckProductAllow_Business_Intelligence_Plus_Enterprise() As Boolean
  Function CheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date() As DateTime
  Function CheckProductAllow_Extended_Field() As Boolean
  Function CheckProductAllow_OEM() As Boolean
  Function CheckProductAllow_SiteGiantERPSerialNumber() As Boolean
  Function CheckProductAllow_Meter_Reading() As Boolean
  Function CheckProductAllow_Batch_Number() As Boolean
  Function CheckProductAllow_Workshop() As Boolean
  Function CheckProductAllow_Warranty() As Boolean
  Function CheckProductAllow_Advance_Cost() As Boolean
  Function CheckProductAllow_SupplyChain() As Boolean
  Function CheckProductAllow_Optical() As Boolean
  ''' <summary>
  ''' GalsaRo store types come as a store count plus an expiry date.
  ''' </summary>
  Function CheckDynaMod_Online_Store_SiteGiantERP_StoreCount() As Int32
  Function CheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate() As DateTime
  Function CheckDynaMod_Online_Store_O2OECommerce_StoreCount() As Int32
  Function CheckDynaMod_Online_Store_O2OECommerce_ExpiryDate() As DateTime
  Function CheckDynaMod_Price_Checker_StoreCount() As Int32
  Function CheckDynaMod_Price_Checker_ExpiryDate() As DateTime

  ''' <summary>
  ''' Returns the server's date, so clients can compare or stamp dates against the server clock
  ''' instead of their own.
  ''' </summary>
  Function GetServerDate() As DateTime

  ''' <summary>
  ''' Unlike CustomSQLGetData, this takes only the SQL text, with no schema or record-limit options.
  ''' </summary>
  Function CustomSQLGetDataset(
      aSQLText As String) As Binary

  Function CheckCompanyInfo() As Xml.XmlNode

  ''' <summary>
  ''' Locates the document by DocumentType plus DocumentNumber and passes every buyer field as a
  ''' String, including identity numbers, address lines and the state and country IDs. The Boolean
  ''' reports the outcome.
  ''' </summary>
  Function DoEInvoiceUpdateBuyerInfo(DocumentType As String, DocumentNumber As String, _
                               EInvoiceRegName As String, EInvoiceRegTIN As String, _
                               EInvoiceRegNumber As String, EInvoiceIsMalaysian As String, _
                               EInvoiceRegType As String, EInvoiceRegNumber_NRIC As String, _
                               EInvoiceRegNumber_PASSPORT As String, EInvoiceRegNumber_BRN As String, _
                               EInvoiceRegNumber_ARMY As String, EInvoiceRegSSTNumber As String, _
                               EInvoiceRegEmail As String, EInvoiceRegContactNumber As String, _
                               EInvoiceAddressLine0 As String, EInvoiceAddressLine1 As String, EInvoiceAddressLine2 As String, _
                               EInvoiceAddressPostalZone As String, EInvoiceAddressCityName As String, _
                               AcEInvoiceAddressStateID As String, AcEInvoiceAddressCountryID As String) As Boolean

  ''' <summary>
  ''' Returns the report data for one document, keyed the same way, packed in a Binary.
  ''' </summary>
  Function DoEInvoiceGetEInvoiceReportData(DocumentType As String, DocumentNumber As String) As Binary

  ''' <summary>
  ''' The flow, status, overall status and validation link come back through four ByRef arguments,
  ''' alongside a Boolean result.
  ''' </summary>
  Function DoEInvoiceGetDocumentStatus(DocumentType As String, DocumentNumber As String, _
                               ByRef AcEInvoiceDocumentFlowID As String, _
                               ByRef AcEInvoiceDocumentStatusID As String, _
                               ByRef AcEInvoiceDocumentOverallStatusID As String, _
                               ByRef EInvoiceValidationLink As String) As Boolean

  ''' <summary>
  ''' Sets the document flow ID of one document directly, the same kind of ID that
  ''' DoEInvoiceGetDocumentStatus hands back.
  ''' </summary>
  Function DoEInvoiceTestSetDocumentFlow(DocumentType As String, DocumentNumber As String, AcEInvoiceDocumentFlowID As String) As Boolean

  ''' <summary>
  ''' Records one submission against the row keyed by AcEInvoiceTransactionMID: the new flow and
  ''' status IDs, the UUIDs, the rejection details, the raw request and response with their times
  ''' and authors, and a process log. Flags such as EInvoiceSubmissionDocumentIsRejected are typed
  ''' String. The DateTime arguments cannot be Nothing, because Nothing passed from VB becomes
  ''' DateTime.MinValue.
  ''' </summary>
  Function DoEInvoiceActions_SubmitDocument_UpdateData(AcEInvoiceTransactionMID As String, _
                                                       AcEInvoiceDocumentFlowID As String, _
                                                       AcEInvoiceDocumentStatusID As String, _
                                                       AcEInvoiceDocumentOverallStatusID As String, _
                                                       EInvoiceSubmissionUUID As String, _
                                                       EInvoiceValidationUUID As String, _
                                                       EInvoiceSubmissionDocumentUUID As String, _
                                                       EInvoiceSubmissionDocumentInvoiceCodeNumber As String, _
                                                       EInvoiceSubmissionDocumentIsRejected As String, _
                                                       EInvoiceSubmissionDocumentRejectedErrorCode As String, _
                                                       EInvoiceSubmissionDocumentRejectedErrorMessage As String, _
                                                       EInvoiceSubmissionDocumentRejectedErrorTarget As String, _
                                                       EInvoiceSubmissionDocumentRejectedErrorDetails As String, _
                                                       EInvoiceSubmissionRequestDate As DateTime, _
                                                       EInvoiceSubmissionRequestBy As String, _
                                                       EInvoiceSubmissionRequestBody As String, _
                                                       EInvoiceSubmissionResponseDate As DateTime, _
                                                       EInvoiceSubmissionResponseBy As String, _
                                                       EInvoiceSubmissionResponseBody As String, _
                                                       EInvoiceSubmissionResponseIsError As String, _
                                                       EInvoiceSubmissionResponseErrorHttpStatusCode As String, _
                                                       EInvoiceSubmissionResponseErrorCode As String, _
                                                       EInvoiceSubmissionResponseErrorMessage As String, _
                                                       EInvoiceSubmissionResponseErrorTarget As String, _
                                                       EInvoiceSubmissionResponseErrorDetails As String, _
                                                       EInvoiceProcessLog As String, _
                                                       EInvoiceProcessBy As String, _
                                                       EInvoiceProcessName As String, _
                                                       EInvoiceProcessStartDate As DateTime, _
                                                       EInvoiceProcessEndDate As DateTime) As Boolean

  ''' <summary>
  ''' Same shape as the submit update, but for a status query: validation dates and link, the raw
  ''' exchange, and a flattened copy of one returned document's fields. With fifty-three positional
  ''' arguments, any change to this list has to be made in every implementing class and every caller
  ''' together.
  ''' </summary>
  Function DoEInvoiceActions_GetSubmission_UpdateData(AcEInvoiceTransactionMID As String, _
                                                       AcEInvoiceDocumentFlowID As String, _
                                                       AcEInvoiceDocumentStatusID As String, _
                                                       AcEInvoiceDocumentOverallStatusID As String, _
                                                       EInvoiceSubmissionUUID As String, _
                                                       EInvoiceValidationUUID As String, _
                                                       EInvoiceValidationDateTime As DateTime, _
                                                       EInvoiceValidationDate As DateTime, _
                                                       EInvoiceValidationLink As String, _
                                                       EInvoiceGetSubmissionRequestDate As DateTime, _
                                                       EInvoiceGetSubmissionRequestBy As String, _
                                                       EInvoiceGetSubmissionRequestBody As String, _
                                                       EInvoiceGetSubmissionResponseDate As DateTime, _
                                                       EInvoiceGetSubmissionResponseBy As String, _
                                                       EInvoiceGetSubmissionResponseBody As String, _
                                                       EInvoiceGetSubmissionResponseIsError As String, _
                                                       EInvoiceGetSubmissionResponseErrorHttpStatusCode As String, _
                                                       EInvoiceGetSubmissionResponseErrorCode As String, _
                                                       EInvoiceGetSubmissionResponseErrorMessage As String, _
                                                       EInvoiceGetSubmissionResponseErrorTarget As String, _
                                                       EInvoiceGetSubmissionResponseErrorDetails As String, _
                                                       EInvoiceGetSubmissionOutputSubmissionUUID As String, _
                                                       EInvoiceGetSubmissionOutputDocumentCount As Integer, _
                                                       EInvoiceGetSubmissionOutputDateTimeReceived As DateTime, _
                                                       EInvoiceGetSubmissionOutputOverallStatus As String, _
                                                       EInvoiceGetSubmissionOutputDocumentUUID As String, _
                                                       EInvoiceGetSubmissionOutputDocumentSubmissionUUID As String, _
                                                       EInvoiceGetSubmissionOutputDocumentLongID As String, _
                                                       EInvoiceGetSubmissionOutputDocumentInternalID As String, _
                                                       EInvoiceGetSubmissionOutputDocumentTypeName As String, _
                                                       EInvoiceGetSubmissionOutputDocumentTypeVersionName As String, _
                                                       EInvoiceGetSubmissionOutputDocumentIssuerTIN As String, _
                                                       EInvoiceGetSubmissionOutputDocumentIssuerName As String, _
                                                       EInvoiceGetSubmissionOutputDocumentReceiverID As String, _
                                                       EInvoiceGetSubmissionOutputDocumentReceiverName As String, _
                                                       EInvoiceGetSubmissionOutputDocumentDateTimeIssued As DateTime, _
                                                       EInvoiceGetSubmissionOutputDocumentDateTimeReceived As DateTime, _
                                                       EInvoiceGetSubmissionOutputDocumentDateTimeValidated As DateTime, _
                                                       EInvoiceGetSubmissionOutputDocumentTotalSales As Decimal, _
                                                       EInvoiceGetSubmissionOutputDocumentTotalDiscount As Decimal, _
                                                       EInvoiceGetSubmissionOutputDocumentNetAmount As Decimal, _
                                                       EInvoiceGetSubmissionOutputDocumentTotal As Decimal, _
                                                       EInvoiceGetSubmissionOutputDocumentStatus As String, _
                                                       EInvoiceGetSubmissionOutputCancelDateTime As DateTime, _
                                                       EInvoiceGetSubmissionOutputRejectRequestDateTime As DateTime, _
                                                       EInvoiceGetSubmissionOutputDocumentStatusReason As String, _
                                                       EInvoiceGetSubmissionOutputDocumentCreatedByUserID As String, _
                                                       EInvoiceProcessLog As String, _
                                                       EInvoiceProcessBy As String, _
                                                       EInvoiceProcessName As String, _
                                                       EInvoiceProcessStartDate As DateTime, _
                                                       EInvoiceProcessEndDate As DateTime) As Boolean

  ''' <summary>
  ''' Takes only the transaction key plus the five process-log arguments that also end the two
  ''' UpdateData calls above.
  ''' </summary>
  Function DoEInvoiceActions_GetDocumentDetails_UpdateData(AcEInvoiceTransactionMID As String, _
                                                       EInvoiceProcessLog As String, _
                                                       EInvoiceProcessBy As String, _
                                                       EInvoiceProcessName As String, _
                                                       EInvoiceProcessStartDate As DateTime, _
                                                       EInvoiceProcessEndDate As DateTime) As Boolean

  ''' <summary>
  ''' Three read calls support processing: an existence check by document type and number, a Binary
  ''' dataset of stores for one company, and a Binary dataset of the transaction for one document.
  ''' </summary>
  Function DoEInvoiceGet_IsRecordExists(DocumentType As String, DocumentNumber As String) As Boolean
  Function DoEInvoiceGet_EInvoiceStoreForEInvoiceProcess(AcCompanyID As String) As Binary
  Function DoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess(DocumentType As String, DocumentNumber As String) As Binary

  ''' <summary>
  ''' The CheckProductLite user counts below are declared separately from the CheckLicenseLITE
  ''' counts above, so a client must call the set it means.
  ''' </summary>
  Function CheckProductLiteKey() As Boolean
    Function CheckProductMiddlewareKey() As Boolean

    Function CheckProductLiteAccountingUserCount() As Int32
    Function CheckProductLiteInventoryUserCount() As Int32
    Function CheckProductLiteFullUserCount() As Int32

End Interface

''' <summary>
''' OnLogin delivers a full TUserInfo but OnLogout only the user ID. A client that wants to show who
''' left must keep the info it got from OnLogin or GetLoggedUsers.
''' </summary>
<Obfuscation(Exclude:=True)>
<EventSinkAttribute(Name:="HTTPChatEvents", InvokerClass:=GetType(HTTPChatEvents_EventSinkInvoker))>
Public Interface IHTTPChatEvents
  Inherits IROEventSink

  Sub OnLogin(aUserInfo As TUserInfo)
  Sub OnLogout(aUserID As String)
  ''' <summary>
  ''' Carries the sender's ID and a private flag, not the destination that was given to SendMessage.
  ''' </summary>
  Sub OnSendMessage(aSenderUserID As String, aMessage As String, aIsPrivateMessage As Boolean)
End Interface

''' <summary>
''' Server-originated notices. OnMandatoryClose targets one client by aClientID, while
''' OnSystemShutdown announces a shutdown after aShutdownDelay with a reason.
''' </summary>
<Obfuscation(Exclude:=True)>
<EventSinkAttribute(Name:="HTTPChatServerEvents", InvokerClass:=GetType(HTTPChatServerEvents_EventSinkInvoker))>
Public Interface IHTTPChatServerEvents
  Inherits IROEventSink

  Sub OnMandatoryClose(aClientID As String, aReason As String)
  Sub OnSystemShutdown(aShutdownDelay As Int32, aReason As String)
End Interface

''' <summary>
''' Logout and SendMessage take no user ID, yet OnSendMessage reports a sender. The service
''' therefore knows the caller from its session, and those calls belong after Login.
''' </summary>
Public Interface ISmartIMSChatService
  Inherits IROService

  Function Login(aUserID As String) As String
  Sub Logout()
  Sub SendMessage(aMessageText As String, aDestination As String)

  Function GetLoggedUsers() As TUserInfo()
End Interface

''' <summary>
''' Asynchronous mirror of the chat service. Each member is a Begin/End pair, where End must receive
''' the IAsyncResult from its own Begin and raises any remote failure, or a Task to await.
''' </summary>
Public Interface ISmartIMSChatService_Async
  Inherits IROService_Async

  Function BeginLogin(aUserID As String, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
  Function EndLogin(___AsyncResult As IAsyncResult) As String
  Function LoginAsync(aUserID As String) As Task(Of String)

  Function BeginLogout(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
  Sub EndLogout(___AsyncResult As IAsyncResult)
  Function LogoutAsync() As Task

  Function BeginSendMessage(aMessageText As String, aDestination As String, ___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
  Sub EndSendMessage(___AsyncResult As IAsyncResult)
  Function SendMessageAsync(aMessageText As String, aDestination As String) As Task

  Function BeginGetLoggedUsers(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult
  Function EndGetLoggedUsers(___AsyncResult As IAsyncResult) As TUserInfo()
  Function GetLoggedUsersAsync() As Task(Of TUserInfo())
End Interface

End Namespace
