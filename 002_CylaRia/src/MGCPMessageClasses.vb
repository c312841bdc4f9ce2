Imports MediaSuite
Imports System.Collections.Generic
Imports System.Linq
Imports App.Text


''' <summary>
''' Holds the completed audio streams whose lengths are added together.
''' </summary>
Public NotInheritable Class RTPStreamCompleteListClass
    Public Items As List(Of RTPStreamCompleteClass)

    Public Sub New()
        Items = New List(Of RTPStreamCompleteClass)
    End Sub

    ''' <summary>
    ''' Returns the total length of all held streams in milliseconds. A Nothing or empty Items
    ''' list gives 0. Example: streams of 1200 and 800 ms give 2000.
    ''' </summary>
    Public Function LengthMs() As Integer
        Dim iLengthMs As Integer = 0

        Try

            If Items Is Nothing Then Return 0

            For Each item In Items
                iLengthMs += item.LengthMs()
            Next
            Return iLengthMs

        Catch ex As Exception
            ' Logs the message and stack trace, then rethrows with the original stack, so
            ' callers still see the failure.
            Main.hLog.LogNormal(StringTable.LazyString1787() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try

    End Function


End Class
Public Class MGCPCreateConnectionMessageClass
    Inherits DecodedMessageClass

    Public Property CallID As String
    Public Property SipSessionDescription As SIPSessionDescriptionClass

    Public Sub New()
        CallID = String.Empty
        SipSessionDescription = Nothing
    End Sub

    ''' <summary>
    ''' The session description is added only when one was decoded; otherwise the text has just
    ''' the call ID.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim sMessage As String = String.Empty

        Try
            sMessage = StringTable.GetString3588() & CallID
            If SipSessionDescription IsNot Nothing Then
                sMessage &= StringTable.CachedString146() & SipSessionDescription.ToString()
            End If
            Return sMessage

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString3589() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try

    End Function

End Class
Public Class MGCPModifyConnectionMessageClass
    Inherits DecodedMessageClass

    Public Property CallID As String
    Public Property SipSessionDescription As SIPSessionDescriptionClass

    Public Sub New()
        CallID = String.Empty
        SipSessionDescription = Nothing
    End Sub

    Public Overrides Function ToString() As String

        Dim sMessage As String = String.Empty

        Try

            sMessage = StringTable.GetString3590() & CallID
            If SipSessionDescription IsNot Nothing Then
                sMessage &= StringTable.CachedString146() & SipSessionDescription.ToString()
            End If
            Return sMessage

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString3591() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try

    End Function

End Class
Public Class MGCPDeleteConnectionMessageClass
    Inherits DecodedMessageClass

    Public Property CallID As String

    Public Sub New()
        CallID = String.Empty
    End Sub

    Public Overrides Function ToString() As String

        Dim sMessage = String.Empty

        Try

            Return StringTable.GetString3592() & CallID

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString3593() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try

    End Function

End Class
Public Class MGCPResponseMessageClass
    Inherits DecodedMessageClass

    Public Property ResponseCode As String
    Public Property TransactionID As String
    Public Property ResponseString As String
    Public Property SipSessionDescription As SIPSessionDescriptionClass

    Public Sub New()
        ResponseCode = String.Empty
        TransactionID = String.Empty
        ResponseString = String.Empty
        SipSessionDescription = Nothing
    End Sub

    Public Overrides Function ToString() As String

        Dim sMessage = String.Empty

        Try
            sMessage = StringTable.GetString3594() & ResponseCode & StringTable.GetString3595() & ResponseString & StringTable.GetString3596() & TransactionID
            If SipSessionDescription IsNot Nothing Then
                sMessage &= StringTable.CachedString146() & SipSessionDescription.ToString()
            End If
            Return sMessage

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString3597() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try

    End Function

