' Gates content behind a password box: the login button, the Enter key and the public LTPLogon all
' run btnLogin_Click. That handler compares the typed text against three stored passwords. It sets
' one of three role flags, or clears them all on a mismatch. Each outcome raises its own event, so
' the host can show admin, installer or user content. LTPLogoff and a failed attempt both clear
' the flags and raise LTPOnLogoff. ReplacePasswords swaps the installer and user passwords at
' runtime, and LTPPassword swaps the admin one.
Namespace Controls

    Friend Class uctLoginToPanel
        Inherits System.Windows.Forms.UserControl

#Region " - Public Events - "
        Public Event LTPOnLogon()
        Public Event LTPOnLogonInstaller()
        Public Event LTPOnLogonUser()
        Public Event LTPOnLogoff()
#End Region

#Region " - Private Variables - "
        ''' <summary>
        ''' At most one of these three flags is true at a time, because every branch of
        ''' btnLogin_Click and LTPLogoff assigns all three together.
        ''' </summary>
        Private m_authenticated As Boolean = False
        Private m_authenticated_installer As Boolean = False
        Private m_authenticated_user As Boolean = False
        ''' <summary>
        ''' Compared first in btnLogin_Click, so if it equals either of the other two passwords the
        ''' admin level wins.
        ''' </summary>
        Private m_password As String = "<ADMIN_PASSWORD>"
        Private m_password_installer As String = "<INSTALLER_PASSWORD>"
        Private m_password_user As String = "user"
#End Region

#Region " - Public Properties - "
        Public ReadOnly Property LTPIsAuthenticated As Boolean
            Get
                Return m_authenticated
            End Get
        End Property

        Public ReadOnly Property LTPIsAuthenticatedInstaller As Boolean
            Get
                Return m_authenticated_installer
            End Get
        End Property

        Public ReadOnly Property LTPIsAuthenticatedUser As Boolean
            Get
                Return m_authenticated_user
            End Get
        End Property

        ''' <summary>
        ''' Only the admin password is exposed here, and changing it does not log anyone out; it
        ''' only affects the next comparison.
        ''' </summary>
        Public Property LTPPassword As String
            Get
                Return m_password
            End Get
            Set(value As String)
                m_password = value
            End Set
        End Property

        Public Property ButtonText As String
            Get
                Return btnLogin.Text
            End Get
            Set(value As String)
                btnLogin.Text = value
            End Set
        End Property
#End Region

#Region " - Public Methods - "

        ''' <summary>
        ''' Puts the password into the text box and reuses the click handler with null sender and
        ''' args, which that handler never reads. On success the password text is left in the box.
        ''' </summary>
        Public Sub LTPLogon(ByVal [password] As String)
            Try
                txtPassword.Text = [password]
                Call btnLogin_Click(Nothing, Nothing)
            Catch ex As Exception
                MessageBox.Show(ex.Message, Me.ParentForm.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Clears every role flag and the typed text, then raises LTPOnLogoff even when nobody was
        ''' logged on.
        ''' </summary>
        Public Sub LTPLogoff()
            Try
                m_authenticated = False
                m_authenticated_installer = False
                m_authenticated_user = False
                txtPassword.Text = String.Empty
                RaiseEvent LTPOnLogoff()
            Catch ex As Exception
                MessageBox.Show(ex.Message, Me.ParentForm.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub
#End Region

#Region " - Windows control/form generated code - "
        ''' <summary>
        ''' Tested in admin, installer, user order, and the first exact match wins. Each event is
        ''' raised after the flags are set, so handlers reading the LTPIsAuthenticated properties
        ''' see the new state.
        ''' </summary>
        Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click

            Try
                If txtPassword.Text = m_password Then
                    m_authenticated = True
                    m_authenticated_installer = False
                    m_authenticated_user = False

                    RaiseEvent LTPOnLogon()
                ElseIf txtPassword.Text = m_password_installer Then
                    m_authenticated = False
                    m_authenticated_installer = True
                    m_authenticated_user = False

                    RaiseEvent LTPOnLogonInstaller()
                ElseIf txtPassword.Text = m_password_user Then
                    m_authenticated = False
                    m_authenticated_installer = False
                    m_authenticated_user = True

                    RaiseEvent LTPOnLogonUser()
                Else
                    ' On a mismatch the box is emptied and refocused, and LTPOnLogoff is raised
                    ' before the warning dialog, so the host drops protected content before the
                    ' user dismisses it.
                    m_authenticated = False
                    m_authenticated_installer = False
                    m_authenticated_user = False
                    txtPassword.Text = String.Empty
                    If txtPassword.CanFocus Then txtPassword.Focus()

                    RaiseEvent LTPOnLogoff()
                    MessageBox.Show("Wrong password", Me.ParentForm.Name, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, Me.ParentForm.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        Private Sub uctDeviceProtectedSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            txtPassword.PasswordChar = "*"c
        End Sub

        Private Sub txtPassword_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyDown
            Try
                ' Enter submits exactly as a button click does.
                If (e.KeyCode = Keys.Enter) Then
                    btnLogin_Click(Nothing, Nothing)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, Me.ParentForm.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Private Sub chkDebugLogoff_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                RaiseEvent LTPOnLogoff()

            Catch ex As Exception
                MessageBox.Show(ex.Message, Me.ParentForm.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            ' Every repaint pulls focus back into the password box whenever it can take it, so
            ' typing lands there without a click.
            If txtPassword.CanFocus Then txtPassword.Focus()
        End Sub

        Private Sub uctLoginToPanel_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
            ' Centers the login panel. The division yields a Double that CType rounds to even; for
            ' example, width 401 with a 200-wide panel gives 100.5, which is placed at X 100.
            Me.pnlLogin.Location = New Point(CType((Me.Width - pnlLogin.Width) / 2, Integer), CType((Me.Height - pnlLogin.Height) / 2, Integer))
        End Sub

        Public Sub ReplacePasswords(ByVal userPwd As String, ByVal servicePwd As String)
            ' Only the user and installer passwords change here. The current role flags stay as
            ' they are until the next logon or logoff.
            m_password_user = userPwd
            m_password_installer = servicePwd
        End Sub
#End Region


    End Class

End Namespace
