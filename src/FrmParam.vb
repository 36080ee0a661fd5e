' Edits the SMTP mail settings held in shared values, loading them into the controls through
' MoveVersScreen and writing them back in Sauvegarde. Sauvegarde saves under NomRegKey and, when a
' configuration name is typed or picked, also under NomRegKey followed by a backslash and that
' name. Picking a name in CmbConfig reads that path back and refreshes the screen. Whether saving
' hides the form or ends the program depends on Form1.Encours.
Imports SendMailV3.SendMailV3

Public Class frmParam
    Private Secure As Boolean
    ''' <summary>
    ''' With FermeFenetre False the settings are saved but the form stays open, as the test button
    ''' needs. A non-numeric port makes CInt throw, so nothing is saved and the Catch shows the
    ''' message. RegTimeOut and SecureSmtp are already assigned when a validation check returns
    ''' early.
    ''' </summary>
    Private Sub Sauvegarde(Optional ByVal FermeFenetre As Boolean = True)
        Try
            RegTimeOut = CInt(NumericUpDown.Value)
            If ChkSecure.Checked = True Then
                SecureSmtp = True
                ' The user name needs at least five characters, so "abcd" is rejected and "abcde"
                ' accepted.
                If TxtUser.TextLength < 5 Then
                    MsgBox("Nom utilisateur obligatoire")
                    Return
                End If
                If TxtMp1.TextLength < 1 Then
                    MsgBox("Mot de passe obligatoire")
                    Return
                End If
                If TxtMp1.Text <> TxtMp2.Text Then
                    MsgBox("Les mots de passe sont différent")
                    Return
                End If
            Else
                SecureSmtp = False
            End If
            ServeurSmtp = ServeurTxt.Text
            PortSmtp = CInt(PortTxt.Text)
            UserName = TxtUser.Text
            UserPW = TxtMp1.Text
            MailDeTest = TxtMail.Text
            UseSSL = ChkSSL.Checked

            ChkCertificateRevocation = ChkCertifRevo.Checked
            TestNoMail = ChkTest.Checked

            ' The default path is always written, so the last saved configuration also becomes the
            ' default.
            SauveRegistre(NomRegKey)
            If CmbConfig.Text.Length > 0 Then
                SauveRegistre(NomRegKey & "\" & CmbConfig.Text)
            End If

            If FermeFenetre = True Then
                ' When Form1 is running, the form is only hidden so it can be shown again.
                ' Otherwise Close raises FormClosed, which closes Form1, and End then stops the
                ' whole program.
                If Form1.Encours Then
                    Me.Hide()
                Else
                    Me.Close()
                    End
                End If
            End If
        Catch ex As Exception
            MsgBox("Sauvegarde Erreur : " & ex.Message)
        End Try
    End Sub
    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Sauvegarde()
    End Sub
    Private Sub BtnTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnTest.Click
        ' The test send runs whatever the answer. The user and address come from the screen, but
        ' the other settings come from the shared values, which are only updated if the user
        ' saves.
        If MsgBox("Voulez sauvegarder vos paramètres avant de faire le test d'envoi", vbQuestion + vbYesNo) = vbYes Then
            Sauvegarde(False)
        End If
        ' The test address is joined to a display name with a tab.
        If Form1.SendMailTest(TxtUser.Text, TxtMail.Text & vbTab & "EssaiNom", False, "") Then
            MsgBox("Voir résultat envoi")
        Else
            MsgBox("Erreur envoi")
        End If
        If Form1.Encours = False Then
            Try
                Form1.Show()
            Catch ex As Exception
                MsgBox("BtnTest_Click Erreur " & ex.Message)
            End Try
        End If
    End Sub
    Private Sub ChkSecure_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkSecure.CheckedChanged
        Try
            GrpUserMP.Enabled = ChkSecure.Checked
            TxtUser.Enabled = ChkSecure.Checked
            TxtMp1.Enabled = ChkSecure.Checked
            TxtMp2.Enabled = ChkSecure.Checked
        Catch ex As Exception
            MsgBox("ChkSecure_CheckedChanged Erreur : " & ex.Message)
        End Try
    End Sub
    Private Sub MoveVersScreen()
        Try
            ServeurTxt.Text = ServeurSmtp
            PortTxt.Text = CStr(PortSmtp)
            Secure = SecureSmtp
            ChkSecure.Checked = SecureSmtp
            ChkCertifRevo.Checked = ChkCertificateRevocation
            ChkTest.Checked = TestNoMail
            ChkSSL.Checked = UseSSL
            TxtUser.Text = UserName
            TxtMp1.Text = UserPW
            TxtMp2.Text = UserPW
            TxtMail.Text = MailDeTest
        Catch ex As Exception
            MsgBox("FrmParam_Click Erreur : " & ex.Message)
        End Try
    End Sub
    Private Sub FrmParam_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Version As String
        Dim TempConfig() As String
        Try
            ' A failure here is reported, and the screen fill and configuration list still go
            ' ahead.
            Version = My.Application.Info.Version.ToString
            Text = "Envoi de Mail par programme V" + Version
            NumericUpDown.Value = RegTimeOut
        Catch ex As Exception
            MsgBox("FrmParam_Load1 Erreur : " & ex.Message)
        End Try
        ' Filling the check boxes raises their CheckedChanged handlers, so a stored revocation
        ' setting shows its warning during load.
        Call MoveVersScreen()
        TempConfig = LectureClefRegistre(NomRegKey)
        For Each element In TempConfig
            CmbConfig.Items.Add(element)
        Next

        ' LoadParameEnCour is cleared only after the screen and list are filled, so the ChkTest
        ' warning is held back for as long as it is set.
        LoadParameEnCour = False
    End Sub

    Private Sub FrmParam_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Form1.Close()
    End Sub

    Private Sub Txt_Select(ByVal sender As Object, ByVal e As System.EventArgs) Handles ServeurTxt.Click, PortTxt.Click, TxtUser.Click, TxtMp1.Click, TxtMp2.Click, ServeurTxt.GotFocus, PortTxt.GotFocus, TxtUser.GotFocus, TxtMp1.GotFocus, TxtMp2.GotFocus
        ' Uses late binding on sender, which works only for controls that have SelectAll.
        sender.SelectAll()
    End Sub

    Private Sub ChkCertifRevo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkCertifRevo.CheckedChanged
        If ChkCertifRevo.Checked Then
            MsgBox("ATTENTION n'utiliser que si le message suivant est affiché :" & vbCrLf & "La fonction de révocation n’a pas pu vérifier la révocation du certificat")
        End If
    End Sub

    Private Sub CmbConfig_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbConfig.SelectedIndexChanged
        ' Loads the chosen configuration into the shared values and then redraws every control
        ' from them.
        LectureRegistre(NomRegKey + "\" & sender.text)
        Call MoveVersScreen()
    End Sub

    Private Sub ChkTest_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChkTest.CheckedChanged

        If sender.Checked And Not LoadParameEnCour Then
            MsgBox("ATTENTION cocher cette case bloque l'envoi des mails")
        End If
    End Sub
End Class
