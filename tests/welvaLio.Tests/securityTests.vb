Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports libCommon

' libCommon's security calls: a file saved behind a password and opened again, the new
' password dialog's checks and generators, and the certificates made in the key container.
Public Class securityTests

#Region "support"

    ''' <summary>Before any test method is compiled, since the methods touch moduleSysGeneral.</summary>
    Public Sub New()
        initializeProgramGlobals()
    End Sub

    ''' <summary>A Friend member of a form (its designer controls).</summary>
    Private Shared Function member(o As Object, name As String) As Object
        ' Designer controls declared WithEvents are properties in VB, so they are found with
        ' GetProperty and non-public instance flags. A name that matches no property makes
        ' GetProperty return Nothing, and the GetValue call then throws.
        Return o.GetType.GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    ''' <summary>
    ''' Casts the named designer member to an input panel text box, so the tests can set the
    ''' dialog's password fields as a user would type them.
    ''' </summary>
    Private Shared Function input(f As Form, name As String) As C1.Win.C1InputPanel.InputTextBox
        Return DirectCast(member(f, name), C1.Win.C1InputPanel.InputTextBox)
    End Function

    ''' <summary>
    ''' Casts the named designer member to a ribbon button, so the tests can click it with
    ''' PerformClick or read whether it is enabled.
    ''' </summary>
    Private Shared Function button(f As Form, name As String) As C1.Win.Ribbon.RibbonButton
        Return DirectCast(member(f, name), C1.Win.Ribbon.RibbonButton)
    End Function


    ''' <summary>Types the password into the open-file password dialog and presses OK.</summary>
    Private Shared Sub answerPassword(password As String)
        ' Only arms a polling timer and returns at once, so callers must call it before the call
        ' that opens the dialog. The timer then finds the dialog while that call is still showing
        ' it.
        whenShown(Function(f) TypeOf f Is formPasswordOpenFile,
                  Sub(f)
                      input(f, "password").Text = password
                      ' On the open-file password dialog the control named Save is the button that
                      ' confirms the typed password.
                      button(f, "Save").PerformClick()
                  End Sub)
    End Sub

    ''' <summary>
    ''' The new password dialog, shown as fileSaveAs shows it, with act run on it once it is up; act
    ''' ends with a click that must close it (a dialog left open is disposed and the test fails).
    ''' </summary>
    Private Shared Function showNewPassword(efi As classEncryptionFileInfo, act As Action(Of form_securityPasswordNew)) As form_securityPasswordNew
        ' The file info is given to the dialog before it is shown, because the dialog's buttons
        ' write the key and encryption type into it.
        Dim frm As New form_securityPasswordNew With {.encryptionFileInfo = efi}
        ' The dialog is matched by reference, so no other open form of the same type can take this
        ' action.
        whenShown(Function(f) f Is frm, Sub(f)
                                            act(frm)
                                            ' If act's click left the dialog up, disposing it ends
                                            ' the show call below, and the assertion after it then
                                            ' reports the failure.
                                            If frm.Visible Then frm.Dispose()
                                        End Sub)
        ' act runs on a timer tick while showChild has the dialog up.
        showChild(frm)
        Assert.False(frm.IsDisposed, "the dialog stayed open")
        Return frm
    End Function

    Private Shared Function newFile(fileName As String) As classEncryptionFileInfo
        ' Each call builds a fresh info with no key, so opening the file later cannot reuse the
        ' key the save stored.
        Return New classEncryptionFileInfo With {.fileName = fileName, .fileType = enumFileType.Contractor}
    End Function

#End Region

    <Fact>
    Public Sub savedFileOpensWithItsPasswordOnly()
        ' The Guid in "N" format gives a new name on every run, so no file left behind by an
        ' earlier run can be opened by mistake; the Finally block deletes it.
        Dim fileName As String = Path.Combine(Path.GetTempPath, "securityTests-" & Guid.NewGuid.ToString("N") & ".pzc")
        Dim archive As New MemoryStream
        ' leaveOpen True lets disposing the ZipArchive write the archive out while the
        ' MemoryStream stays usable for the read below.
        Using zip As New ZipArchive(archive, ZipArchiveMode.Create, True)
            Using w As New StreamWriter(zip.CreateEntry("contract.xml").Open())
                w.Write("<contract id=""c1""/>")
            End Using
        End Using
        ' Rewinds the stream, because the archive just written left its position at the end.
        archive.Position = 0
        Try
            ' fileSaveAs' third filter (encrypted .pzc): the new password dialog, then save
            encryptionFileInfo = newFile(fileName)
            ' A ZipArchive built from a stream alone opens in Read mode, which is the archive the
            ' save then encrypts.
            encryptionFileInfo.zipArchive = New ZipArchive(archive)
            Dim frm = showNewPassword(encryptionFileInfo, Sub(f)
                                                                input(f, "password").Text = "Tr0ub4dor&3"
                                                                input(f, "retypePassword").Text = "Tr0ub4dor&3"
                                                                button(f, "Save").PerformClick()
                                                            End Sub)
            Assert.False(frm.Cancelled)
            ' Clicking Save with two matching passwords picks password-based AES for the file.
            Assert.Equal(enumEncryptionType.AES, encryptionFileInfo.encryptionType)
            Assert.True(save())
            ' The plain XML of the entry must not appear in the saved file's text.
            Assert.DoesNotContain("<contract", File.ReadAllText(fileName))

            ' the right password gives the archive back
            answerPassword("Tr0ub4dor&3")
            ' A new info with no key forces decryptFromFile to ask for the password, which the
            ' watcher armed above answers.
            Dim opened As ZipArchive = decryptFromFile(newFile(fileName))
            Using r As New StreamReader(opened.GetEntry("contract.xml").Open())
                Assert.Equal("<contract id=""c1""/>", r.ReadToEnd)
            End Using

            ' a wrong one is refused: the error box says so, and Cancel gives no archive
            Dim shownError As String = Nothing
            ' This password differs from the saved one only in the case of its first letter, so
            ' the test also proves the comparison is case-sensitive.
            answerPassword("tr0ub4dor&3")
            ' Both watchers are armed before decryptFromFile. Each timer stops after its first
            ' match, so the password watcher answers the dialog and this one takes the error box
            ' that follows.
            whenShown(Function(f) f.Text = "File open error",
                      Sub(f)
                          ' Joining every label's text with "|" means the equality check at the
                          ' end also fails if the box holds more than one label with text.
                          shownError = String.Join("|", f.Controls.OfType(Of Label).Select(Function(l) l.Text))
                          f.Controls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
                      End Sub)
            ' Cancel on the error box must make decryptFromFile return Nothing instead of an
            ' archive.
            Assert.Null(decryptFromFile(newFile(fileName)))
            Assert.Equal("Incorrect password.", shownError)
        Finally
            ' The shared global is cleared, so later tests do not see this test's file info.
            encryptionFileInfo = Nothing
            File.Delete(fileName)
        End Try
    End Sub

    <Fact>
    Public Sub internalPasswordFileOpensWithoutAskingOne()
        Dim fileName As String = Path.Combine(Path.GetTempPath, "securityTests-" & Guid.NewGuid.ToString("N") & ".pzc")
        ' True asks for the internal certificate, which the user store must hold before the
        ' dialog's internal-password option can use it.
        Dim internal As X509Certificate2 = createCertificate(True)
        saveCertificateInStore(internal)
        Try
            ' "Use internal password", its warning answered OK: the file is locked with the internal certificate
            encryptionFileInfo = newFile(fileName)
            showNewPassword(encryptionFileInfo, Sub(f)
                                                    ' The warning appears while the check box's click is
                                                    ' being handled, so its watcher has to be armed
                                                    ' before that click.
                                                    whenShown(Function(w) w.Text = "Password warning", Sub(w) w.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick())
                                                    ' The check box has no designer member of its own,
                                                    ' so it is found by its caption among the input
                                                    ' panel's child controls.
                                                    Dim box = DirectCast(member(f, "C1InputPanel1"), Control).Controls.OfType(Of CheckBox).First(Function(c) c.Text = "Use internal password")
                                                    ' OnClick is the check box's own click path: it
                                                    ' toggles Checked and raises Click, as a mouse click
                                                    ' would. Setting Checked alone would not raise
                                                    ' Click.
                                                    GetType(CheckBox).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
                                                    button(f, "Save").PerformClick()
                                                End Sub)
            Assert.Equal(enumEncryptionType.internalProtectedCertificate, encryptionFileInfo.encryptionType)
            ' This info was given no zipArchive, and the open below expects an archive with no
            ' entries.
            Assert.True(save())

            ' no password dialog: the key container opens it
            Dim asked As Boolean = False
            ' This guard catches either form the open could show. Disposing that form closes it,
            ' so the test cannot hang waiting for an answer, and the flag records that a form
            ' appeared.
            Dim guard = whenShown(Function(f) TypeOf f Is formPasswordOpenFile OrElse f.Text = "File open error",
                                  Sub(f)
                                      asked = True
                                      f.Dispose()
                                  End Sub)
            Dim opened As ZipArchive = decryptFromFile(newFile(fileName))
            ' The guard is disposed in case nothing matched; otherwise its timer would keep
            ' polling into later tests.
            guard.Dispose()
            Assert.False(asked)
            Assert.NotNull(opened)
            Assert.Empty(opened.Entries)
        Finally
            encryptionFileInfo = Nothing
            File.Delete(fileName)
            ' The store name is built from keyFriendlyName in the current user's location, so
            ' removing the certificate here leaves that store as it was before the test.
            Using store As New X509Store(keyFriendlyName & " certificate store", StoreLocation.CurrentUser)
                store.Open(OpenFlags.ReadWrite)
                store.Remove(internal)
            End Using
        End Try
    End Sub

    <Fact>
    Public Sub newPasswordNeedsTheSameRetypedPassword()
        ' The file name is never written to, because this test only checks the dialog's buttons.
        Dim efi = newFile("unused.pzc")
        Dim okWhenDifferent As Boolean = True, okWhenSame As Boolean = False
        Dim frm = showNewPassword(efi, Sub(f)
                                           input(f, "password").Text = "first"
                                           ' The retyped text has the same letters as the password
                                           ' in another order, so only an exact match may enable
                                           ' Save.
                                           input(f, "retypePassword").Text = "frist"
                                           okWhenDifferent = button(f, "Save").Enabled
                                           input(f, "retypePassword").Text = "first"
                                           okWhenSame = button(f, "Save").Enabled
                                           ' Cancel closes while the boxes still differ
                                           input(f, "retypePassword").Text = "firs"
                                           button(f, "Cancel").PerformClick()
                                       End Sub)
        Assert.False(okWhenDifferent)
        Assert.True(okWhenSame)
        Assert.True(frm.Cancelled)
        ' A cancelled dialog must leave the file info without a key.
        Assert.Null(efi.key)
    End Sub

    <Fact>
    Public Sub generatedPasswordsFollowTheirKind()
        Dim strange As String = Nothing, memorable As String = Nothing
        showNewPassword(newFile("unused.pzc"), Sub(f)
                                                   ' The generator buttons are read through the same
                                                   ' reflection helper, and each one writes its result
                                                   ' into the password box.
                                                   DirectCast(member(f, "rbGenerateStrangePassword"), C1.Win.Ribbon.RibbonButton).PerformClick()
                                                   strange = input(f, "password").Text
                                                   DirectCast(member(f, "rbGenerateMemorablePassword"), C1.Win.Ribbon.RibbonButton).PerformClick()
                                                   memorable = input(f, "password").Text
                                                   button(f, "Cancel").PerformClick()
                                               End Sub)
        ' sixteen letters, digits and symbols without look-alikes; three capitalised words and two digits
        Assert.Matches("^[A-HJ-NP-Za-km-z2-9!@#$%&*?+\-=_]{16}$", strange)
        ' A memorable password has the shape "RiverStoneBlue42": three capitalised words, then two
        ' digits. The strange pattern above leaves out I, O, l, 0 and 1, the characters that are
        ' easy to mistake for one another.
        Assert.Matches("^([A-Z][a-z]+){3}[0-9]{2}$", memorable)
    End Sub

    <Fact>
    Public Sub createdCertificateHasItsSubjectAndIsListed()
        ' False asks for the external certificate, the kind that the list below marks as external.
        Dim x509 As X509Certificate2 = createCertificate(False)
        Try
            Assert.StartsWith("CN=Self signed CA, OU=JalnoVex Contractor, O=JalnoVex Inc., C=US, SERIALNUMBER=20", x509.Subject)
            ' The subject ends with an MD5 of the user name: My.User.Name when it has a value, and
            ' Environment.UserName when it is empty.
            Assert.EndsWith(", CN=UserHash" & Md5FromString(If(String.IsNullOrEmpty(My.User.Name), Environment.UserName, My.User.Name)), x509.Subject)
            ' A subject equal to its issuer shows that the certificate is self-signed.
            Assert.Equal(x509.Subject, x509.Issuer)
            Assert.Equal(RSAkeyLength, x509.PublicKey.Key.KeySize)
            ' the certificate's key is the application's key container
            Using rsa = getRSACryptoServiceProvider(applicationKeyContainerName, RSAkeyLength)
                ' Equal moduli mean the certificate's public key is the same key pair that the
                ' application's key container holds.
                Assert.Equal(rsa.ExportParameters(False).Modulus, DirectCast(x509.PublicKey.Key, Security.Cryptography.RSA).ExportParameters(False).Modulus)
            End Using

            saveCertificateInStore(x509)
            ' After the save, getCertificateList(False) must list the certificate with the
            ' "(external)" friendly-name suffix, while the True list must leave it out.
            Assert.Contains(getCertificateList(False), Function(c) c.thumbprint = x509.Thumbprint AndAlso c.friendlyName = "JalnoVex Contractor (external)")
            Assert.DoesNotContain(getCertificateList(True), Function(c) c.thumbprint = x509.Thumbprint)
        Finally
            ' The certificate is removed from the current user's store even when an assertion
            ' fails, so no test certificate is left behind.
            Using store As New X509Store(keyFriendlyName & " certificate store", StoreLocation.CurrentUser)
                store.Open(OpenFlags.ReadWrite)
                store.Remove(x509)
            End Using
        End Try
    End Sub

End Class
