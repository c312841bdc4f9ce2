''' <summary>
''' A help window opened by OptionsForm: a text, and on closing it clears the dialog's reference to it,
''' so that the dialog's Help link opens the window again.
''' </summary>
Public MustInherit Class HelpForm
    Inherits System.Windows.Forms.Form

    Public Property ParentOptionsForm As OptionsForm
    Private ReadOnly fClearReference As Action(Of OptionsForm)

    Protected Sub New(ByVal sTitle As String, ByVal sText As String, ByVal fClear As Action(Of OptionsForm))
        Text = sTitle
        fClearReference = fClear
        ClientSize = New Size(480, 300)
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(8), .Text = sText})
    End Sub

    Private Sub HelpForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If ParentOptionsForm IsNot Nothing Then fClearReference(ParentOptionsForm)
    End Sub
End Class
