''' <summary>
''' A dialog form that edits remote capture connection settings: a server name, a username, and
''' either a password or a private key read from a file. The second constructor fills the fields
''' from an existing RemoteCapture. Apply validates the input, builds a new RemoteCapture into the
''' public remoteCapture field and closes with OK, while Cancel closes with No. Callers read
''' remoteCapture after the dialog returns OK.
''' </summary>
Public Class RemoteServer
    ''' <summary>
    ''' Holds the whole text of the loaded key file, not its path. No text box shows it.
    ''' </summary>
    Public Property PrivateKey As String

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Set only by Apply after every check passes. It stays Nothing when the dialog is cancelled.
    ''' </summary>
    Public remoteCapture As ServiceTrayInterface.TrayInterface.RemoteCapture
    Public Sub New(oRemoteCapture As ServiceTrayInterface.TrayInterface.RemoteCapture)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        txtRemoteCaptureServername.Text = oRemoteCapture.RemoteCaptureServername
        txtRemoteCaptureUsername.Text = oRemoteCapture.RemoteCaptureUsername

        ' A non-empty stored password selects password mode. Otherwise key mode is checked even if
        ' the key is empty too, so Apply then asks for a key.
        If Not String.IsNullOrEmpty(oRemoteCapture.RemoteCaptureAuthPassword) Then
            rbRemoteCaptureAuthPassword.Checked = True
            txtRemoteCaptureAuthPassword.Text = oRemoteCapture.RemoteCaptureAuthPassword
        Else
            rbRemoteCaptureAuthPrivateKey.Checked = True
            PrivateKey = oRemoteCapture.RemoteCaptureAuthPrivateKey
        End If
    End Sub

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        If String.IsNullOrEmpty(txtRemoteCaptureServername.Text) Then
            MessageBox.Show("Server name cannot be empty")
            Exit Sub
        End If
        If String.IsNullOrEmpty(txtRemoteCaptureUsername.Text) Then
            MessageBox.Show("Username name cannot be empty")
            Exit Sub
        End If
        If rbRemoteCaptureAuthPassword.Checked Then
            If String.IsNullOrEmpty(txtRemoteCaptureAuthPassword.Text) Then
                MessageBox.Show("Password name cannot be empty")
                Exit Sub
            End If
        End If
        If rbRemoteCaptureAuthPrivateKey.Checked Then
            If String.IsNullOrEmpty(PrivateKey) Then
                MessageBox.Show("Private key must be selected")
                Exit Sub
            End If
        End If
        remoteCapture = New ServiceTrayInterface.TrayInterface.RemoteCapture(txtRemoteCaptureServername.Text, txtRemoteCaptureUsername.Text, txtRemoteCaptureAuthPassword.Text, PrivateKey)
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnRemoteCaptureAuthPrivateKeyLoad_Click(sender As Object, e As EventArgs) Handles btnRemoteCaptureAuthPrivateKeyLoad.Click
        Dim oFileDialog As New OpenFileDialog
        oFileDialog.DefaultExt = ".pem"
        If oFileDialog.ShowDialog() = DialogResult.OK Then
            ' Loading a key switches to key mode and empties the password box.
            PrivateKey = IO.File.ReadAllText(oFileDialog.FileName)
            rbRemoteCaptureAuthPrivateKey.Checked = True
            txtRemoteCaptureAuthPassword.Text = String.Empty
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.No
        Me.Close()
    End Sub
End Class
