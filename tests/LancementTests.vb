''' <summary>
''' The built program started with a batch file, after the settings were saved by the parameters
''' window's OK: the peer asks for the user name and password saved there.
''' </summary>
Public Class LancementTests
    Implements IClassFixture(Of LancementTests.Execution)

    ''' <summary>
    ''' xUnit builds this fixture once for the class, so the program runs once and all four tests
    ''' read the same peer and the same HOME.
    ''' </summary>
    Public Class Execution
        ''' <summary>
        ''' Because a password is given, the peer advertises AUTH PLAIN and refuses MAIL FROM until
        ''' these exact credentials are sent.
        ''' </summary>
        Public ReadOnly Peer As New SmtpPeer("expediteur@sendmail.example", "Secret-42")
        Public ReadOnly Maison As String
        Public Sub New()
            ' The parameters window's OK writes the settings. Programme then copies the Mono
            ' registry into a HOME of its own, so the started program reads them there.
            EffaceRegistre()
            Fenetre(Sub(F)
                        Dim P = FenetreParametres()
                        Remplit(P, "127.0.0.1", Peer.Port, "expediteur@sendmail.example", "Secret-42", "Secret-42")
                        P.BtnOK.PerformClick()
                    End Sub)
            Dim PJ = Path.Combine(Dossier, "facture.txt")
            File.WriteAllText(PJ, "Facture")
            ' The wait ends at three messages: the two batch mails plus the log mail sent to
            ' support.
            Maison = Programme(Lot(<SendMailV3 Expediteur="ventes@sendmail.example" Attente="1" DeletePJ="False" TimeOut="20">
                                       <Mail Objet="Premier" BodyHtml="True" AccuseRecep="True">
                                           <Texte><Ligne>&lt;b&gt;Bonjour&lt;/b&gt;</Ligne><Ligne>Suite</Ligne></Texte>
                                           <Destinataires>
                                               <Destinataire Nom="Jean Dupont" Adresse="jean@sendmail.example"/>
                                               <Destinataire Nom="Marie Durand" Adresse="marie@sendmail.example"/>
                                           </Destinataires>
                                           <DestinataireCC>copie@sendmail.example</DestinataireCC>
                                           <PiecesJointes><PJ><%= PJ %></PJ></PiecesJointes>
                                       </Mail>
                                       <%= Mail("Second", "paul@sendmail.example") %>
                                   </SendMailV3>), Peer, 3)
        End Sub
    End Class
    Private ReadOnly Lancement As Execution
    ''' <summary>
    ''' xUnit passes the shared Execution instance here.
    ''' </summary>
    Public Sub New(ByVal Lancement As Execution)
        Me.Lancement = Lancement
    End Sub

    <Fact>
    Public Sub LigneDeCommande_EnvoieChaqueMailDuLot()
        Dim Mails = Lancement.Peer.Messages()
        Assert.Equal({"Premier", "Second"}, Mails.Take(2).Select(Function(m) m.Subject))
        Dim Premier = Mails(0)
        Assert.Equal("ventes@sendmail.example", Premier.From.Mailboxes.Single().Address)
        Assert.Equal("Jean Dupont jean@sendmail.example|Marie Durand marie@sendmail.example|Client paul@sendmail.example",
                     String.Join("|", Mails.Take(2).SelectMany(Function(m) m.To.Mailboxes).Select(Function(m) m.Name & " " & m.Address)))
        Assert.Equal("copie@sendmail.example", Premier.Cc.Mailboxes.Single().Address)
        ' The escaped &lt;b&gt; in the batch becomes a literal <b> tag. Each Ligne ends with vbLf,
        ' which leaves a trailing empty item after the split.
        Assert.Equal({"<b>Bonjour</b>", "Suite", ""}, Premier.HtmlBody.Split(vbLf))
        Assert.Equal("Facture", CType(Premier.Attachments.Single(), MimeKit.TextPart).Text)
        ' AccuseRecep="True" adds both receipt headers to Premier; Second has no such attribute
        ' and gets neither.
        Assert.Equal("""VENTES"" <ventes@sendmail.example>", Premier.Headers("Return-Receipt-To"))
        Assert.Contains("<ventes@sendmail.example>", Premier.Headers("Disposition-Notification-To"))
        Assert.Null(Mails(1).Headers("Disposition-Notification-To"))
    End Sub

    <Fact>
    Public Sub JournalEnvoyeAuSupportDepuisLeNomUtilisateur()
        ' The third message is the log. Its From is the user name saved in the window, not the
        ' batch's Expediteur.
        Dim Support = Lancement.Peer.Messages()(2)
        Assert.Equal("Envoi log par Mail", Support.Subject)
        Assert.Equal("expediteur@sendmail.example", Support.From.Mailboxes.Single().Address)
        Assert.Equal("support@sendmail.example", Support.To.Mailboxes.Single().Address)
        Dim Journal = CType(Support.Attachments.Single(), MimeKit.TextPart)
        Assert.Matches("^SendMailV3_\d+\.XML$", Journal.FileName)
        Assert.Contains("Resultat=(OK)", Journal.Text)
    End Sub

    <Fact>
    Public Sub Identification_AvecLeNomEtLeMotDePasseSauves()
        ' The peer adds one entry per AUTH PLAIN command. Two are expected for the three messages,
        ' each with the saved user name and password.
        Assert.Equal({"expediteur@sendmail.example Secret-42", "expediteur@sendmail.example Secret-42"}, Lancement.Peer.Identifications)
    End Sub

    <Fact>
    Public Sub JournalXML_TientChaqueMailAvecSonResultat()
        ' HOME, TMPDIR and Tmp all point at Maison, so the log file is looked for there, and
        ' Single requires exactly one.
        Dim Journal = XDocument.Load(Directory.GetFiles(Lancement.Maison, "SendMailV3_*.XML").Single())
        Dim Mails = Journal.Root.Element("Mails").Elements("Mail").ToList()
        ' The first text node of each Mail element ends with its recipient addresses joined by ",
        ' ".
        Assert.EndsWith("Envoi mail à jean@sendmail.example, marie@sendmail.example", Mails(0).Nodes.OfType(Of XText).First().Value)
        Assert.EndsWith("Envoi mail à paul@sendmail.example", Mails(1).Nodes.OfType(Of XText).First().Value)
        For Each Envoye In Mails.Take(2)
            Assert.EndsWith("Resultat=(OK)", Envoye.Elements("Msg").Last().Value)
        Next
    End Sub
End Class
