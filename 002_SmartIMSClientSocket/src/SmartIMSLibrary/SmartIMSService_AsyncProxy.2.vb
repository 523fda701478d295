' Client-side asynchronous calls to a remote SmartIMSLibrary service, where each call is a request
' without parameters and the reply holds a single typed value in a field named "Result". For each
' operation, a Begin method builds a request message that names the library, the proxy's active
' interface and the operation, then hands it to the client channel for asynchronous dispatch. The
' matching End method takes the same message back out of the returned IAsyncResult, reads the
' typed value and releases the message. The ...Async methods join each pair into a Task through
' Task.Factory.FromAsync. A message that was dispatched successfully is released in End, not in
' Begin, so each Begin result should be passed to exactly one End.
Imports Atp.Ftp
Imports System
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Attributes.ServiceFeatures
Imports RemObjects.SDK
Imports RemObjects.SDK.Types
Imports UltimateZip
Imports DevExpress.Data.Helpers
Imports SmartAccLibrary

Namespace SmartIMSLibrary
	Partial Public Class SmartIMSService_AsyncProxy
		Inherits RemObjects.DataAbstract.Server.DataAbstractService_AsyncProxy
		Implements ISmartIMSService_Async

		''' <summary>
		''' Turns the product-licence user-count call into a Task(Of Integer). The Begin call is
		''' evaluated as an argument, so it runs inside this method. A failure while building or
		''' dispatching the request is therefore thrown here, not stored in the returned task.
		''' </summary>
		Public Overridable Function CheckProductLicenseUserCountAsync() As Task(Of Integer) Implements ISmartIMSService_Async.CheckProductLicenseUserCountAsync

			' FromAsync calls the End delegate once the IAsyncResult completes. An exception
			' thrown by End, such as a failed read of the reply, faults the task instead of being
			' thrown to the caller.
			Return Task(Of Integer).Factory.FromAsync(BeginCheckProductLicenseUserCount(Nothing, Nothing), AddressOf EndCheckProductLicenseUserCount)

		End Function


		''' <summary>
		''' Starts the business-intelligence allowance check. Nothing is written into the request
		''' besides its address, so the operation name alone tells the server what to answer. The
		''' callback and user data go straight to the channel and may be Nothing, as the Task
		''' wrapper below passes.
		''' </summary>
		Public Overridable Function BeginCheckProductAllow_Business_Intelligence(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Business_Intelligence
			' The message is obtained before the Try. As a result, the Catch only runs once a
			' message exists that it can release.
			Dim ___message As IMessage = ___GetMessage()
			Try
				' The library name, the proxy's current interface name and the operation name
				' together address the remote method. ActiveInterfaceName is read on every call,
				' so changing it on the proxy redirects later requests.
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_Business_Intelligence")
				' The message must be finalized after all request data is written and before
				' dispatch. With no parameters here, finalizing directly follows initialization.
				___message.FinalizeMessage()
				' On success, the message travels inside the returned IAsyncResult and is no
				' longer released by this method. The End method recovers it through
				' IClientAsyncResult.Message.
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				' Released only on failure. If initialization, finalization or dispatch throws, no
				' IAsyncResult is returned, so no End call can reach this message and this is the
				' last place to clear it.
				___ClearMessage(___message)
				' The exception is passed on to the caller after cleanup. When called through the
				' Task wrapper, it surfaces from the ...Async call itself.
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Finishes the call started by BeginCheckProductAllow_Business_Intelligence. The argument
		''' must be the IAsyncResult that Begin returned. An object that does not implement
		''' IClientAsyncResult fails the DirectCast with an InvalidCastException before anything is
		''' read.
		''' </summary>
		Public Overridable Function EndCheckProductAllow_Business_Intelligence(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Business_Intelligence
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				' If reading the Boolean field throws, the exception still propagates, but only
				' after the Finally below has released the message.
				Return ___message.ReadBoolean("Result")

			Finally
				' This Finally releases the message on both success and failure, completing the
				' hand-over of ownership that began in Begin.
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' The Task(Of Boolean) completes with whatever the End method returns. For example, a
		''' reply whose Result field holds True yields a task whose Result is True.
		''' </summary>
		Public Overridable Function CheckProductAllow_Business_IntelligenceAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_Business_IntelligenceAsync

			Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_Business_Intelligence(Nothing, Nothing), AddressOf EndCheckProductAllow_Business_Intelligence)

		End Function

		''' <summary>
		''' Promotion allowance check, built exactly like the business-intelligence check except for
		''' the operation string. The string is a plain literal, so renaming the remote method means
		''' editing it here as well.
		''' </summary>
		Public Overridable Function BeginCheckProductAllow_Promotion(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductAllow_Promotion
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductAllow_Promotion")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Reads the Boolean flag from the reply. The message is cleared whether or not the read
		''' succeeds.
		''' </summary>
		Public Overridable Function EndCheckProductAllow_Promotion(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductAllow_Promotion
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadBoolean("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' BeginCheckProductAllow_Promotion runs immediately. FromAsync later hands its
		''' IAsyncResult to EndCheckProductAllow_Promotion when the call completes.
		''' </summary>
		Public Overridable Function CheckProductAllow_PromotionAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductAllow_PromotionAsync

			Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductAllow_Promotion(Nothing, Nothing), AddressOf EndCheckProductAllow_Promotion)

		End Function


		''' <summary>
		''' Starts the product-block check, the third Boolean query that takes no input.
		''' </summary>
		Public Overridable Function BeginCheckProductIsBlock(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductIsBlock
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductIsBlock")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' A False result and a failed call are different outcomes: failure appears as an
		''' exception, never as False returned from this method.
		''' </summary>
		Public Overridable Function EndCheckProductIsBlock(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckProductIsBlock
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadBoolean("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' The awaiting code receives the block flag, or an exception if the End method throws.
		''' </summary>
		Public Overridable Function CheckProductIsBlockAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckProductIsBlockAsync

			Return Task(Of Boolean).Factory.FromAsync(BeginCheckProductIsBlock(Nothing, Nothing), AddressOf EndCheckProductIsBlock)

		End Function

		''' <summary>
		''' Requests the date associated with the product block. The request is shaped like the
		''' others, and only the reply type differs.
		''' </summary>
		Public Overridable Function BeginCheckProductBlockFromDate(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductBlockFromDate
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductBlockFromDate")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' The reply field is read with ReadDateTime rather than ReadBoolean. Since DateTime is a
		''' value type, the method always returns a DateTime and never Nothing.
		''' </summary>
		Public Overridable Function EndCheckProductBlockFromDate(___AsyncResult As IAsyncResult) As DateTime Implements ISmartIMSService_Async.EndCheckProductBlockFromDate
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadDateTime("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task(Of DateTime) form. The generic type must match the End method's return type, or the
		''' AddressOf conversion would not compile.
		''' </summary>
		Public Overridable Function CheckProductBlockFromDateAsync() As Task(Of DateTime) Implements ISmartIMSService_Async.CheckProductBlockFromDateAsync

			Return Task(Of DateTime).Factory.FromAsync(BeginCheckProductBlockFromDate(Nothing, Nothing), AddressOf EndCheckProductBlockFromDate)

		End Function

		''' <summary>
		''' Requests the text shown for a product block.
		''' </summary>
		Public Overridable Function BeginCheckProductBlockMessage(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckProductBlockMessage
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckProductBlockMessage")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' The caller receives the string exactly as ReadAnsiString produces it. This method adds
		''' no trimming or Nothing check.
		''' </summary>
		Public Overridable Function EndCheckProductBlockMessage(___AsyncResult As IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckProductBlockMessage
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				' Every string-returning End in this class reads its field through ReadAnsiString.
				' None of them uses a different string reader.
				Return ___message.ReadAnsiString("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' The Task(Of String) completes with the block message string from the reply.
		''' </summary>
		Public Overridable Function CheckProductBlockMessageAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckProductBlockMessageAsync

			Return Task(Of String).Factory.FromAsync(BeginCheckProductBlockMessage(Nothing, Nothing), AddressOf EndCheckProductBlockMessage)

		End Function


		''' <summary>
		''' Starts the cover subscription check, another Boolean query that takes no parameters.
		''' </summary>
		Public Overridable Function BeginCheckCoverIsSubscribe(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckCoverIsSubscribe
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckCoverIsSubscribe")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Returns the Boolean read from the Result field. The DirectCast and the release in
		''' Finally follow the same rules as the other End methods.
		''' </summary>
		Public Overridable Function EndCheckCoverIsSubscribe(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckCoverIsSubscribe
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadBoolean("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Wraps the subscription check. Because Nothing is passed as the callback, completion is
		''' tracked only through the returned Task.
		''' </summary>
		Public Overridable Function CheckCoverIsSubscribeAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckCoverIsSubscribeAsync

			Return Task(Of Boolean).Factory.FromAsync(BeginCheckCoverIsSubscribe(Nothing, Nothing), AddressOf EndCheckCoverIsSubscribe)

		End Function

		''' <summary>
		''' Starts the request for the cover serial key string.
		''' </summary>
		Public Overridable Function BeginCheckCoverSerialKey(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckCoverSerialKey
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckCoverSerialKey")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Returns the key string read through the ANSI-string reader. The message is released
		''' after the read, even if the read throws.
		''' </summary>
		Public Overridable Function EndCheckCoverSerialKey(___AsyncResult As IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckCoverSerialKey
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadAnsiString("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task(Of String) wrapper for the serial key.
		''' </summary>
		Public Overridable Function CheckCoverSerialKeyAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckCoverSerialKeyAsync

			Return Task(Of String).Factory.FromAsync(BeginCheckCoverSerialKey(Nothing, Nothing), AddressOf EndCheckCoverSerialKey)

		End Function

		''' <summary>
		''' Starts the request for the cover activation date.
		''' </summary>
		Public Overridable Function BeginCheckCoverActivateDate(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckCoverActivateDate
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckCoverActivateDate")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Reads the activation date as a DateTime. It pairs with the expiry date and
		''' days-to-expire queries below, which are separate round trips.
		''' </summary>
		Public Overridable Function EndCheckCoverActivateDate(___AsyncResult As IAsyncResult) As DateTime Implements ISmartIMSService_Async.EndCheckCoverActivateDate
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadDateTime("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Each Task form sends one request. Awaiting the activation date, the expiry date and the
		''' days to expire together therefore means three dispatches through ClientChannel.
		''' </summary>
		Public Overridable Function CheckCoverActivateDateAsync() As Task(Of DateTime) Implements ISmartIMSService_Async.CheckCoverActivateDateAsync

			Return Task(Of DateTime).Factory.FromAsync(BeginCheckCoverActivateDate(Nothing, Nothing), AddressOf EndCheckCoverActivateDate)

		End Function

		''' <summary>
		''' Starts the cover expiry date request.
		''' </summary>
		Public Overridable Function BeginCheckCoverExpiryDate(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckCoverExpiryDate
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckCoverExpiryDate")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Reads the expiry date as a DateTime from the reply's Result field.
		''' </summary>
		Public Overridable Function EndCheckCoverExpiryDate(___AsyncResult As IAsyncResult) As DateTime Implements ISmartIMSService_Async.EndCheckCoverExpiryDate
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadDateTime("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task(Of DateTime) wrapper for the expiry date.
		''' </summary>
		Public Overridable Function CheckCoverExpiryDateAsync() As Task(Of DateTime) Implements ISmartIMSService_Async.CheckCoverExpiryDateAsync

			Return Task(Of DateTime).Factory.FromAsync(BeginCheckCoverExpiryDate(Nothing, Nothing), AddressOf EndCheckCoverExpiryDate)

		End Function

		''' <summary>
		''' Starts the request for the number of days until the cover expires.
		''' </summary>
		Public Overridable Function BeginCheckCoverDaysToExpire(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckCoverDaysToExpire
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckCoverDaysToExpire")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Reads a 32-bit integer with no range check. For example, if the reply carries 30, this
		''' returns 30, and a negative value is returned unchanged.
		''' </summary>
		Public Overridable Function EndCheckCoverDaysToExpire(___AsyncResult As IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckCoverDaysToExpire
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadInt32("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' The integer from EndCheckCoverDaysToExpire becomes the task's result. For example, 30 in
		''' the reply completes the task with 30.
		''' </summary>
		Public Overridable Function CheckCoverDaysToExpireAsync() As Task(Of Integer) Implements ISmartIMSService_Async.CheckCoverDaysToExpireAsync

			Return Task(Of Integer).Factory.FromAsync(BeginCheckCoverDaysToExpire(Nothing, Nothing), AddressOf EndCheckCoverDaysToExpire)

		End Function

		''' <summary>
		''' Starts the cover year-version request, which also returns an Int32.
		''' </summary>
		Public Overridable Function BeginCheckCoverYearVersion(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckCoverYearVersion
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckCoverYearVersion")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Returns the year-version integer exactly as read. Any interpretation of the number is
		''' left to the caller.
		''' </summary>
		Public Overridable Function EndCheckCoverYearVersion(___AsyncResult As IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckCoverYearVersion
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadInt32("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task(Of Integer) wrapper for the year version.
		''' </summary>
		Public Overridable Function CheckCoverYearVersionAsync() As Task(Of Integer) Implements ISmartIMSService_Async.CheckCoverYearVersionAsync

			Return Task(Of Integer).Factory.FromAsync(BeginCheckCoverYearVersion(Nothing, Nothing), AddressOf EndCheckCoverYearVersion)

		End Function


		''' <summary>
		''' First of six service-provider queries that return strings: name, contact person,
		''' telephone, fax, email and web site. They share one shape and differ only in the
		''' operation literal.
		''' </summary>
		Public Overridable Function BeginCheckServiceProviderName(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckServiceProviderName
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckServiceProviderName")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Returns the provider name from the reply.
		''' </summary>
		Public Overridable Function EndCheckServiceProviderName(___AsyncResult As IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckServiceProviderName
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadAnsiString("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task(Of String) wrapper for the provider name.
		''' </summary>
		Public Overridable Function CheckServiceProviderNameAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckServiceProviderNameAsync

			Return Task(Of String).Factory.FromAsync(BeginCheckServiceProviderName(Nothing, Nothing), AddressOf EndCheckServiceProviderName)

		End Function

		''' <summary>
		''' Starts the contact-person request.
		''' </summary>
		Public Overridable Function BeginCheckServiceProviderContactPerson(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckServiceProviderContactPerson
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckServiceProviderContactPerson")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Reads the contact person string and releases the message.
		''' </summary>
		Public Overridable Function EndCheckServiceProviderContactPerson(___AsyncResult As IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckServiceProviderContactPerson
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadAnsiString("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task wrapper for the contact person. Its Begin call runs synchronously inside this
		''' method.
		''' </summary>
		Public Overridable Function CheckServiceProviderContactPersonAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckServiceProviderContactPersonAsync

			Return Task(Of String).Factory.FromAsync(BeginCheckServiceProviderContactPerson(Nothing, Nothing), AddressOf EndCheckServiceProviderContactPerson)

		End Function

		''' <summary>
		''' Starts the telephone request.
		''' </summary>
		Public Overridable Function BeginCheckServiceProviderTelephone(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckServiceProviderTelephone
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckServiceProviderTelephone")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Returns the telephone string unchanged. Nothing here parses or validates the format.
		''' </summary>
		Public Overridable Function EndCheckServiceProviderTelephone(___AsyncResult As IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckServiceProviderTelephone
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadAnsiString("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task wrapper for the telephone string.
		''' </summary>
		Public Overridable Function CheckServiceProviderTelephoneAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckServiceProviderTelephoneAsync

			Return Task(Of String).Factory.FromAsync(BeginCheckServiceProviderTelephone(Nothing, Nothing), AddressOf EndCheckServiceProviderTelephone)

		End Function

		''' <summary>
		''' Starts the fax request.
		''' </summary>
		Public Overridable Function BeginCheckServiceProviderFax(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckServiceProviderFax
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckServiceProviderFax")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Reads the fax string from the Result field.
		''' </summary>
		Public Overridable Function EndCheckServiceProviderFax(___AsyncResult As IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckServiceProviderFax
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadAnsiString("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task wrapper for the fax string.
		''' </summary>
		Public Overridable Function CheckServiceProviderFaxAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckServiceProviderFaxAsync

			Return Task(Of String).Factory.FromAsync(BeginCheckServiceProviderFax(Nothing, Nothing), AddressOf EndCheckServiceProviderFax)

		End Function

		''' <summary>
		''' Starts the provider email request.
		''' </summary>
		Public Overridable Function BeginCheckServiceProviderEmail(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckServiceProviderEmail
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckServiceProviderEmail")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Returns the email string as received. No address validation is done here.
		''' </summary>
		Public Overridable Function EndCheckServiceProviderEmail(___AsyncResult As IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckServiceProviderEmail
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadAnsiString("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task wrapper for the provider email.
		''' </summary>
		Public Overridable Function CheckServiceProviderEmailAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckServiceProviderEmailAsync

			Return Task(Of String).Factory.FromAsync(BeginCheckServiceProviderEmail(Nothing, Nothing), AddressOf EndCheckServiceProviderEmail)

		End Function

		''' <summary>
		''' Starts the provider web-site request.
		''' </summary>
		Public Overridable Function BeginCheckServiceProviderWebSite(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckServiceProviderWebSite
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckServiceProviderWebSite")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Reads the provider web-site string.
		''' </summary>
		Public Overridable Function EndCheckServiceProviderWebSite(___AsyncResult As IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckServiceProviderWebSite
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadAnsiString("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task wrapper for the provider web site.
		''' </summary>
		Public Overridable Function CheckServiceProviderWebSiteAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckServiceProviderWebSiteAsync

			Return Task(Of String).Factory.FromAsync(BeginCheckServiceProviderWebSite(Nothing, Nothing), AddressOf EndCheckServiceProviderWebSite)

		End Function

		''' <summary>
		''' Starts a separate web-site query that uses its own operation name, distinct from
		''' CheckServiceProviderWebSite.
		''' </summary>
		Public Overridable Function BeginCheckSmartAccWebSite(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckSmartAccWebSite
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckSmartAccWebSite")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Returns the web-site string read through the ANSI-string reader.
		''' </summary>
		Public Overridable Function EndCheckSmartAccWebSite(___AsyncResult As IAsyncResult) As String Implements ISmartIMSService_Async.EndCheckSmartAccWebSite
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadAnsiString("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task wrapper for this web-site query.
		''' </summary>
		Public Overridable Function CheckSmartAccWebSiteAsync() As Task(Of String) Implements ISmartIMSService_Async.CheckSmartAccWebSiteAsync

			Return Task(Of String).Factory.FromAsync(BeginCheckSmartAccWebSite(Nothing, Nothing), AddressOf EndCheckSmartAccWebSite)

		End Function


		''' <summary>
		''' Starts the Boolean check of whether the cover date is valid. The check runs on the
		''' server, and only its verdict is returned.
		''' </summary>
		Public Overridable Function BeginCheckCoverDateIsValid(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckCoverDateIsValid
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckCoverDateIsValid")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Returns the server's verdict unchanged. The activation and expiry dates fetched above
		''' are not compared here.
		''' </summary>
		Public Overridable Function EndCheckCoverDateIsValid(___AsyncResult As IAsyncResult) As Boolean Implements ISmartIMSService_Async.EndCheckCoverDateIsValid
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadBoolean("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task(Of Boolean) wrapper for the cover-date validity check.
		''' </summary>
		Public Overridable Function CheckCoverDateIsValidAsync() As Task(Of Boolean) Implements ISmartIMSService_Async.CheckCoverDateIsValidAsync

			Return Task(Of Boolean).Factory.FromAsync(BeginCheckCoverDateIsValid(Nothing, Nothing), AddressOf EndCheckCoverDateIsValid)

		End Function


		''' <summary>
		''' Starts the general licence check, whose result is an integer rather than a Boolean.
		''' </summary>
		Public Overridable Function BeginCheckLicense(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicense
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckLicense")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function

		''' <summary>
		''' Reads the licence result as an Int32 and returns it without mapping it to any other
		''' value.
		''' </summary>
		Public Overridable Function EndCheckLicense(___AsyncResult As IAsyncResult) As Integer Implements ISmartIMSService_Async.EndCheckLicense
			Dim ___message As IMessage = DirectCast(___AsyncResult, IClientAsyncResult).Message
			Try
				Return ___message.ReadInt32("Result")

			Finally
				___ClearMessage(___message)
			End Try
		End Function

		''' <summary>
		''' Task(Of Integer) wrapper for the licence check. The task completes with the integer from
		''' the reply.
		''' </summary>
		Public Overridable Function CheckLicenseAsync() As Task(Of Integer) Implements ISmartIMSService_Async.CheckLicenseAsync

			Return Task(Of Integer).Factory.FromAsync(BeginCheckLicense(Nothing, Nothing), AddressOf EndCheckLicense)

		End Function

		''' <summary>
		''' Starts the licence user-count request, using an operation string distinct from
		''' CheckProductLicenseUserCount. Message handling matches every other Begin here: the
		''' message is released in Catch on failure, and on success it is carried inside the
		''' returned IAsyncResult.
		''' </summary>
		Public Overridable Function BeginCheckLicenseUserCount(___Callback As AsyncCallback, ___UserData As Object) As IAsyncResult Implements ISmartIMSService_Async.BeginCheckLicenseUserCount
			Dim ___message As IMessage = ___GetMessage()
			Try
				___message.InitializeRequestMessage(Me.ClientChannel, "SmartIMSLibrary", Me.ActiveInterfaceName, "CheckLicenseUserCount")
				___message.FinalizeMessage()
				Return Me.ClientChannel.AsyncDispatch(___message, ___Callback, ___UserData)
			Catch ___ex As Exception
				___ClearMessage(___message)
				Throw ___ex
			End Try
		End Function


	End Class
End Namespace
