Imports System.IO
Imports System.Xml
Imports Chilkat

Public Module TaskArchiveModule
    Private Const CHILKAT_UNLOCK_CODE As String = "YOUR_CHILKAT_UNLOCK_CODE"

    Public Sub UploadArchive(ByVal sFullArchiveFilename As String, ByVal sOutputPath As String)

        Try

            '// Check the zip file exists
            If Not File.Exists(sFullArchiveFilename) Then
                Throw New Exception("no zip file found at '" & sFullArchiveFilename & "'")
            End If

            '// Check it's a zip file
            If Not Path.GetExtension(sFullArchiveFilename).ToLower = ".zip" Then
                Throw New Exception("archive must be a zip format")
            End If

            '// Check output path
            If Not Directory.Exists(sOutputPath) Then
                Throw New Exception("output path doesn't exist")
            End If

            '// Open as zip
            Using hArchive As Zip = New Zip()

                If Not hArchive.UnlockComponent(CHILKAT_UNLOCK_CODE) Then
                    Throw New Exception("unable to unlock chilkat library with key")
                End If

                '// Open
                If Not hArchive.OpenZip(sFullArchiveFilename) Then
                    Throw New Exception("unable to open zip file")
                End If

                '// Extract the index XML document.
                Dim hIndexEntry As ZipEntry = hArchive.GetEntryByName("index.xml")
                If hIndexEntry Is Nothing Then
                    Throw New Exception("unable to find index.xml in zip file")
                End If
                Dim sXMLIndex As String = hIndexEntry.UnzipToString(False, "utf-8")

                '// Now load calls from archive
                Dim hIndex As New XmlDocument()
                Try
                    hIndex.LoadXml(sXMLIndex)
                Catch ex As Exception
                    Throw New Exception("unable to decode index xml document, " & ex.Message)
                End Try

                Dim sSiteTimezone As String = String.Empty
                If hIndex.SelectSingleNode("//calls") IsNot Nothing AndAlso hIndex.SelectSingleNode("//calls").Attributes("timezone") IsNot Nothing Then
                    sSiteTimezone = hIndex.SelectSingleNode("//calls").Attributes("timezone").Value
                End If

                '// For all calls included
                For Each hNode As XmlNode In hIndex.SelectNodes("//calls/call")

                    '// Blank call
                    Dim hCall As New CallRecordDocumentClass
                    hCall.LoadFromArchiveNode(hNode)

                    '// Extract from the zip file into the queueing area
                    Try

                        '// Chilkat doesn't seem to like anything but backslashes, and we're using forward
                        '// Let's fix that before we call it
                        Dim sFixedFilename As String = hCall.Filename.Replace("/"c, "\"c)

                        '// One by one, take audio zip and write to the extract path
                        Using hFile As ZipEntry = hArchive.GetEntryByName(sFixedFilename)

                            '// If we can't find it in the zip file then throw up
                            If hFile Is Nothing Then
                                Throw New Exception("unable to find audio attachment '" & sFixedFilename & "' in zip file")
                            End If

                            '// Extract to the queue folder
                            hFile.ExtractInto(sOutputPath)
                        End Using

                        '// Write out call file (what to do with the audio is up to the uploader)
                        hCall.ProcessedAudioFilename = Path.GetFileName(hCall.Filename)
                        hCall.Save(sOutputPath & "\" & Path.GetFileNameWithoutExtension(hCall.Filename) & ".xml")

                        '// log it
                        hLog.LogNormal("Extracted call " & hCall.ToString() & ".")

                    Catch ex As Exception
                        hLog.LogNormal("Unable to extract call " & hCall.ToString() & ", " & ex.Message & ".")
                    End Try

                Next

            End Using

        Catch ex As Exception
            ' Log
            hLog.LogNormal("TaskArchiveModule::UploadArchive(). Exception, " & ex.Message & ". " & ex.StackTrace & ".")

            ' Rethrow
            Throw
        End Try

    End Sub

End Module
