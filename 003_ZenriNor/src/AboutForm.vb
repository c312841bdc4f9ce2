''' <summary>
''' About box: this program's version and the recording service's, read over the same remoting
''' endpoint as the other forms.
''' </summary>
Public Class AboutForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblVersion As New Label With {.AutoSize = True, .Location = New Point(12, 12)}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(230, 70)}

    Public Sub New()
        Text = "About"
        ClientSize = New Size(320, 105)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        AcceptButton = btnOK
        Controls.Add(lblVersion)
        Controls.Add(btnOK)
    End Sub

    Private Sub AboutForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sServerVersion As String
        Try
            Dim oTray As ServiceTrayInterface.TrayInterface = Activator.GetObject(GetType(ServiceTrayInterface.TrayInterface), "ipc://DaldaRo/SystemTrayRemoteObj")
            sServerVersion = oTray.ServerVersion
        Catch ex As Exception
            sServerVersion = "- (the service is stopped)"
        End Try
        lblVersion.Text = My.Application.Info.Title & " version " & My.Application.Info.Version.ToString() & vbCrLf & vbCrLf &
                          "Service version " & sServerVersion
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Close()
    End Sub
End Class
