Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Clauses
Imports RemObjects.SDK
Imports RemObjects.SDK.Types

Namespace SmartIMSLibrary

Partial Public Class SmartIMSService_AsyncProxy
	Inherits RemObjects.DataAbstract.Server.DataAbstractService_AsyncProxy
	Implements ISmartIMSService_Async
	
	#Region "Async Sync Methods"
	
	#Region "Async CheckProductAllow_Warranty"
	
	''' <summary>
	''' Client-side asynchronous calls to the remote SmartIMSLibrary service. For each remote
	''' operation, a Begin method builds and sends a request, an End method reads the reply's
	''' "Result" field, and a Task-returning method joins the two through Task.Factory.FromAsync.
	''' Control runs from Begin to ClientChannel.AsyncDispatch, then to completion, then to End. The
	''' IMessage created in Begin reaches End inside the IAsyncResult as IClientAsyncResult.Message,
	''' so that message is the only state a call shares across its two halves. Begin passes the
	''' message to ___ClearMessage only when sending fails, while End passes it there after reading,
	''' whether or not the read succeeds. Every request is addressed with the fixed library name
	''' "SmartIMSLibrary", the proxy's ActiveInterfaceName and an operation name string.
	''' </summary>
	Public Overridable Function BeginCheckProductAllow_Warranty(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Warranty
		' On success this message is not released here, because the End method must later read the
		' server's reply from the same message.
		Dim __Msg As IMessage = ___GetMessage()
		Try
			' The operation name string selects which remote method runs. Calls without arguments
			' write nothing between this line and FinalizeMessage.
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Warranty")
			' Every parameter has to be written before this call, as the DoEInvoice methods
			' further down do.
			__Msg.FinalizeMessage()
			' AsyncDispatch returns without waiting for the reply. The IAsyncResult it returns
			' carries the message, and that same object must later be handed to
			' EndCheckProductAllow_Warranty to get the answer.
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			' If initialising or dispatching throws, the caller never gets an IAsyncResult and End
			' can never run, so the message is released here instead.
			___ClearMessage(__Msg)
			' Rethrowing means a failed Begin raises synchronously to the caller rather than
			' producing a completed IAsyncResult.
			Throw __Exception
		End Try
	End Function
	
	''' <summary>
	''' Expects the IAsyncResult returned by BeginCheckProductAllow_Warranty. An object of any other
	''' type fails the cast on the next line with an InvalidCastException before anything is read.
	''' </summary>
	Public Overridable Function EndCheckProductAllow_Warranty(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Warranty
		' The reply is read from the message object that Begin sent, which is reachable only
		' through the IClientAsyncResult that AsyncDispatch produced.
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			' The server's answer is the single Boolean field named "Result". The name must match
			' the reply exactly.
			Dim __Result As Boolean = CType(__Msg.ReadBoolean("Result"),Boolean)
			Return __Result
		Finally
			' Runs after both a successful and a failed read, so End always gives the message
			' back. After that, the same IAsyncResult should not be passed to End a second time.
			___ClearMessage(__Msg)
		End Try
	End Function
	
	''' <summary>
	''' No callback or state is supplied because FromAsync watches the IAsyncResult itself and calls
	''' EndCheckProductAllow_Warranty on completion. An exception thrown by End therefore faults the
	''' task.
	''' </summary>
	Public Overridable Function CheckProductAllow_WarrantyAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_WarrantyAsync
		' BeginCheckProductAllow_Warranty is evaluated before FromAsync runs, so a send failure is
		' thrown straight out of this method instead of showing up as a faulted task.
		Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_Warranty(Nothing, Nothing), AddressOf EndCheckProductAllow_Warranty)
	End Function
	
	#End Region
	
	#Region "Async CheckProductAllow_Advance_Cost"
	
	Public Overridable Function BeginCheckProductAllow_Advance_Cost(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Advance_Cost
		Dim __Msg As IMessage = ___GetMessage()
		Try
			' Differs from the warranty request only in this operation name string. Changing the
			' string points the call at a different remote method.
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Advance_Cost")
			__Msg.FinalizeMessage()
			' ___UserData is stored on the returned IAsyncResult as its AsyncState and handed to
			' ___Callback unchanged, which lets a caller tell several pending checks apart.
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndCheckProductAllow_Advance_Cost(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Advance_Cost
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			' As with the other CheckProductAllow_ calls, the reply is one Boolean stored under
			' "Result".
			Dim __Result As Boolean = CType(__Msg.ReadBoolean("Result"),Boolean)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	''' <summary>
	''' The request is already on its way when this method returns, not when the task is first
	''' awaited.
	''' </summary>
	Public Overridable Function CheckProductAllow_Advance_CostAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Advance_CostAsync
		Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_Advance_Cost(Nothing, Nothing), AddressOf EndCheckProductAllow_Advance_Cost)
	End Function
	
	#End Region
	
	#Region "Async CheckProductAllow_SupplyChain"
	
	Public Overridable Function BeginCheckProductAllow_SupplyChain(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_SupplyChain
		Dim __Msg As IMessage = ___GetMessage()
		Try
			' No arguments are written for this operation, so the request carries only its
			' address.
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_SupplyChain")
			__Msg.FinalizeMessage()
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndCheckProductAllow_SupplyChain(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_SupplyChain
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			Dim __Result As Boolean = CType(__Msg.ReadBoolean("Result"),Boolean)
			Return __Result
		Finally
			' Cleanup is in Finally rather than Catch because the message is finished with on both
			' paths once End has run.
			___ClearMessage(__Msg)
		End Try
	End Function
	
	Public Overridable Function CheckProductAllow_SupplyChainAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_SupplyChainAsync
		Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_SupplyChain(Nothing, Nothing), AddressOf EndCheckProductAllow_SupplyChain)
	End Function
	
	#End Region
	
	#Region "Async CheckProductAllow_Optical"
	
	Public Overridable Function BeginCheckProductAllow_Optical(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Optical
		Dim __Msg As IMessage = ___GetMessage()
		Try
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Optical")
			__Msg.FinalizeMessage()
			' Returned without waiting, so the caller's thread is free while the server works out
			' the Optical check.
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndCheckProductAllow_Optical(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Optical
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			Dim __Result As Boolean = CType(__Msg.ReadBoolean("Result"),Boolean)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	''' <summary>
	''' Awaiting this task yields the Optical check's Boolean. If it is never awaited, a failure
	''' inside End goes unobserved on the task.
	''' </summary>
	Public Overridable Function CheckProductAllow_OpticalAsync() As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_OpticalAsync
		Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_Optical(Nothing, Nothing), AddressOf EndCheckProductAllow_Optical)
	End Function
	
	#End Region
	
	#Region "Async CheckDynaMod_Online_Store_SiteGiantERP_StoreCount"
	
	Public Overridable Function BeginCheckDynaMod_Online_Store_SiteGiantERP_StoreCount(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckDynaMod_Online_Store_SiteGiantERP_StoreCount
		Dim __Msg As IMessage = ___GetMessage()
		Try
			' This operation name differs from the other Check calls, but the request shape is the
			' same: no parameters.
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Online_Store_SiteGiantERP_StoreCount")
			__Msg.FinalizeMessage()
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndCheckDynaMod_Online_Store_SiteGiantERP_StoreCount(ByVal ___AsyncResult As IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckDynaMod_Online_Store_SiteGiantERP_StoreCount
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			' ReadInt32 gives a 32-bit signed count, so the value can range from -2,147,483,648 to
			' 2,147,483,647. Nothing in this method checks that it is non-negative.
			Dim __Result As Integer = CType(__Msg.ReadInt32("Result"),Integer)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	''' <summary>
	''' The Task(Of Integer) type argument must match the Integer that
	''' EndCheckDynaMod_Online_Store_SiteGiantERP_StoreCount returns, or the AddressOf delegate will
	''' not bind.
	''' </summary>
	Public Overridable Function CheckDynaMod_Online_Store_SiteGiantERP_StoreCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckDynaMod_Online_Store_SiteGiantERP_StoreCountAsync
		Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckDynaMod_Online_Store_SiteGiantERP_StoreCount(Nothing, Nothing), AddressOf EndCheckDynaMod_Online_Store_SiteGiantERP_StoreCount)
	End Function
	
	#End Region
	
	#Region "Async CheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate"
	
	Public Overridable Function BeginCheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate
		Dim __Msg As IMessage = ___GetMessage()
		Try
			' Same shape as the StoreCount request just above, differing only in the operation
			' name string.
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate")
			__Msg.FinalizeMessage()
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndCheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate(ByVal ___AsyncResult As IAsyncResult) As Date Implements ISmartIMSService_Async.EndCheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			' The reply is read as a DateTime and returned as Date. No time-zone adjustment is
			' made in this method.
			Dim __Result As Date = CType(__Msg.ReadDateTime("Result"),Date)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	''' <summary>
	''' Task(Of Date) pairs with the Date returned by the matching End method.
	''' </summary>
	Public Overridable Function CheckDynaMod_Online_Store_SiteGiantERP_ExpiryDateAsync() As System.Threading.Tasks.Task(Of Date) Implements ISmartIMSService_Async.CheckDynaMod_Online_Store_SiteGiantERP_ExpiryDateAsync
		Return System.Threading.Tasks.Task(Of Date).Factory.FromAsync(BeginCheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate(Nothing, Nothing), AddressOf EndCheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate)
	End Function
	
	#End Region
	
	#Region "Async CheckDynaMod_Online_Store_O2OECommerce_StoreCount"
	
	Public Overridable Function BeginCheckDynaMod_Online_Store_O2OECommerce_StoreCount(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckDynaMod_Online_Store_O2OECommerce_StoreCount
		Dim __Msg As IMessage = ___GetMessage()
		Try
			' Mirrors the SiteGiantERP store-count request, differing only in the operation name.
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Online_Store_O2OECommerce_StoreCount")
			__Msg.FinalizeMessage()
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndCheckDynaMod_Online_Store_O2OECommerce_StoreCount(ByVal ___AsyncResult As IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckDynaMod_Online_Store_O2OECommerce_StoreCount
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			' The O2OECommerce count arrives with the same 32-bit range as the other StoreCount
			' replies.
			Dim __Result As Integer = CType(__Msg.ReadInt32("Result"),Integer)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	Public Overridable Function CheckDynaMod_Online_Store_O2OECommerce_StoreCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckDynaMod_Online_Store_O2OECommerce_StoreCountAsync
		Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckDynaMod_Online_Store_O2OECommerce_StoreCount(Nothing, Nothing), AddressOf EndCheckDynaMod_Online_Store_O2OECommerce_StoreCount)
	End Function
	
	#End Region
	
	#Region "Async CheckDynaMod_Online_Store_O2OECommerce_ExpiryDate"
	
	Public Overridable Function BeginCheckDynaMod_Online_Store_O2OECommerce_ExpiryDate(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckDynaMod_Online_Store_O2OECommerce_ExpiryDate
		Dim __Msg As IMessage = ___GetMessage()
		Try
			' The expiry-date request carries no arguments, like its store-count partner.
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Online_Store_O2OECommerce_ExpiryDate")
			__Msg.FinalizeMessage()
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndCheckDynaMod_Online_Store_O2OECommerce_ExpiryDate(ByVal ___AsyncResult As IAsyncResult) As Date Implements ISmartIMSService_Async.EndCheckDynaMod_Online_Store_O2OECommerce_ExpiryDate
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			' Read the same way as the SiteGiantERP expiry date, giving a Date with no conversion
			' here.
			Dim __Result As Date = CType(__Msg.ReadDateTime("Result"),Date)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	Public Overridable Function CheckDynaMod_Online_Store_O2OECommerce_ExpiryDateAsync() As System.Threading.Tasks.Task(Of Date) Implements ISmartIMSService_Async.CheckDynaMod_Online_Store_O2OECommerce_ExpiryDateAsync
		Return System.Threading.Tasks.Task(Of Date).Factory.FromAsync(BeginCheckDynaMod_Online_Store_O2OECommerce_ExpiryDate(Nothing, Nothing), AddressOf EndCheckDynaMod_Online_Store_O2OECommerce_ExpiryDate)
	End Function
	
	#End Region
	
	#Region "Async CheckDynaMod_Price_Checker_StoreCount"
	
	Public Overridable Function BeginCheckDynaMod_Price_Checker_StoreCount(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckDynaMod_Price_Checker_StoreCount
		Dim __Msg As IMessage = ___GetMessage()
		Try
			' The Price_Checker store-count request follows the same no-argument pattern as the
			' Online_Store counts.
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Price_Checker_StoreCount")
			__Msg.FinalizeMessage()
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndCheckDynaMod_Price_Checker_StoreCount(ByVal ___AsyncResult As IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckDynaMod_Price_Checker_StoreCount
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			' A reply of 0 is returned as 0. This method gives that value no special meaning.
			Dim __Result As Integer = CType(__Msg.ReadInt32("Result"),Integer)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	Public Overridable Function CheckDynaMod_Price_Checker_StoreCountAsync() As System.Threading.Tasks.Task(Of Integer) Implements ISmartIMSService_Async.CheckDynaMod_Price_Checker_StoreCountAsync
		Return System.Threading.Tasks.Task(Of Integer).Factory.FromAsync(BeginCheckDynaMod_Price_Checker_StoreCount(Nothing, Nothing), AddressOf EndCheckDynaMod_Price_Checker_StoreCount)
	End Function
	
	#End Region
	
	#Region "Async CheckDynaMod_Price_Checker_ExpiryDate"
	
	Public Overridable Function BeginCheckDynaMod_Price_Checker_ExpiryDate(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckDynaMod_Price_Checker_ExpiryDate
		Dim __Msg As IMessage = ___GetMessage()
		Try
			' Paired with the Price_Checker store count above, but the reply is read as a Date
			' rather than an Integer.
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Price_Checker_ExpiryDate")
			__Msg.FinalizeMessage()
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndCheckDynaMod_Price_Checker_ExpiryDate(ByVal ___AsyncResult As IAsyncResult) As Date Implements ISmartIMSService_Async.EndCheckDynaMod_Price_Checker_ExpiryDate
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			Dim __Result As Date = CType(__Msg.ReadDateTime("Result"),Date)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	Public Overridable Function CheckDynaMod_Price_Checker_ExpiryDateAsync() As System.Threading.Tasks.Task(Of Date) Implements ISmartIMSService_Async.CheckDynaMod_Price_Checker_ExpiryDateAsync
		Return System.Threading.Tasks.Task(Of Date).Factory.FromAsync(BeginCheckDynaMod_Price_Checker_ExpiryDate(Nothing, Nothing), AddressOf EndCheckDynaMod_Price_Checker_ExpiryDate)
	End Function
	
	#End Region
	
	#Region "Async GetServerDate"
	
	Public Overridable Function BeginGetServerDate(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginGetServerDate
		Dim __Msg As IMessage = ___GetMessage()
		Try
			' Asks the server for its current date and time. No input is sent.
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "GetServerDate")
			__Msg.FinalizeMessage()
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndGetServerDate(ByVal ___AsyncResult As IAsyncResult) As Date Implements ISmartIMSService_Async.EndGetServerDate
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			' The value is taken on the server, so by the time End returns it is already older by
			' the reply's transit time. Compare it with the local clock with that delay in mind.
			Dim __Result As Date = CType(__Msg.ReadDateTime("Result"),Date)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	''' <summary>
	''' Gives callers an awaitable way to read the server's clock without handling IAsyncResult
	''' themselves.
	''' </summary>
	Public Overridable Function GetServerDateAsync() As System.Threading.Tasks.Task(Of Date) Implements ISmartIMSService_Async.GetServerDateAsync
		Return System.Threading.Tasks.Task(Of Date).Factory.FromAsync(BeginGetServerDate(Nothing, Nothing), AddressOf EndGetServerDate)
	End Function
	
	#End Region
	
	#Region "Async CustomSQLGetDataset"
	
	Public Overridable Function BeginCustomSQLGetDataset(ByVal aSQLText As String, ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCustomSQLGetDataset
		Dim __Msg As IMessage = ___GetMessage()
		Try
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CustomSQLGetDataset")
			' aSQLText is written as UTF-8, so characters outside any ANSI code page keep their
			' form on the wire. This differs from the DoEInvoice parameters, which are written as
			' ANSI strings.
			__Msg.WriteUtf8String("aSQLText", aSQLText)
			__Msg.FinalizeMessage()
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndCustomSQLGetDataset(ByVal ___AsyncResult As IAsyncResult) As Binary Implements ISmartIMSService_Async.EndCustomSQLGetDataset
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			' The reply is read as the Binary type using the general Read call with
			' StreamingFormat.Default. The caller receives these bytes as they are and must decode
			' them.
			Dim __Result As Binary = CType(__Msg.Read("Result", GetType(Binary), StreamingFormat.Default),Binary)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	''' <summary>
	''' aSQLText is serialized inside Begin before FromAsync runs, so changing the caller's variable
	''' afterwards does not alter the request.
	''' </summary>
	Public Overridable Function CustomSQLGetDatasetAsync(ByVal aSQLText As String) As System.Threading.Tasks.Task(Of Binary) Implements ISmartIMSService_Async.CustomSQLGetDatasetAsync
		Return System.Threading.Tasks.Task(Of Binary).Factory.FromAsync(BeginCustomSQLGetDataset(aSQLText, Nothing, Nothing), AddressOf EndCustomSQLGetDataset)
	End Function
	
	#End Region
	
	#Region "Async CheckCompanyInfo"
	
	Public Overridable Function BeginCheckCompanyInfo(ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckCompanyInfo
		Dim __Msg As IMessage = ___GetMessage()
		Try
			' No arguments are written. The reply shape is set by the End method below, not by
			' this request.
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckCompanyInfo")
			__Msg.FinalizeMessage()
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndCheckCompanyInfo(ByVal ___AsyncResult As IAsyncResult) As System.Xml.XmlNode Implements ISmartIMSService_Async.EndCheckCompanyInfo
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			' The reply is XML read by ReadXml and returned as an XmlNode that the caller
			' navigates itself.
			Dim __Result As System.Xml.XmlNode = CType(__Msg.ReadXml("Result"),System.Xml.XmlNode)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	Public Overridable Function CheckCompanyInfoAsync() As System.Threading.Tasks.Task(Of System.Xml.XmlNode) Implements ISmartIMSService_Async.CheckCompanyInfoAsync
		' The task result is the XmlNode from EndCheckCompanyInfo.
		Return System.Threading.Tasks.Task(Of System.Xml.XmlNode).Factory.FromAsync(BeginCheckCompanyInfo(Nothing, Nothing), AddressOf EndCheckCompanyInfo)
	End Function
	
	#End Region
	
	#Region "Async DoEInvoiceUpdateBuyerInfo"
	
	''' <summary>
	''' Takes 21 string fields identifying a document and the buyer's registration, contact and
	''' address details, followed by the usual callback and state arguments, for 23 parameters in
	''' all.
	''' </summary>
	Public Overridable Function BeginDoEInvoiceUpdateBuyerInfo(ByVal DocumentType As String, ByVal DocumentNumber As String, ByVal EInvoiceRegName As String, ByVal EInvoiceRegTIN As String, ByVal EInvoiceRegNumber As String, ByVal EInvoiceIsMalaysian As String, ByVal EInvoiceRegType As String, ByVal EInvoiceRegNumber_NRIC As String, ByVal EInvoiceRegNumber_PASSPORT As String, ByVal EInvoiceRegNumber_BRN As String, ByVal EInvoiceRegNumber_ARMY As String, ByVal EInvoiceRegSSTNumber As String, ByVal EInvoiceRegEmail As String, ByVal EInvoiceRegContactNumber As String, ByVal EInvoiceAddressLine0 As String, ByVal EInvoiceAddressLine1 As String, ByVal EInvoiceAddressLine2 As String, ByVal EInvoiceAddressPostalZone As String, ByVal EInvoiceAddressCityName As String, ByVal AcEInvoiceAddressStateID As String, ByVal AcEInvoiceAddressCountryID As String, ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginDoEInvoiceUpdateBuyerInfo
		Dim __Msg As IMessage = ___GetMessage()
		Try
			' Each Write call below labels a value with a name on the wire, so renaming a key or
			' dropping a line changes the request the server receives.
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceUpdateBuyerInfo")
			' DocumentType and DocumentNumber name the document whose buyer data is being updated.
			' The two document reads further down use the same pair.
			__Msg.WriteAnsiString("DocumentType", DocumentType)
			__Msg.WriteAnsiString("DocumentNumber", DocumentNumber)
			__Msg.WriteAnsiString("EInvoiceRegName", EInvoiceRegName)
			__Msg.WriteAnsiString("EInvoiceRegTIN", EInvoiceRegTIN)
			__Msg.WriteAnsiString("EInvoiceRegNumber", EInvoiceRegNumber)
			' EInvoiceIsMalaysian is passed as text, not as a Boolean, so whatever string the
			' caller supplies is sent unchanged.
			__Msg.WriteAnsiString("EInvoiceIsMalaysian", EInvoiceIsMalaysian)
			__Msg.WriteAnsiString("EInvoiceRegType", EInvoiceRegType)
			' The NRIC, PASSPORT, BRN and ARMY numbers are each sent as separate fields, even if
			' the caller fills in only one of them.
			__Msg.WriteAnsiString("EInvoiceRegNumber_NRIC", EInvoiceRegNumber_NRIC)
			__Msg.WriteAnsiString("EInvoiceRegNumber_PASSPORT", EInvoiceRegNumber_PASSPORT)
			__Msg.WriteAnsiString("EInvoiceRegNumber_BRN", EInvoiceRegNumber_BRN)
			__Msg.WriteAnsiString("EInvoiceRegNumber_ARMY", EInvoiceRegNumber_ARMY)
			__Msg.WriteAnsiString("EInvoiceRegSSTNumber", EInvoiceRegSSTNumber)
			__Msg.WriteAnsiString("EInvoiceRegEmail", EInvoiceRegEmail)
			__Msg.WriteAnsiString("EInvoiceRegContactNumber", EInvoiceRegContactNumber)
			' Address lines are numbered from 0 and sent as three separate fields rather than as
			' one joined string.
			__Msg.WriteAnsiString("EInvoiceAddressLine0", EInvoiceAddressLine0)
			__Msg.WriteAnsiString("EInvoiceAddressLine1", EInvoiceAddressLine1)
			__Msg.WriteAnsiString("EInvoiceAddressLine2", EInvoiceAddressLine2)
			__Msg.WriteAnsiString("EInvoiceAddressPostalZone", EInvoiceAddressPostalZone)
			__Msg.WriteAnsiString("EInvoiceAddressCityName", EInvoiceAddressCityName)
			' The state and country are sent as ID strings, not names.
			__Msg.WriteAnsiString("AcEInvoiceAddressStateID", AcEInvoiceAddressStateID)
			__Msg.WriteAnsiString("AcEInvoiceAddressCountryID", AcEInvoiceAddressCountryID)
			' All 21 values have been written by this point. Finalizing any earlier would leave
			' out the remaining fields.
			__Msg.FinalizeMessage()
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndDoEInvoiceUpdateBuyerInfo(ByVal ___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndDoEInvoiceUpdateBuyerInfo
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			' The server reports the outcome of the update as a single Boolean.
			Dim __Result As Boolean = CType(__Msg.ReadBoolean("Result"),Boolean)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	Public Overridable Function DoEInvoiceUpdateBuyerInfoAsync(ByVal DocumentType As String, ByVal DocumentNumber As String, ByVal EInvoiceRegName As String, ByVal EInvoiceRegTIN As String, ByVal EInvoiceRegNumber As String, ByVal EInvoiceIsMalaysian As String, ByVal EInvoiceRegType As String, ByVal EInvoiceRegNumber_NRIC As String, ByVal EInvoiceRegNumber_PASSPORT As String, ByVal EInvoiceRegNumber_BRN As String, ByVal EInvoiceRegNumber_ARMY As String, ByVal EInvoiceRegSSTNumber As String, ByVal EInvoiceRegEmail As String, ByVal EInvoiceRegContactNumber As String, ByVal EInvoiceAddressLine0 As String, ByVal EInvoiceAddressLine1 As String, ByVal EInvoiceAddressLine2 As String, ByVal EInvoiceAddressPostalZone As String, ByVal EInvoiceAddressCityName As String, ByVal AcEInvoiceAddressStateID As String, ByVal AcEInvoiceAddressCountryID As String) As System.Threading.Tasks.Task(Of Boolean) Implements ISmartIMSService_Async.DoEInvoiceUpdateBuyerInfoAsync
		' The 21 arguments are forwarded in the same order as Begin declares them. Since all are
		' String, a swapped pair would still compile but send values under the wrong keys.
		Return System.Threading.Tasks.Task(Of Boolean).Factory.FromAsync(BeginDoEInvoiceUpdateBuyerInfo(DocumentType, DocumentNumber, EInvoiceRegName, EInvoiceRegTIN, EInvoiceRegNumber, EInvoiceIsMalaysian, EInvoiceRegType, EInvoiceRegNumber_NRIC, EInvoiceRegNumber_PASSPORT, EInvoiceRegNumber_BRN, EInvoiceRegNumber_ARMY, EInvoiceRegSSTNumber, EInvoiceRegEmail, EInvoiceRegContactNumber, EInvoiceAddressLine0, EInvoiceAddressLine1, EInvoiceAddressLine2, EInvoiceAddressPostalZone, EInvoiceAddressCityName, AcEInvoiceAddressStateID, AcEInvoiceAddressCountryID, Nothing, Nothing), AddressOf EndDoEInvoiceUpdateBuyerInfo)
	End Function
	
	#End Region
	
	#Region "Async DoEInvoiceGetEInvoiceReportData"
	
	''' <summary>
	''' Sends a document type and number and receives binary report data.
	''' </summary>
	Public Overridable Function BeginDoEInvoiceGetEInvoiceReportData(ByVal DocumentType As String, ByVal DocumentNumber As String, ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginDoEInvoiceGetEInvoiceReportData
		Dim __Msg As IMessage = ___GetMessage()
		Try
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceGetEInvoiceReportData")
			' Written as ANSI strings, the same encoding that DoEInvoiceUpdateBuyerInfo uses for
			' these two fields.
			__Msg.WriteAnsiString("DocumentType", DocumentType)
			__Msg.WriteAnsiString("DocumentNumber", DocumentNumber)
			__Msg.FinalizeMessage()
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	Public Overridable Function EndDoEInvoiceGetEInvoiceReportData(ByVal ___AsyncResult As IAsyncResult) As Binary Implements ISmartIMSService_Async.EndDoEInvoiceGetEInvoiceReportData
		Dim __Msg As IMessage = CType(___AsyncResult, IClientAsyncResult).Message
		Try
			' The report comes back as the Binary type. This method passes the bytes through
			' without interpreting them.
			Dim __Result As Binary = CType(__Msg.Read("Result", GetType(Binary), StreamingFormat.Default),Binary)
			Return __Result
		Finally
			___ClearMessage(__Msg)
		End Try
	End Function
	
	Public Overridable Function DoEInvoiceGetEInvoiceReportDataAsync(ByVal DocumentType As String, ByVal DocumentNumber As String) As System.Threading.Tasks.Task(Of Binary) Implements ISmartIMSService_Async.DoEInvoiceGetEInvoiceReportDataAsync
		' Both document arguments are serialized before the task is created.
		Return System.Threading.Tasks.Task(Of Binary).Factory.FromAsync(BeginDoEInvoiceGetEInvoiceReportData(DocumentType, DocumentNumber, Nothing, Nothing), AddressOf EndDoEInvoiceGetEInvoiceReportData)
	End Function
	
	#End Region
	
	#Region "Async DoEInvoiceGetDocumentStatus"
	
	''' <summary>
	''' Builds a status request for one document, identified by type and number. Like the other
	''' Begin methods, it returns an IAsyncResult that carries the message.
	''' </summary>
	Public Overridable Function BeginDoEInvoiceGetDocumentStatus(ByVal DocumentType As String, ByVal DocumentNumber As String, ByVal ___Callback As AsyncCallback, ByVal ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginDoEInvoiceGetDocumentStatus
		Dim __Msg As IMessage = ___GetMessage()
		Try
			__Msg.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceGetDocumentStatus")
			' The same DocumentType and DocumentNumber key pair identifies the document here as in
			' the two DoEInvoice calls above.
			__Msg.WriteAnsiString("DocumentType", DocumentType)
			__Msg.WriteAnsiString("DocumentNumber", DocumentNumber)
			__Msg.FinalizeMessage()
			' The returned IAsyncResult keeps the message alive until it is passed to
			' ___ClearMessage.
			Return ClientChannel.AsyncDispatch(__Msg, ___Callback, ___UserData)
		Catch __Exception As Exception
			___ClearMessage(__Msg)
			Throw __Exception
		End Try
	End Function
	
	#End Region
	
	#End Region
	
End Class

End Namespace
