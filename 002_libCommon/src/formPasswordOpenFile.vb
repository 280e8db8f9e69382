' A dialog that collects a password, derives a key from it with the caller's salt, RSA-encrypts
' that key and stores it in encryptionFileInfo.key. Callers must assign encryptionFileInfo before
' showing the form and read cancelled afterwards. Save and Enter store the key; Cancel does not. A
' toggle and a press-and-hold button control whether the password is masked.
Option Strict On
Option Explicit On

Public Class formPasswordOpenFile
    Public encryptionFileInfo As classEncryptionFileInfo
    ''' <summary>
    ''' Starts True, so closing the form any way other than Save or Enter counts as cancelled.
    ''' </summary>
    Public cancelled As Boolean = True
    Dim showPasswords As Boolean = True


    Private Sub formPasswordOpenFile_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim vectorGraphics As classVectorGraphics = New classVectorGraphics()
        Dim imagesToLoad As String() = {"cancel", "ok", "address", "invisible", "visible"}

        Dim imagelist As ImageList = vectorGraphics.getImageList(defaultSmallImageSizeInTwips, imagesToLoad)
        C1StatusBar1.SmallImageList = imagelist
        C1InputPanel1.ImageList = imagelist
        Me.showPassword.ImageKey = "invisible"

        '*** set some default parameters
        password.UseSystemPasswordChar = False
        password.PasswordChar = Nothing
        ' Load first unmasks the box, then setControls applies the toggle's actual state.
        setControls()
    End Sub

    Sub setControls()


        ' While the toggle shows passwords, the hold-to-reveal button is disabled, because the
        ' text is already visible.
        showPassword.Enabled = Not rtShowPasswords.Pressed
        If rtShowPasswords.Pressed Then
            password.UseSystemPasswordChar = False
            password.PasswordChar = Nothing
        Else
            password.UseSystemPasswordChar = True
        End If
    End Sub
    ''' <summary>
    ''' Mouse down reveals and mouse up masks again, so the text shows only while the button is
    ''' held.
    ''' </summary>
    Private Sub showPassword_MouseDown(sender As Object, e As MouseEventArgs) Handles showPassword.MouseDown
        password.UseSystemPasswordChar = False
        Me.showPassword.ImageKey = "visible"
    End Sub

    Private Sub showPassword_MouseUp(sender As Object, e As MouseEventArgs) Handles showPassword.MouseUp
        password.UseSystemPasswordChar = True
        showPassword.ImageKey = "invisible"
    End Sub

    Private Sub rtShowPasswords_Click(sender As Object, e As EventArgs) Handles rtShowPasswords.Click
        setControls()
    End Sub

    Private Sub SaveOrCancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click, Save.Click
        ' Both buttons share this handler; comparing the sender tells Cancel from Save.
        cancelled = sender.Equals(Cancel)
        If Not (cancelled) Then
            saveSettings()
        End If
        Me.Close()
    End Sub

    Private Sub saveSettings()
        ' Validate commits any pending edit before the password text is read.
        Me.Validate()
        Using enc As classEncryption = New classEncryption()
            Using rsaProvider As System.Security.Cryptography.RSACryptoServiceProvider =
                module_sys_Encryption.getRSACryptoServiceProvider("JalnoVex.com 3072 Key", 3072)
                ' The second argument True selects OAEP padding.
                Me.encryptionFileInfo.key = rsaProvider.Encrypt(
                    enc.getDecryptionKey(Me.password.Text, Me.encryptionFileInfo.salt), True)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' KeyPreview is on, so the form sees Enter first; Enter confirms like OK.
    ''' </summary>
    Private Sub formPasswordOpenFile_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter takes the same path as Save.
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            cancelled = False
            saveSettings()
            Me.Close()
        End If
    End Sub
End Class
