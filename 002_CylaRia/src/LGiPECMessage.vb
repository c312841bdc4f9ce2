''' <summary>
''' Holds a decoded LGiPECS message as an array of items, each carrying a device ID, and turns it
''' into text for logging. The message class extends DecodedMessageClass. Its ToString joins the
''' ToString of each item with commas inside braces. Any exception is logged and then rethrown.
''' </summary>
Public Class LGiPECSMessageItemClass
    Public Property DeviceID As String = String.Empty

End Class

Public Class LGiPECSMessageClass
    Inherits DecodedMessageClass


    Public Overrides Function ToString() As String
        Dim sMsg As String = String.Empty
        Try
            sMsg = "LGiPECS Message{"
            ' A null array and an empty array both print as "Items = null"; two items a and b give
            ' "LGiPECS Message{a,b}".
            If Me.Items Is Nothing OrElse Me.Items.Length = 0 Then
                sMsg &= "Items = null"
            Else
                Dim bFirst As Boolean = True
                For Each item In Me.Items
                    If bFirst Then
                        bFirst = False
                    Else
                        sMsg &= ","
                    End If
                    sMsg &= item.ToString
                Next
            End If
            sMsg &= "}"
            Return sMsg
        Catch ex As Exception
            Main.hLog.LogNormal("Exception on LGiPECSMessageClass.ToString - " & ex.Message)
            Throw
        End Try
    End Function


    Public Property Items As LGiPECSMessageItemClass()
End Class
