Imports SendMailV3.SendMailV3
Imports Microsoft.Win32

''' <summary>The parameters window and the settings in the registry.</summary>
Public Class ParametresTests
    ''' <summary>
    ''' Each test starts with neither the program key nor the old Elletia key.
    ''' </summary>
    Public Sub New()
        EffaceRegistre()
    End Sub

    <Fact>
    Public Sub OK_SauveCeQueLectureRegistreRelit_LesControlesLaissentLeRegistre()
        Fenetre(Sub(F)
                    Dim P = FenetreParametres()
                    Remplit(P, "smtp.sendmail.example", "587", "utilisateur", "Secret-42", "Secret-42")
                    P.ChkSSL.Checked = True
                    P.NumericUpDown.Value = 30
                    P.TxtMail.Text = "test@sendmail.example"
                    P.BtnOK.PerformClick()
                    ' The window is shown again so the refused cases can use the same instance.
                    P.Show()
                    ' Each pair holds a port, user name and two passwords, with the expected
                    ' message prefix. A user name that is too short, an empty password, unequal
                    ' passwords and a non-numeric port must each give exactly one box.
                    For Each Refus In {({"25", "util", "Autre-1", "Autre-1"}, "Nom utilisateur obligatoire"),
                                       ({"25", "autreuser", "", ""}, "Mot de passe obligatoire"),
                                       ({"25", "autreuser", "Autre-1", "Autre-2"}, "Les mots de passe sont différent"),
                                       ({"vingt", "autreuser", "Autre-1", "Autre-1"}, "Sauvegarde Erreur : ")}
                        Boites.Clear()
                        Remplit(P, "autre.sendmail.example", Refus.Item1(0), Refus.Item1(1), Refus.Item1(2), Refus.Item1(3))
                        P.BtnOK.PerformClick()
                        Assert.StartsWith(Refus.Item2, Boites.Single())
                    Next
                End Sub)
        ' The refused OKs must have left the registry as the first OK wrote it, with the server
        ' unchanged despite being retyped.
        LectureRegistre(CleProgramme)
        Assert.Equal({"smtp.sendmail.example", "587", "True", "True", "30", "utilisateur", "Secret-42", "test@sendmail.example"},
                     New String() {ServeurSmtp, PortSmtp, SecureSmtp, UseSSL, RegTimeOut, UserName, UserPW, MailDeTest})
    End Sub

    <Fact>
    Public Sub Configuration_NommeeEstListeeEtChoisieRemplitLEcran()
        Fenetre(Sub(F)
                    Dim P = FenetreParametres()
                    Remplit(P, "bureau.sendmail.example", "465", "bureauuser", "Bureau-1", "Bureau-1")
                    ' A name in CmbConfig saves these values as a named configuration. The later
                    ' OK with an empty name saves only the current settings.
                    P.CmbConfig.Text = "bureau"
                    P.BtnOK.PerformClick()
                    P.Show()
                    Remplit(P, "maison.sendmail.example", "25", "maisonuser", "Maison-2", "Maison-2")
                    P.CmbConfig.Text = ""
                    P.BtnOK.PerformClick()
                End Sub)
        ' A second Fenetre runs on a new thread, with new default instances whose Load reads the
        ' registry again.
        Fenetre(Sub(F)
                    Dim P = FenetreParametres()
                    ' Only the named configuration is listed, while the screen shows the last
                    ' saved, unnamed settings.
                    Assert.Equal({"bureau"}, P.CmbConfig.Items.Cast(Of String))
                    Assert.Equal("maison.sendmail.example", P.ServeurTxt.Text)
                    P.CmbConfig.SelectedIndex = 0
                    Assert.Equal({"bureau.sendmail.example", "465", "bureauuser", "Bureau-1", "Bureau-1"},
                                 {P.ServeurTxt.Text, P.PortTxt.Text, P.TxtUser.Text, P.TxtMp1.Text, P.TxtMp2.Text})
                End Sub)
    End Sub

    <Fact>
    Public Sub AncienneCle_LueEtCopieeSeulementQuandElleAUnServeur()
        ' With an empty registry the server reads as AUCUN, and no Serveur value is written to the
        ' program key.
        Fenetre(Sub(F) Assert.Equal("AUCUN", ServeurSmtp))
        Using Cle = Registry.CurrentUser.OpenSubKey(CleProgramme)
            Assert.Null(Cle.GetValue("Serveur"))
        End Using
        Using Ancienne = Registry.CurrentUser.CreateSubKey("Software\Elletia\SendMail")
            Ancienne.SetValue("Serveur", "ancien.sendmail.example")
            Ancienne.SetValue("Port", "2526")
        End Using
        ' Once the old key holds a server, it is read and copied into the program key.
        Fenetre(Sub(F) Assert.Equal({"ancien.sendmail.example", "2526"}, New String() {ServeurSmtp, PortSmtp}))
        Using Cle = Registry.CurrentUser.OpenSubKey(CleProgramme)
            Assert.Equal({"ancien.sendmail.example", "2526"}, New String() {Cle.GetValue("Serveur"), Cle.GetValue("Port")})
        End Using
    End Sub
End Class
