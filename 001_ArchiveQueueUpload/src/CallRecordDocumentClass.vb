' Holds one recorded call (identifiers, UTC start time, duration, caller, destination, diversion
' and audio file names) and moves it between XML and memory. LoadFromArchiveNode reads a loosely
' shaped call node whose fields may sit under alternate element names or plain text. Save writes a
' fixed attribute-based layout that Load reads back, and the nested PartyClass and
' DiversionPartyClass parse their own child elements. ToString builds a one-line summary. Delete
' removes the record file and the audio files it lists, resolved against the record's folder.
Imports System.Xml

''' <summary>
''' Marked Serializable; the nested party, keypress and diversion types it holds carry the same
''' attribute, since binary serialization of a record needs every field's type to be serializable.
''' </summary>
<Serializable> _
Public NotInheritable Class CallRecordDocumentClass

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Empty by default. Save omits the attribute when empty, and Load leaves the value unchanged
    ''' when the attribute is absent.
    ''' </summary>
    Public Property CallID As String = String.Empty
    Public Property VoIPCallID As String = String.Empty

    ''' <summary>
    ''' Stays Date.MinValue until loaded. Load sets it with Kind Utc, and LoadFromArchiveNode sets
    ''' it through ToUniversalTime.
    ''' </summary>
    Public Property StartDateTimeUTC As Date = Date.MinValue
    ''' <summary>
    ''' Converts with the machine's time zone, so the same record shows different local times on
    ''' differently configured hosts.
    ''' </summary>
    Public Function StartDateTimeLocal() As Date
        Return Me.StartDateTimeUTC.ToLocalTime()
    End Function
    ''' <summary>
    ''' Whole seconds, written and read as the durationsec attribute.
    ''' </summary>
    Public Property DurationSec As Integer = 0

    ''' <summary>
    ''' The party objects are created up front so Save, ToString and Delete can read their fields
    ''' and lists without null checks.
    ''' </summary>
    Public Property Caller As New PartyClass
    Public Property Destination As New PartyClass
    Public Property Diversion As New DiversionPartyClass

    ''' <summary>
    ''' Save writes only the file-name part of this path, and Delete resolves it against the folder
    ''' of Filename.
    ''' </summary>
    Public Property ProcessedAudioFilename As String = String.Empty
    ''' <summary>
    ''' Load sets this to the record's own path, and LoadFromArchiveNode sets it to the node's
    ''' filename text; Delete takes both the file and its folder from it.
    ''' </summary>
    Public Property Filename As String = String.Empty
    
    ''' <summary>
    ''' Example: caller 100 named Reception, diversion reason busy with only number 200, destination
    ''' 300, duration 1234 gives "100(Reception) diverted busy Unknown(200) to 300 for 1,234
    ''' seconds".
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim sResult As String = String.Empty

        Try

            sResult = Me.Caller.ToString()

            ' The diversion part appears only when a reason is set. A name without a number
            ' renders as "Name(Unknown Number)", unlike PartyClass, which renders it as
            ' "Unknown(Name)".
            If Me.Diversion IsNot Nothing AndAlso Me.Diversion.Reason.Length > 0 Then

                sResult &= " diverted "
                sResult &= Me.Diversion.Reason & " "

                If Me.Diversion.Name.Length > 0 And Me.Diversion.PhoneNumber.Length = 0 Then

                    sResult &= Me.Diversion.Name & "(Unknown Number)"

                ElseIf Me.Diversion.Name.Length = 0 And Me.Diversion.PhoneNumber.Length > 0 Then

                    sResult &= "Unknown(" & Me.Diversion.PhoneNumber & ")"

                ElseIf Me.Diversion.Name.Length = 0 And Me.Diversion.PhoneNumber.Length = 0 Then

                    sResult &= "Unknown"

                Else

                    sResult &= Me.Diversion.Name & "(" & Me.Diversion.PhoneNumber & ")"

                End If
            End If

            sResult &= " to "

            sResult &= Me.Destination.ToString()

            ' Exactly one second takes the singular unit; every other value, including 0, takes
            ' "seconds".
            If Me.DurationSec = 1 Then
                sResult &= " for " & Me.DurationSec.ToString() & " second"
            Else
                ' The pattern groups digits with the current culture's separator, so 1234 becomes
                ' "1,234" in an English culture, and the trailing 0 makes zero print as "0".
                sResult &= " for " & Me.DurationSec.ToString("###,###,##0") & " seconds"
            End If

            Return sResult

        Catch ex As Exception
            ' Logs the message with its stack trace, then Throw rethrows the original exception
            ' with its stack intact.
            hLog.LogNormal("CallRecordDocumentClass::ToString(). Exception, " & ex.Message & ". " & ex.StackTrace & ".")
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Reads a call node in which each field may appear under one of two element names, and parties
    ''' may be given as attributes or as plain text. Fields are assigned as they are found, so an
    ''' exception part way through leaves the earlier ones set.
    ''' </summary>
    Public Sub LoadFromArchiveNode(ByVal oCall As XmlNode)

        Try

            If oCall Is Nothing Then
                Throw New Exception("oCall not provided")
            End If

            Dim dt As Date = Date.MinValue

            ' datetime is checked before startdatetime. CType parses the text with the current
            ' culture, and ToUniversalTime treats a time with no zone information as local.
            If oCall.SelectSingleNode("datetime") IsNot Nothing Then
                dt = CType(oCall.SelectSingleNode("datetime").InnerText, Date)
                Me.StartDateTimeUTC = dt.ToUniversalTime()
            ElseIf oCall.SelectSingleNode("startdatetime") IsNot Nothing Then
                dt = CType(oCall.SelectSingleNode("startdatetime").InnerText, Date)
                Me.StartDateTimeUTC = dt.ToUniversalTime()
            Else
                Throw New Exception("start time not found")
            End If

            ' durationsec is checked before durationseconds. Text that cannot convert to Integer
            ' throws, and so does a missing element.
            If oCall.SelectSingleNode("durationsec") IsNot Nothing Then
                Me.DurationSec = CType(oCall.SelectSingleNode("durationsec").InnerText, Integer)
            ElseIf oCall.SelectSingleNode("durationseconds") IsNot Nothing Then
                Me.DurationSec = CType(oCall.SelectSingleNode("durationseconds").InnerText, Integer)
            Else
                Throw New Exception("duration not found")
            End If

            ' The caller element is optional; when it is absent, Caller keeps its current values.
            If oCall.SelectSingleNode("caller") IsNot Nothing Then

                ' If either attribute is present, the structured form is assumed, and
                ' PartyClass.Load also reads any keypress and audio children.
                If oCall.SelectSingleNode("caller").Attributes("name") IsNot Nothing OrElse
                   oCall.SelectSingleNode("caller").Attributes("phonenumber") IsNot Nothing Then

                    Me.Caller.Load(oCall.SelectSingleNode("caller"))

                ElseIf oCall.SelectSingleNode("caller").InnerText.Length > 0 Then

                    ' Plain-text form "number (name)": for "5551234 (Front Desk)", PhoneNumber
                    ' becomes "5551234" and the rest after the first space, "(Front Desk)", loses
                    ' its parentheses to become "Front Desk".
                    Dim sCaller As String = oCall.SelectSingleNode("caller").InnerText
                    If sCaller.Contains(" ") Then

                        Dim sParts As String() = sCaller.Split(" ")
                        Me.Caller.PhoneNumber = sParts(0)
                        ' Taking the substring after the first space, rather than using later
                        ' split parts, keeps multi-word names whole.
                        Me.Caller.Name = sCaller.Substring(Me.Caller.PhoneNumber.Length + 1)
                        If Me.Caller.Name.StartsWith("(") Then
                            Me.Caller.Name = Me.Caller.Name.Substring(1)
                        End If
                        If Me.Caller.Name.EndsWith(")") Then
                            Me.Caller.Name = Me.Caller.Name.Substring(0, Me.Caller.Name.Length - 1)
                        End If

                    Else
                        ' Text with no space is taken entirely as the number, and Name is left
                        ' unchanged.
                        Me.Caller.PhoneNumber = sCaller
                    End If

                End If
            End If

            ' Same rules as the caller: attributes first, then "number (name)" text, and nothing
            ' when the element is missing or empty.
            If oCall.SelectSingleNode("destination") IsNot Nothing Then

                If oCall.SelectSingleNode("destination").Attributes("name") IsNot Nothing OrElse
                   oCall.SelectSingleNode("destination").Attributes("phonenumber") IsNot Nothing Then

                    Me.Destination.Load(oCall.SelectSingleNode("destination"))

                ElseIf oCall.SelectSingleNode("destination").InnerText.Length > 0 Then

                    Dim sDestination As String = oCall.SelectSingleNode("destination").InnerText
                    If sDestination.Contains(" ") Then

                        Dim sParts As String() = sDestination.Split(" ")
                        Me.Destination.PhoneNumber = sParts(0)
                        Me.Destination.Name = sDestination.Substring(Me.Destination.PhoneNumber.Length + 1)
                        If Me.Destination.Name.StartsWith("(") Then
                            Me.Destination.Name = Me.Destination.Name.Substring(1)
                        End If
                        If Me.Destination.Name.EndsWith(")") Then
                            Me.Destination.Name = Me.Destination.Name.Substring(0, Me.Destination.Name.Length - 1)
                        End If

                    Else
                        Me.Destination.PhoneNumber = sDestination
                    End If

                End If
            End If

            ' The file name is required. It is checked last, so when it is missing, the time,
            ' duration and parties read above stay assigned before the exception propagates.
            If oCall.SelectSingleNode("filename") IsNot Nothing Then
                Me.Filename = oCall.SelectSingleNode("filename").InnerText
            Else
                Throw New Exception("filename not found")
            End If

        Catch ex As Exception
            hLog.LogNormal("CallRecordDocumentClass::Load(). Exception, " & ex.Message & ". " & ex.StackTrace & ".")
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Builds the whole document as one string, then overwrites sFilename with it. The layout and
    ''' time format match what Load expects, so a saved record reads back into the same fields.
    ''' </summary>
    Public Sub Save(ByVal sFilename As String)

        Dim sData As String = String.Empty

        Try

            ' The UTF-8 declaration agrees with the UTF8 encoding given to the StreamWriter below.
            sData = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf

            '<call id="" voipcallid="" startdatetimeutc="" connecteddatetimeutc="" durationsec="">
            sData &= "<call"
            ' Optional attributes are written only when non-empty, and Load skips absent ones.
            If Me.CallID.Length > 0 Then
                sData &= " id=""" & Me.CallID & """"
            End If
            If Me.VoIPCallID.Length > 0 Then
                sData &= " voipcallid=""" & System.Web.HttpUtility.HtmlEncode(Me.VoIPCallID) & """"
            End If
            ' Written as the UTC date, a comma, then H:mm:ss with invariant culture; for example,
            ' 9:05:03 UTC follows the date as ", 9:05:03". Load parses exactly this pattern, and
            ' fractional seconds are dropped.
            sData &= " startdatetimeutc=""" & Me.StartDateTimeUTC.Date.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & ", " & Me.StartDateTimeUTC.ToString("H:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & """"
            ' The same start value is repeated here; Load does not read this attribute back.
            sData &= " connecteddatetimeutc=""" & Me.StartDateTimeUTC.Date.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & ", " & Me.StartDateTimeUTC.ToString("H:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & """"
            sData &= " durationsec=""" & Me.DurationSec.ToString() & """"
            sData &= ">" & vbCrLf

            '   <caller name="" phonenumber="" macaddress="" mediaendpoint="" codec="">
            If Me.Caller.Name.Length > 0 OrElse
               Me.Caller.PhoneNumber.Length > 0 OrElse
               Me.Caller.MACAddress.Length > 0 OrElse
               Me.Caller.MediaEndpoint.Length > 0 OrElse
               Me.Caller.Codec.Length > 0 OrElse
               Me.Caller.Keypresses.Count > 0 OrElse
               Me.Caller.AudioFilenames.Count > 0 Then

                sData &= "   <caller"
                If Me.Caller.Name.Length > 0 Then
                    sData &= " name=""" & System.Web.HttpUtility.HtmlEncode(Me.Caller.Name) & """"
                End If
                If Me.Caller.PhoneNumber.Length > 0 Then
                    sData &= " phonenumber=""" & System.Web.HttpUtility.HtmlEncode(Me.Caller.PhoneNumber) & """"
                End If
                If Me.Caller.MACAddress.Length > 0 Then
                    sData &= " macaddress=""" & System.Web.HttpUtility.HtmlEncode(Me.Caller.MACAddress) & """"
                End If
                If Me.Caller.MediaEndpoint.Length > 0 Then
                    sData &= " mediaendpoint=""" & System.Web.HttpUtility.HtmlEncode(Me.Caller.MediaEndpoint) & """"
                End If
                If Me.Caller.Codec.Length > 0 Then
                    sData &= " codec=""" & System.Web.HttpUtility.HtmlEncode(Me.Caller.Codec) & """"
                End If
                sData &= ">" & vbCrLf

                '      <keypresses>
                If Me.Caller.Keypresses.Count > 0 Then

                    sData &= "      <keypresses>" & vbCrLf

                    '         <keypress timems="" key="" />
                    For Each oKeyPress In Me.Caller.Keypresses
                        ' One self-closing element per keypress, in list order, which
                        ' DTMFEventsContainsSequence relies on after a reload.
                        sData &= "         <keypress timems=""" & oKeyPress.TimeMs.ToString() & """ key=""" & oKeyPress.Key & """ />" & vbCrLf
                    Next

                    sData &= "      </keypresses>" & vbCrLf

                End If

                '      <audio filename="" />
                For Each sAudioFilename As String In Me.Caller.AudioFilenames

                    ' Only the file name is stored, so Delete finds the audio by combining it with
                    ' the record file's folder.
                    sData &= "      <audio filename=""" & System.Web.HttpUtility.HtmlEncode(System.IO.Path.GetFileName(sAudioFilename)) & """ />" & vbCrLf

                Next

                '   </caller>
                sData &= "   </caller>" & vbCrLf

            End If

            '   <destination name="" phonenumber="" macaddress="" mediaendpoint="" codec="">
            If Me.Destination.Name.Length > 0 OrElse
               Me.Destination.PhoneNumber.Length > 0 OrElse
               Me.Destination.MACAddress.Length > 0 OrElse
               Me.Destination.MediaEndpoint.Length > 0 OrElse
               Me.Destination.Codec.Length > 0 OrElse
               Me.Destination.Keypresses.Count > 0 OrElse
               Me.Destination.AudioFilenames.Count > 0 Then

                ' Mirrors the caller block exactly, element for element.
                sData &= "   <destination"
                If Me.Destination.Name.Length > 0 Then
                    sData &= " name=""" & System.Web.HttpUtility.HtmlEncode(Me.Destination.Name) & """"
                End If
                If Me.Destination.PhoneNumber.Length > 0 Then
                    sData &= " phonenumber=""" & System.Web.HttpUtility.HtmlEncode(Me.Destination.PhoneNumber) & """"
                End If
                If Me.Destination.MACAddress.Length > 0 Then
                    sData &= " macaddress=""" & System.Web.HttpUtility.HtmlEncode(Me.Destination.MACAddress) & """"
                End If
                If Me.Destination.MediaEndpoint.Length > 0 Then
                    sData &= " mediaendpoint=""" & System.Web.HttpUtility.HtmlEncode(Me.Destination.MediaEndpoint) & """"
                End If
                If Me.Destination.Codec.Length > 0 Then
                    sData &= " codec=""" & System.Web.HttpUtility.HtmlEncode(Me.Destination.Codec) & """"
                End If
                sData &= ">" & vbCrLf

                '      <keypresses>
                If Me.Destination.Keypresses.Count > 0 Then

                    sData &= "      <keypresses>" & vbCrLf

                    '         <keypress timems="" key="" />
                    For Each oKeyPress In Me.Destination.Keypresses
                        sData &= "         <keypress timems=""" & oKeyPress.TimeMs.ToString() & """ key=""" & oKeyPress.Key & """ />" & vbCrLf
                    Next

                    sData &= "      </keypresses>" & vbCrLf

                End If

                '      <audio filename="" />
                For Each sAudioFilname As String In Me.Destination.AudioFilenames

                    ' The folder part is stripped here too, for the same lookup in Delete.
                    sData &= "      <audio filename=""" & System.Web.HttpUtility.HtmlEncode(System.IO.Path.GetFileName(sAudioFilname)) & """ />" & vbCrLf

                Next

                '   </destination>
                sData &= "   </destination>" & vbCrLf

            End If

            '   <diversion reason="" name="" phonenumber="" />
            If Me.Diversion.Reason.Length > 0 OrElse
               Me.Diversion.Name.Length > 0 OrElse
               Me.Diversion.PhoneNumber.Length > 0 Then

                ' Written as a self-closing element whenever any of reason, name or number is set.
                sData &= "   <diversion"
                If Me.Diversion.Reason.Length > 0 Then
                    sData &= " reason=""" & System.Web.HttpUtility.HtmlEncode(Me.Diversion.Reason) & """"
                End If
                If Me.Diversion.Name.Length > 0 Then
                    sData &= " name=""" & System.Web.HttpUtility.HtmlEncode(Me.Diversion.Name) & """"
                End If
                If Me.Diversion.PhoneNumber.Length > 0 Then
                    sData &= " phonenumber=""" & System.Web.HttpUtility.HtmlEncode(Me.Diversion.PhoneNumber) & """"
                End If
                sData &= " />" & vbCrLf

            End If

            If Me.ProcessedAudioFilename.Length > 0 Then
                ' Only the file-name part is stored; Delete resolves it against the record's
                ' folder.
                sData &= "   <processed filename=""" & System.Web.HttpUtility.HtmlEncode(System.IO.Path.GetFileName(Me.ProcessedAudioFilename)) & """ />" & vbCrLf
            End If

            sData &= "</call>"

            ' False truncates any existing file rather than appending, and Encoding.UTF8 writes a
            ' byte-order mark before the text.
            Using writer As New System.IO.StreamWriter(sFilename, False, System.Text.Encoding.UTF8)

                writer.Write(sData)

                writer.Close()

            End Using

        Catch ex As Exception
            ' Logs and rethrows, so the caller still sees the failure.
            hLog.LogNormal("CallRecordDocumentClass::Save(). Exception, " & ex.Message & ". " & ex.StackTrace & ".")
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads a record that Save wrote. Filename becomes the record's own file, beside which its audio
    ''' files lie.
    ''' </summary>
    Public Sub Load(ByVal sFilename As String)

        Try

            ' Set before parsing, so Filename keeps the path even when the read below throws.
            Me.Filename = sFilename

            Dim oDocument As New XmlDocument()
            oDocument.Load(sFilename)
            ' Selects the root element only when it is named call; any other root throws.
            Dim oCall As XmlNode = oDocument.SelectSingleNode("call")
            If oCall Is Nothing Then
                Throw New Exception("call not found")
            End If

            If oCall.Attributes("id") IsNot Nothing Then Me.CallID = oCall.Attributes("id").Value
            If oCall.Attributes("voipcallid") IsNot Nothing Then Me.VoIPCallID = oCall.Attributes("voipcallid").Value
            ' Requires the startdatetimeutc attribute and the exact Save pattern. AssumeUniversal
            ' with AdjustToUniversal returns the value with Kind Utc, so no time-zone shift is
            ' applied.
            Me.StartDateTimeUTC = Date.ParseExact(oCall.Attributes("startdatetimeutc").Value, "yyyy-MM-dd, H:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AssumeUniversal Or System.Globalization.DateTimeStyles.AdjustToUniversal)
            ' durationsec must be present and numeric, or the conversion throws.
            Me.DurationSec = CInt(oCall.Attributes("durationsec").Value)

            ' Missing party or diversion elements leave those objects unchanged. PartyClass.Load
            ' appends to the lists, so loading twice into one instance accumulates keypresses and
            ' audio names.
            Me.Caller.Load(oCall.SelectSingleNode("caller"))
            Me.Destination.Load(oCall.SelectSingleNode("destination"))
            Me.Diversion.Load(oCall.SelectSingleNode("diversion"))

            If oCall.SelectSingleNode("processed") IsNot Nothing Then
                ' A processed element must carry a filename attribute, or reading its Value
                ' throws.
                Me.ProcessedAudioFilename = oCall.SelectSingleNode("processed").Attributes("filename").Value
            End If

        Catch ex As Exception
            hLog.LogNormal("CallRecordDocumentClass::Load(). Exception, " & ex.Message & ". " & ex.StackTrace & ".")
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Deletes the record's file and the audio files it names beside it, those that exist.
    ''' </summary>
    Public Sub Delete()

        Try

            ' A record with no file path has nothing to delete and returns quietly.
            If Me.Filename.Length = 0 Then Return

            Dim sFolder As String = System.IO.Path.GetDirectoryName(Me.Filename)
            Dim lFiles As New List(Of String) From {Me.Filename}
            ' Path.Combine returns a rooted second argument unchanged, so absolute names are used
            ' as they stand; bare names resolve beside the record.
            If Me.ProcessedAudioFilename.Length > 0 Then lFiles.Add(System.IO.Path.Combine(sFolder, Me.ProcessedAudioFilename))
            ' Caller audio is listed before destination audio, and the record file comes first of
            ' all.
            For Each sAudioFilename As String In Me.Caller.AudioFilenames.Concat(Me.Destination.AudioFilenames)
                lFiles.Add(System.IO.Path.Combine(sFolder, sAudioFilename))
            Next

            For Each sFile As String In lFiles
                ' Missing files are skipped. An error deleting one file propagates after the
                ' earlier files are already gone.
                If System.IO.File.Exists(sFile) Then System.IO.File.Delete(sFile)
            Next

        Catch ex As Exception
            hLog.LogNormal("CallRecordDocumentClass::Delete(). Exception, " & ex.Message & ". " & ex.StackTrace & ".")
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' One end of the call: identity, media details, keypresses and audio file names. All strings
    ''' default to empty, so Length checks elsewhere never meet Nothing.
    ''' </summary>
    <Serializable> _
    Public NotInheritable Class PartyClass

        Public Sub New()

        End Sub

        Public Property Name As String = String.Empty
        Public Property PhoneNumber As String = String.Empty
        Public Property MediaEndpoint As String = String.Empty
        Public Property MACAddress As String = String.Empty
        Public Property Codec As String = String.Empty
        ''' <summary>
        ''' Both lists start empty and are only ever appended to by Load.
        ''' </summary>
        Public Property AudioFilenames As List(Of String) = New List(Of String)
        Public Property Keypresses As New List(Of KeypressClass)

        ''' <summary>
        ''' Examples: number 100 with name Reception gives "100(Reception)", number only gives
        ''' "100", name only gives "Unknown(Reception)", and neither gives "Unknown".
        ''' </summary>
        Public Overrides Function ToString() As String

            Dim sResult As String = String.Empty

            Try

                If Me.Name.Length > 0 And Me.PhoneNumber.Length = 0 Then

                    sResult &= "Unknown(" & Me.Name & ")"

                ElseIf Me.Name.Length = 0 And Me.PhoneNumber.Length > 0 Then

                    sResult &= Me.PhoneNumber

                ElseIf Me.Name.Length = 0 And Me.PhoneNumber.Length = 0 Then

                    sResult &= "Unknown"

                Else

                    sResult &= Me.PhoneNumber & "(" & Me.Name & ")"

                End If
                Return sResult

            Catch ex As Exception
                hLog.LogNormal("PartyClass::ToString(). Exception, " & ex.Message & ". " & ex.StackTrace & ".")
                Throw

            End Try

        End Function

        ''' <summary>
        ''' Scalar fields are reset to empty when their attribute is absent. Keypresses and audio
        ''' names are appended to whatever the lists already hold. A Nothing node changes nothing.
        ''' </summary>
        Public Sub Load(ByVal oNode As XmlNode)
            Try

                If oNode Is Nothing Then Return

                '<caller name="" phonenumber="" macaddress="" mediaendpoint="" codec="">
                If oNode.Attributes("name") Is Nothing Then
                    Me.Name = String.Empty
                Else
                    Me.Name = oNode.Attributes("name").Value
                End If

                If oNode.Attributes("phonenumber") Is Nothing Then
                    Me.PhoneNumber = String.Empty
                Else
                    Me.PhoneNumber = oNode.Attributes("phonenumber").Value
                End If

                If oNode.Attributes("mediaendpoint") Is Nothing Then
                    Me.MediaEndpoint = String.Empty
                Else
                    Me.MediaEndpoint = oNode.Attributes("mediaendpoint").Value
                End If

                If oNode.Attributes("macaddress") Is Nothing Then
                    Me.MACAddress = String.Empty
                Else
                    Me.MACAddress = oNode.Attributes("macaddress").Value
                End If

                If oNode.Attributes("codec") Is Nothing Then
                    Me.Codec = String.Empty
                Else
                    Me.Codec = oNode.Attributes("codec").Value
                End If

                '      <keypresses>
                '         <keypress timems="" key="" />
                For Each oKeypress As XmlNode In oNode.SelectNodes("keypresses/keypress")
                    ' The timems and key attributes are both required. The timems text converts
                    ' implicitly to Int64, so non-numeric text throws.
                    Me.Keypresses.Add(New KeypressClass(oKeypress.Attributes("timems").Value, oKeypress.Attributes("key").Value))
                Next

                '      <audio filename="" />
                For Each oAudio As XmlNode In oNode.SelectNodes("audio")
                    ' Each audio element must carry filename; a missing attribute throws when its
                    ' Value is read.
                    Me.AudioFilenames.Add(oAudio.Attributes("filename").Value)
                Next

            Catch ex As Exception
                hLog.LogNormal("PartyClass::Load(). Exception, " & ex.Message & ". " & ex.StackTrace & ".")
                Throw

            End Try
        End Sub

        ''' <summary>
        ''' Joins all keys in list order and searches for the sequence. Keys 1, 2, 3 give "123", so
        ''' "23" matches but "13" does not, and an empty sequence always matches.
        ''' </summary>
        Public Function DTMFEventsContainsSequence(ByVal sKeySequence As String) As Boolean

            Dim sKeys As String = String.Empty

            For Each oKeyPress As CallRecordDocumentClass.KeypressClass In Me.Keypresses
                sKeys &= oKeyPress.Key
            Next

            Return sKeys.Contains(sKeySequence)

        End Function

    End Class

    ''' <summary>
    ''' A single key event: time in milliseconds plus the key text, set only through the
    ''' constructor.
    ''' </summary>
    <Serializable> _
    Public NotInheritable Class KeypressClass

        ''' <summary>
        ''' Nothing for Int64 means 0. The constructor always overwrites it.
        ''' </summary>
        Public Property TimeMs As Int64 = Nothing
        Public Property Key As String = String.Empty

        Public Sub New(ByVal lTimeMs As Int64, ByVal sKey As String)

            Me.TimeMs = lTimeMs
            Me.Key = sKey

        End Sub

    End Class

    ''' <summary>
    ''' The party a call was diverted through, plus the reason. ToString in the outer class uses a
    ''' non-empty Reason as the sign that a diversion took place.
    ''' </summary>
    <Serializable> _
    Public Class DiversionPartyClass

        Public Sub New()

        End Sub

        Public Property Name As String = String.Empty
        Public Property PhoneNumber As String = String.Empty
        Public Property [Reason] As String = String.Empty

        ''' <summary>
        ''' Each absent attribute resets its field to empty, so a reload replaces stale values. A
        ''' Nothing node leaves everything unchanged.
        ''' </summary>
        Public Sub Load(ByVal oNode As XmlNode)
            Try

                If oNode Is Nothing Then Return

                '<diversion name="" phonenumber="" reason="">
                If oNode.Attributes("name") Is Nothing Then
                    Me.Name = String.Empty
                Else
                    Me.Name = oNode.Attributes("name").Value
                End If

                If oNode.Attributes("phonenumber") Is Nothing Then
                    Me.PhoneNumber = String.Empty
                Else
                    Me.PhoneNumber = oNode.Attributes("phonenumber").Value
                End If

                If oNode.Attributes("reason") Is Nothing Then
                    Me.Reason = String.Empty
                Else
                    Me.Reason = oNode.Attributes("reason").Value
                End If

            Catch ex As Exception
                hLog.LogNormal("DiversionPartyClass::Load(). Exception, " & ex.Message & ". " & ex.StackTrace & ".")
                Throw

            End Try
        End Sub

    End Class

End Class
