Imports System.IO, System.Security.Cryptography

Module EncryptionUtilitiesModule


    Public Sub EncryptFile(InputFilename As String, OutputFilename As String)

        Dim hEncrypted As New System.IO.MemoryStream

        Try
            If InputFilename.Length = 0 Then
                Throw New Exception("InputFilename must be provided")
            ElseIf Not IO.File.Exists(InputFilename) Then
                Throw New Exception("input file '" & InputFilename & "' doesn't exist")
            ElseIf OutputFilename.Length = 0 Then
                Throw New Exception("OutputFilename must be provided")
            End If

            If IO.File.Exists(OutputFilename) Then
                IO.File.SetAttributes(OutputFilename, IO.FileAttributes.Normal)
                IO.File.Delete(OutputFilename)
            End If

            Using DesEncrypt As New CryptoStream(hEncrypted, (New TripleDESCryptoServiceProvider()).CreateEncryptor(cTrippleDESKey, cTrippleDESIV), CryptoStreamMode.Write)
                Using bw As New System.IO.BinaryWriter(System.IO.File.OpenWrite(OutputFilename))
                    Using oFile As New BinaryReader(System.IO.File.OpenRead(InputFilename))

                        Dim holdBuffer As Byte() = Nothing
                        Do While oFile.BaseStream.Position < oFile.BaseStream.Length
                            holdBuffer = oFile.ReadBytes(1024)
                            DesEncrypt.Write(holdBuffer, 0, holdBuffer.Length)
                            bw.Write(hEncrypted.ToArray)
                            hEncrypted.SetLength(0)
                        Loop

                        DesEncrypt.FlushFinalBlock()
                        bw.Write(hEncrypted.ToArray)
                    End Using
                End Using
            End Using

            hLog.LogDebug("ExternalUtils::EncryptFile(). Created encrypted file '" & OutputFilename & "' from '" & InputFilename & "' successfully.")

        Catch ex As Exception
            hLog.LogNormal("ExternalUtils::EncryptFile(). Exception, " & ex.Message & ". " & ex.StackTrace & ".")
            Throw
        End Try
    End Sub

    Public Function DecryptFile(InputFilename As String) As Byte()

        Dim hDecrypted As New System.IO.MemoryStream

        Try
            If InputFilename.Length = 0 Then
                Throw New Exception("InputFilename must be provided")
            ElseIf Not IO.File.Exists(InputFilename) Then
                Throw New Exception("input file '" & InputFilename & "' doesn't exist")
            End If

            Using oFile As New FileStream(InputFilename, FileMode.Open, FileAccess.Read)

                Using DesDecrypt As New CryptoStream(oFile, (New TripleDESCryptoServiceProvider()).CreateDecryptor(cTrippleDESKey, cTrippleDESIV), CryptoStreamMode.Read)
                    Dim buffer As Byte() = New Byte(4095) {}
                    Dim readable As Integer = 0
                    readable = DesDecrypt.Read(buffer, 0, buffer.Length)
                    While readable <> 0
                        hDecrypted.Write(buffer, 0, readable)
                        readable = DesDecrypt.Read(buffer, 0, buffer.Length)
                    End While
                    DesDecrypt.Close()
                    DesDecrypt.Dispose()
                End Using
            End Using

            hLog.LogDebug("ExternalUtils::DecryptBytes(). Decrypted " & hDecrypted.Length.ToString("###,###,###,##0") & " bytes successfully.")
            Return hDecrypted.ToArray

        Catch ex As Exception
            hLog.LogNormal("ExternalUtils::DecryptBytes(). Exception, " & ex.Message & ". " & ex.StackTrace & ".")
            Throw
        End Try
    End Function

    Public cTrippleDESKey() As Byte = System.Text.Encoding.ASCII.GetBytes("REPLACE_WITH_24_BYTE_KEY")
    Public cTrippleDESIV() As Byte = System.Text.Encoding.ASCII.GetBytes("8BYTE_IV")

End Module
