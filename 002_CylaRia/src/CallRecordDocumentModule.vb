Imports System.IO
Imports System.Runtime.CompilerServices
Imports App.Text

''' <summary>
''' The service's own steps for a call record (the record class lives in part 001, which cannot see
''' the service's queues and audio tools): post-processing into the upload queue and the move of
''' an uploaded record into the local archive queue.
''' </summary>
Public Module CallRecordDocumentModule

    ''' <summary>
    ''' Turns each party's audio into an 8 kHz 16-bit WAV (keypresses found in it are added when
    ''' the signalling gave none), joins the parties into one WAV (stereo: caller left, destination
    ''' right), encodes it to MP3 and leaves that encrypted, with the record, in the upload queue.
    ''' The sources and the intermediate files are removed; a call that fails is put aside.
    ''' </summary>
    <Extension()>
    Public Sub ProcessAudioAndMoveToOutgoing(ByVal cd As CallRecordDocumentClass)
        Dim sFolder As String = Path.GetDirectoryName(cd.Filename)
        Dim sOutgoingFolder As String = Main.gApplicationPath & StringTable.LocalizedString2330()
        Dim sName As String = System.Guid.NewGuid().ToString("N")
        Dim lWork As New List(Of String)

        Try
            Dim lPartyWavs As New List(Of String)
            For Each oParty As CallRecordDocumentClass.PartyClass In {cd.Caller, cd.Destination}
                If oParty.AudioFilenames.Count = 0 Then Continue For
                Dim lPieces As New List(Of String)
                For Each sAudio As String In oParty.AudioFilenames
                    lPieces.Add(Path.Combine(sFolder, sName & "-" & lWork.Count.ToString() & ".wav"))
                    lWork.Add(lPieces.Last())
                    ConvertAudioFileTo8K16BitLinearPCMWav(Path.Combine(sFolder, sAudio), lPieces.Last())
                Next
                Dim sPartyWav As String = lPieces(0)
                If lPieces.Count > 1 Then
                    sPartyWav = Path.Combine(sFolder, sName & "-" & lWork.Count.ToString() & ".wav")
                    lWork.Add(sPartyWav)
                    AppendWav(lPieces.ToArray(), sPartyWav)
                End If
                If oParty.Keypresses.Count = 0 Then
                    For Each oDigit As KeyValuePair(Of Long, String) In DetectDTMFin8K16BitLinearPCMWav(sPartyWav)
                        oParty.Keypresses.Add(New CallRecordDocumentClass.KeypressClass(oDigit.Key, oDigit.Value))
                    Next
                End If
                lPartyWavs.Add(sPartyWav)
            Next
            If lPartyWavs.Count = 0 Then Throw New Exception("call record '" & cd.Filename & "' names no audio")

            Dim sCallWav As String = lPartyWavs(0)
            If lPartyWavs.Count = 2 Then
                sCallWav = Path.Combine(sFolder, sName & ".wav")
                lWork.Add(sCallWav)
                CreateStereoWavFile(lPartyWavs(0), lPartyWavs(1), sCallWav, False)
            End If
            Dim sMP3 As String = Path.Combine(sFolder, sName & ".mp3")
            lWork.Add(sMP3)
            CreateMP3File(sCallWav, sMP3, cd.ToString())

            Directory.CreateDirectory(sOutgoingFolder)
            EncryptionUtilitiesModule.EncryptFile(sMP3, Path.Combine(sOutgoingFolder, Path.GetFileName(sMP3)))
            Dim oSource As New CallRecordDocumentClass
            oSource.Load(cd.Filename)
            cd.ProcessedAudioFilename = Path.GetFileName(sMP3)
            cd.Save(Path.Combine(sOutgoingFolder, StringTable.CachedString67().Replace("*", sName)))
            oSource.Delete()
            Main.hPostProcessLog.LogNormal("Processed call " & cd.ToString() & " into '" & sOutgoingFolder & "'.")
        Catch
            ' A call that cannot be processed is put aside, as PostProcessClass does with a record that
            ' cannot be loaded, so that the queue does not take it again at once.
            Directory.CreateDirectory(Main.gApplicationPath & StringTable.GetString2533())
            For Each sFile As String In {cd.Filename}.Concat(cd.Caller.AudioFilenames.Concat(cd.Destination.AudioFilenames).Select(Function(sAudio) Path.Combine(sFolder, sAudio)))
                Dim sAside As String = Main.gApplicationPath & StringTable.GetString2534() & Path.GetFileName(sFile)
                If File.Exists(sAside) Then File.Delete(sAside)
                If File.Exists(sFile) Then File.Move(sFile, sAside)
            Next
            Throw
        Finally
            For Each sFile As String In lWork
                If File.Exists(sFile) Then File.Delete(sFile)
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Moves an uploaded record and its audio into the queue that ArchiveMonitorClass packs into
    ''' the monthly archives.
    ''' </summary>
    <Extension()>
    Public Sub MoveToLocalArchiveQueue(ByVal cd As CallRecordDocumentClass)
        Dim sArchiveQueue As String = Main.gApplicationPath & "Archives"
        Directory.CreateDirectory(sArchiveQueue)
        Dim sName As String = System.Guid.NewGuid().ToString("N")
        Dim sAudio As String = sName & Path.GetExtension(cd.ProcessedAudioFilename)
        File.Move(Path.Combine(Path.GetDirectoryName(cd.Filename), cd.ProcessedAudioFilename), Path.Combine(sArchiveQueue, sAudio))
        Dim sRecord As String = cd.Filename
        Dim sArchivedRecord As String = Path.Combine(sArchiveQueue, "CallRecord" & sName & ".xml")
        cd.ProcessedAudioFilename = sAudio
        cd.Save(sArchivedRecord)
        File.Delete(sRecord)
        cd.Filename = sArchivedRecord
    End Sub

End Module
