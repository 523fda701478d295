Namespace SmartIMSClientSocketLibrary
    Public Class GenericXmlSerializer
        Public Shared Function SerializeObject(Of T)(ByVal obj As T) As String
            ' The serializer is built for the declared type T, not for obj's runtime type. A
            ' derived instance that T's serializer does not know makes Serialize throw.
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(T))
            Using writer As New System.IO.StringWriter()
                serializer.Serialize(writer, obj)
                Return writer.ToString()
            End Using
        End Function
    End Class
End Namespace
