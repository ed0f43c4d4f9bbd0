''' <summary>
''' Windows Forms login window: it checks the entered username and password, trades them and the
''' machine serial key for a login token through TorreNiaStoreLauncher, and opens the store login
''' page in the browser with that token. On load it restores the saved username, password and
''' agreement flag and reads the serial key into a field that every login attempt reuses. On close
''' it writes the current field values back through the same launcher object. The login button's
''' enabled state follows the agreement checkbox.
''' </summary>
Public Class Launcher
    ''' <summary>
    ''' Set once in Load and sent with each token request, so it stays empty until Load has run.
    ''' </summary>
    Private serialkey As String = ""
    Private storeLauncher As New TorreNiaStoreLauncher

    Private Sub Launcher_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        storeLauncher.initSettingsFile()
        Dim settings As Hashtable = storeLauncher.getSettingsData()

        'set username and password preference

        If Not String.IsNullOrEmpty(settings("username")) Then
            txtUsername.Text = settings("username")
        End If

        If Not String.IsNullOrEmpty(settings("password")) Then
            txtPassword.Text = settings("password")
        End If


        ' Any non-empty stored value counts as agreed, matching the "set" or "" that Closing
        ' writes. Setting Checked here raises CheckedChanged, which enables btnLogin.
        If Not String.IsNullOrEmpty(settings("agreed")) Then
            chkAgree.Checked = True
        End If

        serialkey = storeLauncher.getSystemSerialKey()
    End Sub

    Private Sub btnLogin_Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        If String.IsNullOrEmpty(txtUsername.Text) Then
            MessageBox.Show("Please enter a username", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtUsername.Focus()
            Return
        End If

        ' The raw text is tested first, then the trimmed text, so input of only spaces gets the
        ' same message as empty input. The trimmed value is the one that is sent.
        Dim tmpUsername As String = txtUsername.Text.Trim()

        If (tmpUsername.Length = 0) Then
            MessageBox.Show("Please enter a username", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtUsername.Focus()
            Return
        End If

        ' A 20-character name passes and a 21-character name is rejected.
        If (tmpUsername.Length > 20) Then
            MessageBox.Show("Username must be less than 20 characters", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtUsername.Focus()
            txtUsername.SelectAll()
            Return
        End If

        If Not storeLauncher.IsAlphaNumeric(tmpUsername) Then
            MessageBox.Show("Please enter an alphanumeric username only", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtUsername.Focus()
            txtUsername.SelectAll()
            Return
        End If

        If String.IsNullOrEmpty(txtPassword.Text) Then
            MessageBox.Show("Please enter a password", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtPassword.Focus()
            Return
        End If

        ' Surrounding spaces are not sent with the password, but Closing saves the untrimmed
        ' textbox text.
        Dim tmpPassword As String = txtPassword.Text.Trim()

        If (tmpPassword.Length = 0) Then
            MessageBox.Show("Please enter a password", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtPassword.Focus()
            Return
        End If

        If (tmpPassword.Length > 20) Then
            MessageBox.Show("Password must be less than 20 characters", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtPassword.Focus()
            txtPassword.SelectAll()
            Return
        End If

        ' The wait indicator is shown before the request, and every exit path below hides it
        ' again, including the exception path.
        pbWait.Visible = True

        Try
            Dim loginToken As String = storeLauncher.getLoginTokenFromStore(tmpUsername, tmpPassword, serialkey)

            If String.IsNullOrEmpty(loginToken) Then
                MessageBox.Show("Communication Error: Unable to get Login Token", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                pbWait.Visible = False
                Return
            End If

            ' "LOGIN_" may appear anywhere in the reply. An empty reply and a reply without the
            ' marker give different messages.
            If Not loginToken.Contains("LOGIN_") Then
                MessageBox.Show("Communication Error: Unable to fetch Login Token", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                pbWait.Visible = False
                Return
            End If

            ' The token is appended to the query string exactly as returned.
            Dim url As String = TorreNiaStoreLauncher.STORE_LOGIN_URL & "?ltoken=" & loginToken

            storeLauncher.openLinkInBrowser(url)
            pbWait.Visible = False


        Catch ex As Exception
            pbWait.Visible = False
            MessageBox.Show("Communication Error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try


    End Sub

    Private Sub Launcher_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' An empty string means not agreed, which Load reads back through its IsNullOrEmpty test.
        Dim tmpAgreed As String = ""

        If (chkAgree.Checked) Then
            tmpAgreed = "set"
        End If

        storeLauncher.saveSettingsData(txtUsername.Text, txtPassword.Text, tmpAgreed)
    End Sub
    Private Sub lnklblSAA_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)

    End Sub
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        storeLauncher.openLinkInBrowser(TorreNiaStoreLauncher.STORE_URL)
    End Sub

    Private Sub chkAgree_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAgree.CheckedChanged
        ' Unchecking the box disables login again, so each login requires the box to be checked.
        If (chkAgree.Checked = True) Then
            btnLogin.Enabled = True
        Else
            btnLogin.Enabled = False
        End If

    End Sub

    Private Sub lnkAgree_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblAgreeLink.LinkClicked
        storeLauncher.openLinkInBrowser(TorreNiaStoreLauncher.STORE_TERMS_URL)
    End Sub
End Class
