' Stands in for the Atp library here: the transfer type and the progress figures that Net.Ftp reports.

Namespace Atp.IO

    Public Enum FileTransferType
        Binary
    End Enum

    Public Class FileSystemProgressEventArgs
        Inherits EventArgs

        Private FPercentage As Integer
        Private FBytesTransferred As Long
        Private FBytesPerSecond As Long
        Private FRemainingTime As TimeSpan

        Public Sub New(ByVal Percentage As Integer, ByVal BytesTransferred As Long, ByVal BytesPerSecond As Long, ByVal RemainingTime As TimeSpan)
            FPercentage = Percentage
            FBytesTransferred = BytesTransferred
            FBytesPerSecond = BytesPerSecond
            FRemainingTime = RemainingTime
        End Sub

#Region "Properties"
        Public ReadOnly Property Percentage As Integer
            Get
                Return FPercentage
            End Get
        End Property

        Public ReadOnly Property BytesTransferred As Long
            Get
                Return FBytesTransferred
            End Get
        End Property

        Public ReadOnly Property BytesPerSecond As Long
            Get
                Return FBytesPerSecond
            End Get
        End Property

        Public ReadOnly Property RemainingTime As TimeSpan
            Get
                Return FRemainingTime
            End Get
        End Property
#End Region

    End Class

End Namespace
