' Exposes the remote service's operations to client code as ordinary typed .NET calls, by turning
' each call into a RemObjects SDK request message and reading the typed reply back out of it.
' Every method runs the same fixed sequence: take a message from ___GetMessage, call
' InitializeRequestMessage with the library name, ActiveInterfaceName and the operation's wire
' name, write each argument under its wire name, call FinalizeMessage, Dispatch on ClientChannel,
' read "Result" and any ByRef outputs where the operation has them, and pass the message to
' ___ClearMessage in a Finally block. The class holds no fields of its own; channel, message and
' interface name reach the base proxy through the constructors. No reply is cached, so each call,
' even a single flag check, is one full network round trip. The operations cover ad-hoc SQL and
' data export, server files, licence and feature checks, approval notices, database backup and
' e-invoice records.
Imports System.Xml
Imports RemObjects.SDK
Imports RemObjects.SDK.Types
Imports RemObjects.DataAbstract.Server

Namespace SmartIMSLibrary

    ''' <summary>
    ''' Inheriting DataAbstractService_Proxy gives this class the base proxy's members alongside its
    ''' own operations. Implementing ISmartIMSService lets callers program against the interface, so
    ''' a test double or another transport can replace this class without touching call sites. Every
    ''' operation is Overridable, so a subclass can intercept a single call, for example to log or
    ''' adjust its arguments, and keep the marshalling of all the others.
    ''' </summary>
    Public Class SmartIMSService_Proxy
        Inherits DataAbstractService_Proxy
        Implements ISmartIMSService


        ''' <summary>
        ''' Hands the caller's message format and client channel to the base proxy. Every method
        ''' below dispatches on ClientChannel, which the base exposes, so this pair carries all
        ''' later calls made on the instance.
        ''' </summary>
        Public Sub New(message As RemObjects.SDK.IMessage, clientChannel As RemObjects.SDK.IClientChannel)
            MyBase.New(message, clientChannel)
        End Sub


        ''' <summary>
        ''' Same as the two-argument form, plus an explicit interface name passed to the base.
        ''' Requests are built with ActiveInterfaceName, which the base class supplies, rather than
        ''' with the literal returned by InterfaceName.
        ''' </summary>
        Public Sub New(message As RemObjects.SDK.IMessage, clientChannel As RemObjects.SDK.IClientChannel, interfaceName As String)
            MyBase.New(message, clientChannel, interfaceName)
        End Sub


        ''' <summary>
        ''' Builds the proxy from an existing IRemoteService object instead of a separate message
        ''' and channel, so several proxies can be created from one configured component.
        ''' </summary>
        Public Sub New(remoteService As RemObjects.SDK.IRemoteService)
            MyBase.New(remoteService)
        End Sub


        ''' <summary>
        ''' IRemoteService form with an explicit interface name. It pairs with the
        ''' message-and-channel overload that also takes a name.
        ''' </summary>
        Public Sub New(remoteService As RemObjects.SDK.IRemoteService, interfaceName As String)
            MyBase.New(remoteService, interfaceName)
        End Sub


        ''' <summary>
        ''' Address-only form: the base proxy receives the Uri and has to derive the channel and
        ''' message format from it.
        ''' </summary>
        Public Sub New(uri As System.Uri)
            MyBase.New(uri)
        End Sub


        ''' <summary>
        ''' String form of the Uri overload. The text goes to the base unchanged; this class does no
        ''' parsing or validation of the address.
        ''' </summary>
        Public Sub New(url As String)
            MyBase.New(url)
        End Sub


        ''' <summary>
        ''' Returns the Name of the Remobjects InterfaceService this proxy is bound to.
        ''' </summary>
        Public Overrides ReadOnly Property InterfaceName() As String
            Get
                ' Fixed name of the server-side interface. It has to match the name the service
                ' publishes, because it is the default name under which requests are addressed.
                Return "SmartIMSService"
            End Get
        End Property


        ''' <summary>
        ''' Runs caller-supplied SQL on the server and returns the reply as an opaque Binary.
        ''' aIncludeSchema and aMaxRecords are passed through untouched, so any meaning of a zero or
        ''' negative cap is decided by the server, not here. Unlike the CustomSQLGetXML family, this
        ''' request carries no connection string.
        ''' </summary>
        Public Overridable Function CustomSQLGetData(aSQLText As String, aIncludeSchema As Boolean, aMaxRecords As Integer) As Binary Implements ISmartIMSService.CustomSQLGetData
            ' One message object serves one call: it is taken at entry and must reach
            ' ___ClearMessage in the Finally below on every path, including when Dispatch throws.
            Dim __message As IMessage = ___GetMessage()
            Try
                ' This must be the first call made on the message. The literal "CustomSQLGetData"
                ' is the wire name the server dispatches on, so renaming the VB method is harmless
                ' while editing this string breaks the call.
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CustomSQLGetData")
                ' The SQL text goes as UTF-8, so characters outside the Ansi code page survive the
                ' trip, unlike the Ansi-encoded file names and connection strings used elsewhere
                ' in this class.
                __message.WriteUtf8String("aSQLText", aSQLText)
                __message.WriteBoolean("aIncludeSchema", aIncludeSchema)
                __message.WriteInt32("aMaxRecords", aMaxRecords)
                ' Closes the request after the last Write. Any parameter added to this operation
                ' has to be written between InitializeRequestMessage and this line.
                __message.FinalizeMessage()
                ' Sends the request and waits for the reply, which is then read from the same
                ' message object. An exception raised here skips the Read and goes straight to the
                ' Finally block.
                ClientChannel.Dispatch(__message)
                ' DirectCast lets a Nothing result through as Nothing but throws
                ' InvalidCastException if the deserialised object is not a Binary, so callers must
                ' test for Nothing before using the stream.
                Return DirectCast(__message.Read("Result", GetType(Binary), StreamingFormat.Default), Binary)
            Finally
                ' Runs whether the call returned normally or threw, so the message is released
                ' even after a failed dispatch or a failed cast.
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Sends SQL text, a file name and a connection string to the CompressDataToFile operation
        ''' and returns its Boolean result; a False reply and an exception are the only failure
        ''' signals. The file name and connection string are written as Ansi strings, so a path with
        ''' characters outside the Ansi code page may not arrive intact, while the SQL text goes as
        ''' UTF-8.
        ''' </summary>
        Public Overridable Function CompressDataToFile(aSQLText As String, aFileName As String, aConnectionString As String) As Boolean Implements ISmartIMSService.CompressDataToFile
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CompressDataToFile")
                __message.WriteUtf8String("aSQLText", aSQLText)
                __message.WriteAnsiString("aFileName", aFileName)
                __message.WriteAnsiString("aConnectionString", aConnectionString)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Same shape as CompressDataToFile with one extra Ansi argument, aFileSource, written
        ''' between the file name and the connection string. The write order mirrors the parameter
        ''' order and should be kept when parameters are added.
        ''' </summary>
        Public Overridable Function CompressDataToRecord(aSQLText As String, aFileName As String, aFileSource As String, aConnectionString As String) As Boolean Implements ISmartIMSService.CompressDataToRecord
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CompressDataToRecord")
                __message.WriteUtf8String("aSQLText", aSQLText)
                __message.WriteAnsiString("aFileName", aFileName)
                __message.WriteAnsiString("aFileSource", aFileSource)
                __message.WriteAnsiString("aConnectionString", aConnectionString)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Sends only SQL text and returns an Int32 read from "Result". The proxy does not
        ''' interpret the number, so whether it is a row count or a status code is decided by the
        ''' server and must be matched by callers.
        ''' </summary>
        Public Overridable Function CustomSQLExecuteCommand(aSQLText As String) As Integer Implements ISmartIMSService.CustomSQLExecuteCommand
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CustomSQLExecuteCommand")
                __message.WriteUtf8String("aSQLText", aSQLText)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Takes no arguments and deserialises "Result" as an array of TFileInfo. An empty array
        ''' and Nothing are different values, and DirectCast passes Nothing through, so callers that
        ''' iterate the result should guard against Nothing.
        ''' </summary>
        Public Overridable Function GetFileList() As TFileInfo() Implements ISmartIMSService.GetFileList
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "GetFileList")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return DirectCast(__message.Read("Result", GetType(TFileInfo()), StreamingFormat.Default), TFileInfo())
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Fetches one slice of a named server file. PartNo and PartSize are sent as plain Int32
        ''' values with no range check here, so zero, negative or oversized values reach the server
        ''' unchanged; splitting a file into parts and joining the returned Binary blobs is left to
        ''' the caller.
        ''' </summary>
        Public Overridable Function DownloadFilePart(FileName As String, PartNo As Integer, PartSize As Integer) As Binary Implements ISmartIMSService.DownloadFilePart
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DownloadFilePart")
                ' The file name is written as an Ansi string, as in DownloadFile and RemoveFile,
                ' so all three use the same encoding for the same kind of name.
                __message.WriteAnsiString("FileName", FileName)
                __message.WriteInt32("PartNo", PartNo)
                __message.WriteInt32("PartSize", PartSize)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return DirectCast(__message.Read("Result", GetType(Binary), StreamingFormat.Default), Binary)
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Whole-file counterpart of DownloadFilePart: the entire content arrives in a single
        ''' Binary reply rather than in caller-sized parts, and a Nothing reply passes through
        ''' DirectCast unchanged.
        ''' </summary>
        Public Overridable Function DownloadFile(FileName As String) As Binary Implements ISmartIMSService.DownloadFile
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DownloadFile")
                __message.WriteAnsiString("FileName", FileName)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return DirectCast(__message.Read("Result", GetType(Binary), StreamingFormat.Default), Binary)
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' A Sub with no reply value. Success is signalled only by Dispatch returning without an
        ''' exception, so the caller learns of a failed removal only if the server raises one
        ''' through Dispatch.
        ''' </summary>
        Public Overridable Sub RemoveFile(FileName As String) Implements ISmartIMSService.RemoveFile
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "RemoveFile")
                __message.WriteAnsiString("FileName", FileName)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
            Finally
                ___ClearMessage(__message)
            End Try
        End Sub


        ''' <summary>
        ''' Returns the version text read with ReadWideString, so it is decoded as a Unicode string,
        ''' unlike most text replies in this class, which are read as Ansi.
        ''' </summary>
        Public Overridable Function GetSystemVersion() As String Implements ISmartIMSService.GetSystemVersion
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "GetSystemVersion")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadWideString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Argument-free Boolean licence check. Each call goes to the server, so code that tests
        ''' this in a loop or on every screen refresh adds one round trip per test.
        ''' </summary>
        Public Overridable Function CheckProductIsActivate() As Boolean Implements ISmartIMSService.CheckProductIsActivate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductIsActivate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Reads the reply as an Ansi string. The proxy does no trimming or empty-string handling,
        ''' so any empty or placeholder value reaches the caller exactly as received.
        ''' </summary>
        Public Overridable Function CheckProductRegisteredToCompanyName() As String Implements ISmartIMSService.CheckProductRegisteredToCompanyName
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductRegisteredToCompanyName")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Uses the same Ansi read as CheckProductRegisteredToCompanyName. The two are separate
        ''' round trips, so values fetched back to back can disagree if the server's data changes
        ''' between them.
        ''' </summary>
        Public Overridable Function CheckProductRegisteredToCompanyROC() As String Implements ISmartIMSService.CheckProductRegisteredToCompanyROC
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductRegisteredToCompanyROC")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Returns the serial key text as read from the server. The proxy keeps no copy, so callers
        ''' that need it again must cache it themselves or call again.
        ''' </summary>
        Public Overridable Function CheckProductSerialKey() As String Implements ISmartIMSService.CheckProductSerialKey
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductSerialKey")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Date result from ReadDateTime. Because Date is a value type the method can never return
        ''' Nothing; any "no date" case has to be carried by a particular date value chosen by the
        ''' server.
        ''' </summary>
        Public Overridable Function CheckProductActivationDate() As Date Implements ISmartIMSService.CheckProductActivationDate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductActivationDate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Paired with CheckProductActivationDate. Both are read with ReadDateTime and this class
        ''' makes no time-zone or Kind adjustment, so comparisons with the local clock use the
        ''' values exactly as received.
        ''' </summary>
        Public Overridable Function CheckProductExpiryDate() As Date Implements ISmartIMSService.CheckProductExpiryDate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductExpiryDate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' The answer comes from the server; this class does not derive it from
        ''' CheckProductExpiryDate, so it can differ from a client-side comparison of that date with
        ''' the local clock.
        ''' </summary>
        Public Overridable Function CheckProductIsExpired() As Boolean Implements ISmartIMSService.CheckProductIsExpired
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductIsExpired")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Licence type as Ansi text. The proxy does not map it to an enumeration, so callers
        ''' compare raw strings and must match the server's exact spelling and case.
        ''' </summary>
        Public Overridable Function CheckProductLicenseType() As String Implements ISmartIMSService.CheckProductLicenseType
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductLicenseType")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Argument-free Ansi text reply. Like the other name-style checks it adds nothing beyond
        ''' the read, so an empty string from the server reaches the caller unchanged.
        ''' </summary>
        Public Overridable Function CheckProductCountryName() As String Implements ISmartIMSService.CheckProductCountryName
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductCountryName")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Integer user count read with ReadInt32. It calls a differently named operation from
        ''' CheckLicenseUserCount further down, so the two may return different numbers and one
        ''' cannot stand in for the other.
        ''' </summary>
        Public Overridable Function CheckProductLicenseUserCount() As Integer Implements ISmartIMSService.CheckProductLicenseUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductLicenseUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Feature flag returned as Boolean. Like the other flag checks it sends no arguments, so
        ''' the answer depends only on server-side state.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Business_Intelligence() As Boolean Implements ISmartIMSService.CheckProductAllow_Business_Intelligence
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Business_Intelligence")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Another argument-free Boolean flag. The operation string must match the server exactly,
        ''' including the underscore, for the request to be routed.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Promotion() As Boolean Implements ISmartIMSService.CheckProductAllow_Promotion
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Promotion")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Boolean block state. The related block date and message come from two further calls, so
        ''' a caller showing all three makes three round trips and could observe a state change
        ''' between them.
        ''' </summary>
        Public Overridable Function CheckProductIsBlock() As Boolean Implements ISmartIMSService.CheckProductIsBlock
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductIsBlock")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Always yields some Date or an exception, never Nothing, so this call alone cannot show
        ''' whether a block exists; read it together with CheckProductIsBlock.
        ''' </summary>
        Public Overridable Function CheckProductBlockFromDate() As Date Implements ISmartIMSService.CheckProductBlockFromDate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductBlockFromDate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Block message text read as Ansi and returned unchanged; any formatting or wording is up
        ''' to the server.
        ''' </summary>
        Public Overridable Function CheckProductBlockMessage() As String Implements ISmartIMSService.CheckProductBlockMessage
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductBlockMessage")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Boolean from the CheckCoverIsSubscribe operation. The Cover calls that follow (serial
        ''' key, dates, days, year) each make their own round trip.
        ''' </summary>
        Public Overridable Function CheckCoverIsSubscribe() As Boolean Implements ISmartIMSService.CheckCoverIsSubscribe
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckCoverIsSubscribe")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Ansi text read straight into the return value. It is a separate operation from
        ''' CheckProductSerialKey, so the two keys are fetched independently.
        ''' </summary>
        Public Overridable Function CheckCoverSerialKey() As String Implements ISmartIMSService.CheckCoverSerialKey
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckCoverSerialKey")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Cover activation date read with ReadDateTime. The operation name uses "Activate" where
        ''' the product call uses "Activation", and the string must stay as written to match the
        ''' server.
        ''' </summary>
        Public Overridable Function CheckCoverActivateDate() As Date Implements ISmartIMSService.CheckCoverActivateDate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckCoverActivateDate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Cover expiry date. Its pair, CheckCoverDaysToExpire, returns an Integer from the server
        ''' rather than being computed here from this date.
        ''' </summary>
        Public Overridable Function CheckCoverExpiryDate() As Date Implements ISmartIMSService.CheckCoverExpiryDate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckCoverExpiryDate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Day count read as Int32 with no client-side calculation. Because the server produces it,
        ''' it can differ from subtracting Now from CheckCoverExpiryDate on this machine, for
        ''' example around midnight or under clock skew.
        ''' </summary>
        Public Overridable Function CheckCoverDaysToExpire() As Integer Implements ISmartIMSService.CheckCoverDaysToExpire
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckCoverDaysToExpire")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Year value read as Int32. No range check is made, so zero or any other number the server
        ''' sends is returned as is.
        ''' </summary>
        Public Overridable Function CheckCoverYearVersion() As Integer Implements ISmartIMSService.CheckCoverYearVersion
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckCoverYearVersion")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' First of the six argument-free CheckServiceProvider text calls (name, contact person,
        ''' telephone, fax, e-mail, web site). Each is its own round trip, so filling all six fields
        ''' costs six requests.
        ''' </summary>
        Public Overridable Function CheckServiceProviderName() As String Implements ISmartIMSService.CheckServiceProviderName
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckServiceProviderName")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Second provider text call. The flow is identical to the others and differs only in the
        ''' wire name string, which is what the server routes on.
        ''' </summary>
        Public Overridable Function CheckServiceProviderContactPerson() As String Implements ISmartIMSService.CheckServiceProviderContactPerson
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckServiceProviderContactPerson")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Telephone text read as Ansi. It is a String, so formats and separators arrive exactly as
        ''' the server sends them.
        ''' </summary>
        Public Overridable Function CheckServiceProviderTelephone() As String Implements ISmartIMSService.CheckServiceProviderTelephone
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckServiceProviderTelephone")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Fax text read as Ansi; the proxy adds no validation or formatting.
        ''' </summary>
        Public Overridable Function CheckServiceProviderFax() As String Implements ISmartIMSService.CheckServiceProviderFax
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckServiceProviderFax")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' E-mail text read as Ansi. No address validation happens here, so callers that send mail
        ''' with it should check the format themselves.
        ''' </summary>
        Public Overridable Function CheckServiceProviderEmail() As String Implements ISmartIMSService.CheckServiceProviderEmail
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckServiceProviderEmail")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Last of the provider calls. The web site text is read as Ansi and returned unvalidated,
        ''' so callers opening it as a link should check it first.
        ''' </summary>
        Public Overridable Function CheckServiceProviderWebSite() As String Implements ISmartIMSService.CheckServiceProviderWebSite
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckServiceProviderWebSite")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Argument-free Ansi text call, separate from CheckServiceProviderWebSite and routed under
        ''' its own wire name.
        ''' </summary>
        Public Overridable Function CheckSmartAccWebSite() As String Implements ISmartIMSService.CheckSmartAccWebSite
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckSmartAccWebSite")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Boolean validity check decided by the server. No client date is sent, so nothing from
        ''' this machine's clock takes part in the answer.
        ''' </summary>
        Public Overridable Function CheckCoverDateIsValid() As Boolean Implements ISmartIMSService.CheckCoverDateIsValid
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckCoverDateIsValid")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Returns an Int32 result. The proxy does not map it to named states, so the meaning of
        ''' particular values is defined by the server and must be matched by callers.
        ''' </summary>
        Public Overridable Function CheckLicense() As Integer Implements ISmartIMSService.CheckLicense
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicense")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' User count as Int32 under the CheckLicenseUserCount wire name, which differs from
        ''' CheckProductLicenseUserCount above.
        ''' </summary>
        Public Overridable Function CheckLicenseUserCount() As Integer Implements ISmartIMSService.CheckLicenseUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Declared As DateTime rather than Date; in VB these are the same type, so it behaves
        ''' exactly like the other Date-returning calls.
        ''' </summary>
        Public Overridable Function CheckLicenseExpiryDate() As DateTime Implements ISmartIMSService.CheckLicenseExpiryDate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseExpiryDate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Deserialises an array of TUserInfo records; GetSessionUserStringList instead returns a
        ''' single UTF-8 string. A Nothing reply passes through DirectCast, so guard before
        ''' iterating.
        ''' </summary>
        Public Overridable Function GetSessionUserList() As TUserInfo() Implements ISmartIMSService.GetSessionUserList
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "GetSessionUserList")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return DirectCast(__message.Read("Result", GetType(TUserInfo()), StreamingFormat.Default), TUserInfo())
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Single string reply read with ReadUtf8String. Splitting it into entries is left to the
        ''' caller, since the proxy returns the text unparsed.
        ''' </summary>
        Public Overridable Function GetSessionUserStringList() As String Implements ISmartIMSService.GetSessionUserStringList
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "GetSessionUserStringList")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadUtf8String("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Sub with one argument and no reply value. The transaction ID is written as a wide string
        ''' and nothing is read back, so only an exception from Dispatch signals failure.
        ''' </summary>
        Public Overridable Sub SendRequestForApproval(aTransactionID As String) Implements ISmartIMSService.SendRequestForApproval
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "SendRequestForApproval")
                __message.WriteWideString("aTransactionID", aTransactionID)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
            Finally
                ___ClearMessage(__message)
            End Try
        End Sub


        ''' <summary>
        ''' Same flow as SendRequestForApproval under a different wire name. The ID goes through
        ''' WriteWideString, so non-Ansi characters in it are kept.
        ''' </summary>
        Public Overridable Sub SendRequestForApprovalForSupplierCreditLimit(aTransactionID As String) Implements ISmartIMSService.SendRequestForApprovalForSupplierCreditLimit
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "SendRequestForApprovalForSupplierCreditLimit")
                __message.WriteWideString("aTransactionID", aTransactionID)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
            Finally
                ___ClearMessage(__message)
            End Try
        End Sub


        ''' <summary>
        ''' Shares the shape of SendRequestForApproval: one wide-string ID, no reply value; only the
        ''' wire name differs.
        ''' </summary>
        Public Overridable Sub SendRespondForApproval(aTransactionID As String) Implements ISmartIMSService.SendRespondForApproval
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "SendRespondForApproval")
                __message.WriteWideString("aTransactionID", aTransactionID)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
            Finally
                ___ClearMessage(__message)
            End Try
        End Sub


        ''' <summary>
        ''' Fourth of the ID-only Subs. All four share one argument shape, so passing an ID to the
        ''' wrong one is not caught here and depends entirely on the server's checks.
        ''' </summary>
        Public Overridable Sub SendRespondForApprovalForSupplierCreditLimit(aTransactionID As String) Implements ISmartIMSService.SendRespondForApprovalForSupplierCreditLimit
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "SendRespondForApprovalForSupplierCreditLimit")
                __message.WriteWideString("aTransactionID", aTransactionID)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
            Finally
                ___ClearMessage(__message)
            End Try
        End Sub


        ''' <summary>
        ''' Runs SQL against a caller-supplied connection string and returns the reply read by
        ''' ReadXml as an XmlNode. The node is whatever the server sent, so callers should not
        ''' assume a particular root element.
        ''' </summary>
        Public Overridable Function CustomSQLGetXML(aSQLText As String, aConnectionString As String) As XmlNode Implements ISmartIMSService.CustomSQLGetXML
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CustomSQLGetXML")
                __message.WriteUtf8String("aSQLText", aSQLText)
                ' The connection string is written as Ansi while the SQL text beside it goes as
                ' UTF-8; the two encodings apply to the two arguments independently.
                __message.WriteAnsiString("aConnectionString", aConnectionString)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadXml("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Same inputs as CustomSQLGetXML, but the reply is read with ReadWideString, so the caller
        ''' receives the XML as raw text and must parse it to get nodes.
        ''' </summary>
        Public Overridable Function CustomSQLGetXMLString(aSQLText As String, aConnectionString As String) As String Implements ISmartIMSService.CustomSQLGetXMLString
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CustomSQLGetXMLString")
                __message.WriteUtf8String("aSQLText", aSQLText)
                __message.WriteAnsiString("aConnectionString", aConnectionString)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadWideString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Same two inputs as the XML calls. The reply is a wide string, and since nothing is
        ''' parsed here its format is whatever the server returns.
        ''' </summary>
        Public Overridable Function CustomSQLClientCommand(aSQLText As String, aConnectionString As String) As String Implements ISmartIMSService.CustomSQLClientCommand
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CustomSQLClientCommand")
                __message.WriteUtf8String("aSQLText", aSQLText)
                __message.WriteAnsiString("aConnectionString", aConnectionString)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadWideString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' First of twelve Int32 count calls, one for each of STD, PRO, ENT and LITE combined with
        ''' Accounting, Inventory and Full. Each is its own round trip, so reading the whole table
        ''' costs twelve requests.
        ''' </summary>
        Public Overridable Function CheckLicenseSTDAccountingUserCount() As Integer Implements ISmartIMSService.CheckLicenseSTDAccountingUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseSTDAccountingUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' STD inventory count. Like its siblings it reads "Result" as Int32 and returns it without
        ''' range checks.
        ''' </summary>
        Public Overridable Function CheckLicenseSTDInventoryUserCount() As Integer Implements ISmartIMSService.CheckLicenseSTDInventoryUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseSTDInventoryUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' STD full count. The number is returned exactly as read, so a zero from the server
        ''' reaches the caller as zero rather than as an error.
        ''' </summary>
        Public Overridable Function CheckLicenseSTDFullUserCount() As Integer Implements ISmartIMSService.CheckLicenseSTDFullUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseSTDFullUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' PRO accounting count. This group is independent of the STD calls; summing across groups,
        ''' if needed, is left to callers.
        ''' </summary>
        Public Overridable Function CheckLicensePROAccountingUserCount() As Integer Implements ISmartIMSService.CheckLicensePROAccountingUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicensePROAccountingUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' PRO inventory count. The operation string embeds both group and area, so a typo in it
        ''' would not match any operation on the server.
        ''' </summary>
        Public Overridable Function CheckLicensePROInventoryUserCount() As Integer Implements ISmartIMSService.CheckLicensePROInventoryUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicensePROInventoryUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' PRO full count, returned unchanged with no caching between calls.
        ''' </summary>
        Public Overridable Function CheckLicensePROFullUserCount() As Integer Implements ISmartIMSService.CheckLicensePROFullUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicensePROFullUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' ENT accounting count read with ReadInt32 after Dispatch; an exception at either step
        ''' goes straight to the Finally block.
        ''' </summary>
        Public Overridable Function CheckLicenseENTAccountingUserCount() As Integer Implements ISmartIMSService.CheckLicenseENTAccountingUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseENTAccountingUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' ENT inventory count. Calling it twice makes two round trips and may give two different
        ''' answers if the server's data changes.
        ''' </summary>
        Public Overridable Function CheckLicenseENTInventoryUserCount() As Integer Implements ISmartIMSService.CheckLicenseENTInventoryUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseENTInventoryUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' ENT full count; an Integer reply, so values wider than 32 bits cannot come back through
        ''' this call.
        ''' </summary>
        Public Overridable Function CheckLicenseENTFullUserCount() As Integer Implements ISmartIMSService.CheckLicenseENTFullUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseENTFullUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' LITE accounting count. It is a different wire name from
        ''' CheckProductLiteAccountingUserCount near the end of the class, so the two are distinct
        ''' operations.
        ''' </summary>
        Public Overridable Function CheckLicenseLITEAccountingUserCount() As Integer Implements ISmartIMSService.CheckLicenseLITEAccountingUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseLITEAccountingUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' LITE inventory count; same flow as the other eleven counts, differing only in the
        ''' operation string.
        ''' </summary>
        Public Overridable Function CheckLicenseLITEInventoryUserCount() As Integer Implements ISmartIMSService.CheckLicenseLITEInventoryUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseLITEInventoryUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Last of the twelve counts. Adding a new group or area means a new method with its own
        ''' wire name; nothing here is parameterised.
        ''' </summary>
        Public Overridable Function CheckLicenseLITEFullUserCount() As Integer Implements ISmartIMSService.CheckLicenseLITEFullUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckLicenseLITEFullUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Argument-free Boolean flag read with ReadBoolean; each flag check is routed only by its
        ''' operation string.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Stock_Matrix() As Boolean Implements ISmartIMSService.CheckProductAllow_Stock_Matrix
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Stock_Matrix")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Another feature flag. Because it returns a plain Boolean, the caller cannot tell "not
        ''' licensed" from "feature absent" unless the server folds both into False.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Serial_Number() As Boolean Implements ISmartIMSService.CheckProductAllow_Serial_Number
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Serial_Number")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Boolean flag under its own wire name, with no client-side caching, so two calls may
        ''' disagree if the server's state changes.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Subsidiary_Company() As Boolean Implements ISmartIMSService.CheckProductAllow_Subsidiary_Company
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Subsidiary_Company")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Feature flag; the proxy sends no arguments, so the answer cannot depend on which user or
        ''' document the caller has in hand.
        ''' </summary>
        Public Overridable Function CheckProductAllow_PurchaseGroupControl() As Boolean Implements ISmartIMSService.CheckProductAllow_PurchaseGroupControl
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_PurchaseGroupControl")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Boolean flag; a failure in Dispatch surfaces as an exception, never as False, so callers
        ''' should not treat an exception as "not allowed" by accident.
        ''' </summary>
        Public Overridable Function CheckProductAllow_PurchaseRequestControl() As Boolean Implements ISmartIMSService.CheckProductAllow_PurchaseRequestControl
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_PurchaseRequestControl")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Argument-free flag, read and returned with no transformation.
        ''' </summary>
        Public Overridable Function CheckProductAllow_LocationControl() As Boolean Implements ISmartIMSService.CheckProductAllow_LocationControl
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_LocationControl")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Feature flag; the underscore and casing in the wire name must stay exactly as the server
        ''' defines them.
        ''' </summary>
        Public Overridable Function CheckProductAllow_AdvanceMultiCurrency() As Boolean Implements ISmartIMSService.CheckProductAllow_AdvanceMultiCurrency
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_AdvanceMultiCurrency")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' First of ten argument-free marketplace flags, each a Boolean under its own wire name. A
        ''' caller that checks them all makes ten requests.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceShopify() As Boolean Implements ISmartIMSService.CheckProductAllow_MarketplaceShopify
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_MarketplaceShopify")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Second marketplace flag; same flow, distinct operation string.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceSmartShoppe() As Boolean Implements ISmartIMSService.CheckProductAllow_MarketplaceSmartShoppe
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_MarketplaceSmartShoppe")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Marketplace flag; it shares nothing with its neighbours except the code shape, so each
        ''' answer is independent.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceLazada() As Boolean Implements ISmartIMSService.CheckProductAllow_MarketplaceLazada
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_MarketplaceLazada")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Marketplace flag read with ReadBoolean after Dispatch.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceShopee() As Boolean Implements ISmartIMSService.CheckProductAllow_MarketplaceShopee
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_MarketplaceShopee")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Marketplace flag whose wire name contains digits; the string must be kept exactly as
        ''' written.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Marketplace11Street() As Boolean Implements ISmartIMSService.CheckProductAllow_Marketplace11Street
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Marketplace11Street")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Marketplace flag. Its store count and expiry date, if any, are separate calls further
        ''' down.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceSiteGiant() As Boolean Implements ISmartIMSService.CheckProductAllow_MarketplaceSiteGiant
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_MarketplaceSiteGiant")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Marketplace flag for an online store; the store count and expiry date come from the
        ''' CheckDynaMod_Online_Store calls below.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceOnlineStore() As Boolean Implements ISmartIMSService.CheckProductAllow_MarketplaceOnlineStore
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_MarketplaceOnlineStore")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' First of three tier flags under one prefix (Basic, Plus, Premium). They are independent
        ''' Booleans, so the proxy does not stop the server from reporting several as True at once.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceShoppe2GoBasic() As Boolean Implements ISmartIMSService.CheckProductAllow_MarketplaceShoppe2GoBasic
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_MarketplaceShoppe2GoBasic")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Middle tier flag of the three; read on its own with no link to the others in this class.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceShoppe2GoPlus() As Boolean Implements ISmartIMSService.CheckProductAllow_MarketplaceShoppe2GoPlus
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_MarketplaceShoppe2GoPlus")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Last of the three tier flags and of the marketplace run.
        ''' </summary>
        Public Overridable Function CheckProductAllow_MarketplaceShoppe2GoPremium() As Boolean Implements ISmartIMSService.CheckProductAllow_MarketplaceShoppe2GoPremium
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_MarketplaceShoppe2GoPremium")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Requests a backup for the named connection and returns the server's success flag, plus
        ''' the backup file name and an error text through ByRef parameters. Only ConnectionName is
        ''' sent; the values the caller puts in DatabaseFileName and ErrorMessage on entry are
        ''' ignored and overwritten.
        ''' </summary>
        Public Overridable Function BackupDatabase(ConnectionName As String, ByRef DatabaseFileName As String, ByRef ErrorMessage As String) As Boolean Implements ISmartIMSService.BackupDatabase
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "BackupDatabase")
                ' The only argument written; the two ByRef parameters are outputs only and are not
                ' part of the request.
                __message.WriteAnsiString("ConnectionName", ConnectionName)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                ' The result is held in s so the two out values can be read from the reply before
                ' the method returns; returning here would leave them unassigned.
                Dim s As Boolean = __message.ReadBoolean("Result")
                ' If Dispatch threw, this line never runs and both ByRef arguments keep the values
                ' the caller passed in.
                DatabaseFileName = __message.ReadAnsiString("DatabaseFileName")
                ' Read last, after the file name, in the same sequence the reply carries; both out
                ' values are read as Ansi strings.
                ErrorMessage = __message.ReadAnsiString("ErrorMessage")
                Return s
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Directory text read as Ansi and returned unchanged; the path is as the server sees it,
        ''' so it is not necessarily reachable from this machine.
        ''' </summary>
        Public Overridable Function DatabaseBackupDirectory() As String Implements ISmartIMSService.DatabaseBackupDirectory
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DatabaseBackupDirectory")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadAnsiString("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Returns a single Integer per call and keeps no history, so a caller tracking a backup
        ''' must call it repeatedly and compare successive values itself.
        ''' </summary>
        Public Overridable Function DatabaseBackupProgress() As Integer Implements ISmartIMSService.DatabaseBackupProgress
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DatabaseBackupProgress")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Deserialises one TDynamodLicenseInfo from "Result" in a single round trip. DirectCast
        ''' throws if the reply is another type and passes Nothing through unchanged.
        ''' </summary>
        Public Overridable Function GetDynamodLicenseInfo() As TDynamodLicenseInfo Implements ISmartIMSService.GetDynamodLicenseInfo
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "GetDynamodLicenseInfo")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return DirectCast(__message.Read("Result", GetType(TDynamodLicenseInfo), StreamingFormat.Default), TDynamodLicenseInfo)
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date read with ReadDateTime; as a Date it is never Nothing, so an absent expiry
        ''' has to be encoded by the server as some date value.
        ''' </summary>
        Public Overridable Function CheckDynaMod_MarketPlace_ExpiryDate() As Date Implements ISmartIMSService.CheckDynaMod_MarketPlace_ExpiryDate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_MarketPlace_ExpiryDate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Store count as Int32; returned as read, with no check against the flag or the date
        ''' above.
        ''' </summary>
        Public Overridable Function CheckDynaMod_MarketPlace_StoreCount() As Integer Implements ISmartIMSService.CheckDynaMod_MarketPlace_StoreCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_MarketPlace_StoreCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Online store expiry date; read independently of
        ''' CheckProductAllow_MarketplaceOnlineStore, so the two can disagree if read at different
        ''' moments.
        ''' </summary>
        Public Overridable Function CheckDynaMod_Online_Store_ExpiryDate() As Date Implements ISmartIMSService.CheckDynaMod_Online_Store_ExpiryDate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Online_Store_ExpiryDate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Online store count as Int32. Zero and negative values, if the server sends them, reach
        ''' the caller unchanged.
        ''' </summary>
        Public Overridable Function CheckDynaMod_Online_Store_StoreCount() As Integer Implements ISmartIMSService.CheckDynaMod_Online_Store_StoreCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Online_Store_StoreCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Boolean from the server deciding whether licence information should be shown; the proxy
        ''' does no display logic of its own.
        ''' </summary>
        Public Overridable Function CheckShowLicenseInfo() As Boolean Implements ISmartIMSService.CheckShowLicenseInfo
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckShowLicenseInfo")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' First of seven integration pairs, each a Boolean flag followed by an expiry-date call.
        ''' Flag and date are separate round trips, so read both when an up-to-date pair is needed.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Adidas_Integration() As Boolean Implements ISmartIMSService.CheckProductAllow_Adidas_Integration
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Adidas_Integration")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date for the integration above. As a Date it never returns Nothing, so it cannot
        ''' replace the flag call for deciding whether the feature is on.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Adidas_Integration_Expiry_Date() As Date Implements ISmartIMSService.CheckProductAllow_Adidas_Integration_Expiry_Date
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Adidas_Integration_Expiry_Date")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Integration flag of the second pair; routed only by its wire name, which must match the
        ''' server's exactly.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Karl_Lagerfeld_Integration() As Boolean Implements ISmartIMSService.CheckProductAllow_Karl_Lagerfeld_Integration
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Karl_Lagerfeld_Integration")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date of the second pair, read with ReadDateTime with no time-zone adjustment in
        ''' this class.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date() As Date Implements ISmartIMSService.CheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Karl_Lagerfeld_Integration_Expiry_Date")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Integration flag of the third pair; the lower-case letter in the wire name is part of
        ''' the string the server matches.
        ''' </summary>
        Public Overridable Function CheckProductAllow_i_Bank_Integration() As Boolean Implements ISmartIMSService.CheckProductAllow_i_Bank_Integration
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_i_Bank_Integration")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date of the third pair; a separate request from its flag.
        ''' </summary>
        Public Overridable Function CheckProductAllow_i_Bank_Integration_Expiry_Date() As Date Implements ISmartIMSService.CheckProductAllow_i_Bank_Integration_Expiry_Date
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_i_Bank_Integration_Expiry_Date")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Integration flag of the fourth pair, read with ReadBoolean.
        ''' </summary>
        Public Overridable Function CheckProductAllow_SQL_Accounting_Integration() As Boolean Implements ISmartIMSService.CheckProductAllow_SQL_Accounting_Integration
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_SQL_Accounting_Integration")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date of the fourth pair, never Nothing, returned as received.
        ''' </summary>
        Public Overridable Function CheckProductAllow_SQL_Accounting_Integration_Expiry_Date() As Date Implements ISmartIMSService.CheckProductAllow_SQL_Accounting_Integration_Expiry_Date
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_SQL_Accounting_Integration_Expiry_Date")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Integration flag of the fifth pair; no arguments, so the answer depends only on
        ''' server-side state.
        ''' </summary>
        Public Overridable Function CheckProductAllow_WMS_BCS_Integration() As Boolean Implements ISmartIMSService.CheckProductAllow_WMS_BCS_Integration
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_WMS_BCS_Integration")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date of the fifth pair, read with ReadDateTime after Dispatch.
        ''' </summary>
        Public Overridable Function CheckProductAllow_WMS_BCS_Integration_Expiry_Date() As Date Implements ISmartIMSService.CheckProductAllow_WMS_BCS_Integration_Expiry_Date
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_WMS_BCS_Integration_Expiry_Date")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Flag of the sixth pair. Failure arrives as an exception from Dispatch, not as False.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Web_API() As Boolean Implements ISmartIMSService.CheckProductAllow_Web_API
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Web_API")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date of the sixth pair. Comparing it with the local clock uses the value exactly
        ''' as received.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Web_API_Expiry_Date() As Date Implements ISmartIMSService.CheckProductAllow_Web_API_Expiry_Date
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Web_API_Expiry_Date")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Flag of the seventh pair; its date call below uses a shorter wire name without
        ''' "_Integration", and both strings must stay as written.
        ''' </summary>
        Public Overridable Function CheckProductAllow_AutoCount_Integration() As Boolean Implements ISmartIMSService.CheckProductAllow_AutoCount_Integration
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_AutoCount_Integration")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date of the seventh pair under the wire name ending in "_Expiry_Date".
        ''' </summary>
        Public Overridable Function CheckProductAllow_AutoCount_Expiry_Date() As Date Implements ISmartIMSService.CheckProductAllow_AutoCount_Expiry_Date
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_AutoCount_Expiry_Date")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Argument-free Boolean feature flag read with ReadBoolean.
        ''' </summary>
        Public Overridable Function CheckProductAllow_BatchEmail() As Boolean Implements ISmartIMSService.CheckProductAllow_BatchEmail
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_BatchEmail")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Flag of one of the three Business_Intelligence_Plus variants; each variant has its own
        ''' flag and expiry-date call.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Business_Intelligence_Plus() As Boolean Implements ISmartIMSService.CheckProductAllow_Business_Intelligence_Plus
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Business_Intelligence_Plus")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date for the plain Plus variant, read separately from its flag.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Business_Intelligence_Plus_Expiry_Date() As Date Implements ISmartIMSService.CheckProductAllow_Business_Intelligence_Plus_Expiry_Date
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Business_Intelligence_Plus_Expiry_Date")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Feature flag with no arguments, returned as read.
        ''' </summary>
        Public Overridable Function CheckProductAllow_PriceBook() As Boolean Implements ISmartIMSService.CheckProductAllow_PriceBook
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_PriceBook")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Flag for the Standard variant of the Plus family; independent of the plain Plus flag
        ''' above, so both can be True or False in any combination.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Business_Intelligence_Plus_Standard() As Boolean Implements ISmartIMSService.CheckProductAllow_Business_Intelligence_Plus_Standard
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Business_Intelligence_Plus_Standard")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date for the Standard variant; as a Date it is never Nothing.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date() As Date Implements ISmartIMSService.CheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Business_Intelligence_Plus_Standard_Expiry_Date")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Flag for the Enterprise variant of the Plus family, read on its own.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Business_Intelligence_Plus_Enterprise() As Boolean Implements ISmartIMSService.CheckProductAllow_Business_Intelligence_Plus_Enterprise
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Business_Intelligence_Plus_Enterprise")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date for the Enterprise variant. Its wire name is the longest in the class and
        ''' must be kept exactly, since routing relies on it.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date() As Date Implements ISmartIMSService.CheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Business_Intelligence_Plus_Enterprise_Expiry_Date")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Feature flag; one request per call, nothing cached.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Extended_Field() As Boolean Implements ISmartIMSService.CheckProductAllow_Extended_Field
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Extended_Field")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Argument-free Boolean flag read with ReadBoolean.
        ''' </summary>
        Public Overridable Function CheckProductAllow_OEM() As Boolean Implements ISmartIMSService.CheckProductAllow_OEM
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_OEM")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Feature flag whose wire name joins several words without separators; keep the string
        ''' exactly as written.
        ''' </summary>
        Public Overridable Function CheckProductAllow_SiteGiantERPSerialNumber() As Boolean Implements ISmartIMSService.CheckProductAllow_SiteGiantERPSerialNumber
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_SiteGiantERPSerialNumber")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Feature flag returned as a plain Boolean.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Meter_Reading() As Boolean Implements ISmartIMSService.CheckProductAllow_Meter_Reading
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Meter_Reading")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Feature flag read and returned with no transformation.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Batch_Number() As Boolean Implements ISmartIMSService.CheckProductAllow_Batch_Number
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Batch_Number")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Feature flag; failure in transport arrives as an exception, never as False.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Workshop() As Boolean Implements ISmartIMSService.CheckProductAllow_Workshop
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Workshop")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Argument-free Boolean flag under its own wire name.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Warranty() As Boolean Implements ISmartIMSService.CheckProductAllow_Warranty
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Warranty")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Feature flag; the answer depends only on server-side state.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Advance_Cost() As Boolean Implements ISmartIMSService.CheckProductAllow_Advance_Cost
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Advance_Cost")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Feature flag read with ReadBoolean after Dispatch.
        ''' </summary>
        Public Overridable Function CheckProductAllow_SupplyChain() As Boolean Implements ISmartIMSService.CheckProductAllow_SupplyChain
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_SupplyChain")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Last standalone feature flag in the run; same flow as the rest.
        ''' </summary>
        Public Overridable Function CheckProductAllow_Optical() As Boolean Implements ISmartIMSService.CheckProductAllow_Optical
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductAllow_Optical")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Store count as Int32 for the SiteGiantERP group; the count comes before the date here,
        ''' while the earlier DynaMod pairs list the date first, which has no effect on behaviour.
        ''' </summary>
        Public Overridable Function CheckDynaMod_Online_Store_SiteGiantERP_StoreCount() As Integer Implements ISmartIMSService.CheckDynaMod_Online_Store_SiteGiantERP_StoreCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Online_Store_SiteGiantERP_StoreCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date for the same group, read with ReadDateTime.
        ''' </summary>
        Public Overridable Function CheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate() As Date Implements ISmartIMSService.CheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Online_Store_SiteGiantERP_ExpiryDate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Store count as Int32 for the O2OECommerce group, returned unchanged.
        ''' </summary>
        Public Overridable Function CheckDynaMod_Online_Store_O2OECommerce_StoreCount() As Integer Implements ISmartIMSService.CheckDynaMod_Online_Store_O2OECommerce_StoreCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Online_Store_O2OECommerce_StoreCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date for the O2OECommerce group; never Nothing, so an absent date must be encoded
        ''' by the server.
        ''' </summary>
        Public Overridable Function CheckDynaMod_Online_Store_O2OECommerce_ExpiryDate() As Date Implements ISmartIMSService.CheckDynaMod_Online_Store_O2OECommerce_ExpiryDate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Online_Store_O2OECommerce_ExpiryDate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Store count as Int32 for the Price_Checker group.
        ''' </summary>
        Public Overridable Function CheckDynaMod_Price_Checker_StoreCount() As Integer Implements ISmartIMSService.CheckDynaMod_Price_Checker_StoreCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Price_Checker_StoreCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Expiry date for the Price_Checker group, read independently of its count.
        ''' </summary>
        Public Overridable Function CheckDynaMod_Price_Checker_ExpiryDate() As Date Implements ISmartIMSService.CheckDynaMod_Price_Checker_ExpiryDate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckDynaMod_Price_Checker_ExpiryDate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Returns a Date taken from the server rather than from this machine's clock; the proxy
        ''' makes no time-zone or Kind adjustment of its own.
        ''' </summary>
        Public Overridable Function GetServerDate() As Date Implements ISmartIMSService.GetServerDate
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "GetServerDate")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadDateTime("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Sends only SQL text and returns a Binary; compared with CustomSQLGetData it has no
        ''' schema flag or record cap, so those choices are left to the server.
        ''' </summary>
        Public Overridable Function CustomSQLGetDataset(aSQLText As String) As Binary Implements ISmartIMSService.CustomSQLGetDataset
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CustomSQLGetDataset")
                __message.WriteUtf8String("aSQLText", aSQLText)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return DirectCast(__message.Read("Result", GetType(Binary), StreamingFormat.Default), Binary)
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Argument-free call whose reply is read with ReadXml as an XmlNode; callers must not
        ''' assume a particular node structure.
        ''' </summary>
        Public Overridable Function CheckCompanyInfo() As XmlNode Implements ISmartIMSService.CheckCompanyInfo
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckCompanyInfo")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadXml("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Sends the buyer details for one document, identified by DocumentType and DocumentNumber,
        ''' and returns the server's Boolean result. All twenty-one arguments are written as Ansi
        ''' strings, so characters outside the Ansi code page in names or addresses may not arrive
        ''' intact; no field is validated or required by this class.
        ''' </summary>
        Public Overridable Function DoEInvoiceUpdateBuyerInfo(DocumentType As String, DocumentNumber As String, EInvoiceRegName As String, EInvoiceRegTIN As String, EInvoiceRegNumber As String, EInvoiceIsMalaysian As String, EInvoiceRegType As String, EInvoiceRegNumber_NRIC As String, EInvoiceRegNumber_PASSPORT As String, EInvoiceRegNumber_BRN As String, EInvoiceRegNumber_ARMY As String, EInvoiceRegSSTNumber As String, EInvoiceRegEmail As String, EInvoiceRegContactNumber As String, EInvoiceAddressLine0 As String, EInvoiceAddressLine1 As String, EInvoiceAddressLine2 As String, EInvoiceAddressPostalZone As String, EInvoiceAddressCityName As String, AcEInvoiceAddressStateID As String, AcEInvoiceAddressCountryID As String) As Boolean Implements ISmartIMSService.DoEInvoiceUpdateBuyerInfo
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceUpdateBuyerInfo")
                ' The document is identified by these two values; the remaining writes carry the
                ' buyer fields for it.
                __message.WriteAnsiString("DocumentType", DocumentType)
                __message.WriteAnsiString("DocumentNumber", DocumentNumber)
                __message.WriteAnsiString("EInvoiceRegName", EInvoiceRegName)
                __message.WriteAnsiString("EInvoiceRegTIN", EInvoiceRegTIN)
                __message.WriteAnsiString("EInvoiceRegNumber", EInvoiceRegNumber)
                ' Written as text even though it reads like a yes/no field; whatever string the
                ' caller passes is sent verbatim.
                __message.WriteAnsiString("EInvoiceIsMalaysian", EInvoiceIsMalaysian)
                __message.WriteAnsiString("EInvoiceRegType", EInvoiceRegType)
                __message.WriteAnsiString("EInvoiceRegNumber_NRIC", EInvoiceRegNumber_NRIC)
                __message.WriteAnsiString("EInvoiceRegNumber_PASSPORT", EInvoiceRegNumber_PASSPORT)
                __message.WriteAnsiString("EInvoiceRegNumber_BRN", EInvoiceRegNumber_BRN)
                __message.WriteAnsiString("EInvoiceRegNumber_ARMY", EInvoiceRegNumber_ARMY)
                __message.WriteAnsiString("EInvoiceRegSSTNumber", EInvoiceRegSSTNumber)
                __message.WriteAnsiString("EInvoiceRegEmail", EInvoiceRegEmail)
                __message.WriteAnsiString("EInvoiceRegContactNumber", EInvoiceRegContactNumber)
                __message.WriteAnsiString("EInvoiceAddressLine0", EInvoiceAddressLine0)
                __message.WriteAnsiString("EInvoiceAddressLine1", EInvoiceAddressLine1)
                __message.WriteAnsiString("EInvoiceAddressLine2", EInvoiceAddressLine2)
                __message.WriteAnsiString("EInvoiceAddressPostalZone", EInvoiceAddressPostalZone)
                __message.WriteAnsiString("EInvoiceAddressCityName", EInvoiceAddressCityName)
                __message.WriteAnsiString("AcEInvoiceAddressStateID", AcEInvoiceAddressStateID)
                ' Last write; FinalizeMessage follows, so any new buyer field has to be inserted
                ' before it.
                __message.WriteAnsiString("AcEInvoiceAddressCountryID", AcEInvoiceAddressCountryID)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Returns report data for one document as a Binary. A Nothing reply passes through
        ''' DirectCast, so callers must test for it before reading the stream.
        ''' </summary>
        Public Overridable Function DoEInvoiceGetEInvoiceReportData(DocumentType As String, DocumentNumber As String) As Binary Implements ISmartIMSService.DoEInvoiceGetEInvoiceReportData
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceGetEInvoiceReportData")
                __message.WriteAnsiString("DocumentType", DocumentType)
                __message.WriteAnsiString("DocumentNumber", DocumentNumber)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return DirectCast(__message.Read("Result", GetType(Binary), StreamingFormat.Default), Binary)
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Looks up one document and returns a Boolean plus four values through ByRef parameters.
        ''' Only DocumentType and DocumentNumber are sent, so whatever the caller puts in the ByRef
        ''' arguments on entry is ignored and, on success, overwritten.
        ''' </summary>
        Public Overridable Function DoEInvoiceGetDocumentStatus(DocumentType As String, DocumentNumber As String, ByRef AcEInvoiceDocumentFlowID As String, ByRef AcEInvoiceDocumentStatusID As String, ByRef AcEInvoiceDocumentOverallStatusID As String, ByRef EInvoiceValidationLink As String) As Boolean Implements ISmartIMSService.DoEInvoiceGetDocumentStatus
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceGetDocumentStatus")
                __message.WriteAnsiString("DocumentType", DocumentType)
                __message.WriteAnsiString("DocumentNumber", DocumentNumber)
                ' The request ends here with two arguments; the four ByRef parameters travel only
                ' in the reply.
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                ' Held in s so that all four outputs can be read before returning; an early return
                ' would leave them unassigned.
                Dim s As Boolean = __message.ReadBoolean("Result")
                ' Read in reply order, one after another; if Dispatch threw, none of these lines
                ' runs and the caller's values stay as they were.
                AcEInvoiceDocumentFlowID = __message.ReadAnsiString("AcEInvoiceDocumentFlowID")
                AcEInvoiceDocumentStatusID = __message.ReadAnsiString("AcEInvoiceDocumentStatusID")
                AcEInvoiceDocumentOverallStatusID = __message.ReadAnsiString("AcEInvoiceDocumentOverallStatusID")
                ' Read as an Ansi string, in contrast to the wide-string write of a link of the
                ' same name in DoEInvoiceActions_GetSubmission_UpdateData.
                EInvoiceValidationLink = __message.ReadAnsiString("EInvoiceValidationLink")
                Return s
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Sends a document identity and a flow ID and returns a Boolean; the flow ID is passed as
        ''' raw text with no check against known values.
        ''' </summary>
        Public Overridable Function DoEInvoiceTestSetDocumentFlow(DocumentType As String, DocumentNumber As String, AcEInvoiceDocumentFlowID As String) As Boolean Implements ISmartIMSService.DoEInvoiceTestSetDocumentFlow
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceTestSetDocumentFlow")
                __message.WriteAnsiString("DocumentType", DocumentType)
                __message.WriteAnsiString("DocumentNumber", DocumentNumber)
                __message.WriteAnsiString("AcEInvoiceDocumentFlowID", AcEInvoiceDocumentFlowID)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Writes the outcome of one submission step for the transaction named by
        ''' AcEInvoiceTransactionMID and returns a Boolean. Short codes and IDs go as Ansi strings,
        ''' while free text such as error messages, request and response bodies and the process log
        ''' goes as wide strings, so non-Ansi content in them is kept.
        ''' </summary>
        Public Overridable Function DoEInvoiceActions_SubmitDocument_UpdateData(AcEInvoiceTransactionMID As String, AcEInvoiceDocumentFlowID As String, AcEInvoiceDocumentStatusID As String, AcEInvoiceDocumentOverallStatusID As String, EInvoiceSubmissionUUID As String, EInvoiceValidationUUID As String, EInvoiceSubmissionDocumentUUID As String, EInvoiceSubmissionDocumentInvoiceCodeNumber As String, EInvoiceSubmissionDocumentIsRejected As String, EInvoiceSubmissionDocumentRejectedErrorCode As String, EInvoiceSubmissionDocumentRejectedErrorMessage As String, EInvoiceSubmissionDocumentRejectedErrorTarget As String, EInvoiceSubmissionDocumentRejectedErrorDetails As String, EInvoiceSubmissionRequestDate As Date, EInvoiceSubmissionRequestBy As String, EInvoiceSubmissionRequestBody As String, EInvoiceSubmissionResponseDate As Date, EInvoiceSubmissionResponseBy As String, EInvoiceSubmissionResponseBody As String, EInvoiceSubmissionResponseIsError As String, EInvoiceSubmissionResponseErrorHttpStatusCode As String, EInvoiceSubmissionResponseErrorCode As String, EInvoiceSubmissionResponseErrorMessage As String, EInvoiceSubmissionResponseErrorTarget As String, EInvoiceSubmissionResponseErrorDetails As String, EInvoiceProcessLog As String, EInvoiceProcessBy As String, EInvoiceProcessName As String, EInvoiceProcessStartDate As Date, EInvoiceProcessEndDate As Date) As Boolean Implements ISmartIMSService.DoEInvoiceActions_SubmitDocument_UpdateData
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceActions_SubmitDocument_UpdateData")
                ' Identifies the record to update; the remaining writes are the values to store
                ' against it.
                __message.WriteAnsiString("AcEInvoiceTransactionMID", AcEInvoiceTransactionMID)
                __message.WriteAnsiString("AcEInvoiceDocumentFlowID", AcEInvoiceDocumentFlowID)
                __message.WriteAnsiString("AcEInvoiceDocumentStatusID", AcEInvoiceDocumentStatusID)
                __message.WriteAnsiString("AcEInvoiceDocumentOverallStatusID", AcEInvoiceDocumentOverallStatusID)
                __message.WriteAnsiString("EInvoiceSubmissionUUID", EInvoiceSubmissionUUID)
                __message.WriteAnsiString("EInvoiceValidationUUID", EInvoiceValidationUUID)
                __message.WriteAnsiString("EInvoiceSubmissionDocumentUUID", EInvoiceSubmissionDocumentUUID)
                __message.WriteAnsiString("EInvoiceSubmissionDocumentInvoiceCodeNumber", EInvoiceSubmissionDocumentInvoiceCodeNumber)
                __message.WriteAnsiString("EInvoiceSubmissionDocumentIsRejected", EInvoiceSubmissionDocumentIsRejected)
                __message.WriteAnsiString("EInvoiceSubmissionDocumentRejectedErrorCode", EInvoiceSubmissionDocumentRejectedErrorCode)
                ' From here the rejection text fields switch to WriteWideString, so messages in
                ' any script survive the trip.
                __message.WriteWideString("EInvoiceSubmissionDocumentRejectedErrorMessage", EInvoiceSubmissionDocumentRejectedErrorMessage)
                __message.WriteWideString("EInvoiceSubmissionDocumentRejectedErrorTarget", EInvoiceSubmissionDocumentRejectedErrorTarget)
                __message.WriteWideString("EInvoiceSubmissionDocumentRejectedErrorDetails", EInvoiceSubmissionDocumentRejectedErrorDetails)
                ' Date parameters cannot be Nothing: passing Nothing from VB gives 1/1/0001 00:00,
                ' and that value is what the server receives for an unknown date.
                __message.WriteDateTime("EInvoiceSubmissionRequestDate", EInvoiceSubmissionRequestDate)
                __message.WriteAnsiString("EInvoiceSubmissionRequestBy", EInvoiceSubmissionRequestBy)
                ' Bodies can be long; they are written as a single wide string each, with no
                ' truncation in this class.
                __message.WriteWideString("EInvoiceSubmissionRequestBody", EInvoiceSubmissionRequestBody)
                __message.WriteDateTime("EInvoiceSubmissionResponseDate", EInvoiceSubmissionResponseDate)
                __message.WriteAnsiString("EInvoiceSubmissionResponseBy", EInvoiceSubmissionResponseBy)
                __message.WriteWideString("EInvoiceSubmissionResponseBody", EInvoiceSubmissionResponseBody)
                __message.WriteAnsiString("EInvoiceSubmissionResponseIsError", EInvoiceSubmissionResponseIsError)
                __message.WriteAnsiString("EInvoiceSubmissionResponseErrorHttpStatusCode", EInvoiceSubmissionResponseErrorHttpStatusCode)
                __message.WriteAnsiString("EInvoiceSubmissionResponseErrorCode", EInvoiceSubmissionResponseErrorCode)
                __message.WriteWideString("EInvoiceSubmissionResponseErrorMessage", EInvoiceSubmissionResponseErrorMessage)
                __message.WriteWideString("EInvoiceSubmissionResponseErrorTarget", EInvoiceSubmissionResponseErrorTarget)
                __message.WriteWideString("EInvoiceSubmissionResponseErrorDetails", EInvoiceSubmissionResponseErrorDetails)
                __message.WriteWideString("EInvoiceProcessLog", EInvoiceProcessLog)
                __message.WriteAnsiString("EInvoiceProcessBy", EInvoiceProcessBy)
                __message.WriteAnsiString("EInvoiceProcessName", EInvoiceProcessName)
                __message.WriteDateTime("EInvoiceProcessStartDate", EInvoiceProcessStartDate)
                ' Last write before FinalizeMessage; new fields for this operation must be added
                ' above this point.
                __message.WriteDateTime("EInvoiceProcessEndDate", EInvoiceProcessEndDate)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Writes the result of a get-submission step for one transaction and returns a Boolean.
        ''' Its fifty-three arguments mix Ansi text, wide text, Date, Int32 and Decimal values; each
        ''' is written under its own wire name, and those names and their types must match the
        ''' server's definition exactly.
        ''' </summary>
        Public Overridable Function DoEInvoiceActions_GetSubmission_UpdateData(AcEInvoiceTransactionMID As String, AcEInvoiceDocumentFlowID As String, AcEInvoiceDocumentStatusID As String, AcEInvoiceDocumentOverallStatusID As String, EInvoiceSubmissionUUID As String, EInvoiceValidationUUID As String, EInvoiceValidationDateTime As Date, EInvoiceValidationDate As Date, EInvoiceValidationLink As String, EInvoiceGetSubmissionRequestDate As Date, EInvoiceGetSubmissionRequestBy As String, EInvoiceGetSubmissionRequestBody As String, EInvoiceGetSubmissionResponseDate As Date, EInvoiceGetSubmissionResponseBy As String, EInvoiceGetSubmissionResponseBody As String, EInvoiceGetSubmissionResponseIsError As String, EInvoiceGetSubmissionResponseErrorHttpStatusCode As String, EInvoiceGetSubmissionResponseErrorCode As String, EInvoiceGetSubmissionResponseErrorMessage As String, EInvoiceGetSubmissionResponseErrorTarget As String, EInvoiceGetSubmissionResponseErrorDetails As String, EInvoiceGetSubmissionOutputSubmissionUUID As String, EInvoiceGetSubmissionOutputDocumentCount As Integer, EInvoiceGetSubmissionOutputDateTimeReceived As Date, EInvoiceGetSubmissionOutputOverallStatus As String, EInvoiceGetSubmissionOutputDocumentUUID As String, EInvoiceGetSubmissionOutputDocumentSubmissionUUID As String, EInvoiceGetSubmissionOutputDocumentLongID As String, EInvoiceGetSubmissionOutputDocumentInternalID As String, EInvoiceGetSubmissionOutputDocumentTypeName As String, EInvoiceGetSubmissionOutputDocumentTypeVersionName As String, EInvoiceGetSubmissionOutputDocumentIssuerTIN As String, EInvoiceGetSubmissionOutputDocumentIssuerName As String, EInvoiceGetSubmissionOutputDocumentReceiverID As String, EInvoiceGetSubmissionOutputDocumentReceiverName As String, EInvoiceGetSubmissionOutputDocumentDateTimeIssued As Date, EInvoiceGetSubmissionOutputDocumentDateTimeReceived As Date, EInvoiceGetSubmissionOutputDocumentDateTimeValidated As Date, EInvoiceGetSubmissionOutputDocumentTotalSales As Decimal, EInvoiceGetSubmissionOutputDocumentTotalDiscount As Decimal, EInvoiceGetSubmissionOutputDocumentNetAmount As Decimal, EInvoiceGetSubmissionOutputDocumentTotal As Decimal, EInvoiceGetSubmissionOutputDocumentStatus As String, EInvoiceGetSubmissionOutputCancelDateTime As Date, EInvoiceGetSubmissionOutputRejectRequestDateTime As Date, EInvoiceGetSubmissionOutputDocumentStatusReason As String, EInvoiceGetSubmissionOutputDocumentCreatedByUserID As String, EInvoiceProcessLog As String, EInvoiceProcessBy As String, EInvoiceProcessName As String, EInvoiceProcessStartDate As Date, EInvoiceProcessEndDate As Date) As Boolean Implements ISmartIMSService.DoEInvoiceActions_GetSubmission_UpdateData
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceActions_GetSubmission_UpdateData")
                ' Same record key as in DoEInvoiceActions_SubmitDocument_UpdateData; the two
                ' operations update the same transaction from different steps.
                __message.WriteAnsiString("AcEInvoiceTransactionMID", AcEInvoiceTransactionMID)
                __message.WriteAnsiString("AcEInvoiceDocumentFlowID", AcEInvoiceDocumentFlowID)
                __message.WriteAnsiString("AcEInvoiceDocumentStatusID", AcEInvoiceDocumentStatusID)
                __message.WriteAnsiString("AcEInvoiceDocumentOverallStatusID", AcEInvoiceDocumentOverallStatusID)
                __message.WriteAnsiString("EInvoiceSubmissionUUID", EInvoiceSubmissionUUID)
                __message.WriteAnsiString("EInvoiceValidationUUID", EInvoiceValidationUUID)
                __message.WriteDateTime("EInvoiceValidationDateTime", EInvoiceValidationDateTime)
                __message.WriteDateTime("EInvoiceValidationDate", EInvoiceValidationDate)
                ' The link goes as a wide string here, unlike its Ansi read in
                ' DoEInvoiceGetDocumentStatus.
                __message.WriteWideString("EInvoiceValidationLink", EInvoiceValidationLink)
                __message.WriteDateTime("EInvoiceGetSubmissionRequestDate", EInvoiceGetSubmissionRequestDate)
                __message.WriteAnsiString("EInvoiceGetSubmissionRequestBy", EInvoiceGetSubmissionRequestBy)
                __message.WriteWideString("EInvoiceGetSubmissionRequestBody", EInvoiceGetSubmissionRequestBody)
                __message.WriteDateTime("EInvoiceGetSubmissionResponseDate", EInvoiceGetSubmissionResponseDate)
                __message.WriteAnsiString("EInvoiceGetSubmissionResponseBy", EInvoiceGetSubmissionResponseBy)
                __message.WriteWideString("EInvoiceGetSubmissionResponseBody", EInvoiceGetSubmissionResponseBody)
                __message.WriteAnsiString("EInvoiceGetSubmissionResponseIsError", EInvoiceGetSubmissionResponseIsError)
                __message.WriteAnsiString("EInvoiceGetSubmissionResponseErrorHttpStatusCode", EInvoiceGetSubmissionResponseErrorHttpStatusCode)
                __message.WriteAnsiString("EInvoiceGetSubmissionResponseErrorCode", EInvoiceGetSubmissionResponseErrorCode)
                __message.WriteWideString("EInvoiceGetSubmissionResponseErrorMessage", EInvoiceGetSubmissionResponseErrorMessage)
                __message.WriteWideString("EInvoiceGetSubmissionResponseErrorTarget", EInvoiceGetSubmissionResponseErrorTarget)
                __message.WriteWideString("EInvoiceGetSubmissionResponseErrorDetails", EInvoiceGetSubmissionResponseErrorDetails)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputSubmissionUUID", EInvoiceGetSubmissionOutputSubmissionUUID)
                ' The only Int32 in the call; a count above Integer.MaxValue cannot be passed
                ' through this parameter.
                __message.WriteInt32("EInvoiceGetSubmissionOutputDocumentCount", EInvoiceGetSubmissionOutputDocumentCount)
                __message.WriteDateTime("EInvoiceGetSubmissionOutputDateTimeReceived", EInvoiceGetSubmissionOutputDateTimeReceived)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputOverallStatus", EInvoiceGetSubmissionOutputOverallStatus)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentUUID", EInvoiceGetSubmissionOutputDocumentUUID)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentSubmissionUUID", EInvoiceGetSubmissionOutputDocumentSubmissionUUID)
                __message.WriteWideString("EInvoiceGetSubmissionOutputDocumentLongID", EInvoiceGetSubmissionOutputDocumentLongID)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentInternalID", EInvoiceGetSubmissionOutputDocumentInternalID)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentTypeName", EInvoiceGetSubmissionOutputDocumentTypeName)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentTypeVersionName", EInvoiceGetSubmissionOutputDocumentTypeVersionName)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentIssuerTIN", EInvoiceGetSubmissionOutputDocumentIssuerTIN)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentIssuerName", EInvoiceGetSubmissionOutputDocumentIssuerName)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentReceiverID", EInvoiceGetSubmissionOutputDocumentReceiverID)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentReceiverName", EInvoiceGetSubmissionOutputDocumentReceiverName)
                __message.WriteDateTime("EInvoiceGetSubmissionOutputDocumentDateTimeIssued", EInvoiceGetSubmissionOutputDocumentDateTimeIssued)
                __message.WriteDateTime("EInvoiceGetSubmissionOutputDocumentDateTimeReceived", EInvoiceGetSubmissionOutputDocumentDateTimeReceived)
                __message.WriteDateTime("EInvoiceGetSubmissionOutputDocumentDateTimeValidated", EInvoiceGetSubmissionOutputDocumentDateTimeValidated)
                ' Amounts go through WriteDecimal, so values such as 10.10 keep their exact
                ' decimal digits with no floating-point rounding on the client.
                __message.WriteDecimal("EInvoiceGetSubmissionOutputDocumentTotalSales", EInvoiceGetSubmissionOutputDocumentTotalSales)
                __message.WriteDecimal("EInvoiceGetSubmissionOutputDocumentTotalDiscount", EInvoiceGetSubmissionOutputDocumentTotalDiscount)
                __message.WriteDecimal("EInvoiceGetSubmissionOutputDocumentNetAmount", EInvoiceGetSubmissionOutputDocumentNetAmount)
                __message.WriteDecimal("EInvoiceGetSubmissionOutputDocumentTotal", EInvoiceGetSubmissionOutputDocumentTotal)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentStatus", EInvoiceGetSubmissionOutputDocumentStatus)
                ' Cancel and reject dates are plain Date values; when there was no cancel or
                ' reject, the caller still has to pass some date, such as the 1/1/0001 value that
                ' Nothing produces.
                __message.WriteDateTime("EInvoiceGetSubmissionOutputCancelDateTime", EInvoiceGetSubmissionOutputCancelDateTime)
                __message.WriteDateTime("EInvoiceGetSubmissionOutputRejectRequestDateTime", EInvoiceGetSubmissionOutputRejectRequestDateTime)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentStatusReason", EInvoiceGetSubmissionOutputDocumentStatusReason)
                __message.WriteAnsiString("EInvoiceGetSubmissionOutputDocumentCreatedByUserID", EInvoiceGetSubmissionOutputDocumentCreatedByUserID)
                __message.WriteWideString("EInvoiceProcessLog", EInvoiceProcessLog)
                __message.WriteAnsiString("EInvoiceProcessBy", EInvoiceProcessBy)
                __message.WriteAnsiString("EInvoiceProcessName", EInvoiceProcessName)
                __message.WriteDateTime("EInvoiceProcessStartDate", EInvoiceProcessStartDate)
                ' Last of the fifty-three writes; FinalizeMessage follows, so the argument list is
                ' complete at this point.
                __message.WriteDateTime("EInvoiceProcessEndDate", EInvoiceProcessEndDate)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Records only process log fields for one transaction and returns a Boolean. The log is
        ''' written as a wide string; the process dates, as Date values, cannot be Nothing.
        ''' </summary>
        Public Overridable Function DoEInvoiceActions_GetDocumentDetails_UpdateData(AcEInvoiceTransactionMID As String, EInvoiceProcessLog As String, EInvoiceProcessBy As String, EInvoiceProcessName As String, EInvoiceProcessStartDate As Date, EInvoiceProcessEndDate As Date) As Boolean Implements ISmartIMSService.DoEInvoiceActions_GetDocumentDetails_UpdateData
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceActions_GetDocumentDetails_UpdateData")
                __message.WriteAnsiString("AcEInvoiceTransactionMID", AcEInvoiceTransactionMID)
                __message.WriteWideString("EInvoiceProcessLog", EInvoiceProcessLog)
                __message.WriteAnsiString("EInvoiceProcessBy", EInvoiceProcessBy)
                __message.WriteAnsiString("EInvoiceProcessName", EInvoiceProcessName)
                __message.WriteDateTime("EInvoiceProcessStartDate", EInvoiceProcessStartDate)
                __message.WriteDateTime("EInvoiceProcessEndDate", EInvoiceProcessEndDate)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Boolean lookup by document type and number; both go as Ansi strings, so the keys must
        ''' match the server's stored values byte for byte after Ansi encoding.
        ''' </summary>
        Public Overridable Function DoEInvoiceGet_IsRecordExists(DocumentType As String, DocumentNumber As String) As Boolean Implements ISmartIMSService.DoEInvoiceGet_IsRecordExists
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceGet_IsRecordExists")
                __message.WriteAnsiString("DocumentType", DocumentType)
                __message.WriteAnsiString("DocumentNumber", DocumentNumber)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Takes one company ID and returns a Binary; a Nothing reply passes through DirectCast and
        ''' must be checked before use.
        ''' </summary>
        Public Overridable Function DoEInvoiceGet_EInvoiceStoreForEInvoiceProcess(AcCompanyID As String) As Binary Implements ISmartIMSService.DoEInvoiceGet_EInvoiceStoreForEInvoiceProcess
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceGet_EInvoiceStoreForEInvoiceProcess")
                __message.WriteAnsiString("AcCompanyID", AcCompanyID)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return DirectCast(__message.Read("Result", GetType(Binary), StreamingFormat.Default), Binary)
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Returns a Binary for one document; an unknown document is reported only in whatever form
        ''' the server chooses, since the proxy adds no check.
        ''' </summary>
        Public Overridable Function DoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess(DocumentType As String, DocumentNumber As String) As Binary Implements ISmartIMSService.DoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "DoEInvoiceGet_EInvoiceTransactionForEInvoiceProcess")
                __message.WriteAnsiString("DocumentType", DocumentType)
                __message.WriteAnsiString("DocumentNumber", DocumentNumber)
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return DirectCast(__message.Read("Result", GetType(Binary), StreamingFormat.Default), Binary)
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Argument-free Boolean key check read with ReadBoolean.
        ''' </summary>
        Public Overridable Function CheckProductLiteKey() As Boolean Implements ISmartIMSService.CheckProductLiteKey
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductLiteKey")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Another argument-free key check, independent of CheckProductLiteKey; the two answers are
        ''' fetched in separate requests.
        ''' </summary>
        Public Overridable Function CheckProductMiddlewareKey() As Boolean Implements ISmartIMSService.CheckProductMiddlewareKey
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductMiddlewareKey")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadBoolean("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Int32 count under the CheckProductLite wire name, distinct from
        ''' CheckLicenseLITEAccountingUserCount above; the two operations cannot be assumed to
        ''' agree.
        ''' </summary>
        Public Overridable Function CheckProductLiteAccountingUserCount() As Integer Implements ISmartIMSService.CheckProductLiteAccountingUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductLiteAccountingUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Inventory count for the same prefix as the call above; returned unchanged.
        ''' </summary>
        Public Overridable Function CheckProductLiteInventoryUserCount() As Integer Implements ISmartIMSService.CheckProductLiteInventoryUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductLiteInventoryUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function


        ''' <summary>
        ''' Last call in the class; like its siblings it returns the Int32 exactly as read, and the
        ''' Finally releases the message on every path.
        ''' </summary>
        Public Overridable Function CheckProductLiteFullUserCount() As Integer Implements ISmartIMSService.CheckProductLiteFullUserCount
            Dim __message As IMessage = ___GetMessage()
            Try
                __message.InitializeRequestMessage(ClientChannel, "SmartIMSLibrary", ActiveInterfaceName, "CheckProductLiteFullUserCount")
                __message.FinalizeMessage()
                ClientChannel.Dispatch(__message)
                Return __message.ReadInt32("Result")
            Finally
                ___ClearMessage(__message)
            End Try
        End Function

    End Class


End Namespace
