Imports System.Threading
Imports Microsoft.Win32
Imports SendMailV3.SendMailV3

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: each test's window work runs on a thread of its own, so that it gets new
''' default instances of Form1 and frmParam (the program's own Load then reads the settings); a timer
''' there answers Reponse (Yes unless a test sets it) to each message box, keeping its text, and fills
''' the file dialog with FichierAOuvrir. Programme starts the built program as a user does.
''' </summary>
Friend Module Banc
    Public Const CleProgramme As String = "Software\Bravitor\SendMailV3"
    Public ReadOnly Dossier As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "lots")).FullName
    Public ReadOnly Boites As New List(Of String)
    Public FichierAOuvrir As String
    Public ATick As Action
    Public Reponse As DialogResult
    Private ReadOnly Repondus As New HashSet(Of Form)

    ''' <summary>The parameters window of this thread (its default instance), shown.</summary>
    Public Function FenetreParametres() As Global.SendMailV3.frmParam
        Dim P = Global.SendMailV3.My.MyProject.Forms.frmParam
        P.Show()
        Return P
    End Function
    Public Sub EffaceRegistre()
        Registry.CurrentUser.DeleteSubKeyTree("Software\Bravitor", False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\Elletia", False)
    End Sub
    ''' <summary>Shows Form1 as a running program does (Encours set), then runs Corps beside it.</summary>
    Public Sub Fenetre(ByVal Corps As Action(Of Global.SendMailV3.Form1))
        Dim Erreur As Exception = Nothing
        Boites.Clear()
        FichierAOuvrir = Nothing
        ATick = Nothing
        Reponse = DialogResult.Yes
        Dim Fil As New Thread(Sub()
                                  Dim Minuterie As New Windows.Forms.Timer With {.Interval = 100}
                                  AddHandler Minuterie.Tick, AddressOf Repond
                                  Minuterie.Start()
                                  Try
                                      Dim F = Global.SendMailV3.My.MyProject.Forms.Form1
                                      F.Encours = True
                                      F.Show()
                                      Corps(F)
                                  Catch ex As Exception
                                      Erreur = ex
                                  End Try
                                  Minuterie.Dispose()
                                  For Each Ouvert In Application.OpenForms.Cast(Of Form).ToList()
                                      Ouvert.Dispose()
                                  Next
                              End Sub)
        Fil.SetApartmentState(ApartmentState.STA)
        Fil.Start()
        Fil.Join()
        If Erreur IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Erreur).Throw()
    End Sub
    Private Sub Repond(ByVal sender As Object, ByVal e As EventArgs)
        For Each Ouvert In Application.OpenForms.Cast(Of Form).Where(Function(o) Not Repondus.Contains(o)).ToList()
            Select Case Ouvert.GetType.Name
                Case "MessageBoxForm"
                    Repondus.Add(Ouvert)
                    Boites.Add(Ouvert.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Ouvert))
                    Ouvert.DialogResult = Reponse
                Case "DialogForm"
                    If FichierAOuvrir Is Nothing Then Continue For
                    Ouvert.Controls.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = FichierAOuvrir
                    FichierAOuvrir = Nothing
                    Ouvert.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
            End Select
        Next
        If ATick IsNot Nothing Then ATick()
    End Sub
    ''' <summary>Sends a batch as the menu "Ouvrir Fichier" does, through the file dialog.</summary>
    Public Sub Ouvre(ByVal F As Global.SendMailV3.Form1, ByVal Fichier As String)
        FichierAOuvrir = Fichier
        F.OuvrirFichierToolStripMenuItem.PerformClick()
    End Sub
    ''' <summary>Saves the settings that point the program at the peer, through LectureRegistre and SauveRegistre.</summary>
    Public Sub Parametres(ByVal Port As Integer, Optional ByVal Test As Boolean = False)
        LectureRegistre(CleProgramme)
        ServeurSmtp = "127.0.0.1"
        PortSmtp = Port
        TestNoMail = Test
        SauveRegistre(CleProgramme)
    End Sub
    Public Sub Remplit(ByVal P As Global.SendMailV3.frmParam, ByVal Serveur As String, ByVal Port As String, ByVal User As String, ByVal Mp1 As String, ByVal Mp2 As String)
        P.ServeurTxt.Text = Serveur
        P.PortTxt.Text = Port
        P.ChkSecure.Checked = True
        P.TxtUser.Text = User
        P.TxtMp1.Text = Mp1
        P.TxtMp2.Text = Mp2
    End Sub
    ''' <summary>Writes a batch file: the XML declaration, then the root element.</summary>
    Public Function Lot(ByVal Racine As XElement) As String
        Dim Nom = Path.Combine(Dossier, Guid.NewGuid.ToString("N") & ".xml")
        Racine.Save(Nom)
        Return Nom
    End Function
    Public Function Mail(ByVal Objet As String, ByVal Adresse As String) As XElement
        Return <Mail Objet=<%= Objet %>>
                   <Texte><Ligne>Bonjour</Ligne></Texte>
                   <Destinataires><Destinataire Nom="Client" Adresse=<%= Adresse %>/></Destinataires>
               </Mail>
    End Function
    Public Function Lot(ByVal Attente As Integer, ByVal ParamArray Mails As XElement()) As String
        Return Lot(<SendMailV3 Expediteur="expediteur@sendmail.example" Attente=<%= Attente %> DeletePJ="False"><%= Mails %></SendMailV3>)
    End Function
    ''' <summary>The mail nodes of the tree, and the lines under one.</summary>
    Public Function Noeuds(ByVal F As Global.SendMailV3.Form1) As List(Of TreeNode)
        Return F.TrV1.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode).ToList()
    End Function
    Public Function Lignes(ByVal Noeud As TreeNode) As String()
        Return Noeud.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
    End Function
    ''' <summary>
    ''' Starts the built program with a batch file, as the README does, with a HOME of its own that
    ''' holds a copy of the settings saved here; stops it once the peer holds Nombre messages.
    ''' </summary>
    Public Function Programme(ByVal Fichier As String, ByVal Peer As SmtpPeer, ByVal Nombre As Integer) As String
        Using Cle = Registry.CurrentUser.OpenSubKey(CleProgramme)
            Cle.Flush()
        End Using
        Dim Maison = Directory.CreateDirectory(Path.Combine(Dossier, Guid.NewGuid.ToString("N"))).FullName
        FileIO.FileSystem.CopyDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ".mono", "registry"), Path.Combine(Maison, ".mono", "registry"))
        Dim Depart As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SendMailV3.exe") & """ """ & Fichier & """") With {.UseShellExecute = False}
        For Each Nom In {"HOME", "TMPDIR", "Tmp"}
            Depart.EnvironmentVariables(Nom) = Maison
        Next
        Depart.EnvironmentVariables("MONO_IOMAP") = "all"
        Using Processus = Process.Start(Depart)
            Dim Fin = Now.AddSeconds(60)
            While Peer.Messages().Count < Nombre AndAlso Now < Fin
                Thread.Sleep(200)
            End While
            Processus.Kill()
        End Using
        Return Maison
    End Function
End Module
