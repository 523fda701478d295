' Stands in for the ComponentSoft library here: the options that Compression.Zip.ExtractAll follows (keep or
' drop folder paths, take sub-folders, a file-name pattern, what to do with a file that exists). Zip entries
' carry no links or hidden flags, so the link action and the last flag are taken and not used.

Namespace ComponentSoft.IO

    Public Enum FileExistsResolveAction
        Skip
        Overwrite
        OverwriteAll
    End Enum

    Public Enum SymlinksResolveAction
        Ignore
        Copy
        CloneTargetFile
        Exclude
        ShallowCopy
        Follow
        AsIs
        DoNothing
        CreateLink
    End Enum

    Public Class TransferOptions

        Private FFlatten As Boolean
        Private FRecursive As Boolean
        Private FCreateEmptyDirectories As Boolean
        Private FSearchPattern As String
        Private FFileExistsResolveAction As FileExistsResolveAction

        Public Sub New(ByVal Flatten As Boolean, ByVal Recursive As Boolean, ByVal CreateEmptyDirectories As Boolean, ByVal SearchPattern As String, ByVal FileExistsResolveAction As FileExistsResolveAction, Optional ByVal SymlinksResolveAction As SymlinksResolveAction = SymlinksResolveAction.Ignore, Optional ByVal IncludeHiddenFiles As Boolean = True)
            FFlatten = Flatten
            FRecursive = Recursive
            FCreateEmptyDirectories = CreateEmptyDirectories
            FSearchPattern = SearchPattern
            FFileExistsResolveAction = FileExistsResolveAction
        End Sub

#Region "Properties"
        Public ReadOnly Property Flatten As Boolean
            Get
                Return FFlatten
            End Get
        End Property

        Public ReadOnly Property Recursive As Boolean
            Get
                Return FRecursive
            End Get
        End Property

        Public ReadOnly Property CreateEmptyDirectories As Boolean
            Get
                Return FCreateEmptyDirectories
            End Get
        End Property

        Public ReadOnly Property SearchPattern As String
            Get
                Return FSearchPattern
            End Get
        End Property

        Public ReadOnly Property FileExistsResolveAction As FileExistsResolveAction
            Get
                Return FFileExistsResolveAction
            End Get
        End Property
#End Region

    End Class

End Namespace
