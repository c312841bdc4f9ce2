' Stand-in for the Chilkat zip component, which is not served. Only the members that
' 001_ArchiveQueueUpload and 002_CylaRia call, doing the zip work on System.IO.Compression.
' UnlockComponent refuses every code; only a test's own call to AcceptUnlockForTests
' switches it to accept.
Imports System.IO
Imports System.IO.Compression

Namespace Chilkat

    Public Class Zip
        Implements IDisposable

        Private Shared acceptUnlock As Boolean = False
        Private zipFilename As String = Nothing
        Private ReadOnly entries As New List(Of ZipEntry)

        Public Property Comment As String = String.Empty
        Public Property LastErrorText As String = String.Empty

        ''' <summary>For tests only: makes UnlockComponent accept (or refuse again).</summary>
        Public Shared Sub AcceptUnlockForTests(ByVal accept As Boolean)
            acceptUnlock = accept
        End Sub

        Public Function UnlockComponent(ByVal unlockCode As String) As Boolean
            If Not acceptUnlock Then LastErrorText = "Unlock code refused."
            Return acceptUnlock
        End Function

        Public Function OpenZip(ByVal filename As String) As Boolean
            Try
                entries.Clear()
                Using archive As ZipArchive = ZipFile.OpenRead(filename)
                    For Each archived As ZipArchiveEntry In archive.Entries
                        Using source As Stream = archived.Open(), copy As New MemoryStream()
                            source.CopyTo(copy)
                            entries.Add(New ZipEntry(archived.FullName, copy.ToArray()))
                        End Using
                    Next
                End Using
                zipFilename = filename
                Return True
            Catch ex As Exception
                LastErrorText = ex.Message
                Return False
            End Try
        End Function

        ' Entry names compare with "\" and "/" taken as the same separator.
        Public Function GetEntryByName(ByVal name As String) As ZipEntry
            Dim wanted As String = name.Replace("\"c, "/"c)
            For Each entry As ZipEntry In entries
                If String.Equals(entry.FileName.Replace("\"c, "/"c), wanted, StringComparison.OrdinalIgnoreCase) Then Return entry
            Next
            Return Nothing
        End Function

        Public Function NewZip(ByVal filename As String) As Boolean
            entries.Clear()
            zipFilename = filename
            Return True
        End Function

        Public Sub SetCompressionLevel(ByVal level As Integer)
            For Each entry As ZipEntry In entries
                entry.CompressionLevel = level
            Next
        End Sub

        Public Function AppendNew(ByVal filename As String) As ZipEntry
            Dim entry As New ZipEntry(filename, New Byte() {})
            entries.Add(entry)
            Return entry
        End Function

        Public Function WriteZipAndClose() As Boolean
            Return WriteEntriesTo(zipFilename, ZipArchiveMode.Create)
        End Function

        ' Adds this zip's entries to the zip file already on disk, leaving its own entries there.
        Public Function QuickAppend(ByVal existingZipFilename As String) As Boolean
            Return WriteEntriesTo(existingZipFilename, ZipArchiveMode.Update)
        End Function

        ' Create writes a new zip file in the place of any old one; Update adds to the file on disk.
        Private Function WriteEntriesTo(ByVal filename As String, ByVal mode As ZipArchiveMode) As Boolean
            Try
                If mode = ZipArchiveMode.Create AndAlso File.Exists(filename) Then File.Delete(filename)
                Using archive As ZipArchive = ZipFile.Open(filename, mode)
                    WriteEntries(archive)
                End Using
                Return True
            Catch ex As Exception
                LastErrorText = ex.Message
                Return False
            End Try
        End Function

        Private Sub WriteEntries(ByVal archive As ZipArchive)
            For Each entry As ZipEntry In entries
                Dim level As CompressionLevel = If(entry.CompressionLevel = 0, CompressionLevel.NoCompression, CompressionLevel.Optimal)
                Using target As Stream = archive.CreateEntry(entry.FileName.Replace("\"c, "/"c), level).Open()
                    target.Write(entry.Data, 0, entry.Data.Length)
                End Using
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            entries.Clear()
        End Sub

    End Class

    Public Class ZipEntry
        Implements IDisposable

        Friend Data As Byte()
        Public ReadOnly Property FileName As String
        Public Property CompressionLevel As Integer = 6

        Friend Sub New(ByVal name As String, ByVal content As Byte())
            FileName = name
            Data = content
        End Sub

        ' Line endings are left as stored (the callers pass 0).
        Public Function UnzipToString(ByVal lineEndingBehavior As Integer, ByVal srcCharset As String) As String
            Dim text As String = System.Text.Encoding.GetEncoding(srcCharset).GetString(Data)
            If text.Length > 0 AndAlso text(0) = ChrW(&HFEFF) Then text = text.Substring(1)
            Return text
        End Function

        ' Writes the entry into the folder under its own name, without the stored sub-folders.
        Public Function ExtractInto(ByVal folder As String) As Boolean
            Try
                File.WriteAllBytes(Path.Combine(folder, Path.GetFileName(FileName.Replace("\"c, "/"c))), Data)
                Return True
            Catch
                Return False
            End Try
        End Function

        Public Function AppendData(ByVal content As Byte()) As Boolean
            Dim joined(Data.Length + content.Length - 1) As Byte
            Buffer.BlockCopy(Data, 0, joined, 0, Data.Length)
            Buffer.BlockCopy(content, 0, joined, Data.Length, content.Length)
            Data = joined
            Return True
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
