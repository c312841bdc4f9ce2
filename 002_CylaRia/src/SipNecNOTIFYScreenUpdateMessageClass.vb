' Models a phone-display update decoded from a NOTIFY message as an array of line-number and text
' pairs, plus two handset flags for on-hook and ringing. SipNecNOTIFYScreenUpdateItem is the pair.
' The message class owns the array, which stays Nothing until a caller assigns DisplayItems. Query
' methods scan the array in order and take the first match, so if a line number or text appears
' twice the earlier entry wins. ToString gives a verbose multi-line description that includes the
' flags, and LogDisplay gives a compact dump with one line per item.
Imports App.Text

Public Class SipNecNOTIFYScreenUpdateItem

#Region "Properties"
    Private _iLineNumber As Integer = 0
    Private _sText As String = String.Empty

    Public Property LineNumber() As Integer
        Get
            Return _iLineNumber
        End Get
        Set(ByVal value As Integer)
            _iLineNumber = value
        End Set
    End Property
    Public Property Text() As String
        Get
            Return _sText
        End Get
        Set(ByVal value As String)
            _sText = value
        End Set
    End Property
#End Region

End Class

Public Class SipNecNOTIFYScreenUpdateMessageClass
    Inherits SipNecNOTIFYMessageClass

#Region "Properties"
    ''' <summary>
    ''' Array order matters: LastDisplayLine takes the final element, and the search methods return
    ''' the first hit rather than the lowest line number.
    ''' </summary>
    Private _DisplayItems() As SipNecNOTIFYScreenUpdateItem = Nothing

    Private _bIsHandsetOnHookUpdate As Boolean = False
    Private _bIsHandsetRingingUpdate As Boolean = False

    Public Property DisplayItems() As SipNecNOTIFYScreenUpdateItem()
        Get
            Return _DisplayItems
        End Get
        Set(ByVal value As SipNecNOTIFYScreenUpdateItem())
            _DisplayItems = value
        End Set
    End Property

    Public Property IsHandsetOnHookUpdate() As Boolean
        Get
            Return _bIsHandsetOnHookUpdate
        End Get
        Set(ByVal value As Boolean)
            _bIsHandsetOnHookUpdate = value
        End Set
    End Property

    Public Property IsHandsetRingingUpdate() As Boolean
        Get
            Return _bIsHandsetRingingUpdate
        End Get
        Set(ByVal value As Boolean)
            _bIsHandsetRingingUpdate = value
        End Set
    End Property

