Imports System.Globalization
Imports App.Text

Public Class MGCPPanasonicNotificationRequestMessageClass
    Inherits DecodedMessageClass

    Public Property TransactionID As String = String.Empty
    Public Property Parameters As New Dictionary(Of String, String)

    'This function returns the first display line of the message, assuming the message is a MiCollab NuPoint display(16) Panasonic event
    Public Function FirstDisplayLine() As String

        ' Returns an empty string when no display line could be decoded.
        Dim aDisplayLines() As String = DisplayLines()

        If aDisplayLines Is Nothing OrElse aDisplayLines.Length = 0 Then
            Return String.Empty
        Else
            Return aDisplayLines(0)
        End If

    End Function

    'This function returns the display lines of the message, assuming the message is a MiCollab NuPoint display(16) Panasonic event
    Public Function DisplayLines() As String()

        ' Without the display parameter group this returns an empty array, never Nothing.
        If Parameters Is Nothing OrElse Parameters.Count = 0 OrElse Parameters.ContainsKey(StringTable.CachedString1014()) = False Then
            Return {}
        End If

        Dim aOutput As New List(Of String)
        'Display(16) Panasonic event
        For Each aParameter In SplitParameterElementValues(StringTable.CachedString1014())

            ' An odd number of hex digits cannot form whole bytes, so such elements are
            ' ignored.
            If aParameter.Key = StringTable.GetString3609() AndAlso aParameter.Value.Length Mod 2 = 0 Then

                Dim lSigParamterLength As Integer = Convert.ToInt32(aParameter.Value.Length / 2)
                ' VB sizes arrays by upper bound, so this holds one more byte than is parsed.
                ' That last byte stays 0, so the loop below that runs up to lSigParamterLength
                ' adds nothing for it.
                Dim aBytes(lSigParamterLength) As Byte
                Dim lCharOffset As Integer = 0
                Dim lValidHex As Boolean = True

                For i As Integer = 0 To lSigParamterLength - 1
                    ' One bad hex pair discards the whole element rather than yielding a
                    ' partial line.
                    If Not Byte.TryParse(aParameter.Value.Substring(lCharOffset, 2), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, aBytes(i)) Then
                        lValidHex = False
                        Exit For
                    End If
                    lCharOffset += 2
                Next i

                ' Only payloads of at least 4 bytes whose first byte is 33 or 34 are read; the
                ' first 4 bytes are a header and the text starts at byte index 4.
                If lValidHex AndAlso lSigParamterLength >= 4 AndAlso (aBytes(0) = 33 OrElse aBytes(0) = 34) Then

                    ' The fourth byte must equal the number of text bytes after the header.
                    ' For example, 14 hex digits give 7 bytes, so aBytes(3) must be 3.
                    ' Payloads that fail this check are skipped, not truncated.
                    If aBytes(3) = lSigParamterLength - 4 Then
                        Dim lInStringDisplayLine As String = String.Empty

                        For i As Integer = 4 To lSigParamterLength

                            ' Bytes 0 to 10 expand to that many spaces, so 3 becomes three
                            ' spaces and 0 adds nothing.
                            If aBytes(i) <= 10 Then
                                lInStringDisplayLine &= New String(" "c, aBytes(i))
                            Else
                                ' Chr maps bytes above 127 through the current ANSI code page,
                                ' so those characters depend on the machine's culture.
                                lInStringDisplayLine &= Chr(aBytes(i))
                            End If
                        Next i

                        ' Payloads whose text part is empty add no line, so the output holds
                        ' only non-empty lines.
                        If lInStringDisplayLine.Length > 0 Then

                            aOutput.Add(lInStringDisplayLine)
                            lInStringDisplayLine = String.Empty
                        End If
                    End If
                End If
            End If
        Next

        Return aOutput.ToArray

    End Function

    'This function determines if the message informs that a call is ringing
    Public Function IsRinging() As Boolean

        If Parameters Is Nothing OrElse Parameters.Count = 0 OrElse Parameters.ContainsKey(StringTable.CachedString1014()) = False Then
            Return False
        End If

        For Each aParameter In SplitParameterElementValues(StringTable.CachedString1014())

            'Call state(3) Panasonic event
            If aParameter.Key = StringTable.GetString3610() Then

                Dim lVal As Int64 = 0
                ' Any non-zero integer counts as ringing; a value that is not an integer is
                ' treated as not ringing.
                If Int64.TryParse(aParameter.Value, lVal) AndAlso lVal <> 0 Then
                    Return True
                End If
            End If
        Next

        Return False

    End Function

    'This function determines if the message informs that a call is being dialed
    Public Function IsDialing() As Boolean

        If Parameters Is Nothing OrElse Parameters.Count = 0 OrElse Parameters.ContainsKey(StringTable.CachedString1014()) = False Then
            Return False
        End If

        For Each aParameter In SplitParameterElementValues(StringTable.CachedString1014())

            'sig(16) Panasonic event - dialing
            If aParameter.Key = StringTable.GetString3611() AndAlso aParameter.Value = StringTable.GetString3612() Then
                Return True
            End If
        Next

        Return False

    End Function

    'This function determines if the message informs that a call has been terminated
    Public Function IsHangup() As Boolean

        If Parameters Is Nothing OrElse Parameters.Count = 0 OrElse Parameters.ContainsKey(StringTable.CachedString1014()) = False Then
            Return False
        End If

        For Each aParameter In SplitParameterElementValues(StringTable.CachedString1014())

            'sig(16) Panasonic event
            If aParameter.Key = StringTable.GetString3613() AndAlso aParameter.Value = StringTable.GetString3614() Then
                Return True
            End If
        Next

        Return False

    End Function

    Public Overrides Function ToString() As String

        Dim lResult As String = String.Empty
        Try
            Dim lParameters As String = String.Empty
            If Parameters.Count > 0 Then
                For Each aParameter In Parameters


                    If lParameters.Length > 0 Then
                        lParameters += StringTable.CachedString146()
                    End If
                    lParameters += (aParameter.Key & StringTable.LazyString1619())

                    ' An empty value is replaced by a fixed placeholder string so that every
                    ' key still carries a value in the text.
                    If aParameter.Value.Length = 0 Then
                        lParameters += (StringTable.GetString1159())
                    Else
                        lParameters += (aParameter.Value)
                    End If
                Next
            End If

            ' The text placed after the transaction ID depends on whether there are no
            ' parameters, exactly one, or several.
            If Parameters.Count = 0 Then
                lResult = StringTable.GetString3615() & TransactionID & StringTable.GetString3599()
            ElseIf Parameters.Count = 1 Then
                lResult = StringTable.GetString3615() & TransactionID & StringTable.GetString3600() & lParameters
            Else
                lResult = StringTable.GetString3615() & TransactionID & StringTable.GetString3601() & lParameters
            End If

            Return lResult

        Catch ex As Exception
            ' The failure is logged and then rethrown, so callers still see the original
            ' exception.
            Main.hLog.LogNormal(StringTable.GetString3602() + ex.Message + StringTable.CachedString58() + ex.StackTrace + StringTable.CachedString59())
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns an empty list when the parameter group is absent, so callers can loop without
    ''' checking for it.
    ''' </summary>
    Public Function SplitParameterElementValues(sParameterGroup As String) As List(Of KeyValuePair(Of String, String))

        Dim aOutput As New List(Of KeyValuePair(Of String, String))

        Try

            If Parameters Is Nothing OrElse Parameters.Count = 0 OrElse Parameters.ContainsKey(sParameterGroup) = False Then
                Return aOutput
            End If

            For Each aParameterElementValue In MGCPModule.OneIPSplitParmElementValuesWOQ(Parameters(sParameterGroup))

                ' Elements must have the form name(value). The value runs from the first "("
                ' to the final ")", so "a(b(c))" gives key "a" and value "b(c)".
                Dim q As Integer = aParameterElementValue.IndexOf("("c)

                ' If q >= 0 the string is not empty, so AndAlso keeps the last-character index
                ' in range. Elements without both parentheses are dropped silently.
                If q >= 0 AndAlso aParameterElementValue(aParameterElementValue.Length - 1) = ")"c Then

                    Dim sParamElement As String = aParameterElementValue.Substring(0, q)
                    Dim sParameterValue As String = aParameterElementValue.Substring(q + 1, aParameterElementValue.Length - q - 2)

                    aOutput.Add(New KeyValuePair(Of String, String)(sParamElement, sParameterValue))
                End If
            Next

            Return aOutput

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString3608() + ex.Message + StringTable.CachedString58() + ex.StackTrace + StringTable.CachedString59())
            Throw
        End Try

    End Function

