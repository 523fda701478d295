' Builds ISmartIMSService client objects: every overload wraps its argument in a new
' SmartIMSService_Proxy, whether given a message and channel, an existing remote service, a Uri or
' a URL string.
Imports RemObjects.SDK

Namespace SmartIMSLibrary

Public Class CoSmartIMSService
  ''' <summary>
  ''' Each call returns a separate proxy, so callers share no proxy state between calls.
  ''' </summary>
  Public Shared Function Create(message As RemObjects.SDK.IMessage, clientChannel As IClientChannel) As ISmartIMSService
		Return New SmartIMSService_Proxy(message, clientChannel)
  End Function

  Public Shared Function Create(remoteService As IRemoteService) As ISmartIMSService
		Return New SmartIMSService_Proxy(remoteService)
  End Function

  Public Shared Function Create(uri As System.Uri) As ISmartIMSService
		Return New SmartIMSService_Proxy(uri)
  End Function

  Public Shared Function Create(url As String) As ISmartIMSService
		Return New SmartIMSService_Proxy(url)
  End Function

End Class

End Namespace
