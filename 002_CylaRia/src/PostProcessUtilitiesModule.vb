Imports App.Text

Public Module PostProcessUtilitiesModule
  Public Function GetFilenameCount(ByVal Directory As String, ByVal Criteria As String) As Integer
    Try
      Return CodeProject.FastDirectoryEnumerator.GetFiles(Directory, Criteria, IO.SearchOption.TopDirectoryOnly).Length
    Catch ex As Exception
      Main.hPostProcessLog.LogNormal(StringTable.GetString2546() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
      Return 0
    End Try
  End Function
  Public Function GetOldestFilenames(ByVal Directory As String, ByVal Criteria As String, ByVal MaxCount As Integer) As String()
    Dim oList As New List(Of String)
    Try
      If MaxCount <= 0 Then
        Return oList.ToArray
      End If

      Dim oFileDataList() As CodeProject.FileData = Nothing

      oFileDataList = CodeProject.FastDirectoryEnumerator.GetFiles(Directory, Criteria, IO.SearchOption.TopDirectoryOnly)

      If oFileDataList Is Nothing Then
        Return New List(Of String)().ToArray
      End If
      Array.Sort(oFileDataList, New CreationTimeComparer())

      For Each oFileData As CodeProject.FileData In oFileDataList
        If oList.Count >= MaxCount Then
          Exit For
        End If
        oList.Add(oFileData.Path)
      Next
      Return oList.ToArray
    Catch ex As Exception
      Main.hPostProcessLog.LogNormal(StringTable.GetString2547() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
      Return oList.ToArray
    End Try
  End Function



  Private Class CreationTimeComparer
    Implements IComparer

    Public Function Compare(ByVal oX As Object, ByVal oY As Object) As Integer Implements IComparer.Compare
      Try
        Dim oXFileData As CodeProject.FileData = CType(oX, CodeProject.FileData)
        Dim oYFileData As CodeProject.FileData = CType(oY, CodeProject.FileData)
        Return Date.Compare(oXFileData.CreationTime, oYFileData.CreationTime)
      Catch ex As Exception
        Main.hPostProcessLog.LogNormal(StringTable.GetString3635() & ex.Message & StringTable.CachedString59())
        Throw
      End Try
    End Function
  End Class

End Module
