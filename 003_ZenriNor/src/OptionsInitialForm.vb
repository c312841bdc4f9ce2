''' <summary>
''' First-run account setup, shown by StartupForm when the service reports that the upload
''' username/password must be configured. The service checks the account with VerifyCredentials
''' before it is saved.
''' </summary>
Public Class OptionsInitialForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtUploadDomainName As New TextBox With {.Location = New Point(110, 12), .Width = 200}
    Friend WithEvents txtUploadUsername As New TextBox With {.Location = New Point(110, 42), .Width = 200}
    Friend WithEvents txtUploadPassword As New TextBox With {.Location = New Point(110, 72), .Width = 200, .UseSystemPasswordChar = True}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(154, 110)}
    Friend WithEvents btnCancel As New Button With {.Text = "Cancel", .Location = New Point(235, 110)}

    Public Sub New()
        Text = "Account setup"
        ClientSize = New Size(325, 145)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        AcceptButton = btnOK
        CancelButton = btnCancel
        Controls.Add(New Label With {.Text = "Domain name", .Location = New Point(12, 15), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Username", .Location = New Point(12, 45), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Password", .Location = New Point(12, 75), .AutoSize = True})
        Controls.AddRange({txtUploadDomainName, txtUploadUsername, txtUploadPassword, btnOK, btnCancel})
    End Sub

    ''' <summary>
    ''' Saves the account only once the service has verified it; a refusal is shown and the form
    ''' stays open.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            Dim oTray As ServiceTrayInterface.TrayInterface = Activator.GetObject(GetType(ServiceTrayInterface.TrayInterface), "ipc://DaldaRo/SystemTrayRemoteObj")
            oTray.VerifyCredentials(txtUploadDomainName.Text, txtUploadUsername.Text, txtUploadPassword.Text)
            oTray.UploadDomainName = txtUploadDomainName.Text
            oTray.UploadUsername = txtUploadUsername.Text
            oTray.UploadPassword = txtUploadPassword.Text
            Close()
        Catch ex As Exception
            MsgBox("Unable to verify the account. " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub
End Class
