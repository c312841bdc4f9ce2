' Stand-in for the CodeProject FastDirectoryEnumerator (not served; the original wraps the Win32
' FindFirstFile API), with the members PostProcessUtilitiesModule calls, handed on to the
' framework's DirectoryInfo.
Namespace CodeProject

    Public Class FileData
        Public ReadOnly Path As String
        Public ReadOnly CreationTime As Date

        Public Sub New(ByVal file As IO.FileInfo)
            Path = file.FullName
            CreationTime = file.CreationTime
        End Sub
    End Class

    Public NotInheritable Class FastDirectoryEnumerator
        Public Shared Function GetFiles(ByVal path As String, ByVal searchPattern As String, ByVal searchOption As IO.SearchOption) As FileData()
            Return Array.ConvertAll(New IO.DirectoryInfo(path).GetFiles(searchPattern, searchOption), Function(file) New FileData(file))
        End Function
    End Class

End Namespace
