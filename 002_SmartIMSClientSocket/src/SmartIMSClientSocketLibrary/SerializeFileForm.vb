Namespace SmartIMSClientSocketLibrary
    ''' <summary>
    ''' The data set that CompressDataToRecord stores, as XML, in AcFileCompressed.FileCompressed.
    ''' </summary>
    <System.Serializable>
    Public Class SerializeFileForm
        Private FRemoteDataset As DataSet

        Public Property RemoteDataset As DataSet
            Get
                Return FRemoteDataset
            End Get
            Set(ByVal value As DataSet)
                FRemoteDataset = value
            End Set
        End Property
    End Class

    Public Class GenericXmlSerializer
        Public Shared Function SerializeObject(Of T)(ByVal obj As T) As String
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(T))
            Using writer As New System.IO.StringWriter()
                serializer.Serialize(writer, obj)
                Return writer.ToString()
            End Using
        End Function
    End Class
End Namespace