End Class

Public Class MGCPNotifyMessageClass
    Inherits MGCPNotificationRequestMessageClass

    ''' <summary>
    ''' Builds the message the same way as the request class, but with a different leading
    ''' string and log text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim lResult As String = String.Empty

        Try

            Dim lParameters As String = String.Empty
            If Parameters.Count > 0 Then
                For Each aParameter In Parameters
                    If lParameters.Length > 0 Then
                        lParameters += StringTable.CachedString146()
                    End If
                    lParameters += (aParameter.Key & StringTable.LazyString1619())

                    If aParameter.Value.Length = 0 Then
                        lParameters += (StringTable.GetString1159())
                    Else
                        lParameters += (aParameter.Value)
                    End If
                Next
            End If

            If Parameters.Count = 0 Then
                lResult = StringTable.GetString3761() & TransactionID & StringTable.GetString3599()
            ElseIf Parameters.Count = 1 Then
                lResult = StringTable.GetString3761() & TransactionID & StringTable.GetString3600() & lParameters
            Else
                lResult = StringTable.GetString3761() & TransactionID & StringTable.GetString3601() & lParameters
            End If

            Return lResult

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString3762() + ex.Message + StringTable.CachedString58() + ex.StackTrace + StringTable.CachedString59())
            Throw
        End Try

    End Function

End Class

Public Class MGCPPanasonicNotifyMessageClass

    Inherits MGCPNotificationRequestMessageClass

    ''' <summary>
    ''' Same layout as MGCPNotifyMessageClass.ToString, with the same leading string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim lResult As String = String.Empty

        Try

            Dim lParameters As String = String.Empty
            If Parameters.Count > 0 Then
                For Each aParameter In Parameters
                    If lParameters.Length > 0 Then
                        lParameters += StringTable.CachedString146()
                    End If
                    lParameters += (aParameter.Key & StringTable.LazyString1619())

                    If aParameter.Value.Length = 0 Then
                        lParameters += (StringTable.GetString1159())
                    Else
                        lParameters += (aParameter.Value)
                    End If
                Next
            End If

            If Parameters.Count = 0 Then
                lResult = StringTable.GetString3761() & TransactionID & StringTable.GetString3599()
            ElseIf Parameters.Count = 1 Then
                lResult = StringTable.GetString3761() & TransactionID & StringTable.GetString3600() & lParameters
            Else
                lResult = StringTable.GetString3761() & TransactionID & StringTable.GetString3601() & lParameters
            End If

            Return lResult

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString3762() + ex.Message + StringTable.CachedString58() + ex.StackTrace + StringTable.CachedString59())
            Throw
        End Try

    End Function

End Class
