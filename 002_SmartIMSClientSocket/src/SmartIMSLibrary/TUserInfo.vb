Imports RemObjects.SDK
Imports RemObjects.SDK.Types

Namespace SmartIMSLibrary

    '- TUserInfo - Complex Type
    <System.Serializable>
    <Remotable(ActivatorClass:=GetType(TUserInfo_Activator))>
    <System.Reflection.Obfuscation(Exclude:=True)>
    Public Class TUserInfo
        Inherits Types.ComplexType

        ''' <summary>
        ''' TUserInfo_Activator creates instances through this constructor, so UserID and SessionID
        ''' start as Nothing until ReadComplex or a setter fills them.
        ''' </summary>
        Public Sub New()

        End Sub

        Private ___UserID As String

        ''' <summary>
        ''' The AnsiString streaming format here matches the ReadAnsiString and WriteAnsiString
        ''' calls below, so a change to one needs the same change to the other.
        ''' </summary>
        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property UserID As String
            Get
                Return Me.___UserID
            End Get
            Set(ByVal aValue As String)
                Me.___UserID = aValue
                ' The change notice is raised on every set, even when the new value equals the old
                ' one.
                Me.TriggerPropertyChanged("UserID")
            End Set
        End Property

        Private ___SessionID As String

        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property SessionID As String
            Get
                Return Me.___SessionID
            End Get
            Set(ByVal aValue As String)
                Me.___SessionID = aValue
                Me.TriggerPropertyChanged("SessionID")
            End Set
        End Property

        ''' <summary>
        ''' Reads through the property setters, so loading a TUserInfo raises a change notice for
        ''' each field; the field order must match WriteComplex.
        ''' </summary>
        Public Overrides Sub ReadComplex(ByVal serializer As Serializer)
            Me.UserID = serializer.ReadAnsiString("UserID")
            Me.SessionID = serializer.ReadAnsiString("SessionID")
        End Sub

        ''' <summary>
        ''' Writes UserID before SessionID, the order ReadComplex reads them back in.
        ''' </summary>
        Public Overrides Sub WriteComplex(ByVal serializer As Serializer)
            serializer.WriteAnsiString("UserID", Me.UserID)
            serializer.WriteAnsiString("SessionID", Me.SessionID)
        End Sub

    End Class

    '- TUserInfo type Activator
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)>
    Public Class TUserInfo_Activator
        Implements RemObjects.SDK.ITypeActivator

        ''' <summary>
        ''' The Remotable attribute on TUserInfo names this class, which gives back a new empty
        ''' instance each time.
        ''' </summary>
        Public Function CreateInstance() As Object Implements RemObjects.SDK.ITypeActivator.CreateInstance
            Return New TUserInfo()
        End Function
    End Class

End Namespace
