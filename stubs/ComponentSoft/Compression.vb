' Stands in for the ComponentSoft library here: Compression.Zip writes a zip file (Create, AddFile, Close)
' or opens one and extracts its entries (ExtractAll), all through the framework's System.IO.Compression.
Imports System.IO
Imports System.IO.Compression

Namespace ComponentSoft.Compression

    Public Class Zip
        Implements IDisposable

        Private FArchive As ZipArchive

        Public Sub New()
        End Sub

        Public Sub New(ByVal FileName As String)
            FArchive = ZipFile.OpenRead(FileName)
        End Sub

        Public Sub Create(ByVal FileName As String)
            FArchive = New ZipArchive(New FileStream(FileName, FileMode.Create), ZipArchiveMode.Create)
        End Sub

        Public Sub AddFile(ByVal FileName As String)
            FArchive.CreateEntryFromFile(FileName, Path.GetFileName(FileName))
        End Sub

        Public Sub ExtractAll(ByVal DestinationDirectory As String, ByVal Options As ComponentSoft.IO.TransferOptions)
            For Each entry As ZipArchiveEntry In FArchive.Entries
                If Not Options.Recursive AndAlso entry.FullName.TrimEnd("/"c).Contains("/") Then Continue For
                Dim target As String = Path.Combine(DestinationDirectory, If(Options.Flatten, entry.Name, entry.FullName.Replace("/"c, Path.DirectorySeparatorChar)))
                If entry.Name = String.Empty Then
                    If Options.CreateEmptyDirectories AndAlso Not Options.Flatten Then Directory.CreateDirectory(target)
                    Continue For
                End If
                If Options.SearchPattern <> "*.*" AndAlso Not (entry.Name.ToLower() Like Options.SearchPattern.ToLower()) Then Continue For
                If File.Exists(target) AndAlso Options.FileExistsResolveAction = ComponentSoft.IO.FileExistsResolveAction.Skip Then Continue For
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                entry.ExtractToFile(target, True)
            Next
        End Sub

        Public Sub Close()
            If FArchive IsNot Nothing Then
                FArchive.Dispose()
                FArchive = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

    End Class

End Namespace
