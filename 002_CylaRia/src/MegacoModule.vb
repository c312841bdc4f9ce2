Module MegacoModule

    Public lHandsetDisplayStatuses As New Dictionary(Of String, HandsetDisplayStatus)

    Private Class Element
        Public Name As String
        Public Value As String
        Public Path As String
        Public Children As New List(Of Element)
        Public Parent As Element
        Public Root As Element
        Public Map As Dictionary(Of String, List(Of Element))

        Public Sub New()
            Name = Nothing
            Value = Nothing
            Parent = Nothing
            Root = Me
            Map = New Dictionary(Of String, List(Of Element))
        End Sub

        Public Sub New(name As String, value As String, parent As Element)
            Me.Name = name
            Me.Value = value
            Me.Parent = parent
            Me.Root = parent.Root
            Me.Path = If(String.IsNullOrEmpty(Me.Parent.Path), "", Me.Parent.Path & "|") & name
            Me.Map = Nothing
        End Sub

        Public Function AddChild(name As String, value As String) As Element
            Dim elmt As New Element(name, value, Me)
            If Root.Map.ContainsKey(elmt.Path) Then
                Root.Map(elmt.Path).Add(elmt)
            Else
                Dim lElements = New List(Of Element)
                lElements.Add(elmt)
                Root.Map.Add(elmt.Path, lElements)
            End If
            Children.Add(elmt)
            Return elmt
        End Function

        Public Function FindSingleElementValue(path As String) As String
            If Not Root.Map.ContainsKey(path) Then Return Nothing
            Dim elements As List(Of Element) = Root.Map(path)
            If elements.Count <> 1 Then
                Throw New Exception("Expected only one element with path '" & path & "'")
            End If
            Return elements(0).Value
        End Function

        Public Function FindElements(path As String) As Element()
            If Not Root.Map.ContainsKey(path) Then Return Nothing
            Return Root.Map(path).ToArray
        End Function

        Public Function FindSingleElement(path As String) As Element
            Dim el() = FindElements(path)
            If el Is Nothing Then Return Nothing
            If el.Length <> 1 Then
                Throw New Exception("Excpected 1 element for path '" & path & "'")
            End If
            Return el(0)
        End Function

        Public Function Display(Optional iDepth As Integer = 0) As String
            Dim sOut As String
            sOut = New String(" "c, iDepth) & Name & "='" & Value & "'" & vbCrLf
            For Each c In Children
                sOut = sOut & c.Display(iDepth + 1)
            Next
            Return sOut
        End Function

    End Class

    Public Class ElementMap

    End Class

    Public Class HandsetDisplayStatus

        Public DisplayLines As New List(Of String)
        Public CursorColumn As Integer = -1
        Public CursorRow As Integer = -1

        Public Sub SetDisplayText(sText As String)
            If CursorRow = -1 OrElse CursorColumn = -1 Then Return

            For i = DisplayLines.Count To CursorRow
                DisplayLines.Add(New String(" "c, 80))
            Next

            DisplayLines(CursorRow) = DisplayLines(CursorRow).PadRight(CursorColumn + sText.Length).Remove(CursorColumn, sText.Length). _
                Insert(CursorColumn, sText)
            CursorColumn += sText.Length
        End Sub

        Public Sub ClearLine()
            If CursorRow = -1 Then Return

            For i = DisplayLines.Count To CursorRow
                DisplayLines.Add(New String(" "c, 80))
            Next
            DisplayLines(CursorRow) = New String(" "c, 80)

        End Sub

        Public Sub LogDisplayLines()
            For i = 0 To DisplayLines.Count - 1
                hLog.LogNormal(i & ": " & DisplayLines(i))
            Next
        End Sub

        Friend Sub InsertCharAndMoveLeft(iStartPos As Integer, iEndPos As Integer, cNewChar As Char)
            If CursorRow = -1 OrElse iEndPos <= iStartPos Then Return

            For i = DisplayLines.Count To CursorRow
                DisplayLines.Add(New String(" "c, 80))
            Next

            Dim sLineSection = DisplayLines(CursorRow).Substring(iStartPos + 1, iEndPos - iStartPos - 1)
            sLineSection &= cNewChar
            DisplayLines(CursorRow) = DisplayLines(CursorRow).Remove(iStartPos, iEndPos - iStartPos). _
                Insert(iStartPos, sLineSection)

        End Sub

    End Class


    Public Class MegacoClass

        Public message As MegacoMessageBase

        Public Class MegacoMessageBase
        End Class

        Public Class MegacoCreateConnection
            Inherits MegacoMessageBase

            Public LocalSDP As SIPSessionDescriptionClass
            Public RemoteSDP As SIPSessionDescriptionClass
            Public HandsetDisplay As HandsetDisplayStatus
        End Class

        Public Class MegacoDeleteConnection
            Inherits MegacoMessageBase
        End Class

        Public Class MegacoScreenUpdate
            Inherits MegacoMessageBase

            Public HandsetDisplay As HandsetDisplayStatus

            Public Function Decode(bytes As Byte(), sDestinationAddress As String) As Boolean
                Dim oHandsetDisplay As HandsetDisplayStatus = Nothing
                If Not lHandsetDisplayStatuses.TryGetValue(sDestinationAddress, oHandsetDisplay) Then
                    oHandsetDisplay = New HandsetDisplayStatus
                    lHandsetDisplayStatuses.Add(sDestinationAddress, oHandsetDisplay)
                End If

                Dim bFoundDisplayInfo = False
                Dim iPtr = 0
                While iPtr < bytes.Length - 1
                    Select Case bytes(iPtr)
                        Case 0, &HAA, &HCC, &HFF
                            iPtr += 1
                        Case &H81, &H82, &H83, &H87, &H8C, &H8D, &H8E, &HA0, &HA1, &HA4, &HA5, &HA6, &HA7, &HDA, &HDC, &HE5, &HE6
                            iPtr += 2
                        Case &HD8
                            iPtr += 1
                            Dim bType = bytes(iPtr)
                            iPtr += 1
                            Select Case bType
                                Case &H6
                                    iPtr += 6
                                Case &H3, &H5
                                    iPtr += 3
                                Case &H4
                                    iPtr += 4
                                Case &HA
                                    iPtr += 10
                                Case Else
                                    Throw New Exception("Unexpected type for D8 record: " & Hex(bType))
                            End Select
                        Case &HDB
                            iPtr += 10
                        Case &HAD
                            iPtr += 1
                            iPtr += bytes(iPtr) + 1
                        Case &HCA
                            ' set position
                            iPtr += 1
                            oHandsetDisplay.CursorColumn = 0
                            oHandsetDisplay.CursorRow = bytes(iPtr)
                            iPtr += 1

                            ' get text
                            Dim sText As String = ""
                            While iPtr < bytes.Length - 1
                                If bytes(iPtr) >> 4 = &HC Then
                                    Exit While
                                End If
                                sText &= Chr(bytes(iPtr))
                                iPtr += 1
                            End While

                            oHandsetDisplay.SetDisplayText(sText)
                            bFoundDisplayInfo = True

                        Case &HC6
                            iPtr += 1
                            oHandsetDisplay.CursorRow = bytes(iPtr)
                            iPtr += 1
                        Case &HC7
                            iPtr += 1
                            If bytes(iPtr) <> &H17 AndAlso bytes(iPtr) <> &H18 Then
                                oHandsetDisplay.CursorColumn = bytes(iPtr)
                            End If
                            iPtr += 1
                        Case &HC0
                            iPtr += 1
                            If bytes(iPtr) = &H19 Then
                                oHandsetDisplay.ClearLine()
                                bFoundDisplayInfo = True
                                iPtr += 1
                            Else
                                Dim iStartColumn = bytes(iPtr)
                                iPtr += 1
                                If iPtr + 1 < bytes.Length - 1 AndAlso bytes(iPtr) = &HC2 Then
                                    iPtr += 1
                                    Dim cNewChar = Chr(bytes(iPtr))
                                    iPtr += 1
                                    If iPtr + 1 < bytes.Length - 1 AndAlso bytes(iPtr) = &HC0 Then
                                        iPtr += 1
                                        Dim iEndColumn = bytes(iPtr)
                                        iPtr += 1
                                        oHandsetDisplay.InsertCharAndMoveLeft(iStartColumn, iEndColumn, cNewChar)
                                        bFoundDisplayInfo = True
                                    End If
                                End If
                            End If
                        Case &HC9
                            iPtr += 1
                            Dim len = bytes(iPtr)
                            iPtr += 1
                            Dim sText = System.Text.Encoding.ASCII.GetString(bytes, iPtr, len)
                            oHandsetDisplay.SetDisplayText(sText)
                            bFoundDisplayInfo = True
                            iPtr += len
                        Case Else
                            Throw New Exception("Unexpected record type 0x" & Hex(bytes(iPtr)))
                    End Select
                End While

                If bFoundDisplayInfo Then
                    HandsetDisplay = oHandsetDisplay
                End If

                Return bFoundDisplayInfo
            End Function

        End Class

        Public Class MegacoEventNotification
            Inherits MegacoMessageBase

            Public DTMFKey As String = ""

            Public Function Decode(bytes As Byte(), sDestinationAddress As String) As Boolean

                For i = 0 To bytes.Length - 2
                    Select Case bytes(i)
                        Case &H18
                            DTMFKey = "1"
                        Case &H20
                            DTMFKey = "2"
                        Case &H28
                            DTMFKey = "3"
                        Case &H19
                            DTMFKey = "4"
                        Case &H21
                            DTMFKey = "5"
                        Case &H29
                            DTMFKey = "6"
                        Case &H1A
                            DTMFKey = "7"
                        Case &H22
                            DTMFKey = "8"
                        Case &H2A
                            DTMFKey = "9"
                        Case &H1B
                            DTMFKey = "*"
                        Case &H23
                            DTMFKey = "0"
                        Case &H2B
                            DTMFKey = "#"

                    End Select
                Next

                Dim FoundDtmfKey As Boolean = False
                If DTMFKey.Length > 0 Then
                    FoundDtmfKey = True
                End If

                Return FoundDtmfKey

            End Function

        End Class

        Public Function Populate(Body() As Byte, sSourceAddress As String, sDestinationAddress As String) As Boolean
            Dim i = 0

            Try
                If Body Is Nothing OrElse Body.Length < 8 Then Return False

                If Not RecordingUtilitiesModule.ArrayBeginsWith(Body, "MEGACO") Then Return False

                Dim iVersionPos = 6
                If Body(iVersionPos) <> 47 Then
                    hLog.LogDebug("Megaco::Populate - No '/' before version number")
                    Return False
                End If
                iVersionPos += 1

                ' skip version number
                Dim sVersionNumber = Chr(Body(iVersionPos))
                If sVersionNumber <> "1" Then
                    hLog.LogDebug("Megaco::Populate - Unexpected version number '" & sVersionNumber & "'")
                    Return False
                End If
                iVersionPos += 1

                ' megaco messages are always ASCII
                Dim sData As String = System.Text.Encoding.ASCII.GetString(Body, iVersionPos, Body.Length - iVersionPos)

                i = sData.IndexOf(vbLf)
                If i < 0 Then Return False

                Dim sRemainder As String = sData.Substring(i + 1)

                Dim TopElement As New Element

                ExtractElements(sRemainder, TopElement)

                Dim sDkntVal = TopElement.FindSingleElementValue("Transaction|Context|Modify|Signals|dkt/down|data")
                If sDkntVal IsNot Nothing Then
                    sDkntVal = sDkntVal.Replace("""", "")
                    Dim nl As Integer = Convert.ToInt32(sDkntVal.Length * 0.5)
                    Dim bytes(nl) As Byte
                    Dim k As Integer = 0
                    For i = 0 To nl - 1
                        bytes(i) = Convert.ToByte(Convert.ToInt32(sDkntVal.Substring(k, 2), 16))
                        k += 2
                    Next

                    Dim oReq As New MegacoScreenUpdate
                    If oReq.Decode(bytes, sDestinationAddress) Then
                        message = oReq
                        Return True
                    End If
                    Return False
                End If

                Dim sDkup = TopElement.FindSingleElementValue("Transaction|Context|Notify|ObservedEvents|dkt/up|data")
                If sDkup IsNot Nothing Then
                    sDkup = sDkup.Replace("""", "")
                    Dim nl As Integer = Convert.ToInt32(sDkup.Length * 0.5)
                    Dim bytes(nl) As Byte
                    Dim k As Integer = 0
                    For i = 0 To nl - 1
                        bytes(i) = Convert.ToByte(Convert.ToInt32(sDkup.Substring(k, 2), 16))
                        k += 2
                    Next

                    Dim oReq As New MegacoEventNotification
                    If oReq.Decode(bytes, sDestinationAddress) Then
                        message = oReq
                        Return True
                    End If
                    Return False

                End If

                Dim oAddRtpConnection() = TopElement.FindElements("Reply|Context|Add")
                If oAddRtpConnection IsNot Nothing Then
                    Dim oMaybeRtp As Element = Nothing
                    For Each rtp In oAddRtpConnection
                        If rtp.Value <> "IPT" AndAlso rtp.Value.StartsWith("RTP") Then
                            If oMaybeRtp IsNot Nothing Then
                                Throw New Exception("Multiple RTP definitions.  what does this mean?!?!?!?!?")
                            End If
                            oMaybeRtp = rtp
                        End If
                    Next

                    If oMaybeRtp IsNot Nothing Then
                        Dim oCreateConnection As New MegacoCreateConnection

                        Dim local = oMaybeRtp.FindSingleElement(oMaybeRtp.Path & "|Media|Stream|Local")
                        Dim remote = oMaybeRtp.FindSingleElement(oMaybeRtp.Path & "|Media|Stream|Remote")
                        If local IsNot Nothing Then
                            Dim s = local.FindSingleElementValue(local.Path & "|v")
                            oCreateConnection.LocalSDP = SIPSessionDescriptionClass.Parse(s)
                        End If
                        If remote IsNot Nothing Then
                            Dim s = remote.FindSingleElementValue(remote.Path & "|v")
                            oCreateConnection.RemoteSDP = SIPSessionDescriptionClass.Parse(s)
                        End If
                        If Not lHandsetDisplayStatuses.TryGetValue(sSourceAddress, oCreateConnection.HandsetDisplay) Then
                            hLog.LogNormal("SDP but no display lines! ip=" & sSourceAddress)
                        End If
                        message = oCreateConnection
                    End If
                End If

                Dim oSubtractRtpConnection() = TopElement.FindElements("Reply|Context|Subtract")
                If oSubtractRtpConnection IsNot Nothing Then
                    Dim oMaybeRtp As Element = Nothing
                    For Each rtp In oSubtractRtpConnection
                        If rtp.Value <> "IPT" AndAlso rtp.Value.StartsWith("RTP") Then
                            If oMaybeRtp IsNot Nothing Then
                                Throw New Exception("Multiple RTP definitions.  what does this mean?!?!?!?!?")
                            End If
                            oMaybeRtp = rtp
                        End If
                    Next

                    If oMaybeRtp IsNot Nothing Then
                        Dim oDeleteConnection As New MegacoDeleteConnection

                        Dim oStatistics = oMaybeRtp.Children.Find(Function(c) c.Name = "Statistics")
                        If oStatistics IsNot Nothing Then
                            Dim oPs = oStatistics.Children.Find(Function(c) c.Name = "rtp/ps")
                            Dim oPr = oStatistics.Children.Find(Function(c) c.Name = "rtp/pr")
                            hLog.LogDebug("Call Statistics rtp/ps=" & If(oPs IsNot Nothing, oPs.Value, "") & _
                                          " rtp/pr=" & If(oPr IsNot Nothing, oPr.Value, ""))
                        End If
                        message = oDeleteConnection
                    End If
                End If

                Return True

            Catch ex As Exception
                hLog.LogNormal("MegacoClass::Populate(). Exception, " & ex.Message & "." & ex.StackTrace)
                Throw
            End Try
        End Function

        Private Sub ExtractElements(sData As String, parent As Element)

            sData = sData.Replace(" = ", "=")

            Dim i = 0

            Do While True

                ' get name
                Dim sName = ""
                Dim sValue = ""
                For i = i To sData.Length - 1
                    If CStr(sData(i)) = "=" OrElse CStr(sData(i)) = " " OrElse CStr(sData(i)) = "{" Then
                        Exit For
                    End If
                    sName &= sData(i)
                Next

                Dim bHasChildren As Boolean = False

                ' read value
                If i >= sData.Length Then
                    sValue = ""
                ElseIf CStr(sData(i)) = " " Then
                    sValue = ""
                    If CStr(sData(i + 1)) = "{" Then
                        bHasChildren = True
                        i += 1
                    End If
                ElseIf CStr(sData(i)) = "{" Then
                    bHasChildren = True
                    sValue = ""
                ElseIf CStr(sData(i)) = "=" Then
                    i += 1
                    For i = i To sData.Length - 1
                        If CStr(sData(i)) = "," Then
                            Exit For
                        ElseIf CStr(sData(i)) = "{" Then
                            bHasChildren = True
                            Exit For
                        End If
                        sValue &= sData(i)
                    Next
                End If

                Dim e = (parent.AddChild(sName, sValue.Trim))

                ' find children
                If bHasChildren Then

                    ' find end of section
                    Dim iLevel = 0
                    Dim iEnd = -1
                    For j = i To sData.Length - 1
                        If sData(j) = "{"c Then
                            iLevel += 1
                        End If
                        If sData(j) = "}"c Then
                            iLevel -= 1
                            If iLevel = 0 Then
                                iEnd = j
                                Exit For
                            End If
                        End If
                    Next

                    Dim sNewElements = sData.Substring(i + 1, iEnd - i - 1)
                    sNewElements = sNewElements.Trim

                    ExtractElements(sNewElements, e)

                    ' skip whitespace
                    For i = iEnd + 1 To sData.Length - 1
                        If Not Char.IsWhiteSpace(sData(i)) Then Exit For
                    Next

                End If

                ' go past next comma
                If i > sData.Length - 1 OrElse sData(i) <> ","c Then Exit Do
                i += 1

                ' skip whitespace
                While i < sData.Length AndAlso Char.IsWhiteSpace(sData(i))
                    i += 1
                End While
            Loop

        End Sub

        Public Overrides Function ToString() As String
            Dim sRet = String.Empty
            Try
                Return "Megaco " & sRet

            Catch ex As Exception
                hLog.LogNormal("MegacoClass::ToString(). Exception, " & ex.Message & ".")
                Throw
            End Try
        End Function

    End Class

End Module
