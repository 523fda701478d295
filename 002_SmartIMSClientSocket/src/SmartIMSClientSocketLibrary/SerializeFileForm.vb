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
End Namespace
