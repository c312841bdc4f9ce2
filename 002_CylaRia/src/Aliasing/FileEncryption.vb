Imports CylaRia
Imports System.IO
Imports System.Security.Cryptography
Imports App.Text

Namespace Global.Aliasing
  Module FileEncryption
    Public TripleDesKey() As Byte = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}
    Public TripleDesIv() As Byte = {1, 2, 3, 4, 5, 6, 7, 8}
    'Encryption Methods

    Public Sub EncryptFile(ByVal sSourceFullFilename As String, ByVal sDestFullFilename As String)
      Dim msCrypt As New MemoryStream ' used with CryptoStream -- see below
      Try
        If sSourceFullFilename.Length = 0 Then Throw New Exception(StringTable.LocalizedString2456())
        If File.Exists(sSourceFullFilename) = False Then Throw New Exception(StringTable.LocalizedString2391() & sSourceFullFilename & StringTable.LocalizedString2392())
        If sDestFullFilename.Length = 0 Then Throw New Exception(StringTable.LocalizedString2442())

        If File.Exists(sDestFullFilename) Then
          File.SetAttributes(sDestFullFilename, FileAttributes.Normal)
          File.Delete(sDestFullFilename)
        End If

        Using cr As New CryptoStream(msCrypt, _
                                       New TripleDESCryptoServiceProvider().CreateEncryptor(TripleDesKey, TripleDesIv), _
                                       CryptoStreamMode.Write)
          Using bw As New BinaryWriter(File.OpenWrite(sDestFullFilename))
            Using br As New BinaryReader(File.OpenRead(sSourceFullFilename))
              Dim bytes() As Byte = Nothing
              While br.BaseStream.Position < br.BaseStream.Length
                bytes = br.ReadBytes(1024)
                cr.Write(bytes, 0, bytes.Length)
                bw.Write(msCrypt.ToArray())
                msCrypt.SetLength(0)
              End While
              cr.FlushFinalBlock()
              bw.Write(msCrypt.ToArray()) 'flush the final block
            End Using
          End Using
        End Using

        Main.hLog.LogDebug(StringTable.GetString2548() & sDestFullFilename & StringTable.LocalizedString2450() & sSourceFullFilename & StringTable.LocalizedString2435())

      Catch ex As Exception
        Main.hLog.LogNormal(StringTable.GetString2549() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        Throw
      End Try
    End Sub

    Public Function DecryptToBytes(ByVal sSourceFullFilename As String) As Byte()
    Dim msCrypt As New MemoryStream ' used with CryptoStream -- see below

      Try
        If sSourceFullFilename.Length = 0 Then Throw New Exception(StringTable.LocalizedString2456())
        If File.Exists(sSourceFullFilename) = False Then Throw New Exception(StringTable.LocalizedString2391() & sSourceFullFilename & StringTable.LocalizedString2392())

        Using aFS As New FileStream(sSourceFullFilename, FileMode.Open, FileAccess.Read)
          Using cs As New CryptoStream(aFS, _
              New TripleDESCryptoServiceProvider().CreateDecryptor(TripleDesKey, TripleDesIv), _
              CryptoStreamMode.Read)
            Dim bytesIn(4096 - 1) As Byte
            Dim iRead As Integer = 0
            iRead = cs.Read(bytesIn, 0, bytesIn.Length)
            While iRead <> 0
              msCrypt.Write(bytesIn, 0, iRead)
              iRead = cs.Read(bytesIn, 0, bytesIn.Length)
            End While

            cs.Close()
            cs.Dispose()
          End Using

        End Using

        Main.hLog.LogDebug(StringTable.GetString2550() & msCrypt.Length.ToString(StringTable.CachedString639()) & StringTable.GetString2551())
        Return msCrypt.ToArray
      Catch ex As Exception
        Main.hLog.LogNormal(StringTable.GetString2552() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        Throw
      End Try

    End Function

  End Module


End Namespace
