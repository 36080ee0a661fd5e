Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports MimeKit

''' <summary>
''' The SMTP peer of the tests, on 127.0.0.1: it keeps every message it is given, asks for AUTH PLAIN
''' when it is built with a user name and password, and answers RCPT for the addresses of Refus with
''' the reply given there (a refused recipient, a failure).
''' </summary>
Public Class SmtpPeer
    Implements IDisposable
    ''' <summary>
    ''' Port 0 lets the system pick a free port, which the Port property reads once Start has run.
    ''' </summary>
    Private ReadOnly Ecoute As New TcpListener(IPAddress.Loopback, 0)
    ''' <summary>
    ''' Session threads add to Recus while the test thread reads it, so both sides lock it.
    ''' </summary>
    Private ReadOnly Recus As New List(Of MimeMessage)
    Private ReadOnly User, MotDePasse As String
    Public ReadOnly Refus As New Dictionary(Of String, String)
    ''' <summary>
    ''' Each entry is the user name and password from one AUTH PLAIN, separated by a space.
    ''' </summary>
    Public ReadOnly Identifications As New List(Of String)

    Public Sub New(Optional ByVal User As String = Nothing, Optional ByVal MotDePasse As String = Nothing)
        Me.User = User
        Me.MotDePasse = MotDePasse
        Ecoute.Start()
        Dim Accueil As New Thread(AddressOf Accepte) With {.IsBackground = True}
        Accueil.Start()
    End Sub
    Public ReadOnly Property Port As Integer
        Get
            Return CType(Ecoute.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property
    ''' <summary>
    ''' A copy is returned so callers can enumerate it while sessions keep adding messages.
    ''' </summary>
    Public Function Messages() As List(Of MimeMessage)
        SyncLock Recus
            Return Recus.ToList()
        End SyncLock
    End Function
    Public Function Objets() As String()
        Return Messages().Select(Function(m) m.Subject).ToArray()
    End Function
    Private Sub Accepte()
        Try
            Do
                Dim Client = Ecoute.AcceptTcpClient()
                Dim Session As New Thread(Sub() Dialogue(Client)) With {.IsBackground = True}
                Session.Start()
            Loop
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub
    Private Sub Dialogue(ByVal Client As TcpClient)
        ' Code page 28591 maps each byte to one char and back, so 8-bit message bytes reach
        ' MimeMessage.Load unchanged.
        Dim Latin1 = Encoding.GetEncoding(28591)
        Using Client
            Dim Lecteur As New StreamReader(Client.GetStream(), Latin1)
            Dim Ecrivain As New StreamWriter(Client.GetStream(), Latin1) With {.NewLine = vbCrLf, .AutoFlush = True}
            ' Without a password the session starts authenticated, and EHLO does not offer AUTH.
            Dim Authentifie = MotDePasse Is Nothing
            Ecrivain.WriteLine("220 127.0.0.1 ESMTP")
            Do
                Dim Ligne = Lecteur.ReadLine()
                If Ligne Is Nothing Then Exit Do
                Dim Commande = Ligne.ToUpperInvariant()
                If Commande.StartsWith("EHLO") Then
                    ' The "250-" line continues the reply, and the final "250 " line ends it.
                    Ecrivain.WriteLine(If(Authentifie, "250 127.0.0.1", "250-127.0.0.1" & vbCrLf & "250 AUTH PLAIN"))
                ElseIf Commande.StartsWith("AUTH PLAIN") Then
                    ' Substring(10) drops "AUTH PLAIN". With no data on that line, a 334 prompt
                    ' asks for it on the next one.
                    Dim Donnees = Ligne.Substring(10).Trim()
                    If Donnees = "" Then
                        Ecrivain.WriteLine("334 ")
                        Donnees = Lecteur.ReadLine()
                    End If
                    ' The PLAIN payload is authzid NUL user NUL password. For example, NUL u NUL p
                    ' splits into "", "u", "p", so items 1 and 2 hold the user and password.
                    Dim Parties = Encoding.UTF8.GetString(Convert.FromBase64String(Donnees)).Split(ChrW(0))
                    Identifications.Add(Parties(1) & " " & Parties(2))
                    Authentifie = Parties(1) = User AndAlso Parties(2) = MotDePasse
                    Ecrivain.WriteLine(If(Authentifie, "235 2.7.0 Authentication successful", "535 5.7.8 Authentication failed"))
                ElseIf Commande.StartsWith("MAIL FROM:") AndAlso Not Authentifie Then
                    Ecrivain.WriteLine("530 5.7.0 Authentication required")
                ElseIf Commande.StartsWith("RCPT TO:") Then
                    ' The address is the text between "<" and the next ">". For example, "RCPT
                    ' TO:<a@x> SIZE=9" gives "a@x".
                    Dim Adresse = Ligne.Substring(Ligne.IndexOf("<") + 1).Split(">"c)(0)
                    Ecrivain.WriteLine(If(Refus.ContainsKey(Adresse), Refus(Adresse), "250 2.1.5 Ok"))
                ElseIf Commande = "DATA" Then
                    Ecrivain.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                    Dim Texte As New StringBuilder
                    Ligne = Lecteur.ReadLine()
                    ' A lone "." ends the data, and a leading dot that the client doubled is
                    ' removed.
                    While Ligne <> "."
                        Texte.Append(If(Ligne.StartsWith("."), Ligne.Substring(1), Ligne)).Append(vbCrLf)
                        Ligne = Lecteur.ReadLine()
                    End While
                    SyncLock Recus
                        Recus.Add(MimeMessage.Load(New MemoryStream(Latin1.GetBytes(Texte.ToString()))))
                    End SyncLock
                    Ecrivain.WriteLine("250 OK")
                ElseIf Commande = "QUIT" Then
                    Ecrivain.WriteLine("221 Bye")
                    Exit Do
                Else
                    ' Any other command gets "250 Ok", including MAIL FROM once authenticated.
                    Ecrivain.WriteLine("250 Ok")
                End If
            Loop
        End Using
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener makes AcceptTcpClient throw, which ends the accept loop. Session
        ' threads are background threads.
        Ecoute.Stop()
    End Sub
End Class
