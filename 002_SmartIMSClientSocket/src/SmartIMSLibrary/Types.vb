' Defines a file descriptor (name, size, type name) that travels through the remoting library,
' plus an activator that builds empty instances. Each property setter stores the value and then
' raises a change notification. ReadComplex and WriteComplex stream the fields in the order
' FileName, Size, TypeName, and both sides of the wire must use that order.
Imports System.Xml.Serialization
Imports RemObjects.SDK
Imports RemObjects.SDK.Types

Namespace SmartIMSLibrary

    '- TFileInfo - Complex Type
    <System.Serializable>
    <Remotable(ActivatorClass:=GetType(TFileInfo_Activator))>
    <System.Reflection.Obfuscation(Exclude:=True)>
    Public Class TFileInfo
        Inherits Types.ComplexType

        ''' <summary>
        ''' The parameterless constructor lets the activator create a blank object for the
        ''' serializer to fill.
        ''' </summary>
        Public Sub New()

        End Sub

        Private ___FileName As String

        ''' <summary>
        ''' Strings are streamed in ANSI form rather than as Unicode text.
        ''' </summary>
        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property FileName As String
            Get
                Return Me.___FileName
            End Get
            Set(ByVal aValue As String)
                Me.___FileName = aValue
                ' The notification fires after the field is set, so listeners read the new value.
                Me.TriggerPropertyChanged("FileName")
            End Set
        End Property

        Private ___Size As Int32

        ''' <summary>
        ''' Being Int32, Size cannot hold lengths above Int32.MaxValue.
        ''' </summary>
        Public Overridable Property Size As Int32
            Get
                Return Me.___Size
            End Get
            Set(ByVal aValue As Int32)
                Me.___Size = aValue
                Me.TriggerPropertyChanged("Size")
            End Set
        End Property

        Private ___TypeName As String

        <StreamAs(StreamingFormat.AnsiString)>
        Public Overridable Property TypeName As String
            Get
                Return Me.___TypeName
            End Get
            Set(ByVal aValue As String)
                Me.___TypeName = aValue
                Me.TriggerPropertyChanged("TypeName")
            End Set
        End Property

        Public Overrides Sub ReadComplex(ByVal serializer As Serializer)
            ' Both branches read the same fields in the same order, so the strict-order flag does
            ' not change the result.
            If serializer.RecordStrictOrder Then
                Me.FileName = serializer.ReadAnsiString("FileName")
                Me.Size = serializer.ReadInt32("Size")
                Me.TypeName = serializer.ReadAnsiString("TypeName")
            Else
                Me.FileName = serializer.ReadAnsiString("FileName")
                Me.Size = serializer.ReadInt32("Size")
                Me.TypeName = serializer.ReadAnsiString("TypeName")
            End If
        End Sub

        ''' <summary>
        ''' Writes must match ReadComplex field for field, so any new field has to be added to both
        ''' methods.
        ''' </summary>
        Public Overrides Sub WriteComplex(ByVal serializer As Serializer)
            If serializer.RecordStrictOrder Then
                serializer.WriteAnsiString("FileName", Me.FileName)
                serializer.WriteInt32("Size", Me.Size)
                serializer.WriteAnsiString("TypeName", Me.TypeName)
            Else
                serializer.WriteAnsiString("FileName", Me.FileName)
                serializer.WriteInt32("Size", Me.Size)
                serializer.WriteAnsiString("TypeName", Me.TypeName)
            End If
        End Sub

    End Class

    '- TFileInfo type Activator
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)>
    Public Class TFileInfo_Activator
        Implements RemObjects.SDK.ITypeActivator

        ''' <summary>
        ''' Returns an empty TFileInfo, which the serializer then populates through ReadComplex.
        ''' </summary>
        Public Function CreateInstance() As Object Implements RemObjects.SDK.ITypeActivator.CreateInstance
            Return New TFileInfo()
        End Function
    End Class

End Namespace
