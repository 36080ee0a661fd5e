' Reads an XML batch file describing mails, builds each one as a MimeKit message and sends it
' through a MailKit SMTP client, reporting progress on the form and through MessageLog. EnvoiMail
' is the central loop: it connects through ConnecteClientSMTP, reads sender, pause, timeout and
' attachment-deletion settings from the root element, then builds and sends each Mail child
' through MailSend. The fields LastNumber, StopEnvoi, ErreurSend and RepriseSend pass state
' between that loop, the menu handlers and MailSend, so a stopped or failed run can resume at a
' given mail. SendMailTest writes a one-mail batch file and feeds it to the same loop. Form1_Shown
' sends the file named on the command line, or opens the parameters dialog when that file does not
' exist.
Imports System.IO
Imports System.Xml
Imports MimeKit
Imports MailKit.Net.Smtp

Public Class Form1
    ''' <summary>
    ''' Set when Form1_Shown starts on the command-line file, so later Shown events skip that work.
    ''' </summary>
    Public Encours As Boolean
    ''' <summary>
    ''' Set only by the stop menu item. It is polled after each root child and after each one-second
    ''' pause step, and reset when EnvoiMail starts or when the user declines to stop.
    ''' </summary>
    Private StopEnvoi As Boolean
    ''' <summary>
    ''' 1-based position among Mail nodes where the next EnvoiMail run starts sending; 0 means from
    ''' the first. Earlier mails only advance the counter. Example: a confirmed stop after mail 3
    ''' stores 4, so a resume skips mails 1 to 3.
    ''' </summary>
    Private LastNumber As Integer
    ''' <summary>
    ''' Path of the batch file last started, reused by the resume menu item.
    ''' </summary>
    Private NomFileMail As String
    ''' <summary>
    ''' Becomes True once IniXML has built a log document; later IniXML calls save the previous log
    ''' before replacing it.
    ''' </summary>
    Private LogIsOpen As Boolean
    ''' <summary>
    ''' Set by MailSend for a send failure that is not one of the two resumable status codes. It
    ''' halts the loop, keeps the attachments and skips the pause.
    ''' </summary>
    Private ErreurSend As Boolean
    ''' <summary>
    ''' Folder of the current batch file, trailing backslash included; SaveLog writes the log file
    ''' there.
    ''' </summary>
    Private DossierFile As String
    ''' <summary>
    ''' Set by MailSend when the failure text contains 5.1.1 or 4.1.2. The batch continues, but the
    ''' result is logged with True as the third MessageLog argument.
    ''' </summary>
    Private RepriseSend As Boolean

    ''' <summary>
    ''' The attribute is owned by Doc but not attached; the caller must append it to an element.
    ''' </summary>
    Private Function AddAtribut(ByVal Doc As XmlDocument, ByVal Nom As String, ByVal Value As String) As XmlAttribute
        Dim Att As XmlAttribute
        Att = Doc.CreateAttribute(Nom)
        Att.InnerText = Value
        AddAtribut = Att
    End Function
    ''' <summary>
    ''' Pumps the message queue so the window repaints and menu clicks such as stop are handled
    ''' while the synchronous send loop runs. Any exception is swallowed.
    ''' </summary>
    Private Sub AfficheProgression(ByVal NbrEncour As Integer)
        Try
            GroupBox1.Text = "Nombre de mail : " & NbrEncour & " sur " & Gag1.Maximum
            My.Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Failures are logged and not rethrown, so a missing attachment file does not abort the batch.
    ''' </summary>
    Private Sub DeleteFile(ByVal Nom As String)
        Try
            My.Computer.FileSystem.DeleteFile(Nom)
        Catch ex As Exception
            MessageLog("DeleteFile " & Nom & " Erreur = " & ex.Message, False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Returns a connected client, authenticated when SecureSmtp is set, or Nothing when any step
    ''' fails, so callers must test for Nothing. RegTimeOut is in seconds: 30 gives a Timeout of
    ''' 30000 ms.
    ''' </summary>
    Private Function ConnecteClientSMTP() As SmtpClient
        Dim NewClientSmtp As New SmtpClient
        ' When ChkCertificateRevocation is set, the client's revocation checking is switched off
        ' before connecting.
        If ChkCertificateRevocation Then
            MessageLog("CheckCertificateRevocation False ", False, False)
            Try
                NewClientSmtp.CheckCertificateRevocation = False
            Catch ex As Exception
                MessageLog("ChkCertificateRevocation Erreur = " & ex.Message, False, True)
                Exit Function
            End Try
        End If
        Try
            ' The connect itself runs with the client's default Timeout; RegTimeOut applies only
            ' after it succeeds.
            NewClientSmtp.Connect(ServeurSmtp, PortSmtp, UseSSL)
            NewClientSmtp.Timeout = RegTimeOut * 1000
        Catch ex As Exception
            MessageLog("Connect Erreur = " & ex.Message, False, True)
            Exit Function
        End Try
        MessageLog("Identification " & SecureSmtp, False, False)
        If SecureSmtp Then
            MessageLog("UserName " & UserName, False, False)
            Try
                ' On an authentication failure the connected client is disposed and Nothing is
                ' returned.
                NewClientSmtp.Authenticate(UserName, UserPW)
            Catch ex As Exception
                MessageLog("Authenticate Erreur = " & ex.Message, False, True)
                NewClientSmtp.Dispose()
                Exit Function
            End Try
        End If
        ConnecteClientSMTP = NewClientSmtp
    End Function
    ''' <summary>
    ''' Sends every Mail child of the root element in the file. Returns False only when the file
    ''' cannot be loaded. It returns True after send errors or a stop, and Form1_Shown relies on
    ''' this to save and mail the log.
    ''' </summary>
    Public Function EnvoiMail(ByVal FileName As String) As Boolean
        Dim oXmlDoc As XmlDocument
        Dim ENode As XmlNode
        Dim EAttribut As XmlAttribute
        Dim Ligne, Destinataire, NodeDetail, PieceJointe As XmlNode
        Dim NomPJ, NomDest, AdresseDest, StrNode As String
        Dim eMail As MimeMessage
        Dim BodyBuild As BodyBuilder
        Dim StrResultat As String
        Dim Expediteur As String = ""
        Dim Attente As Integer
        Dim BodyHtml As Boolean
        Dim AccuseReception As Boolean
        Dim LstPjJointes As New List(Of String)
        Dim Body As String
        Dim ClientSmtp As SmtpClient
        Dim DeletePJ As Boolean
        Dim AdresseMailDest As String = ""
        Dim TimeOut As Integer
        EnvoiMail = False
        StopEnvoi = False
        ErreurSend = False
        ' The stop item is usable only during a run; the resume item stays hidden until an error
        ' or a confirmed stop shows it.
        StopEnvoiToolStripMenuItem.Enabled = True
        RepriseEnvoiToolStripMenuItem.Visible = False
        Try
            oXmlDoc = New XmlDocument()
            oXmlDoc.Load(FileName)
        Catch ex As Exception
            MessageLog("Erreur ConvertXml.OpenXML " & ex.Message, False, True)
            Exit Function
        End Try
        ' InStrRev is 1-based, so the length equals the backslash position and keeps the
        ' backslash. Example: "C:\in\a.xml" gives 6 and "C:\in\". A path with no backslash gives
        ' an empty folder, and SaveLog then falls back to the temp folder.
        DossierFile = FileName.Substring(0, InStrRev(FileName, "\"))
        ' A failed connection leaves ClientSmtp as Nothing here; it is retried just before the
        ' first send.
        ClientSmtp = ConnecteClientSMTP()
        MessageLog("SendMailV3 = " & My.Application.Info.Version.ToString, False, False)
        MessageLog("Serveur Smtp = " & ServeurSmtp, False, False)
        MessageLog("Port Smtp = " & PortSmtp, False, False)
        MessageLog("Utilise SSL = " & UseSSL, False, False)
        MessageLog("TimeOut " & RegTimeOut, False, False)
        ' Maximum counts every child of the root element, not only Mail nodes.
        MessageLog("Nombre de mail à envoyer = " & oXmlDoc.DocumentElement.ChildNodes.Count, False, False)
        Gag1.Maximum = oXmlDoc.DocumentElement.ChildNodes.Count
        Gag1.Value = 0 : Gag1.Visible = True
        Try
            ' Root attributes apply to every mail in the file. Attente and TimeOut are converted
            ' implicitly from text, so a non-numeric value throws into the outer Catch and ends
            ' the run.
            For Each EAttribut In oXmlDoc.DocumentElement.Attributes
                Select Case EAttribut.Name
                    Case "Expediteur"
                        Expediteur = EAttribut.InnerText
                    Case "Attente"
                        ' Seconds to wait between mails; TempsDePause sleeps one second per unit.
                        Attente = EAttribut.InnerText
                    Case "DeletePJ"
                        DeletePJ = EAttribut.InnerText = "True"
                    Case "TimeOut"
                        TimeOut = EAttribut.InnerText
                        ' A file's TimeOut can only raise RegTimeOut, never lower it. Example:
                        ' RegTimeOut 30 and TimeOut 60 give a 60000 ms client timeout.
                        If TimeOut > RegTimeOut Then
                            RegTimeOut = TimeOut
                            If ClientSmtp IsNot Nothing Then ClientSmtp.Timeout = RegTimeOut * 1000
                            MessageLog("New TimeOut " & TimeOut, False, False)
                        End If
                End Select
            Next
            MessageLog("Expediteur = " & Expediteur, False, False)
            MessageLog("Attente = " & Attente, False, False)
            MessageLog("DeletePJ = " & DeletePJ, False, False)
            ' Only Mail children are built and sent, but the error and stop checks after the
            ' Select run for every child.
            For Each ENode In oXmlDoc.DocumentElement.ChildNodes
                Select Case ENode.Name
                    Case "Mail"
                        ' Counts each Mail node reached, including those skipped on a resume, so
                        ' Value is the mail's 1-based position used for LastNumber.
                        Gag1.Value += 1
                        AfficheProgression(Gag1.Value)
                        ' With LastNumber 4, mails 1 to 3 only advance the counter. At mail 4,
                        ' LastNumber goes back to 0 so every later mail is sent normally.
                        If LastNumber = 0 Or Gag1.Value >= LastNumber Then
                            LastNumber = 0
                            ' StrNode names the current step so the outer Catch can report where a
                            ' failure happened.
                            StrNode = "Etape Nouveau Mail"
                            eMail = New MimeMessage
                            BodyBuild = New BodyBuilder()
                            Body = ""
                            AdresseMailDest = ""
                            BodyHtml = False
                            AccuseReception = False
                            LstPjJointes.Clear()
                            BodyBuild.Attachments.Clear()
                            eMail.From.Clear()
                            eMail.To.Clear()
                            eMail.Cc.Clear()
                            eMail.Headers.Clear()
                            ' The sender is the root Expediteur with an empty display name.
                            eMail.From.Add(New MailboxAddress("", Expediteur))
                            ' Missing attributes keep the defaults: plain text and no receipt
                            ' request. The comparison with "True" is case-sensitive.
                            For Each EAttribut In ENode.Attributes
                                Select Case EAttribut.Name
                                    Case "Objet"
                                        eMail.Subject = EAttribut.InnerText
                                    Case "BodyHtml"
                                        BodyHtml = EAttribut.InnerText = "True"
                                    Case "AccuseRecep"
                                        AccuseReception = EAttribut.InnerText = "True"
                                End Select
                            Next
                            StrNode = "Etape Lecture NodeDetail"
                            For Each NodeDetail In ENode.ChildNodes
                                Select Case NodeDetail.Name
                                    Case "Texte"
                                        ' Each child of Texte becomes one line ending in CR LF, so
                                        ' three Ligne nodes give three line breaks, including a
                                        ' trailing one.
                                        For Each Ligne In NodeDetail.ChildNodes
                                            Body += Ligne.InnerText & vbCrLf
                                        Next
                                    Case "Destinataires"
                                        ' Each Destinataire adds one To address. AdresseMailDest
                                        ' only collects a comma-separated list for the log: "a@x"
                                        ' then "b@y" gives "a@x, b@y".
                                        For Each Destinataire In NodeDetail.ChildNodes
                                            NomDest = ""
                                            AdresseDest = ""
                                            For Each EAttribut In Destinataire.Attributes
                                                Select Case EAttribut.Name
                                                    Case "Nom"
                                                        NomDest = EAttribut.InnerText
                                                    Case "Adresse"
                                                        AdresseDest = EAttribut.InnerText
                                                        If AdresseMailDest = "" Then
                                                            AdresseMailDest = EAttribut.InnerText
                                                        Else
                                                            AdresseMailDest &= ", " & EAttribut.InnerText
                                                        End If
                                                End Select
                                            Next
                                            ' A Destinataire without an Adresse attribute is added
                                            ' with an empty address.
                                            eMail.To.Add(New MailboxAddress(NomDest, AdresseDest))
                                        Next
                                    Case "PiecesJointes"
                                        ' Each child's text is a file path, and Attachments.Add
                                        ' reads that file. A missing file throws into the outer
                                        ' Catch and ends the loop.
                                        For Each PieceJointe In NodeDetail.ChildNodes
                                            LstPjJointes.Add(PieceJointe.InnerText)
                                            BodyBuild.Attachments.Add(PieceJointe.InnerText)
                                        Next
                                    Case "DestinataireCC"
                                        ' Each DestinataireCC node adds one Cc address taken from
                                        ' its text, with no display name.
                                        eMail.Cc.Add(New MailboxAddress("", NodeDetail.InnerText))
                                End Select
                            Next
                            StrNode = "Etape Texte et Accusé"
                            MessageLog("Envoi mail à " & AdresseMailDest, True, False)
                            MessageLog(eMail.Subject, False, False)

                            ' The accumulated text goes into HtmlBody or TextBody, never both;
                            ' ToMessageBody then combines it with the attachments into the MIME
                            ' body.
                            If BodyHtml Then
                                BodyBuild.HtmlBody = Body
                            Else
                                BodyBuild.TextBody = Body
                            End If
                            eMail.Body = BodyBuild.ToMessageBody()
                            If AccuseReception Then
                                eMail.Headers.Add("Return-Receipt-To", RetourAdresseAR(Expediteur))
                                eMail.Headers.Add("Disposition-Notification-To", RetourAdresseAR(Expediteur))
                                eMail.Headers.Add("Errors-To", RetourAdresseAR(Expediteur))
                                eMail.Headers.Add("Return-Path", RetourAdresseAR(Expediteur))
                                MessageLog("Demande accusé de reception " & RetourAdresseAR(Expediteur), False, False)
                            End If

                            eMail.Headers.Add("X-Mailer", "SendMailV3 " & My.Application.Info.Version.ToString)
                            For Each NomPJ In LstPjJointes
                                MessageLog("Piece jointe " & NomPJ, False, False)
                            Next

                            ' Lets the window process pending input before a possibly slow
                            ' reconnect and send.
                            My.Application.DoEvents()
                            ' Reconnects when the first connection failed or the server dropped
                            ' it. If the new attempt returns Nothing, Send throws inside MailSend,
                            ' which sets ErreurSend and stops the loop at this mail.
                            If ClientSmtp Is Nothing OrElse Not ClientSmtp.IsConnected Then
                                MessageLog("Relance connection ClientSMTP", False, False)
                                Try
                                    ClientSmtp = ConnecteClientSMTP()
                                    ' RegTimeOut was already raised during the root-attribute
                                    ' pass, so this test is normally false; ConnecteClientSMTP has
                                    ' already applied RegTimeOut.
                                    If TimeOut > RegTimeOut Then
                                        RegTimeOut = TimeOut
                                        ClientSmtp.Timeout = RegTimeOut * 1000
                                    End If
                                Catch ex As Exception
                                    MessageLog("Relance connection Erreur " & ex.Message, False, True)
                                End Try
                            End If
                            ' MailSend clears ErreurSend and RepriseSend first, so both flags
                            ' describe this mail only.
                            StrResultat = MailSend(ClientSmtp, eMail)
                            If TestNoMail Or ErreurSend Or RepriseSend Then
                                MessageLog("Resultat=(" & StrResultat & ")", False, True)
                            Else
                                MessageLog("Resultat=(" & StrResultat & ")", False, False)
                            End If
                            StrNode = "Etape DeletePJ"
                            ' Attachments are deleted after the send attempt, unless it failed, so
                            ' that the resume can send them.
                            If DeletePJ And Not ErreurSend Then
                                For Each NomPJ In LstPjJointes
                                    MessageLog("Suppression piece jointe " & NomPJ, False, False)
                                    DeleteFile(NomPJ)
                                Next
                            End If
                            StrNode = "Etape eMail.Dispose"
                            ' Releases the message and its parts, after any attachment files have
                            ' been deleted.
                            eMail.Dispose()
                            My.Application.DoEvents()
                            StrNode = "Etape Attente"
                            ' No pause after a hard failure, or when the counter has reached
                            ' Gag1.Maximum.
                            If Attente > 0 And Gag1.Value <> Gag1.Maximum And Not ErreurSend Then
                                TempsDePause(Attente)
                            End If
                        End If
                End Select
                ' A failure outranks a pending stop request: the loop exits here before StopEnvoi
                ' is looked at.
                If ErreurSend Then
                    MessageLog("ErreurSend=True", False, True)
                    ' The next resume starts at the mail whose send failed.
                    LastNumber = Gag1.Value
                    RepriseEnvoiToolStripMenuItem.Visible = True
                    Exit For ' on arrete l'envoi
                End If
                ' Declining the confirmation clears the flag and the batch continues with the next
                ' child.
                If StopEnvoi Then
                    StrNode = "Etape StopEnvoi"
                    If MsgBox("Voulez vous vraiment arréter l'envoi des mails", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                        ' The next resume starts at the mail after the one already sent.
                        LastNumber = Gag1.Value + 1
                        RepriseEnvoiToolStripMenuItem.Visible = True
                        Exit For ' on arrete l'envoi
                    End If
                    StopEnvoi = False
                End If
            Next
        Catch ex As Exception
            ' Any exception in the loop ends the whole run; StrNode names the step that was in
            ' progress.
            MessageLog(StrNode & " Erreur = " & ex.Message, False, True)
        End Try
        Try
            ' LastNumber is non-zero here only after a hard failure or a confirmed stop.
            If LastNumber > 0 Then
                ' LastNumber - 1 is the position before the one the resume starts at.
                MessageLog("Stop envoi par le menu, au mail numéro " & LastNumber - 1, True, False)
            Else
                MessageLog("Fin de procédure", True, False)
            End If
            ' Disconnect(True) ends the session with the server before closing. If ClientSmtp is
            ' Nothing, the exception is logged and the tree is not expanded.
            ClientSmtp.Disconnect(True)
            TrV1.Nodes(0).Expand()
        Catch ex As Exception
            MessageLog("Disconnect Erreur = " & ex.Message, False, True)
        End Try
        EnvoiMail = True
        StopEnvoiToolStripMenuItem.Enabled = False

    End Function
    ''' <summary>
    ''' Returns the string Send gives back, or a description when TestNoMail suppresses sending or
    ''' the send throws. Failures whose text contains the SMTP enhanced status codes 5.1.1 or 4.1.2
    ''' set RepriseSend and let the batch go on; any other exception sets ErreurSend, which halts
    ''' EnvoiMail.
    ''' </summary>
    Private Function MailSend(ByVal ClientSmtp As SmtpClient, ByVal eMail As MimeMessage) As String
        ErreurSend = False
        RepriseSend = False
        Dim Message As String
        Try
            ' In test mode nothing is sent; EnvoiMail logs this result with True as the third
            ' MessageLog argument.
            If TestNoMail Then
                MailSend = "Pas d'envoi du mail en raison du paramètrage"
                Exit Function
            Else
                MailSend = ClientSmtp.Send(eMail)
            End If
        Catch ex As Exception
            Message = ex.Message
            If InStr(Message, "5.1.1") > 0 Then
                RepriseSend = True
            ElseIf InStr(Message, "4.1.2") > 0 Then
                RepriseSend = True
            Else
                ErreurSend = True
            End If
            ' The exception's HResult is appended in parentheses for the log.
            MailSend = "Etape Send Mail Erreur = " & Message & " (" & ex.HResult & ")"
        End Try
    End Function
    ''' <summary>
    ''' Restarts NumeroLog at 0 and rebuilds TrV1 with one root node holding a "Mails" child;
    ''' EnvoiMail later expands TrV1.Nodes(0).
    ''' </summary>
    Private Sub InitMessage()
        NumeroLog = 0
        Try
            TrV1.Nodes.Clear()
            TrV1.Nodes.Add("Log SendMailV3")
            TrV1.Nodes(0).Nodes.Add("Mails")
            GroupBox1.Text = ""
            GroupBox2.Text = ""
        Catch ex As Exception
            MessageLog("Erreur InitMessage " & ex.Message, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing when PasDeLog is set, which keeps the log already saved in NomLogXML unchanged
    ''' while Form1_Shown mails it. Otherwise it saves any open log, replaces XmlLog with an empty
    ''' document whose root holds a Mails element, resets the tree and logs the command-line
    ''' parameter.
    ''' </summary>
    Private Sub IniXML()
        If Not PasDeLog Then
            Try
                If LogIsOpen Then
                    SaveLog()
                    LogSave = False
                End If
                XmlLog = New XmlDocument ' New, attention pas dimnesionnée si pas New
                Dim LogRoot As XmlElement = XmlLog.CreateElement("LogSendMailV3")
                Dim BaliseMails As XmlNode = XmlLog.CreateElement("Mails")
                LogRoot.AppendChild(BaliseMails)
                XmlLog.AppendChild(LogRoot)
                LogIsOpen = True
            Catch ex As Exception
                MessageLog("Erreur IniXML " & ex.Message, False, False)
                Exit Sub
            End Try
            Try
                InitMessage()
                MessageLog("Paramétre programme " & Cmd, False, False)
            Catch ex As Exception
                MessageLog("Erreur IniXML " & ex.Message, False, False)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Writes exactly the "True" and "False" texts that EnvoiMail compares against.
    ''' </summary>
    Private Function FormatBool(ByVal Value As Boolean) As String
        If Value Then
            FormatBool = "True"
        Else
            FormatBool = "False"
        End If
    End Function
    ''' <summary>
    ''' Upper-cases the part before "@" as the display name. With no "@", IndexOf returns -1,
    ''' Substring throws, and the Catch returns the fixed text "AdrMail".
    ''' </summary>
    Private Function RetourAdresseAR(ByVal AdrMail As String) As String
        Dim MotAvantArobase As String
        Try
            MotAvantArobase = AdrMail.Substring(0, AdrMail.IndexOf("@")).ToUpper
            RetourAdresseAR = String.Format("""{0}"" <{1}>", MotAvantArobase, AdrMail)
        Catch ex As Exception
            RetourAdresseAR = "AdrMail"
        End Try
    End Function
    ''' <summary>
    ''' Builds a one-mail batch file in the schema EnvoiMail reads, saves it under the Tmp folder
    ''' and sends it at once. Destinataire holds one recipient per CR LF line. AvecPJ adds NomPJ as
    ''' the only attachment and changes the subject. It returns True even on failure; errors only
    ''' raise a message box.
    ''' </summary>
    Public Function SendMailTest(ByVal Expediteur As String, ByVal Destinataire As String, Optional ByVal AvecPJ As Boolean = False, Optional ByVal NomPJ As String = "") As Boolean
        ' Clears any resume position left by a stopped run, so the single test mail is not
        ' skipped.
        LastNumber = 0
        IniXML()
        Try
            Dim CreateXML As New XmlDocument
            Dim NewNode As XmlNode
            Dim XmlDeclaration As XmlProcessingInstruction = CreateXML.CreateProcessingInstruction("xml", "version=""1.0""")

            ' The declaration is inserted first, so the root element is ChildNodes(1).
            CreateXML.InsertBefore(XmlDeclaration, CreateXML.ChildNodes.Item(0)) ' 1er Entete
            NewNode = CreateXML.CreateElement("SendMailV3")
            CreateXML.AppendChild(NewNode)
            NewNode.Attributes.Append(AddAtribut(CreateXML, "Expediteur", Expediteur))
            ' Str(60) yields " 60" with a leading sign space, which still converts to 60. With one
            ' mail, Value equals Maximum after it, so no pause happens.
            NewNode.Attributes.Append(AddAtribut(CreateXML, "Attente", Str(60)))
            NewNode.Attributes.Append(AddAtribut(CreateXML, "DeletePJ", FormatBool(False)))

            Dim NewElem As XmlElement
            Dim TabStr As String()
            Dim eMail As XmlNode, NewElemChild As XmlElement
            Dim NbrDest As Integer
            Dim StrObjet As String
            Dim RetourAd As AdresseMail
            eMail = CreateXML.CreateElement("Mail")
            If AvecPJ Then
                StrObjet = "Envoi log par Mail"
            Else
                StrObjet = "Essai envoi Mail par SendMailV3"
            End If
            eMail.Attributes.Append(AddAtribut(CreateXML, "Objet", StrObjet))
            eMail.Attributes.Append(AddAtribut(CreateXML, "BodyHtml", FormatBool(False)))
            eMail.Attributes.Append(AddAtribut(CreateXML, "AccuseRecep", FormatBool(False)))
            NewElem = CreateXML.CreateElement("Texte")
            ' TexteMail ends with CR LF, so Split leaves an empty last element and the body gains
            ' an empty final Ligne.
            TabStr = Split(TexteMail, vbCrLf)
            For NbrDest = 0 To UBound(TabStr)
                NewElemChild = CreateXML.CreateElement("Ligne")
                NewElemChild.InnerText = TabStr(NbrDest)
                NewElem.AppendChild(NewElemChild)
            Next
            eMail.AppendChild(NewElem)
            TabStr = Split(Destinataire, vbCrLf)
            If UBound(TabStr) >= 0 Then
                NewElem = CreateXML.CreateElement("Destinataires")
                For NbrDest = 0 To UBound(TabStr)
                    ' Each line goes to RetourMail, whose Nom and Mail fields fill the
                    ' Destinataire attributes.
                    RetourAd = RetourMail(TabStr(NbrDest))
                    NewElemChild = CreateXML.CreateElement("Destinataire")
                    NewElemChild.Attributes.Append(AddAtribut(CreateXML, "Nom", RetourAd.Nom))
                    NewElemChild.Attributes.Append(AddAtribut(CreateXML, "Adresse", RetourAd.Mail))
                    NewElem.AppendChild(NewElemChild)
                Next
                eMail.AppendChild(NewElem)
            End If
            If AvecPJ Then
                NewElem = CreateXML.CreateElement("PiecesJointes")
                NewElemChild = CreateXML.CreateElement("PJ")
                NewElemChild.InnerText = NomPJ
                NewElem.AppendChild(NewElemChild)
                eMail.AppendChild(NewElem)
            End If
            ' The Mail element is attached to the root element, after the declaration.
            CreateXML.ChildNodes(1).AppendChild(eMail)
            ' NomFileMail keeps this path so the resume menu item can resend the same file.
            NomFileMail = Environ("Tmp") & "\Mail" & Format(Now, "yyyyyHhmmss") & ".XML"
            CreateXML.Save(NomFileMail)
            ' EnvoiMail's result is not used; SendMailTest reports True regardless.
            EnvoiMail(NomFileMail)
        Catch ex As Exception
            MsgBox("Erreur SendMailTest " & ex.Message)
        End Try
        SendMailTest = True
    End Function
    ''' <summary>
    ''' Sleeps one second per step, updating Gag2 and pumping messages after each, so a stop clicked
    ''' during a pause ends it within about a second. Example: 60 gives up to 60 steps.
    ''' </summary>
    Private Sub TempsDePause(ByVal NbrSecondes As Integer)
        Dim I As Long
        Try
            GroupBox2.Text = NbrSecondes & " secondes"
            Gag2.Maximum = NbrSecondes
            Gag2.Value = 1
            GroupBox2.Visible = True
            For I = 1 To NbrSecondes
                System.Threading.Thread.Sleep(1 * 1000)
                Gag2.Value = I
                My.Application.DoEvents()
                If StopEnvoi Then
                    Exit For
                End If
            Next
            GroupBox2.Visible = False
        Catch ex As Exception
            MessageLog("TempsDePause Erreur " & ex.Message, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Body of the test mail: connection settings, operating system and machine and user names,
    ''' each as one "name=value" line ending in CR LF.
    ''' </summary>
    Private Function TexteMail() As String
        TexteMail = "Essai envoi mail de Test" & vbCrLf _
        & "SendMailV3 version=" & My.Application.Info.Version.ToString & vbCrLf _
        & "Serveur SMTP=" & ServeurSmtp & vbCrLf _
        & "PortSmtp=" & PortSmtp & vbCrLf _
        & "UseSSL=" & UseSSL & vbCrLf _
        & "ChkCertificateRevocation=" & ChkCertificateRevocation & vbCrLf _
        & "RegTimeOut=" & RegTimeOut & vbCrLf _
        & "OS=======" & vbCrLf _
        & "OSFullName=" & My.Computer.Info.OSFullName & vbCrLf _
        & "OSPlatform=" & My.Computer.Info.OSPlatform & vbCrLf _
        & "OSVersion=" & My.Computer.Info.OSVersion & vbCrLf _
        & "Nom=======" & vbCrLf _
        & "ComputerName=" & My.Computer.Name & vbCrLf _
        & "UserName=" & My.User.Name & vbCrLf
    End Function
    ''' <summary>
    ''' Writes XmlLog into the batch file's folder, or the temp folder when none is recorded, then
    ''' empties XmlLog and clears LogSave. Now().Ticks makes each saved name distinct. NomLogXML
    ''' keeps the path for Form1_Shown to attach. Errors are swallowed.
    ''' </summary>
    Private Sub SaveLog()
        Try
            ' Either branch falls back to the temp folder when EnvoiMail has not recorded a batch
            ' folder.
            If DossierFile <> Nothing Then
                If DossierFile.Length = 0 Then DossierFile = My.Computer.FileSystem.SpecialDirectories.Temp
            Else
                DossierFile = My.Computer.FileSystem.SpecialDirectories.Temp
            End If
            NomLogXML = Path.Combine(DossierFile, "SendMailV3_" & Now().Ticks & ".XML")
        Catch ex As Exception
        End Try
        Try
            XmlLog.Save(NomLogXML)
            XmlLog.RemoveAll()
            LogSave = False
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Saves a pending log, then End terminates the whole process, including any other open form.
    ''' </summary>
    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            If LogSave Then SaveLog()
        Catch ex As Exception
        End Try
        End ' Termine tout 
    End Sub
    ''' <summary>
    ''' Without command-line arguments, First throws and Cmd becomes empty, which Form1_Shown later
    ''' treats as a missing file.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LastNumber = 0
        IniXML()
        Try
            Me.Text = "SendMailV3 V" & My.Application.Info.Version.ToString
            Cmd = My.Application.CommandLineArgs().First()
            MessageLog("Parametre = (" & Cmd & ")", False, False)
        Catch ex As Exception
            Cmd = ""
        End Try
        Try
            NomRegKey = "Software\Bravitor\SendMailV3"
            StrClef = "SendMailV3.Bravitor.Clef-de-chiffrement.MP"
            StrId = "06101704121933151402303429031125321322212628230708183637270120053124093516"
            ' Settings are read from the NomRegKey location first. If ServeurSmtp is still
            ' "AUCUN", the second location is tried, and settings found there are written back
            ' under NomRegKey by SauveRegistre.
            LectureRegistre(NomRegKey)
            If ServeurSmtp = "AUCUN" Then ' creer avent NomRegKey = "Software\Elletia\SendMail" sur les poste où c'est ce logiciel deja configuré
                LectureRegistre("Software\Elletia\SendMail")
                If ServeurSmtp <> "AUCUN" Then SauveRegistre(NomRegKey)
            End If
        Catch ex As Exception
            MessageLog("Form1_Load Erreur " & ex.Message, False, False)
        End Try
    End Sub
    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            If Not Encours Then ' Ne pas supprimer! car appelé plusieurs fois
                If File.Exists(Cmd) Then
                    MessageLog("Fichier existe", False, False)
                    Encours = True
                    NomFileMail = Cmd
                    ' After a run that leaves LogSave set, the log is saved to NomLogXML and
                    ' attached to a test mail. PasDeLog is raised around that send so IniXML
                    ' leaves the saved log alone.
                    If EnvoiMail(NomFileMail) Then
                        MessageLog("EnvoiMail=True", False, False)
                        Try
                            If LogSave Then
                                SaveLog()
                                PasDeLog = True
                                ' The recipient is one line holding address, tab and display name,
                                ' since SendMailTest splits recipients only on CR LF.
                                SendMailTest(UserName, "support@sendmail.example" & vbTab & "Support Envoi", True, NomLogXML)
                                PasDeLog = False
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Else
                    MessageLog("Fichier n'existe pas", False, False)
                    ' Without a batch file the main form is hidden and the parameters dialog is
                    ' shown modally.
                    Me.Hide()
                    LoadParameEnCour = True ' Evite de faire plusieurs fois le ShowDialog
                    frmParam.ShowDialog()
                    LoadParameEnCour = False
                End If
            End If
        Catch ex As Exception
            MessageLog("Form1_Shown Erreur Command " & Err.Description, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' If ShowDialog throws, the dialog is shown non-modally instead; the main form is hidden in
    ''' both cases.
    ''' </summary>
    Private Sub ParametresToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ParametresToolStripMenuItem.Click
        Try
            frmParam.ShowDialog()
        Catch ex As Exception
            Try
                frmParam.Show()
            Catch ex1 As Exception
                MsgBox("Erreur " & ex1.Message)
            End Try
        End Try
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Only raises the flag; EnvoiMail asks for confirmation at its next check after a child node
    ''' or a pause second.
    ''' </summary>
    Private Sub StopEnvoiToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StopEnvoiToolStripMenuItem.Click
        StopEnvoi = True
    End Sub
    ''' <summary>
    ''' Starts a fresh log and reruns the same file. LastNumber is left as the failed or stopped run
    ''' set it, so earlier mails are only counted.
    ''' </summary>
    Private Sub RepriseEnvoiToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RepriseEnvoiToolStripMenuItem.Click
        InitMessage()
        IniXML()
        EnvoiMail(NomFileMail)
    End Sub
    ''' <summary>
    ''' Sending starts only when the chosen path exists. LastNumber is reset so the file is sent
    ''' from its first mail.
    ''' </summary>
    Private Sub OuvrirFichierToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OuvrirFichierToolStripMenuItem.Click
        Dim NomFichier As String
        OpenFileDialog1.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.Temp
        OpenFileDialog1.Filter = "Fichier envoi mails (*.XML)|*.XML"
        OpenFileDialog1.ShowDialog()
        NomFichier = OpenFileDialog1.FileName
        NomFileMail = NomFichier
        If My.Computer.FileSystem.FileExists(NomFileMail) Then
            IniXML()
            InitMessage()
            LastNumber = 0
            EnvoiMail(NomFileMail)
        End If
    End Sub
End Class