#End Region
    Public Overrides Function ToString() As String

        Dim sStringToReturn As String = String.Empty

        Try
            sStringToReturn = "DestinationAddress: " + Me.DestinationAddress
            ' With no items, this early return replaces the address text built above, so the
            ' result is only this message.
            If (Me.DisplayItems Is Nothing OrElse Me.DisplayItems.Length = 0) Then
                Return "No DisplayItems present."
            End If

            sStringToReturn += vbCr + "DisplayItems:"
            Dim i As Integer = 0

            For Each ItemToCheck As SipNecNOTIFYScreenUpdateItem In Me.DisplayItems

                ' The first item gets no prefix, the final one gets 'Lastly, ' and the others get
                ' 'Then, '. Three items print as none, Then, Lastly, while two print as none,
                ' Lastly.
                If (i <> 0) Then
                    If (Me.DisplayItems.Length > 1 AndAlso i = Me.DisplayItems.Length - 1) Then
                        sStringToReturn += vbCrLf + vbTab + vbTab + vbTab + "Lastly, "
                    Else
                        sStringToReturn += vbCrLf + vbTab + vbTab + vbTab + "Then, "
                    End If
                End If

                ' Text defaults to an empty string, so an item whose text was never assigned
                ' reports 'has no text'.
                If (ItemToCheck.Text.Length = 0) Then
                    sStringToReturn += vbCrLf + vbTab + vbTab + vbTab + "LineNumber: " + ItemToCheck.LineNumber.ToString + " has no text"
                Else
                    sStringToReturn += vbCrLf + vbTab + vbTab + vbTab + "LineNumber: " + ItemToCheck.LineNumber.ToString + " contains text: '" + ItemToCheck.Text + "'"
                End If
                i += 1
            Next

            ' Lowercasing turns the Boolean names True and False into true and false.
            sStringToReturn += vbCrLf + vbTab + vbTab + vbTab + "IsHandsetOnHookUpdate: " + Me.IsHandsetOnHookUpdate.ToString.ToLower
            sStringToReturn += vbCrLf + vbTab + vbTab + vbTab + "IsHandsetRingingUpdate: " + Me.IsHandsetRingingUpdate.ToString.ToLower

            Return sStringToReturn
        Catch excp As Exception
            hLog.LogNormal(StringTable.GetString3799() + excp.Message + StringTable.CachedString59())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns False both for a missing or empty array and for an absent line number, so it can
    ''' guard a call to GetDisplayLine, which throws when the array is missing or empty.
    ''' </summary>
    Public Function ContainsDisplayLine(ByVal iLineNumber As Integer) As Boolean

        If (Me.DisplayItems Is Nothing OrElse Me.DisplayItems.Length = 0) Then
            Return False
        End If

        For Each ItemToCheck As SipNecNOTIFYScreenUpdateItem In Me.DisplayItems
            If (ItemToCheck.LineNumber = iLineNumber) Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function GetDisplayLine(ByVal iLineNumber As Integer) As String

        If (Me.DisplayItems Is Nothing OrElse Me.DisplayItems.Length = 0) Then
            Throw New Exception("No display items.")
        End If

        For Each ItemToCheck As SipNecNOTIFYScreenUpdateItem In Me.DisplayItems
            If (ItemToCheck.LineNumber = iLineNumber) Then
                Return ItemToCheck.Text
            End If
        Next

        ' A populated array without the requested line yields Nothing rather than an exception.
        Return Nothing
    End Function

    ''' <summary>
    ''' String.Contains is ordinal and case-sensitive, and an empty sText matches the first item;
    ''' DisplayItems must be assigned before calling.
    ''' </summary>
    Public Function DisplayContains(ByVal sText As String) As Boolean
        For Each ItemToCheck As SipNecNOTIFYScreenUpdateItem In Me.DisplayItems
            If (ItemToCheck.Text.Contains(sText)) Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function LastDisplayLine() As String
        ' Returns the text of the last array element regardless of its line number; DisplayItems
        ' must be non-Nothing.
        If (Me.DisplayItems.Length = 0) Then
            Return Nothing
        End If

        Return Me.DisplayItems(Me.DisplayItems.Length - 1).Text
    End Function

    Public Function LogDisplay() As String
        Dim sDisplayPhone As String = String.Empty

        For Each DisplayItem As SipNecNOTIFYScreenUpdateItem In Me.DisplayItems
            ' Each item becomes, for example, 3: 'Hello' followed by CRLF, so the result ends with
            ' a line break, and an empty array gives an empty string.
            sDisplayPhone += DisplayItem.LineNumber.ToString + ": '" + DisplayItem.Text + "'" + vbCrLf
        Next

        Return sDisplayPhone
    End Function

    ''' <summary>
    ''' Returns the item itself rather than its text, so callers can read its LineNumber; it uses
    ''' the same case-sensitive first-match rule as DisplayContains.
    ''' </summary>
    Friend Function FindDisplayItemByText(ByVal sText As String) As SipNecNOTIFYScreenUpdateItem
        For Each ItemToCheck As SipNecNOTIFYScreenUpdateItem In Me.DisplayItems
            If (ItemToCheck.Text.Contains(sText)) Then
                Return ItemToCheck
            End If
        Next
        Return Nothing
    End Function

End Class
