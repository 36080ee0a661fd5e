Imports SendMailV3.SendMailV3

''' <summary>Batches sent from the menus of a running program, against the peer.</summary>
Public Class EnvoiTests
    ''' <summary>
    ''' EffaceRegistre removes both the program's key tree and the older Elletia tree before each
    ''' test, so the Load run by Fenetre finds no settings left by an earlier test.
    ''' </summary>
    Public Sub New()
        EffaceRegistre()
    End Sub

    <Fact>
    Public Sub OuvrirFichier_EnvoieDepuisLePremierMailMemeApresUnArretEtSansDeclarationXML()
        Using Peer As New SmtpPeer()
            ' Refus maps a bare address to the reply its RCPT gets. This 5xx reply makes the first
            ' batch stop at its first mail, A1, so the resume menu shows.
            Peer.Refus("panne@sendmail.example") = "554 5.7.1 Relay access denied"
            Parametres(Peer.Port)
            Dim PJ = Path.Combine(Dossier, "piece.txt")
            File.WriteAllText(PJ, "piece jointe")
            ' Lot writes through XElement.Save, which puts an XML declaration first, and Attente 0
            ' leaves no wait between mails.
            Dim Arrete = Lot(0, Mail("A1", "panne@sendmail.example"), Mail("A2", "client@sendmail.example"))
            Dim Nouveau = Path.Combine(Dossier, "sans-declaration.xml")
            ' XElement.ToString writes no XML declaration, unlike the first batch. DeletePJ is
            ' True here, so the attachment file is expected to be gone once the batch is sent
            ' (checked below).
            File.WriteAllText(Nouveau, <SendMailV3 Expediteur="expediteur@sendmail.example" Attente="0" DeletePJ="True">
                                           <Mail Objet="B1"><Destinataires><Destinataire Adresse="client@sendmail.example"/></Destinataires>
                                               <PiecesJointes><PJ><%= PJ %></PJ></PiecesJointes></Mail>
                                           <%= Mail("B2", "client@sendmail.example") %>
                                       </SendMailV3>.ToString())
            Fenetre(Sub(F)
                        Ouvre(F, Arrete)
                        ' The first batch stops at A1 and offers a resume. The test opens a new
                        ' batch instead, which must start at its own first mail, B1, and not at
                        ' the stopped position.
                        Assert.True(F.RepriseEnvoiToolStripMenuItem.Visible)
                        Ouvre(F, Nouveau)
                    End Sub)
            ' A1 was refused and A2 was never tried, so the peer holds only the second batch.
            Assert.Equal({"B1", "B2"}, Peer.Objets())
            ' The attachment goes out under its bare file name, not the full path under Dossier.
            Assert.Equal("piece.txt", Peer.Messages()(0).Attachments.Single().ContentDisposition.FileName)
            Assert.False(File.Exists(PJ))
        End Using
    End Sub

    <Fact>
    Public Sub StopEnvoi_ConfirmeArreteApresLeMailEnCours_RepriseEnvoieLesMailsRestants()
        Using Peer As New SmtpPeer()
            Parametres(Peer.Port)
            ' Attente 1 leaves a gap between mails, so the 100 ms timer can see exactly one
            ' message at the peer and click Stop before M2 goes out.
            Dim Fichier = Lot(1, Mail("M1", "a@sendmail.example"), Mail("M2", "b@sendmail.example"), Mail("M3", "c@sendmail.example"))
            Fenetre(Sub(F)
                        Dim Clique = False
                        ' ATick runs on every timer tick. Clique keeps it to a single click after
                        ' the count first reaches 1.
                        ATick = Sub()
                                    If Not Clique AndAlso Peer.Messages().Count = 1 Then
                                        Clique = True
                                        F.StopEnvoiToolStripMenuItem.PerformClick()
                                    End If
                                End Sub
                        Ouvre(F, Fichier)
                        ' Reponse is still Yes from Fenetre, so the question is confirmed and
                        ' sending stops after M1.
                        Assert.Equal({"M1"}, Peer.Objets())
                        Assert.Equal({"Voulez vous vraiment arréter l'envoi des mails"}, Boites)
                        Assert.Equal("Stop envoi par le menu, au mail numéro 1", Noeuds(F).Last().Text)
                        Assert.True(F.RepriseEnvoiToolStripMenuItem.Visible)
                        ' Resume sends M2 and M3. Fenetre returns only after this, so the final
                        ' check sees all three.
                        F.RepriseEnvoiToolStripMenuItem.PerformClick()
                    End Sub)
            Assert.Equal({"M1", "M2", "M3"}, Peer.Objets())
        End Using
    End Sub

    <Fact>
    Public Sub StopEnvoi_RefuseLEnvoiContinueSansReposerLaQuestion()
        Using Peer As New SmtpPeer()
            Parametres(Peer.Port)
            Dim Fichier = Lot(1, Mail("M1", "a@sendmail.example"), Mail("M2", "b@sendmail.example"), Mail("M3", "c@sendmail.example"))
            Fenetre(Sub(F)
                        Reponse = DialogResult.No
                        ATick = Sub()
                                    ' Repond records a box's text in Boites before calling ATick
                                    ' in the same tick. So once the No-answered question appears,
                                    ' Boites.Count is 1 and the click is never repeated.
                                    If Peer.Messages().Count = 1 AndAlso Boites.Count = 0 Then F.StopEnvoiToolStripMenuItem.PerformClick()
                                End Sub
                        Ouvre(F, Fichier)
                        ' A single text in Boites shows the question came once, though M2 and M3
                        ' were still sent.
                        Assert.Equal({"Voulez vous vraiment arréter l'envoi des mails"}, Boites)
                        Assert.Equal("Fin de procédure", Noeuds(F).Last().Text)
                    End Sub)
            Assert.Equal({"M1", "M2", "M3"}, Peer.Objets())
        End Using
    End Sub

    <Fact>
    Public Sub Envoi_DestinataireRefuseContinue_EchecArreteEtRepriseAuMailEnEchec()
        Using Peer As New SmtpPeer()
            ' Three refusal kinds: 550 for an unknown user, 450 for a missing domain, and 554 for
            ' a relay failure on the mail with the attachment.
            Peer.Refus("inconnu@sendmail.example") = "550 5.1.1 <inconnu@sendmail.example>: Recipient address rejected: User unknown"
            Peer.Refus("absent@sendmail.example") = "450 4.1.2 <absent@sendmail.example>: Recipient address rejected: Domain not found"
            Peer.Refus("panne@sendmail.example") = "554 5.7.1 Relay access denied"
            Parametres(Peer.Port)
            Dim PJ = Path.Combine(Dossier, "releve.txt")
            File.WriteAllText(PJ, "releve")
            Dim Fichier = Lot(<SendMailV3 Expediteur="expediteur@sendmail.example" Attente="0" DeletePJ="True">
                                  <%= Mail("M1", "a@sendmail.example") %><%= Mail("M2", "inconnu@sendmail.example") %><%= Mail("M3", "absent@sendmail.example") %>
                                  <Mail Objet="M4"><Destinataires><Destinataire Adresse="panne@sendmail.example"/></Destinataires>
                                      <PiecesJointes><PJ><%= PJ %></PJ></PiecesJointes></Mail>
                                  <%= Mail("M5", "b@sendmail.example") %>
                              </SendMailV3>)
            Fenetre(Sub(F)
                        Ouvre(F, Fichier)
                        Dim Mails = Noeuds(F)
                        Assert.Equal({"M1"}, Peer.Objets())
                        ' M2 and M3 turn red but sending goes on. M4 turns red too, and its last
                        ' line marks the send error that stops the batch before M5.
                        Assert.Equal({False, True, True, True}, Mails.Take(4).Select(Function(n) n.BackColor = Color.Red))
                        Assert.Equal("ErreurSend=True", Lignes(Mails(3)).Last())
                        Assert.True(F.RepriseEnvoiToolStripMenuItem.Visible)
                        ' Once the refusal is removed, resuming must restart at M4, the mail that
                        ' failed, and then go on to M5.
                        Peer.Refus.Remove("panne@sendmail.example")
                        F.RepriseEnvoiToolStripMenuItem.PerformClick()
                    End Sub)
            Assert.Equal({"M1", "M4", "M5"}, Peer.Objets())
            ' Messages()(1) is M4, delivered on the retry with its attachment.
            Assert.Equal("releve.txt", Peer.Messages()(1).Attachments.Single().ContentDisposition.FileName)
        End Using
    End Sub

    <Fact>
    Public Sub ModeTest_RienNArriveAuServeur()
        Using Peer As New SmtpPeer()
            ' Test:=True saves TestNoMail, so each mail node reports it was not sent because of
            ' the settings, and the peer gets no DATA at all.
            Parametres(Peer.Port, Test:=True)
            Dim Fichier = Lot(0, Mail("M1", "a@sendmail.example"), Mail("M2", "b@sendmail.example"))
            Fenetre(Sub(F)
                        Ouvre(F, Fichier)
                        For Each Noeud In Noeuds(F).Take(2)
                            Assert.Contains("Resultat=(Pas d'envoi du mail en raison du paramètrage)", Lignes(Noeud))
                        Next
                    End Sub)
            Assert.Empty(Peer.Messages())
        End Using
    End Sub

    <Fact>
    Public Sub EnvoiMailDeTest_LivreLeDiagnosticALAdresseDeTest()
        Using Peer As New SmtpPeer()
            ' Nothing is saved beforehand. The server and port are typed into the parameters
            ' window, and the test mail goes to TxtMail.
            Fenetre(Sub(F)
                        Dim P = FenetreParametres()
                        P.ServeurTxt.Text = "127.0.0.1"
                        P.PortTxt.Text = Peer.Port
                        P.TxtMail.Text = "test@sendmail.example"
                        P.BtnTest.PerformClick()
                        ' The first box asks whether to save before the test and is answered Yes.
                        ' The second announces the result.
                        Assert.Equal({"Voulez sauvegarder vos paramètres avant de faire le test d'envoi", "Voir résultat envoi"}, Boites)
                    End Sub)
            Dim Essai = Peer.Messages().Single()
            Assert.Equal("Essai envoi Mail par SendMailV3", Essai.Subject)
            Assert.Equal("EssaiNom test@sendmail.example", String.Join(" ", Essai.To.Mailboxes.Select(Function(m) m.Name & " " & m.Address)))
            ' Lines of the diagnostic body are separated by vbLf.
            Assert.Contains("Serveur SMTP=127.0.0.1" & vbLf & "PortSmtp=" & Peer.Port & vbLf, Essai.TextBody)
        End Using
    End Sub
End Class
