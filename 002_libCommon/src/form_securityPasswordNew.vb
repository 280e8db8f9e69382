' Lets a user set the password for encrypting a file, or choose an internal certificate-based
' option instead, and records the choice in a caller-supplied encryption info object. Every edit,
' toggle and generated password runs passwordValidate, which sets error tips and enables Save only
' when the input passes. setControls then enables the inputs and reveal buttons and sets the
' masking. Save checks the input one last time before it writes the key, salt and encryption type.
' The caller reads Cancelled after the form closes.
Imports System.ComponentModel

Public Class form_securityPasswordNew
    ''' <summary>
    ''' Must be assigned by the caller before Save is clicked, because Save writes its results into
    ''' this object.
    ''' </summary>
    Public encryptionFileInfo As classEncryptionFileInfo
    ''' <summary>
    ''' Starts True so that closing the window any way other than a successful Save counts as a
    ''' cancel.
    ''' </summary>
    Public Cancelled As Boolean = True
    Private showPasswords As Boolean = True
    ''' <summary>
    ''' Set while a generated password is being loaded, so that retypePassword_Validating does not
    ''' block the focus change that happens partway through loading.
    ''' </summary>
    Private loadingGeneratedPassword As Boolean = False

    Private ilMain As New ImageList


    Private Sub formPasswordNew_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim vg As New classVectorGraphics
        Dim imageNames() As String = {"cancel", "ok", "refresh", "key", "visible", "invisible"}
        Dim ilMain As ImageList = vg.getImageList(defaultSmallImageSizeInTwips, imageNames)

        ' The fields start unmasked here; setControls at the end of Load applies the masking that
        ' matches the show-all toggle.
        Me.password.UseSystemPasswordChar = False
        Me.password.PasswordChar = vbNullChar

        Me.retypePassword.UseSystemPasswordChar = False
        Me.retypePassword.PasswordChar = vbNullChar


        Me.C1StatusBar1.SmallImageList = ilMain
        Me.C1InputPanel1.ImageList = ilMain

        Me.showPassword.Image = ilMain.Images("invisible")
        Me.showRetypePassword.Image = ilMain.Images("invisible")

        passwordValidate()
        setControls()

    End Sub

    Private Sub rbGeneratePassword_Click(sender As Object, e As EventArgs) Handles rbGenerateStrangePassword.Click, rbGenerateMemorablePassword.Click
        ' Moving focus to the password box can validate the retype box, which no longer matches
        ' the new password, so the flag suppresses that cancel until loading is done.
        loadingGeneratedPassword = True
        Using encryptor As New classEncryption
            If sender.Equals(rbGenerateStrangePassword) Then
                Me.password.Text = encryptor.getRandomStrangePassword()
            Else
                Me.password.Text = encryptor.getRandomMemorablePassword()
            End If
        End Using

        Me.retypePassword.ErrorText = ""
        Me.password.Focus()

        passwordValidate()
        setControls()

        loadingGeneratedPassword = False
    End Sub

    Public Sub setControls()

        ' When the internal password is used, nothing can be typed. When show-all is pressed, both
        ' texts are already visible, so the per-field reveal buttons are disabled.
        Dim state As Boolean = Not Me.useInternalPassword.Checked
        Dim ctlState As Boolean = state And Not Me.rtShowPasswords.Pressed

        Me.password.Enabled = state
        Me.retypePassword.Enabled = state

        Me.rmGeneratePassword.Enabled = state
        Me.rtShowPasswords.Enabled = state
        Me.showPassword.Enabled = ctlState
        Me.showRetypePassword.Enabled = ctlState
        If Me.rtShowPasswords.Pressed Then
            Me.password.UseSystemPasswordChar = False
            Me.retypePassword.UseSystemPasswordChar = False

            Me.password.PasswordChar = vbNullChar
            Me.retypePassword.PasswordChar = vbNullChar
        Else
            Me.password.UseSystemPasswordChar = True
            Me.retypePassword.UseSystemPasswordChar = True
        End If
    End Sub


    ''' <summary>
    ''' The password stays readable only while the button is held down; MouseUp masks it again.
    ''' </summary>
    Private Sub showPassword_MouseDown(sender As Object, e As Windows.Forms.MouseEventArgs) Handles showPassword.MouseDown
        Me.password.UseSystemPasswordChar = False
        Application.DoEvents()
        Me.showPassword.ImageKey = "visible"
    End Sub

    Private Sub showPassword_MouseUp(sender As Object, e As Windows.Forms.MouseEventArgs) Handles showPassword.MouseUp
        Me.password.UseSystemPasswordChar = True
        Me.showPassword.ImageKey = "invisible"
    End Sub


    Private Sub showRetypePassword_MouseDown(sender As Object, e As Windows.Forms.MouseEventArgs) _
        Handles showRetypePassword.MouseDown
        Me.retypePassword.UseSystemPasswordChar = False
        Me.showRetypePassword.ImageKey = "visible"
    End Sub

    Private Sub showRetypePassword_MouseUp(sender As Object, e As Windows.Forms.MouseEventArgs) Handles showRetypePassword.MouseUp
        Me.retypePassword.UseSystemPasswordChar = True
        Me.showRetypePassword.ImageKey = "invisible"
    End Sub

    Private Sub password_Validating(sender As Object, e As CancelEventArgs) Handles password.Validating
        ' Masks the combined flags down to the blank bit, so only an empty password keeps focus in
        ' this box. For example, an empty password with retype "x" gives blank Or notEqual, and
        ' the blank bit cancels the move.
        e.Cancel = (passwordValidate() And enumPasswordError.blank) <> enumPasswordError.OK
    End Sub

    Private Sub retypePassword_Validating(sender As Object, e As CancelEventArgs) Handles retypePassword.Validating
        If Not Me.loadingGeneratedPassword Then
            ' Checks only the mismatch bit, so a mismatch keeps focus here unless a generated
            ' password is being loaded.
            e.Cancel = (passwordValidate() And enumPasswordError.notEqual) <> enumPasswordError.OK
        End If
    End Sub

    ''' <summary>
    ''' Returns a combination of flags, so a password can be blank and mismatched at once. When the
    ''' internal password is used, it clears both error tips and returns OK.
    ''' </summary>
    Private Function passwordValidate() As enumPasswordError
        passwordValidate = enumPasswordError.OK
        If Not Me.useInternalPassword.Checked Then

            If Me.password.Text = "" Then
                passwordValidate = enumPasswordError.blank
                Me.password.ErrorText = BuildErrorTip(Me.password, "Password cannot be blank")
            Else
                Me.password.ErrorText = ""
            End If

            If Me.retypePassword.Text <> Me.password.Text Then
                passwordValidate = passwordValidate Or enumPasswordError.notEqual
                Me.retypePassword.ErrorText = BuildErrorTip(Me.password, "Retyped password Is not the same.")
            Else
                Me.retypePassword.ErrorText = ""
            End If
        Else
            Me.password.ErrorText = ""
            Me.retypePassword.ErrorText = ""
        End If
        ' Save is enabled only when neither flag is set.
        Me.Save.Enabled = (passwordValidate = enumPasswordError.OK)
    End Function

    Private Sub retypePassword_TextChanged(sender As Object, e As EventArgs) Handles retypePassword.TextChanged
        passwordValidate()
    End Sub


    Private Sub rtShowPasswords_Click(sender As Object, e As EventArgs) Handles rtShowPasswords.Click
        setControls()
    End Sub

    Private Sub useInternalPassword_Click(sender As Object, e As EventArgs) Handles useInternalPassword.Click
        ' The warning defaults to Cancel, and choosing Cancel unchecks the option again.
        ' Unchecking the option shows no warning.
        If Me.useInternalPassword.Checked AndAlso _messageBox.Show(
                "Encrypting a file using the 'Use internal password' option" & vbNewLine &
                "makes the file unreadable on any other computer." & vbNewLine & vbNewLine &
                "Be sure to back up your Certificates, they can be found in" & vbNewLine &
                "the 'JalnoVex Contractor' store in the Certificates-Current User" & vbNewLine &
                "repository. If none of this makes any sense (which is " & vbNewLine &
                "understandable), check with your systems administrator about" & vbNewLine &
                "backing up certificates." & vbNewLine & vbNewLine &
                "Since JalnoVex uses a 3072 bit key to protect the file" & vbNewLine &
                "If you lose the certificate (hard disk fail, for example)," & vbNewLine &
                "You will not be able to retrieve your files. " & vbNewLine &
                "Use this option with caution", "Password warning", MessageBoxButtons.OKCancel,
                MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) =
            System.Windows.Forms.DialogResult.Cancel Then
            Me.useInternalPassword.Checked = False
        End If

        ' Revalidates because the internal option clears all errors and enables Save, while
        ' unchecking it brings the password checks back.
        Me.passwordValidate()
        setControls()
    End Sub

    ''' <summary>
    ''' One handler serves both buttons, and the sender tells Save apart from Cancel.
    ''' </summary>
    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click, Save.Click
        Me.Cancelled = sender.Equals(Cancel)
        If Not Me.Cancelled Then
            ' Validate runs the Validating handlers of the active control before the final check,
            ' which keeps the form open when the input still fails.
            Me.Validate()
            If passwordValidate() <> enumPasswordError.OK Then
                ' Resets the flag so that a failed Save is not treated as accepted.
                Me.Cancelled = True
                Exit Sub
            End If


            encryptionFileInfo.useInternalPassword = Me.useInternalPassword.Checked

            If Not encryptionFileInfo.useInternalPassword Then
                Using encryptor As New classEncryption
                    ' The typed password and the key and salt fields of the info object are handed
                    ' to encryptKey; the type is set to AES only on this path.
                    encryptor.encryptKey(Me.password.Text, encryptionFileInfo.key, encryptionFileInfo.salt)
                End Using

                encryptionFileInfo.encryptionType = module_sys_Encryption.enumEncryptionType.AES
            Else
                ' No password is used on this path; the encryption type alone records the
                ' certificate option.
                encryptionFileInfo.encryptionType = module_sys_Encryption.enumEncryptionType.internalProtectedCertificate
            End If
        End If

        Me.Close()
    End Sub

    Private Sub form_securityPasswordNew_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Mono validates every box before closing; Cancel closes all the same.
        If Me.Cancelled Then e.Cancel = False
    End Sub

End Class