End Class
Public Class MGCPNotificationRequestMessageClass
    Inherits DecodedMessageClass

    Public Property TransactionID As String
    Public Property Parameters As Dictionary(Of String, String)

    Public Sub New()
        TransactionID = String.Empty
        Parameters = New Dictionary(Of String, String)
    End Sub

    ''' <summary>
    ''' Lists every parameter as key and value, using placeholder text for empty values. The
    ''' wording differs for zero, one and several parameters.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim sMessage = String.Empty

        Try
            Dim sParameterText As String = String.Empty
            If Parameters.Count > 0 Then
                For Each parameter In Parameters
                    If sParameterText.Length > 0 Then
                        sParameterText &= StringTable.CachedString146()
                    End If
                    sParameterText &= parameter.Key & StringTable.LazyString1619()
                    ' An empty value gets fixed text, so a key with no value still shows up
                    ' clearly in the log.
                    If parameter.Value.Length = 0 Then
                        sParameterText &= StringTable.GetString1159()
                    Else
                        sParameterText &= parameter.Value
                    End If
                Next
            End If
            If Parameters.Count = 0 Then
                sMessage = StringTable.GetString3598() & TransactionID & StringTable.GetString3599()
            ElseIf Parameters.Count = 1 Then
                sMessage = StringTable.GetString3598() & TransactionID & StringTable.GetString3600() & sParameterText
            Else
                sMessage = StringTable.GetString3598() & TransactionID & StringTable.GetString3601() & sParameterText
            End If
            Return sMessage

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString3602() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns the text of the first text element that comes after a cursor element whose
    ''' coordinates match exactly. Once the cursor matches, the flag is never cleared, so the
    ''' text need not directly follow it.
    ''' </summary>
    Public Function GetDisplayTextWrittenToCursorPosition(ByVal iCursorX As Integer, ByVal iCursorY As Integer) As String
        If Parameters Is Nothing OrElse Parameters.Count = 0 Then Return String.Empty
        If Parameters.ContainsKey(StringTable.CachedString1014()) = False Then Return String.Empty
        Dim doElements() As String = MGCPModule.SplitParameterValueList(Parameters.Item(StringTable.CachedString1014()))

        Dim bCursorPositionMatched As Boolean = False
        For Each element In doElements

            ' This is a whole-string comparison, so a cursor element with extra content after
            ' the coordinates does not match.
            If element = StringTable.GetString3603() & iCursorX.ToString() & StringTable.CachedString97() & iCursorY.ToString() & StringTable.LazyString1785() Then
                bCursorPositionMatched = True
            End If

            ' This check runs after the cursor check in the same pass. Any text element before
            ' the matching cursor element is ignored.
            If element.StartsWith(StringTable.GetString3604()) AndAlso bCursorPositionMatched = True Then
                Return FindString(element, StringTable.CachedString89(), StringTable.CachedString89())
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' InstanceNumber starts at 1 and picks which matching write element to read. StringNumber
    ''' selects field 4 or field 5; any other value returns an empty string.
    ''' </summary>
    Public Function GetDisplayTextWrittenToCursorPosition2(ByVal iCursorX As Integer, ByVal iCursorY As Integer, ByVal StringNumber As Integer, Optional ByVal InstanceNumber As Integer = 1) As String
        If Parameters Is Nothing OrElse Parameters.Count = 0 Then Return String.Empty
        If Parameters.ContainsKey(StringTable.CachedString1014()) = False Then Return String.Empty
        Dim doElements() As String = MGCPModule.SplitParameterValueList(Parameters.Item(StringTable.CachedString1014()))

        Dim iInstancesFound As Integer = 0
        For Each element In doElements

            ' This is a prefix match on the coordinates, so the count includes every element
            ' that starts with this text.
            If element.StartsWith(StringTable.GetString3605() & iCursorX & StringTable.CachedString97() & iCursorY) Then
                iInstancesFound += 1
                If iInstancesFound = InstanceNumber Then
                    ' Takes the content after the first '('. Fields are then counted from
                    ' zero, split at every comma.
                    Dim sBetweenBrackets As String = element.Substring(element.IndexOf("("c) + 1, element.Length - element.IndexOf(StringTable.LazyString1485()) - 2)
                    Dim doSubElements() As String = sBetweenBrackets.Split(","c)

                    ' The element must have at least six comma-separated fields here. With
                    ' fewer, indexing throws, and this method has no handler.
                    If StringNumber = 1 Then
                        Return FindString(doSubElements(4), StringTable.CachedString89(), StringTable.CachedString89()).Trim()
                    ElseIf StringNumber = 2 Then
                        Return FindString(doSubElements(5), StringTable.CachedString89(), StringTable.CachedString89()).Trim()
                    End If
                End If
            End If

        Next
        Return String.Empty
    End Function


    ''' <summary>
    ''' Returns the text of the first element that starts with the four given coordinates.
    ''' Returns an empty string when there is none.
    ''' </summary>
    Public Function GetDisplayTextElement(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As String

        If Parameters Is Nothing OrElse Parameters.Count = 0 Then Return String.Empty
        If Parameters.ContainsKey(StringTable.CachedString1014()) = False Then Return String.Empty
        Dim doElements() As String = MGCPModule.SplitParameterValueList(Parameters.Item(StringTable.CachedString1014()))

        For Each element In doElements

            If element.StartsWith(StringTable.GetString3606() & x1 & StringTable.CachedString97() & y1 & StringTable.CachedString97() & x2 & StringTable.CachedString97() & y2) Then
                Return FindString(element, StringTable.CachedString89(), StringTable.CachedString89())
            End If

        Next
        Return String.Empty
    End Function


    ''' <summary>
    ''' Uses the same matching as GetDisplayTextWrittenToCursorPosition, but only reports
    ''' whether text was found. Keep both methods in step.
    ''' </summary>
    Public Function ContainsDisplayTextWrittenToCursorPosition(ByVal iCursorX As Integer, ByVal iCursorY As Integer) As Boolean
        If Parameters Is Nothing OrElse Parameters.Count = 0 Then Return False
        If Parameters.ContainsKey(StringTable.CachedString1014()) = False Then Return False
        Dim doElements() As String = MGCPModule.SplitParameterValueList(Parameters.Item(StringTable.CachedString1014()))

        Dim bCursorPositionMatched As Boolean = False
        For Each element In doElements

            If element = StringTable.GetString3603() & iCursorX.ToString() & StringTable.CachedString97() & iCursorY.ToString() & StringTable.LazyString1785() Then
                bCursorPositionMatched = True
            End If

            If element.StartsWith(StringTable.GetString3604()) AndAlso bCursorPositionMatched = True Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Uses the same prefix match as GetDisplayTextElement, but only reports whether a match
    ''' exists.
    ''' </summary>
    Public Function ContainsDisplayTextElement(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Boolean

        If Parameters Is Nothing OrElse Parameters.Count = 0 Then Return False
        If Parameters.ContainsKey(StringTable.CachedString1014()) = False Then Return False
        Dim doElements() As String = MGCPModule.SplitParameterValueList(Parameters.Item(StringTable.CachedString1014()))

        For Each element In doElements

            If element.StartsWith(StringTable.GetString3606() & x1 & StringTable.CachedString97() & y1 & StringTable.CachedString97() & x2 & StringTable.CachedString97() & y2) Then
                Return True
            End If

        Next
        Return False
    End Function

    ''' <summary>
    ''' Looks in any parameter group. True when any element in that group starts with the given
    ''' text.
    ''' </summary>
    Public Function ContainsParameterElement(ByVal sParameterGroup As String, ByVal sStartsWithElementText As String) As Boolean
        Dim sDisplayText As String = String.Empty
        Try

            If Parameters Is Nothing OrElse Parameters.Count = 0 Then Return False
            If Parameters.ContainsKey(sParameterGroup) = False Then Return False
            Dim doElements() As String = MGCPModule.SplitParameterValueList(Parameters.Item(sParameterGroup))
            For Each element In doElements
                If element.StartsWith(sStartsWithElementText) Then
                    Return True
                End If
            Next
            Return False

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString3607() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the content of the first element that starts with the name plus the opening
    ''' marker and also contains the closing marker.
    ''' </summary>
    Public Function GetParameterElementContent(ByVal sParameterGroup As String, ByVal sStartsWithElementText As String) As String
        Dim sDisplayText As String = String.Empty
        Try

            If Parameters Is Nothing OrElse Parameters.Count = 0 Then Return String.Empty
            If Parameters.ContainsKey(sParameterGroup) = False Then Return String.Empty
            Dim doElements() As String = MGCPModule.SplitParameterValueList(Parameters.Item(sParameterGroup))
            For Each element In doElements
                If element.StartsWith(sStartsWithElementText & StringTable.LazyString1485()) AndAlso element.Contains(StringTable.LazyString1785()) Then
                    ' Skips the name and exactly one character after it. The content stops at
                    ' the first ')', so any nested bracket cuts it short.
                    Return element.Substring(sStartsWithElementText.Length + 1).Split(")"c)(0)
                End If
            Next
            Return String.Empty

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString3608() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the first matching element with every occurrence of the type and separator
    ''' removed. The name prefix stays in the result.
    ''' </summary>
    Public Function GetParameterElementName(ByVal sParameterGroup As String, ByVal sElementType As String, ByVal sNamePrefix As String) As String
        Dim sDisplayText As String = String.Empty
        Try

            If Parameters Is Nothing OrElse Parameters.Count = 0 Then Return String.Empty
            If Parameters.ContainsKey(sParameterGroup) = False Then Return String.Empty
            Dim doElements() As String = MGCPModule.SplitParameterValueList(Parameters.Item(sParameterGroup))
            For Each element In doElements
                If element.StartsWith(sElementType & StringTable.GetText1838() & sNamePrefix) Then
                    ' Replace removes all occurrences, not just the leading one.
                    Return element.Replace(sElementType & StringTable.GetText1838(), StringTable.CachedString367())
                End If
            Next
            Return String.Empty

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString3608() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' True when a write element at (x, y) has a field 4 whose characters equal the given
    ''' bytes, one for one.
    ''' </summary>
    Public Function ContainsParameterBytesAtPosition(ByVal sParameterGroup As String, ByVal x As Integer, ByVal y As Integer, ByVal bytes() As Byte) As Boolean
        Dim sDisplayText As String = String.Empty
        Dim sStringBeingChecked As String = String.Empty
        Try

            If Parameters Is Nothing OrElse Parameters.Count = 0 Then Return False
            If Parameters.ContainsKey(sParameterGroup) = False Then Return False
            Dim doElements() As String = MGCPModule.SplitParameterValueList(Parameters.Item(sParameterGroup))
            For Each element In doElements

                If element.StartsWith(StringTable.GetString3605()) Then
                    ' Drops the prefix, keeps the text up to the first ')', then splits it at
                    ' commas.
                    Dim doElementSplit() As String = element.Substring(StringTable.GetString3605().Length).Split(")"c)(0).Split(","c)
                    ' Only elements with exactly nine fields are checked. If the text holds a
                    ' comma, the element splits into more fields and is skipped.
                    If doElementSplit.Length = 9 Then
                        ' CInt throws on a coordinate field that is not numeric. That
                        ' exception is logged and rethrown below.
                        If CInt(doElementSplit(0)) = x AndAlso CInt(doElementSplit(1)) = y Then
                            ' The delimiter characters are removed, so only the inner
                            ' characters are compared.
                            Dim sBytesAsString As String = doElementSplit(4).Replace(StringTable.CachedString89(), StringTable.CachedString367())
                            sStringBeingChecked = sBytesAsString
                            ' A length mismatch means no match. An empty field matches an
                            ' empty byte array.
                            If sBytesAsString.Length = bytes.Length Then
                                Dim bAllMatch As Boolean = True
                                For i = 0 To sBytesAsString.Length - 1
                                    ' Each character's UTF-16 code is compared with the byte
                                    ' value.
                                    If AscW(sBytesAsString(i)) <> bytes(i) Then
                                        bAllMatch = False
                                        Exit For
                                    End If
                                Next
                                If bAllMatch = True Then Return True
                            End If
                        End If
                    End If
                End If

            Next
            Return False

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString3607() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Exact comparison of each text element's extracted text with sText. A partial match does
    ''' not count.
    ''' </summary>
    Public Function ContainsDisplayText(ByVal sText As String) As Boolean
        If Parameters Is Nothing OrElse Parameters.Count = 0 Then Return False
        If Parameters.ContainsKey(StringTable.CachedString1014()) = False Then Return False
        Dim doElements() As String = MGCPModule.SplitParameterValueList(Parameters.Item(StringTable.CachedString1014()))

        For Each element In doElements

            ' Only elements with the text prefix are read. FindString is given the same
            ' delimiter for its start and end.
            If element.StartsWith(StringTable.GetString3604()) AndAlso FindString(element, StringTable.CachedString89(), StringTable.CachedString89()) = sText Then
                Return True
            End If

        Next
        Return False
    End Function


End Class
