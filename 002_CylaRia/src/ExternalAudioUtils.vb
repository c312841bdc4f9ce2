' Converts recorded audio between formats, joins, trims and normalises it, encodes MP3 and finds
' DTMF digits, mostly by running command-line tools (ffmpeg, SoX, LAME and several decoders) from
' gApplicationPath\Audio Processors. A-law and mu-law files are instead decoded in process and
' written as 8 kHz mono 16-bit PCM wav behind a header from WavHeaderClass. Most routines follow
' the same order: check the file arguments, delete any stale output, build an argument string, run
' it through the two-argument ExecuteCommand, which blocks until the tool exits, then treat a
' missing output file as failure. Every routine logs exceptions through hPostProcessLog and
' rethrows them, and intermediate or temporary files are removed in Finally blocks.
Imports System.IO
Imports StreamCoders.Signals

Module ExternalAudioUtils

    ''' <summary>
    ''' Picks a conversion path from the lower-cased input extension. .alaw, .mulaw and .ulaw are
    ''' decoded in process and return at once. .wav and .gsm run one tool into an intermediate file,
    ''' which SoX then rewrites as 8000 Hz, one channel, 16-bit signed output. Every other supported
    ''' extension has a single tool write OutputAudioFilename directly. Failures are logged with
    ''' their stack trace, plus the inner exception if there is one, and rethrown. The Finally block
    ''' removes the intermediate file whether or not the conversion worked.
    ''' </summary>
    Sub ConvertAudioFileTo8K16BitLinearPCMWav(ByVal InputAudioFilename As String, ByVal OutputAudioFilename As String)
        ' Function to produce a 8K, Mono, 16 bit PCM Linear wav file from any input file given.
        ' Converts alaw wav files to the correct format.  ffmpeg seems to have a problem with these wav files,
        ' so a custom function is used.

        ' Also very important that there is NO INCLUDED LOUDNESS NORMALISATION or similar audio processes when we output to 8K, as there 
        ' appears to be a ringing caused by "Low Pass Filter clipping", which causes problems when performing automatic transcription
        ' there is definitely a "ringing" on the down pulse when there tends to be a very loud signal

        Dim sFFMpegFileName As String = String.Empty
        ' sFFMpegFileName and sCommand hold whichever executable and arguments the Select Case
        ' chooses, which is not always ffmpeg.
        Dim sCommand As String = String.Empty
        Dim sOutputDirectory As String = String.Empty

        ' Stays empty for the single-step formats. A non-empty value both triggers the SoX pass
        ' after the first tool and marks the file for deletion in Finally.
        Dim sIntermediateFilename As String = String.Empty

        Try

            ' ********************************************************************************************************************************************************************
            ' ************************************************** We always put out a wav file, irrespective of the input *********************************************************
            ' ********************************************************************************************************************************************************************

            ' ***************************************************************************************
            ' Check Input filename.
            ' ***************************************************************************************
            If (InputAudioFilename Is Nothing) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If
            ' The Nothing test runs first so that a null name gets this message rather than a
            ' NullReferenceException from Length.
            If (InputAudioFilename.Length = 0) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If
            ' File.Exists also returns False for a directory path or a file the process cannot
            ' see, so these all end here before any tool is started.
            If (File.Exists(InputAudioFilename) = False) Then
                Throw New Exception("Input Audio filename '" & InputAudioFilename & "' not found.")
            End If

            ' ***************************************************************************************
            ' Check Output filename directory has been created (we expect the actual file not to exist).
            ' ***************************************************************************************
            If (Path.GetDirectoryName(OutputAudioFilename).Length > 0) Then
                ' Checked only when the output name has a directory part. A bare name such as
                ' "out.wav" has an empty directory and is left to resolve against the current
                ' directory.
                If (Directory.Exists(Path.GetDirectoryName(OutputAudioFilename))) = False Then
                    Throw New Exception("Output Audio file directory '" & Path.GetDirectoryName(OutputAudioFilename) & "' not found.")
                End If
            End If

            If (OutputAudioFilename Is Nothing) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If
            If (OutputAudioFilename.Length = 0) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If
            ' The comparison is case-insensitive, so "OUT.WAV" passes. Any other extension throws
            ' before a tool runs or a file is written.
            If (Path.GetExtension(OutputAudioFilename).ToLower.Equals(".wav") = False) Then
                Throw New Exception("Output Audio shall always be wav file.")
            End If

            ' ********************************************************************************************************************************************************************


            ' ********************************************************************************************************************************************************************
            ' ************************************************** We can try to handle other input formats *************************************************************************
            ' ********************************************************************************************************************************************************************

            Select Case Path.GetExtension(InputAudioFilename).ToLower

                ' The in-process decoder writes the final file itself. Return skips the tool run
                ' and the existence check. Finally still runs, but both file strings are empty
                ' there, so nothing is deleted.
                Case ".alaw" ' *****************************  alaw
                    ConvertAlawAudioFileTo8K16BitLinearPCMWavOptimized(InputAudioFilename, OutputAudioFilename)
                    Return

                ' For an output of C:\calls\rec.wav the intermediate is
                ' C:\calls\rec.11k16bitlinearpcm.wav, in the already-checked output folder.
                Case ".wav"  ' *****************************  wav

                    ' Windows messenger uses 11K Alaw files, which converts nicely with ffmpeg, to we have a slightly different path,
                    ' ffmpeg will convert 11k Alaw files to 11K 16 bit wav files.  It does not seem to be possible to store the correct
                    ' values using ffmpeg, so the values end up being without the correct dynamic range.  Solution seems to be to use
                    ' SoX to convert to 8k.
                    ' The tool writes the intermediate file, which SoX then converts to the
                    ' requested output.
                    sIntermediateFilename = Path.GetDirectoryName(OutputAudioFilename) & "\" & Path.GetFileNameWithoutExtension(OutputAudioFilename) & ".11k16bitlinearpcm.wav"
                    sOutputDirectory = Path.GetDirectoryName(OutputAudioFilename) & "\"

                    sFFMpegFileName = gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe"
                    ' -t 30000 caps the input read at 30000 seconds, -f wav forces the wav
                    ' container, and -y lets ffmpeg overwrite an intermediate left by an earlier
                    ' run instead of stopping to ask.
                    sCommand = " -t 30000 -i """ & InputAudioFilename & """ -f wav -y """ & sIntermediateFilename & """"

                    ' Sets the three timestamps of ffmpeg.exe to now. Any failure, such as missing
                    ' rights, is swallowed so the conversion still goes ahead.
                    Try
                        Dim fileInfo As New IO.FileInfo(sFFMpegFileName)
                        fileInfo.CreationTime = Now
                        fileInfo.LastAccessTime = Now
                        fileInfo.LastWriteTime = Now
                    Catch ex As Exception
                        ' throw away exception
                    End Try

                ' The gsm tool writes the intermediate, named for example rec.8k8bitmulawpcm.wav,
                ' and it is then resampled by SoX exactly as in the wav case.
                Case ".gsm" ' *****************************  gsm
                    ' GSM files are 8k mu-law files
                    ' As for wav, the tool writes the intermediate file, which SoX converts.
                    sIntermediateFilename = Path.GetDirectoryName(OutputAudioFilename) & "\" & Path.GetFileNameWithoutExtension(OutputAudioFilename) & ".8k8bitmulawpcm.wav"
                    sOutputDirectory = Path.GetDirectoryName(OutputAudioFilename) & "\"

                    sFFMpegFileName = gApplicationPath & "\Audio Processors\gsm\bin\gsm.exe"
                    sCommand = " -d -5000 -r8000 """ & InputAudioFilename & """ """ & sIntermediateFilename & """ -t -8 "

                ' The g722, g723, g726 and gsm0610 cases each run one decoder that takes only the
                ' input and output paths and writes the final file itself, so no SoX pass follows.
                Case ".g722" ' *****************************  g722
                    sFFMpegFileName = gApplicationPath & "\Audio Processors\g722\g722dec.exe"
                    sCommand = """" & InputAudioFilename & """ """ & OutputAudioFilename & """ "

                Case ".g723" ' *****************************  g723
                    sFFMpegFileName = gApplicationPath & "\Audio Processors\g723\g7231\g723_1.exe"
                    sCommand = """" & InputAudioFilename & """ """ & OutputAudioFilename & """ "

                Case ".g726" ' *****************************  g726
                    sFFMpegFileName = gApplicationPath & "\Audio Processors\g726\g7262decoder.exe"
                    sCommand = """" & InputAudioFilename & """ """ & OutputAudioFilename & """ "

                Case ".gsm0610" ' *****************************  gsm0610
                    sFFMpegFileName = gApplicationPath & "\Audio Processors\TranscodeMSGSMANDMARGSM\gsm0610\TranscodeGSM0610.exe"
                    sCommand = """" & InputAudioFilename & """ """ & OutputAudioFilename & """ "

                ' Raw signed 16-bit little-endian data has no header, so its sample rate (8000)
                ' and channel count (1) must be given to ffmpeg before -i.
                Case ".slin8k" ' *****************************  slin8K
                    sFFMpegFileName = gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe"
                    sCommand = " -f s16le -ar 8000 -ac 1  -i """ & InputAudioFilename & """ """ & OutputAudioFilename & """ "

                ' Read as 12000 Hz raw mono. The -ar 8000 placed after the input applies to the
                ' output, so ffmpeg resamples to 8000 Hz.
                Case ".slin12k" ' *****************************  slin12K
                    sFFMpegFileName = gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe"
                    sCommand = " -f s16le -ar 12000 -ac 1  -i """ & InputAudioFilename & """ -ar 8000 """ & OutputAudioFilename & """ "

                ' Both extensions go to the same in-process mu-law decoder, which returns at once
                ' just as the A-law path does.
                Case ".mulaw", ".ulaw" ' *****************************  mulaw
                    ConvertMulawAudioFileTo8K16BitLinearPCMWavOptimized(InputAudioFilename, OutputAudioFilename)
                    Return

                ' Only input and output are given, so ffmpeg detects the input format, picks wav
                ' from the output extension and keeps the input's rate and channels.
                Case ".srtnosectnr" ' *****************************  srt
                    sFFMpegFileName = gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe"
                    sCommand = " -i """ & InputAudioFilename & """ """ & OutputAudioFilename & """ "

                ' Any other extension, including none at all, throws here before anything is run
                ' or written.
                Case Else
                    Throw New Exception("Audio to convert from '" & Path.GetExtension(InputAudioFilename).ToLower & "' format is not supported.")

            End Select

            ' ********************************************************************************************************************************************************************

            ExecuteCommand(sFFMpegFileName, sCommand)
            ' Only the wav and gsm paths set an intermediate. ExecuteCommand waits for the first
            ' tool to exit, so SoX reads a complete file and writes 8000 Hz, 1 channel, 16-bit
            ' signed integer output.
            If (sIntermediateFilename.Length > 0) Then
                ExecuteCommand(gApplicationPath & "\Audio Processors\SoX\sox.exe", """" & sIntermediateFilename & """ -r 8000 -c 1 -b 16 -e signed-integer """ & OutputAudioFilename & """ ")
            End If

            ' If we didn't find the output file, Throw an exception
            If (File.Exists(OutputAudioFilename) = False) Then
                ' The output's existence is the only test of success. The tools' exit codes are
                ' never read, so a tool that fails quietly is caught only here.
                If (Path.GetExtension(InputAudioFilename).ToLower = ".gsm") Then
                    Throw New Exception("FFMpeg could not convert input audio file '" & OutputAudioFilename & "' to GSM, possibly because data received was silence or inaudible audio.")
                Else
                    Throw New Exception("FFMpeg could not convert input audio file '" & OutputAudioFilename & "'.")
                End If
            End If

            ' Need to convert to Pcm linear wav in case pcm was actually an intermediate file
            If (Path.GetExtension(OutputAudioFilename) = ".g726") Then
                OutputAudioFilename = Path.GetDirectoryName(OutputAudioFilename) & "\" & Path.GetFileNameWithoutExtension(OutputAudioFilename) & ".wav"
                sFFMpegFileName = gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe"
                sCommand = " -f s16le -ar 8000 -ac 1  -i """ & sIntermediateFilename & """ """ & OutputAudioFilename & """ "
                ExecuteCommand(sFFMpegFileName, sCommand)
            End If

            If (Path.GetExtension(OutputAudioFilename) = ".g722") Then
                OutputAudioFilename = Path.GetDirectoryName(OutputAudioFilename) & "\" & Path.GetFileNameWithoutExtension(OutputAudioFilename) & ".wav"
                sFFMpegFileName = gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe"
                sCommand = " -f s16le -ar 8000 -ac 1  -i """ & sIntermediateFilename & """ """ & OutputAudioFilename & """ "
                ExecuteCommand(sFFMpegFileName, sCommand)
            End If

            If (Path.GetExtension(OutputAudioFilename) = ".gsm0610") Then
                OutputAudioFilename = Path.GetDirectoryName(OutputAudioFilename) & "\" & Path.GetFileNameWithoutExtension(OutputAudioFilename) & ".wav"
                sFFMpegFileName = gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe"
                sCommand = " -f s16le -ar 8000 -ac 1  -i """ & sIntermediateFilename & """ """ & OutputAudioFilename & """ "
                ExecuteCommand(sFFMpegFileName, sCommand)
            End If

            hPostProcessLog.LogDebug("Audio Creation: Converted audio input file '" & InputAudioFilename & "' to 8K 16 bit Linear PCM Wav file '" & OutputAudioFilename & "'.")

        Catch ex As Exception
            ' Throw without an argument keeps the original stack trace for callers. This log entry
            ' is the only place the trace and the inner exception are recorded together.
            hPostProcessLog.LogNormal("Audio Creation: ConvertAudioFileTo8K16BitLinearPCMWav() Exception. Message: '" & ex.Message & "', Trace: '" & ex.StackTrace & "'.")
            If Not (ex.InnerException Is Nothing) Then
                hPostProcessLog.LogNormal("Audio Creation: ConvertAudioFileTo8K16BitLinearPCMWav() Inner Exception. Message: '" & ex.InnerException.Message & "'." & ex.InnerException.StackTrace & "'.")
            End If
            Throw
        Finally

            If (sOutputDirectory.Length > 0) Then
                If (File.Exists(sOutputDirectory) = True) Then
                    Try
                        File.Delete(sOutputDirectory)
                    Catch ex As Exception
                    End Try
                End If
            End If

            ' Runs on both success and failure, so a SoX or existence-check failure leaves no
            ' intermediate behind. Delete errors are swallowed so they cannot hide the exception
            ' being rethrown.
            If (sIntermediateFilename.Length > 0) Then
                If (File.Exists(sIntermediateFilename) = True) Then
                    Try
                        File.Delete(sIntermediateFilename)
                    Catch ex As Exception
                    End Try
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Joins two files into one two-channel wav with ffmpeg's amerge filter: the left file's audio
    ''' comes first and the right file's second. Names must not be Nothing, because Length is read
    ''' without a null test. An existing output is deleted first, so the later existence check
    ''' reflects only this run.
    ''' </summary>
    Sub CreateStereoWavFile(ByVal LeftChannelFilename As String, ByVal RightChannelFilename As String, ByVal OutputFilename As String, ByVal AlsoTrimSilence As Boolean)

        Try

            ' ***************************************************************************************
            ' Check Input filenames.
            ' ***************************************************************************************
            If (LeftChannelFilename.Length = 0) Then
                Throw New Exception("Invalid Left Channel Input Audio filename.")
            End If
            If (File.Exists(LeftChannelFilename) = False) Then
                Throw New Exception("Left Channel Audio filename '" & LeftChannelFilename & "' not found.")
            End If

            If (RightChannelFilename.Length = 0) Then
                Throw New Exception("Invalid Right Channel Input Audio filename.")
            End If
            If (File.Exists(RightChannelFilename) = False) Then
                Throw New Exception("Right Channel Audio filename '" & RightChannelFilename & "' not found.")
            End If

            ' ***************************************************************************************
            ' Check Output filenames.
            ' ***************************************************************************************

            If (OutputFilename.Length = 0) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If

            ' Resetting the attributes to Normal clears read-only, which File.Delete would
            ' otherwise refuse.
            If (File.Exists(OutputFilename) = True) Then
                File.SetAttributes(OutputFilename, FileAttributes.Normal)
                File.Delete(OutputFilename)
            End If

            Dim sCommand As String = String.Empty
            ' amerge with no options merges two inputs, ffmpeg's default count, and -ac 2 sets the
            ' output to two channels.
            sCommand = sCommand & " -i """ & LeftChannelFilename & """ -i """ & RightChannelFilename & """ -filter_complex amerge= -ac 2 """ & OutputFilename & """ "

            If (AlsoTrimSilence = True) Then
                ' silenceremove=1:0:-50dB trims the start only: audio quieter than -50 dB is
                ' dropped until the first louder sample.
                sCommand = sCommand & " -af silenceremove=1:0:-50dB "
            End If

            ExecuteCommand(gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe", sCommand)

            If (File.Exists(gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe") = False) Then
                Throw New Exception("FFMpeg program '" & gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe' is not available.")
            End If

            ' If we didn't find the output file, Throw an exception
            If (File.Exists(OutputFilename) = False) Then
                Throw New Exception("FFMpeg could not convert input audio file.")
            End If

            hPostProcessLog.LogDebug("Audio Creation:  Merged Stereo Wav file '" & OutputFilename & "' created using '" & LeftChannelFilename & "' and '" & RightChannelFilename & "'.")

        Catch ex As Exception
            ' Logged and rethrown unchanged, so callers see the original exception type and
            ' message.
            hPostProcessLog.LogNormal("Audio Creation: CreateStereoWavFile() Exception. Message: '" & ex.Message & "', Trace: '" & ex.StackTrace & "'.")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same checks and ffmpeg command as CreateStereoWavFile. The only difference is -ac
    ''' 1, which downmixes the merged channels into a single channel, so both sides end up in the
    ''' one track.
    ''' </summary>
    Sub CreateMonoWavFile(ByVal LeftChannelFilename As String, ByVal RightChannelFilename As String, ByVal OutputFilename As String, ByVal AlsoTrimSilence As Boolean)

        Try

            ' ***************************************************************************************
            ' Check Input filenames.
            ' ***************************************************************************************
            If (LeftChannelFilename.Length = 0) Then
                Throw New Exception("Invalid Left Channel Input Audio filename.")
            End If
            If (File.Exists(LeftChannelFilename) = False) Then
                Throw New Exception("Left Channel Audio filename '" & LeftChannelFilename & "' not found.")
            End If

            If (RightChannelFilename.Length = 0) Then
                Throw New Exception("Invalid Right Channel Input Audio filename.")
            End If
            If (File.Exists(RightChannelFilename) = False) Then
                Throw New Exception("Right Channel Audio filename '" & RightChannelFilename & "' not found.")
            End If

            ' ***************************************************************************************
            ' Check Output filenames.
            ' ***************************************************************************************

            If (OutputFilename.Length = 0) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If

            ' A stale output is removed so that the existence test after ffmpeg cannot pass on a
            ' file left by an earlier run.
            If (File.Exists(OutputFilename) = True) Then
                File.SetAttributes(OutputFilename, FileAttributes.Normal)
                File.Delete(OutputFilename)
            End If

            Dim sCommand As String = String.Empty
            ' Apart from -ac 1, this must stay in step with the stereo command when either one is
            ' changed.
            sCommand = sCommand & " -i """ & LeftChannelFilename & """ -i """ & RightChannelFilename & """ -filter_complex amerge= -ac 1 """ & OutputFilename & """ "

            If (AlsoTrimSilence = True) Then
                sCommand = sCommand & " -af silenceremove=1:0:-50dB "
            End If

            ExecuteCommand(gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe", sCommand)

            If (File.Exists(gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe") = False) Then
                Throw New Exception("FFMpeg program '" & gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe' is not available.")
            End If

            ' If we didn't find the output file, Throw an exception
            If (File.Exists(OutputFilename) = False) Then
                Throw New Exception("FFMpeg could not convert input audio file.")
            End If

            hPostProcessLog.LogDebug("Audio Creation:  Merged Mono Wav file '" & OutputFilename & "' created using '" & LeftChannelFilename & "' and '" & RightChannelFilename & "'.")

        Catch ex As Exception
            hPostProcessLog.LogNormal("Audio Creation: CreateMonoWavFile() Exception. Message: '" & ex.Message & "', Trace: '" & ex.StackTrace & "'.")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the input's wav header only for its channel count. Mono and stereo input both become a
    ''' mono constant-bitrate MP3, at 128 kbps when the AudioBitrateHigh setting is True and 96 kbps
    ''' otherwise. LAME resamples the output to 16 kHz with a 6.5 kHz lowpass. The title tag is the
    ''' given title followed by the current UTC year.
    ''' </summary>
    Sub CreateMP3File(ByVal InputFilename As String, ByVal OutputFilename As String, ByVal sMP3Title As String)

        ' This header object is used only to read Channels, which chooses the LAME options.
        Dim WavFile As New WavHeaderClass

        Try


            ' ***************************************************************************************
            ' Check Input filenames.
            ' ***************************************************************************************
            If (InputFilename.Length = 0) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If
            If (File.Exists(InputFilename) = False) Then
                Throw New Exception("Input Audio filename '" & InputFilename & "' not found.")
            End If

            ' ***************************************************************************************
            ' Check Output filenames.
            ' ***************************************************************************************

            If (OutputFilename.Length = 0) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If

            ' Read runs before any deletion, so an unreadable or non-wav input throws while an
            ' existing output file is still untouched.
            WavFile.Read(InputFilename)


            If (File.Exists(OutputFilename) = True) Then
                File.SetAttributes(OutputFilename, FileAttributes.Normal)
                File.Delete(OutputFilename)
            End If

            ' ***************************************************************************************
            ' Check LAME exists
            ' ***************************************************************************************

            If (File.Exists(gApplicationPath & "\Audio Processors\LAME\lame.exe") = False) Then
                Throw New Exception("LAME program '" & gApplicationPath & "\Audio Processors\LAME\lame.exe' is not available.")
            End If

            ' ***************************************************************************************
            ' Build Command Line Statement
            ' ***************************************************************************************

            Dim sCommand As String = String.Empty
            ' For 1 or 2 channels, e.g. a 6-channel file, anything else, including 0, throws below
            ' before LAME is run.
            If (WavFile.Channels = 1) Then
                If (Global.Aliasing.SettingsAccess.Settings.AudioBitrateHigh = True) Then
                    sCommand = " --cbr -b 128 --resample 16 --lowpass 6.5 "
                Else
                    sCommand = " --cbr -b 96 --resample 16 --lowpass 6.5 "
                End If
            ElseIf (WavFile.Channels = 2) Then
                If (Global.Aliasing.SettingsAccess.Settings.AudioBitrateHigh = True) Then
                    sCommand = " --cbr -b 128 --resample 16 --lowpass 6.5 -m m "  '' -m m forces to a mono audio file
                Else
                    sCommand = " --cbr -b 96 --resample 16 --lowpass 6.5 -m m "   '' -m m forces to a mono audio file
                End If
            Else
                Throw New Exception("Unsupported number of audio channels: " & WavFile.Channels.ToString)
            End If

            ' Double quotes in the title become single quotes so they cannot close the quoted --tt
            ' value early. For a title of Call the tag becomes Call, then " - ", then the current
            ' UTC year.
            sCommand = sCommand & " --tt """ & Replace(sMP3Title, """", "'") & " - " & DateTime.UtcNow.Year.ToString

            ' Closes the quoted title, then adds the quoted input and output paths, which LAME
            ' takes as its two positional arguments.
            sCommand = sCommand & """  """ & InputFilename & """ """ & OutputFilename & """ "

            ' Trim removes only the leading space left by the option strings. The quoting inside
            ' is unchanged.
            sCommand = sCommand.Trim

            ExecuteCommand(gApplicationPath & "\Audio Processors\LAME\lame.exe", sCommand)

            ' If we didn't find the output file, Throw an exception
            If (File.Exists(OutputFilename) = False) Then
                Throw New Exception("FFMpeg could not convert input audio file.")
            End If

            hPostProcessLog.LogDebug("Audio Creation:  MP3 file '" & OutputFilename & "' created, source audio '" & InputFilename & "'.")

        Catch ex As Exception
            hPostProcessLog.LogNormal("Audio Creation: CreateMP3File() Exception. Message: '" & ex.Message & "', Trace: '" & ex.StackTrace & "'.")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Passes the input to SoX with the -G option. SoX chooses the output format from the output
    ''' file's extension. Stale output is removed first, and success is judged only by the output
    ''' file existing afterwards.
    ''' </summary>
    Sub NormaliseWav(ByVal InputFilename As String, ByVal OutputFilename As String)

        Try

            ' ***************************************************************************************
            ' Check Input filenames.
            ' ***************************************************************************************
            If (InputFilename.Length = 0) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If
            If (File.Exists(InputFilename) = False) Then
                Throw New Exception("Input Audio filename '" & InputFilename & "' not found.")
            End If

            ' ***************************************************************************************
            ' Check Output filenames.
            ' ***************************************************************************************

            If (OutputFilename.Length = 0) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If

            If (File.Exists(OutputFilename) = True) Then
                File.SetAttributes(OutputFilename, FileAttributes.Normal)
                File.Delete(OutputFilename)
            End If

            Dim sCommand As String = String.Empty
            ' Both paths are quoted so names with spaces stay single arguments.
            sCommand = """" & InputFilename & """ """ & OutputFilename & """ -G "

            ExecuteCommand(gApplicationPath & "\Audio Processors\SoX\sox.exe", sCommand)

            ' If we didn't find the output file, Throw an exception
            If (File.Exists(OutputFilename) = False) Then
                Throw New Exception("FFMpeg could not convert input audio file.")
            End If

            hPostProcessLog.LogDebug("Normalisation:  Normalised Wav file '" & OutputFilename & "' created, from audio '" & InputFilename & "'.")

        Catch ex As Exception
            hPostProcessLog.LogNormal("Audio Creation: NormaliseWav() Exception. Message: '" & ex.Message & "', Trace: '" & ex.StackTrace & "'.")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A plain ffmpeg re-encode with no filters or format options. The output container comes from
    ''' the output extension, and the rate and channels stay those of the input, which is why the
    ''' log calls it a format conversion.
    ''' </summary>
    Sub NormaliseWavFFMpeg(ByVal InputFilename As String, ByVal OutputFilename As String)

        Try

            ' ***************************************************************************************
            ' Check Input filenames.
            ' ***************************************************************************************
            If (InputFilename.Length = 0) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If
            If (File.Exists(InputFilename) = False) Then
                Throw New Exception("Input Audio filename '" & InputFilename & "' not found.")
            End If

            ' ***************************************************************************************
            ' Check Output filenames.
            ' ***************************************************************************************

            If (OutputFilename.Length = 0) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If

            If (File.Exists(OutputFilename) = True) Then
                File.SetAttributes(OutputFilename, FileAttributes.Normal)
                File.Delete(OutputFilename)
            End If

            Dim sCommand As String = String.Empty
            ' No -y is passed. This relies on the deletion above, because ffmpeg would otherwise
            ' stop to ask before overwriting.
            sCommand = " -i """ & InputFilename & """ """ & OutputFilename & """ "

            ExecuteCommand(gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe", sCommand)

            ' If we didn't find the output file, Throw an exception
            If (File.Exists(OutputFilename) = False) Then
                Throw New Exception("FFMpeg could not convert input audio file.")
            End If

            hPostProcessLog.LogDebug("Normalisation:  Format Converted Wav file '" & OutputFilename & "' created, from audio '" & InputFilename & "'.")

        Catch ex As Exception
            hPostProcessLog.LogNormal("Audio Creation: NormaliseWavFFMpeg() Exception. Message: '" & ex.Message & "', Trace: '" & ex.StackTrace & "'.")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes a one-channel copy of the input with silence cut from both ends. -c 1 before the
    ''' output name sets the output channel count, so stereo input is downmixed. Each silence pass
    ''' drops audio until 0.1 seconds stay above 1 percent of full scale.
    ''' </summary>
    Sub TrimWavFile(ByVal InputFilename As String, ByVal OutputFilename As String)

        Try

            ' ***************************************************************************************
            ' Check Input filenames.
            ' ***************************************************************************************
            If (InputFilename.Length = 0) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If
            If (File.Exists(InputFilename) = False) Then
                Throw New Exception("Input Audio filename '" & InputFilename & "' not found.")
            End If

            ' ***************************************************************************************
            ' Check Output filenames.
            ' ***************************************************************************************

            If (OutputFilename.Length = 0) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If

            If (File.Exists(OutputFilename) = True) Then
                File.SetAttributes(OutputFilename, FileAttributes.Normal)
                File.Delete(OutputFilename)
            End If

            Dim sCommand As String = String.Empty
            ' SoX's silence effect, run forwards and then on the reversed audio, trims both ends.
            sCommand = " """ & InputFilename & """ -c 1 """ & OutputFilename & """ silence 1 0.1 1% reverse silence 1 0.1 1% reverse "

            ' SoX runs its effects in the order given. The final reverse restores the original
            ' direction after the end has been trimmed.
            ExecuteCommand(gApplicationPath & "\Audio Processors\SoX\sox.exe", sCommand)

            ' If we didn't find the output file, Throw an exception
            If (File.Exists(OutputFilename) = False) Then
                Throw New Exception("FFMpeg could not convert input audio file.")
            End If

            hPostProcessLog.LogDebug("Trimming:  Trimmed Wav file '" & OutputFilename & "' created, from audio '" & InputFilename & "'.")

        Catch ex As Exception
            hPostProcessLog.LogNormal("Audio Creation: TrimWavFile() Exception. Message: '" & ex.Message & "', Trace: '" & ex.StackTrace & "'.")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Every input must exist before anything else happens. Up to 6 inputs are joined with one
    ''' ffmpeg concat filter in array order. Larger lists are split into the first 6 and the rest,
    ''' and each part is joined into a temporary wav by a recursive call. The two results are then
    ''' joined into the output, so ordering is kept at every level.
    ''' </summary>
    Sub AppendWav(ByVal InputFilenames() As String, ByVal OutputFilename As String)

        ' ffmpeg command has a character limit that can be used (31595 on windows executable, 65k on linux version).  
        ' If too many files used in a filter_complex command, Error while processing the decoded data for output stream #0:0

        ' With more than 6 files, the list is split into two, each part is joined separately, and the two
        ' results are then joined.

        Dim sTempFile1 As String = String.Empty
        Dim sTempFile2 As String = String.Empty

        Try

            ' ***************************************************************************************
            ' Check Input filenames.
            ' ***************************************************************************************
            If (InputFilenames Is Nothing) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If
            ' An empty array is rejected. A single file still goes through concat with n=1, which
            ' re-encodes it into the output.
            If (InputFilenames.Length = 0) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If
            ' All inputs are checked before the output is deleted, so a missing input leaves an
            ' existing output in place.
            For Each sInputFile As String In InputFilenames
                If (File.Exists(sInputFile) = False) Then
                    Throw New Exception("Input Audio filename '" & sInputFile & "' not found.")
                End If
            Next

            ' ***************************************************************************************
            ' Check Output filenames.
            ' ***************************************************************************************

            If (OutputFilename.Length = 0) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If

            If (File.Exists(OutputFilename) = True) Then
                File.SetAttributes(OutputFilename, FileAttributes.Normal)
                File.Delete(OutputFilename)
            End If

            If (InputFilenames.Length <= 6) Then

                ' ***************************************************************************************
                ' Few enough files to use single command
                ' ***************************************************************************************

                Dim sCommand As String = String.Empty
                ' One -i per file. The order of the -i options is the order the concat filter
                ' plays them.
                For Each sInputFile As String In InputFilenames
                    sCommand = sCommand & " -i """ & sInputFile & """ "
                Next
                ' For three files this adds concat=n=3:v=0:a=1, meaning three inputs, no video
                ' stream and one audio stream.
                sCommand = sCommand & " -filter_complex concat=n=" & InputFilenames.Length & ":v=0:a=1 """ & OutputFilename & """ "
                ExecuteCommand(gApplicationPath & "\Audio Processors\ffmpeg\bin\ffmpeg.exe", sCommand)

                ' If we didn't find the output file, Throw an exception
                If (File.Exists(OutputFilename) = False) Then
                    Throw New Exception("FFMpeg could not convert input audio file.")
                End If

                hPostProcessLog.LogDebug("Audio Creation:  Appended Wav file '" & OutputFilename & "' created, from audio '" & String.Join(",", InputFilenames) & "'.")

            Else

                ' ***************************************************************************************
                ' Split into two lists and recurse
                ' ***************************************************************************************

                Dim InputFilenames1() As String = Nothing
                ' New String(5) has upper bound 5, which is six elements, and Array.Copy fills
                ' them with the first six inputs.
                InputFilenames1 = New String(5) {}
                Array.Copy(InputFilenames, InputFilenames1, 6)

                Dim InputFilenames2() As String = Nothing
                ' The upper bound Length - 7 gives Length - 6 elements. For 9 inputs that is 3
                ' elements, filled from indices 6, 7 and 8.
                InputFilenames2 = New String(InputFilenames.Length - 6 - 1) {}
                Array.ConstrainedCopy(InputFilenames, 6, InputFilenames2, 0, InputFilenames.Length - 6)

                ' Get two temporary filenames
                sTempFile1 = System.IO.Path.GetTempFileName()
                ' This part always holds exactly six files, so the call takes the single-command
                ' branch. The second part recurses again when there are more than 12 inputs: 15
                ' splits into 6 and 9, and the 9 into 6 and 3.
                AppendWav(InputFilenames1, sTempFile1 & ".wav")

                sTempFile2 = System.IO.Path.GetTempFileName()
                AppendWav(InputFilenames2, sTempFile2 & ".wav")

                ' Recurse with new lists
                AppendWav(New String() {sTempFile1 & ".wav", sTempFile2 & ".wav"}, OutputFilename)

                ' If we didn't find the output file, Throw an exception
                If (File.Exists(OutputFilename) = False) Then
                    Throw New Exception("FFMpeg could not convert input audio file.")
                End If

                hPostProcessLog.LogDebug("Audio Creation:  Appended Wav file '" & OutputFilename & "' created, from audio '" & String.Join(",", InputFilenames) & "'.")

            End If

        Catch ex As Exception
            hPostProcessLog.LogNormal("Audio Creation: AppendWav() Exception. Message: '" & ex.Message & "', Trace: '" & ex.StackTrace & "'.")
            Throw
        Finally
            ' Cleanup runs on success and failure. Each delete swallows its own error, so one
            ' locked file does not stop the others being removed or hide the original exception.
            If (sTempFile1.Length > 0) Then
                If File.Exists(sTempFile1) Then
                    Try
                        File.Delete(sTempFile1)
                    Catch ex As Exception
                    End Try
                End If
            End If
            ' The .wav sibling is the file ffmpeg actually wrote. The bare temp name above is the
            ' empty placeholder.
            If (sTempFile1.Length > 0) Then
                If File.Exists(sTempFile1 & ".wav") Then
                    Try
                        File.Delete(sTempFile1 & ".wav")
                    Catch ex As Exception
                    End Try
                End If
            End If
            If (sTempFile2.Length > 0) Then
                If File.Exists(sTempFile2) Then
                    Try
                        File.Delete(sTempFile2)
                    Catch ex As Exception
                    End Try
                End If
            End If
            If (sTempFile2.Length > 0) Then
                If File.Exists(sTempFile2 & ".wav") Then
                    Try
                        File.Delete(sTempFile2 & ".wav")
                    Catch ex As Exception
                    End Try
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole A-law file in 8191-byte chunks and decodes each with ALawDecoder.Decode. All
    ''' decoded bytes are collected in memory, then written to the output behind a 16-bit, mono,
    ''' 8000 Hz PCM wav header whose data size is the collected length. The output is always
    ''' overwritten. This is the path ConvertAudioFileTo8K16BitLinearPCMWav takes for .alaw input.
    ''' </summary>
    Sub ConvertAlawAudioFileTo8K16BitLinearPCMWavOptimized(ByVal InputAudioFilename As String, ByVal OutputAudioFilename As String)

        Try
            If (InputAudioFilename Is Nothing) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If
            If (InputAudioFilename.Length = 0) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If

            ' Only the .alaw extension is accepted, so a direct call with A-law data under any
            ' other extension throws here.
            If (Path.GetExtension(InputAudioFilename).ToLower.Equals(".alaw") = False) Then
                Throw New Exception("Audio File should be of ALaw type.")
            End If

            If (File.Exists(InputAudioFilename) = False) Then
                Throw New Exception("Input Audio filename '" & InputAudioFilename & "' not found.")
            End If

            If (OutputAudioFilename Is Nothing) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If
            If (OutputAudioFilename.Length = 0) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If
            If (Path.GetExtension(OutputAudioFilename).ToLower.Equals(".wav") = False) Then
                Throw New Exception("Output Audio shall always be wav file.")
            End If
            If (Path.GetDirectoryName(OutputAudioFilename).Length > 0) Then
                If (Directory.Exists(Path.GetDirectoryName(OutputAudioFilename))) = False Then
                    Throw New Exception("Output Audio file directory '" & Path.GetDirectoryName(OutputAudioFilename) & "' not found.")
                End If
            End If

            ' The header's DataSize must be known before the header is written, so all decoded
            ' audio is gathered here first and its length read afterwards.
            Using alawDataStream As New MemoryStream()

                ' The Using closes the input file before the output is opened.
                Using binReaderInputFile As New BinaryReader(File.OpenRead(InputAudioFilename))

                    ' Loops until the position reaches the length. ReadBytes returns a shorter
                    ' array at the end, so a 20000-byte file reads as 8191, 8191 and 3618 bytes.
                    Do While (binReaderInputFile.BaseStream.Position < binReaderInputFile.BaseStream.Length)

                        Dim inputBytes As Byte() = binReaderInputFile.ReadBytes(8191)
                        If (inputBytes Is Nothing) Then
                            Throw New Exception("ReadBytes returned a null.")
                        End If

                        Dim decodedBytes As Byte() = g711audio.ALawDecoder.Decode(inputBytes)
                        If (decodedBytes Is Nothing) Then
                            Throw New Exception("Alaw Decoder returned a null.")
                        End If

                        ' A chunk that decodes to nothing aborts the conversion. The output has
                        ' not been created yet at this point.
                        If (decodedBytes.Length = 0) Then
                            Throw New Exception("Alaw Decoder returned no data.")
                        End If

                        alawDataStream.Write(decodedBytes, 0, decodedBytes.Length)
                    Loop

                End Using

                ' FileMode.Create replaces any existing file of that name, so no separate delete
                ' step is needed here.
                Using binWriterLinearPCMFile As New BinaryWriter(New FileStream(OutputAudioFilename, FileMode.Create, FileAccess.Write))

                    Dim wavHdr As New WavHeaderClass
                    wavHdr.Format = 1
                    wavHdr.Channels = 1
                    wavHdr.BitsPerSample = 16
                    wavHdr.SampleRate = 8000

                    ' BlockAlign is channels times bytes per sample, 1 x 2 = 2, and ByteRate is
                    ' sample rate times BlockAlign, 8000 x 2 = 16000. Both must be changed along
                    ' with Channels, BitsPerSample or SampleRate.
                    wavHdr.BlockAlign = 2
                    wavHdr.ByteRate = 16000

                    ' The number of PCM bytes after the header. One second of decoded audio at
                    ' these settings is 16000 bytes.
                    wavHdr.DataSize = CInt(alawDataStream.Length)

                    ' Header first, then the data. WriteTo copies the whole MemoryStream whatever
                    ' its current Position, so no rewind is needed.
                    binWriterLinearPCMFile.Write(wavHdr.ToHeaderBytes)
                    alawDataStream.WriteTo(binWriterLinearPCMFile.BaseStream)
                End Using

            End Using

            hPostProcessLog.LogDebug("Audio Creation: Converted input audio file '" & InputAudioFilename & "' to 8K 16 Bit Linear PCM Wav file '" & OutputAudioFilename & "'.")

        Catch ex As Exception
            hPostProcessLog.LogNormal("Audio Creation: ConvertAlawAudioFileTo8K16BitLinearPCMWavOptimized() Exception. Message: '" & ex.Message & "', Trace: '" & ex.StackTrace & "'.")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as the A-law routine, but accepts .mulaw or .ulaw, decodes with
    ''' MuLawDecoder.Decode and reads in 8000-byte chunks, which at one byte per sample is one
    ''' second of 8 kHz audio. It writes the same 16-bit, mono, 8000 Hz header, so any header change
    ''' should be made in both routines.
    ''' </summary>
    Sub ConvertMulawAudioFileTo8K16BitLinearPCMWavOptimized(ByVal InputAudioFilename As String, ByVal OutputAudioFilename As String)

        Try
            If (InputAudioFilename Is Nothing) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If
            If (InputAudioFilename.Length = 0) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If

            ' Both tests must fail to throw, so either extension in any letter case passes.
            If (Path.GetExtension(InputAudioFilename).ToLower.Equals(".mulaw") = False AndAlso Path.GetExtension(InputAudioFilename).ToLower.Equals(".ulaw") = False) Then
                Throw New Exception("Audio File should be of Mulaw type.")
            End If

            If (File.Exists(InputAudioFilename) = False) Then
                Throw New Exception("Input Audio filename '" & InputAudioFilename & "' not found.")
            End If

            If (OutputAudioFilename Is Nothing) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If
            If (OutputAudioFilename.Length = 0) Then
                Throw New Exception("Invalid Output Audio filename.")
            End If
            If (Path.GetExtension(OutputAudioFilename).ToLower.Equals(".wav") = False) Then
                Throw New Exception("Output Audio shall always be wav file.")
            End If
            If (Path.GetDirectoryName(OutputAudioFilename).Length > 0) Then
                If (Directory.Exists(Path.GetDirectoryName(OutputAudioFilename))) = False Then
                    Throw New Exception("Output Audio file directory '" & Path.GetDirectoryName(OutputAudioFilename) & "' not found.")
                End If
            End If

            ' All decoded audio is held here so its length is known before the header is written.
            Using MulawDataStream As New MemoryStream()

                Using binReaderInputFile As New BinaryReader(File.OpenRead(InputAudioFilename))

                    Do While (binReaderInputFile.BaseStream.Position < binReaderInputFile.BaseStream.Length)

                        Dim inputBytes As Byte() = binReaderInputFile.ReadBytes(8000)
                        If (inputBytes Is Nothing) Then
                            Throw New Exception("ReadBytes returned a null.")
                        End If

                        Dim decodedBytes As Byte() = g711audio.MuLawDecoder.Decode(inputBytes)
                        If (decodedBytes Is Nothing) Then
                            Throw New Exception("Alaw Decoder returned a null.")
                        End If

                        If (decodedBytes.Length = 0) Then
                            Throw New Exception("Alaw Decoder returned no data.")
                        End If

                        MulawDataStream.Write(decodedBytes, 0, decodedBytes.Length)
                    Loop

                End Using

                Using binWriterLinearPCMFile As New BinaryWriter(New FileStream(OutputAudioFilename, FileMode.Create, FileAccess.Write))

                    Dim wavHdr As New WavHeaderClass
                    wavHdr.Format = 1
                    wavHdr.Channels = 1
                    wavHdr.BitsPerSample = 16
                    wavHdr.SampleRate = 8000

                    wavHdr.BlockAlign = 2
                    wavHdr.ByteRate = 16000

                    ' DataSize counts only the decoded bytes after the header, as in the A-law
                    ' routine.
                    wavHdr.DataSize = CInt(MulawDataStream.Length)

                    binWriterLinearPCMFile.Write(wavHdr.ToHeaderBytes)
                    MulawDataStream.WriteTo(binWriterLinearPCMFile.BaseStream)
                End Using

            End Using

            hPostProcessLog.LogDebug("Audio Creation: Converted input audio file '" & InputAudioFilename & "' to 8K 16 Bit Linear PCM Wav file '" & OutputAudioFilename & "'.")

        Catch ex As Exception
            hPostProcessLog.LogNormal("Audio Creation: ConvertMulawAudioFileTo8K16BitLinearPCMWavOptimized() Exception. Message: '" & ex.Message & "', Trace: '" & ex.StackTrace & "'.")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the wav header to find where the data starts, then passes the data to a detector set
    ''' to 8000 Hz in 800-byte blocks, which are 400 16-bit samples or 50 ms each. Each block for
    ''' which Detect returns a non-empty string adds a pair of block start time in ms and that
    ''' string. Pairs are returned in file order, and a file with no digits gives an empty array.
    ''' Timings are right only for 8 kHz 16-bit mono data, which this routine does not check.
    ''' </summary>
    Function DetectDTMFin8K16BitLinearPCMWav(ByVal InputAudioFilename As String) As KeyValuePair(Of Long, String)()
        Dim wavHdr As New WavHeaderClass
        Dim DetectedDigitsList As New List(Of KeyValuePair(Of Long, String))

        Dim DTMFdetector As DTMFDetector = Nothing

        Try

            ' Checks
            If (InputAudioFilename Is Nothing) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If
            If (InputAudioFilename.Length = 0) Then
                Throw New Exception("Invalid Input Audio filename.")
            End If
            ' Only the extension is checked. The header's rate, channels and bit depth are not
            ' compared with the detector's 8000 Hz setting.
            If (Path.GetExtension(InputAudioFilename).ToLower.Equals(".wav") = False) Then
                Throw New Exception("Audio File should be of Wav type.")
            End If

            ' SampleFrequency is set before Init. If Init returns False the routine throws, and
            ' Finally still disposes the detector.
            DTMFdetector = New DTMFDetector
            DTMFdetector.SampleFrequency = 8000
            If (DTMFdetector.Init() = False) Then
                Throw New Exception("Could not initiate DTMF detector.")
            End If

            Dim wavHdrSize As Integer = 0
            ' Read returns the header length in bytes, which becomes the offset of the first data
            ' byte.
            wavHdrSize = wavHdr.Read(InputAudioFilename)

            Using InputAudioFileStream As New FileStream(InputAudioFilename, FileMode.Open)

                InputAudioFileStream.Position = wavHdrSize
                ' VB sizes arrays by upper bound, so MyBuffer(799) holds 800 bytes.
                Dim MyBuffer(799) As Byte

                Dim Bytes As Integer = 0
                Bytes = InputAudioFileStream.Read(MyBuffer, 0, 800)

                Do While (Bytes > 0)

                    ' Only full blocks are analysed. With 1000 data bytes, one block is checked
                    ' and the last 200 bytes are skipped.
                    If (Bytes = 800) Then
                        Dim cDigit As String = DTMFdetector.Detect(MyBuffer)
                        If (String.IsNullOrEmpty(cDigit) = False) Then
                            ' The stream position is the end of the 800-byte block just read,
                            ' counted from the first data byte. 16-bit audio at 8 kHz is 16 bytes
                            ' a millisecond, so dividing by 16 and taking off 50 (which is 800 / 16)
                            ' gives the start of that block. For a digit found in the second block:
                            ' (1600 / 16) - 50 = 50.
                            Dim timeMs As Long = CLng(((InputAudioFileStream.Position - wavHdrSize) / 16.0) - 50)
                            DetectedDigitsList.Add(New KeyValuePair(Of Long, String)(timeMs, cDigit))
                            hPostProcessLog.LogDebug("Detector found Digit '" & cDigit & "' at time [ms] '" & timeMs.ToString & "' in Audio File: '" & InputAudioFilename & "'.")
                        End If
                    End If

                    Bytes = InputAudioFileStream.Read(MyBuffer, 0, 800)
                Loop

                InputAudioFileStream.Close()

            End Using

            ' Returned only after the stream is closed. Failures are logged and rethrown instead
            ' of returning a partial list.
            Return DetectedDigitsList.ToArray()

        Catch ex As Exception
            hPostProcessLog.LogNormal("Audio Creation: DetectDTMFin8K16BitLinearPCMWav() Exception. Message: '" & ex.Message & "', Trace: '" & ex.StackTrace & "'.")
            Throw
        Finally
            ' Dispose errors are swallowed so they cannot replace a result or exception already on
            ' its way out.
            If Not (DTMFdetector Is Nothing) Then
                Try
                    DTMFdetector.Dispose()
                Catch ex As Exception
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs a program without the shell and with no window, collecting its standard output and
    ''' error lines into one returned string in the order they arrive. The working directory is the
    ''' one given. When bWaitForExit is False, the process is closed straight after it starts, and
    ''' the string holds only lines received by then.
    ''' </summary>
    Function ExecuteCommand(ByVal sCommand As String, ByVal sArguments As String, ByVal sWorkingDirectory As String, ByVal bWaitForExit As Boolean) As String

        ' Runs the command hidden, collecting its standard output and error into the returned text.

        Dim StartInformation As New ProcessStartInfo()
        Dim ProcessHandle As Process = Nothing

        Dim sOutput As String = String.Empty

        Try

            ' A null or empty command throws before any process object is set up.
            If (sCommand Is Nothing) Then
                Throw New Exception("Invalid command to execute.")
            End If
            If (sCommand.Length = 0) Then
                Throw New Exception("Invalid command to execute.")
            End If

            StartInformation.FileName = sCommand
            StartInformation.Arguments = sArguments
            StartInformation.WorkingDirectory = sWorkingDirectory
            ' UseShellExecute must be False for redirected output to be allowed.
            StartInformation.UseShellExecute = False
            StartInformation.WindowStyle = ProcessWindowStyle.Hidden
            StartInformation.CreateNoWindow = True
            StartInformation.RedirectStandardInput = False
            StartInformation.RedirectStandardOutput = True
            StartInformation.RedirectStandardError = True

            ProcessHandle = New Process()
            ProcessHandle.StartInfo = StartInformation

            ' A Nothing Data marks the end of a stream and is ignored. A newline goes only between
            ' lines, so the lines "a" and "b" give "a", vbNewLine, "b", with no trailing newline.
            AddHandler ProcessHandle.OutputDataReceived, New DataReceivedEventHandler(Sub(sender, e)
                                                                                          If (e.Data IsNot Nothing) Then
                                                                                              If (sOutput.Length > 0) Then
                                                                                                  sOutput = sOutput & vbNewLine
                                                                                              End If
                                                                                              sOutput = sOutput & e.Data
                                                                                          End If
                                                                                      End Sub)
            ' Error lines go into the same string as output lines, so the two streams cannot be
            ' told apart in the result.
            AddHandler ProcessHandle.ErrorDataReceived, New DataReceivedEventHandler(Sub(sender, e)
                                                                                         If (e.Data IsNot Nothing) Then
                                                                                             If (sOutput.Length > 0) Then
                                                                                                 sOutput = sOutput & vbNewLine
                                                                                             End If
                                                                                             sOutput = sOutput & e.Data
                                                                                         End If
                                                                                     End Sub)

            hPostProcessLog.LogDebug(StartInformation.FileName & " " & StartInformation.Arguments)

            ProcessHandle.Start()

            ' Asynchronous reading has to start after Start, and reading both pipes keeps a chatty
            ' tool from blocking on a full pipe.
            ProcessHandle.BeginOutputReadLine()
            ProcessHandle.BeginErrorReadLine()

            If (bWaitForExit = True) Then
                ProcessHandle.WaitForExit()
            End If

            ' Close frees the process handle but does not end the program.
            ProcessHandle.Close()

            hPostProcessLog.LogDebug("RunProcess: '" & StartInformation.FileName & " " & StartInformation.Arguments & "' ran successfully.")

            Return sOutput

        Catch ex As Exception
            hPostProcessLog.LogNormal("RunProcess: Exception. Message: '" & ex.Message & "'.")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs an executable from its own folder with a hidden window and waits for it to exit with no
    ''' timeout. Output lines are logged at debug level and error lines at normal level, and lines
    ''' containing "frame=    0 " are dropped. Exit codes are not read, so callers check for their
    ''' output files instead. Errors from starting or waiting are wrapped with the full command
    ''' line, logged and rethrown.
    ''' </summary>
    Sub ExecuteCommand(ByVal sExecutableFullFilename As String, ByVal sArguments As String)
        Dim StartInformation As New ProcessStartInfo()

        Try
            If (sExecutableFullFilename Is Nothing OrElse sExecutableFullFilename.Length = 0) Then
                Throw New ArgumentNullException("Filename and Arguments to execute must not be null.")
            End If
            ' Empty arguments are allowed, but Nothing is rejected.
            If (sArguments Is Nothing) Then
                Throw New ArgumentNullException("Filename and Arguments to execute must not be null.")
            End If

            ' Checking here gives a message naming the missing path, instead of a less specific
            ' error from Process.Start.
            If (File.Exists(sExecutableFullFilename) = False) Then
                Throw New Exception("Executable File: '" & sExecutableFullFilename & "' could not be found.")
            End If

            Try
                StartInformation.FileName = sExecutableFullFilename          ' Set the File (Batch/Program) to execute
                StartInformation.Arguments = sArguments
                ' The executable's own folder becomes the working directory, so relative paths in
                ' the arguments resolve against the tool's folder.
                StartInformation.WorkingDirectory = Path.GetDirectoryName(StartInformation.FileName)
                StartInformation.UseShellExecute = False             ' Can only redirect output if UseShellExecute is set to false
                StartInformation.WindowStyle = ProcessWindowStyle.Hidden  ' Do not create a window - not sure this works anyway
                StartInformation.CreateNoWindow = True               ' Do not create the black window
                StartInformation.RedirectStandardInput = False

                StartInformation.RedirectStandardOutput = True        ' Redirect the task output so we can capture it.
                StartInformation.RedirectStandardError = True

                Dim Process1 As New Process With {.StartInfo = StartInformation}
                ' Inserting two line breaks before each " -i " puts every input of a multi-input
                ' command on its own line in the log.
                AddHandler Process1.OutputDataReceived, Sub(sender As Object, e As DataReceivedEventArgs)
                                                            If e.Data IsNot Nothing Then
                                                                If Not (e.Data.Contains("frame=    0 ") = True) Then
                                                                    hPostProcessLog.LogDebug(e.Data.Replace(" -i ", vbCrLf & vbCrLf & " -i "))
                                                                End If
                                                            End If
                                                        End Sub
                ' Standard error goes to LogNormal, so the diagnostics that tools such as ffmpeg
                ' write there appear at normal log level.
                AddHandler Process1.ErrorDataReceived, Sub(sender As Object, e As DataReceivedEventArgs)
                                                           If e.Data IsNot Nothing Then
                                                               If Not (e.Data.Contains("frame=    0 ") = True) Then
                                                                   hPostProcessLog.LogNormal(e.Data.Replace(" -i ", vbCrLf & vbCrLf & " -i "))
                                                               End If
                                                           End If
                                                       End Sub

                hPostProcessLog.LogDebug("Trying to run: " & StartInformation.FileName & " " & StartInformation.Arguments.Replace(" -i ", vbCrLf & vbCrLf & " -i "))
                Process1.Start()

                Process1.BeginOutputReadLine()
                Process1.BeginErrorReadLine()

                ' Blocks until the tool ends. Every caller in this module relies on this so that
                ' the output file is complete before it is checked or used.
                Process1.WaitForExit()
                Process1.Close()

            Catch ex As Exception
                ' Any failure in setting up, starting or waiting becomes a plain Exception whose
                ' message holds the command line. The outer Catch logs it with its trace and
                ' rethrows it.
                Throw New Exception("Running: '" & StartInformation.FileName & " " & StartInformation.Arguments.Replace(" -i ", vbCrLf & vbCrLf & " -i ") & "' Failed. Message: '" & ex.Message & "'.")
            End Try

            ' Reached only when the process has exited. The wording does not reflect an exit code,
            ' because none is read.
            hPostProcessLog.LogDebug("Return Code is OK.")
        Catch ex As Exception
            hPostProcessLog.LogNormal("RunProcess: Exception. Message: '" & ex.Message & "', Trace: '" & ex.StackTrace & "'.")
            Throw
        End Try
    End Sub

End Module
