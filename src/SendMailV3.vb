Imports System.Xml
Imports Microsoft.Win32
''' <summary>
''' Keeps SMTP sending settings in module-wide fields, loads them from and saves them to a
''' current-user registry key, and records progress both in a tree view on Form1 and in a matching
''' XML document. LectureRegistre fills the fields and SauveRegistre writes them back. On save, the
''' password goes through CrypeMP and is stored as UTF-16 bytes; on load, it comes back through
''' LireMot and DeCrypeMP. MessageLog uses NumeroLog to know which mail entry later messages belong
''' to, so a call with NewNode must come before the messages for that mail.
''' </summary>
Module SendMailV3
    Public NomRegKey As String
    Public Cmd As String = ""
    Public ServeurSmtp As String
    Public MailDeTest As String
    Public PortSmtp As Integer
    Public SecureSmtp As Boolean
    Public UserName As String
    Public UserPW As String
    Public SecureAvant As Boolean
    Public UseSSL As Boolean
    Public RegTimeOut As Integer
    Public ChkCertificateRevocation As Boolean
    Public TestNoMail As Boolean
    ''' <summary>
    ''' Template string that CrypeMP copies and overwrites. It must be at least 39 characters long
    ''' so the length digits at positions 38–39 fit.
    ''' </summary>
    Public StrClef As String
    ''' <summary>
    ''' Read as consecutive two-digit, 1-based positions, two characters per password character, so
    ''' its length limits how long a password can be.
    ''' </summary>
    Public StrId As String
    Public XmlLog As XmlDocument
    Public NodePgm As XmlElement
    ''' <summary>
    ''' Set by every MessageLog call that gets past the PasDeLog check, marking the log as changed.
    ''' </summary>
    Public LogSave As Boolean
    Public LoadParameEnCour As Boolean
    ''' <summary>
    ''' Count of mail entries added with NewNode; while it is zero, plain messages go to the top
    ''' level of the tree and the XML root.
    ''' </summary>
    Public NumeroLog As Integer
    Public NomLogXML As String = ""
    ''' <summary>
    ''' When True, MessageLog returns before touching the tree, the XML or LogSave.
    ''' </summary>
    Public PasDeLog As Boolean
    Structure AdresseMail
        Public Nom, Mail As String
    End Structure
    Function CrypeMP(ByVal MPAvant As String) As String
        Dim I, J, W As Integer
        J = 0
        CrypeMP = StrClef
        For I = 0 To MPAvant.Length - 1
            W = Val(StrId.Substring(J, 2))
            J += 2
            Mid(CrypeMP, W, 1) = MPAvant.Substring(I, 1)
        Next
        Mid(CrypeMP, 38, 2) = Format(MPAvant.Length, "00")
    End Function
    Function DeCrypeMP(ByVal MPAvant As String) As String
        Try
            Dim I, J, L, W As Integer
            J = 0
            ' Strings of 38 characters or fewer cannot hold the length digits and give an empty
            ' result, as does any out-of-range index caught below.
            If MPAvant.Length > 38 Then
                ' Index 37 is 0-based, so it reads the same two digits that CrypeMP wrote with Mid
                ' at 1-based position 38.
                L = Val(MPAvant.Substring(37, 2))
                DeCrypeMP = ""
                For I = 0 To L - 1
                    ' The subtraction turns the 1-based Mid position used by CrypeMP into a
                    ' 0-based Substring index.
                    W = Val(StrId.Substring(J, 2)) - 1
                    J += 2
                    DeCrypeMP += MPAvant.Substring(W, 1)
                Next
            Else
                DeCrypeMP = ""
            End If
        Catch ex As Exception
            DeCrypeMP = ""
        End Try
    End Function
    Function RetourMail(ByVal Valeur As String) As AdresseMail
        Dim VA = Split(Valeur, vbTab)
        Try
            If UBound(VA) > 0 Then
                RetourMail.Nom = VA(1)
            Else
                RetourMail.Nom = "Nom"
            End If
        Catch ex As Exception
            RetourMail.Nom = "Nom"
        End Try
        Try
            RetourMail.Mail = VA(0)
        Catch ex As Exception
            RetourMail.Mail = ""
        End Try
    End Function
    Sub LectureRegistre(ByVal NomRegistre As String)
        Dim RegKeyCurrentUser As RegistryKey
        Try
            RegKeyCurrentUser = Registry.CurrentUser.CreateSubKey(NomRegistre)
        Catch ex As Exception
            MessageLog("LectureRegistre.CreationReg Erreur " & ex.Message)
            Exit Sub
        End Try
        Try
            ' Values saved as strings, including the booleans written by SauveRegistre, are
            ' converted implicitly to each field's type. If any read fails, the sub exits and the
            ' following fields keep their previous values.
            ServeurSmtp = RegKeyCurrentUser.GetValue("Serveur", "AUCUN")
            PortSmtp = RegKeyCurrentUser.GetValue("Port", "25")
            SecureSmtp = RegKeyCurrentUser.GetValue("ChkSecure", False)
            ChkCertificateRevocation = RegKeyCurrentUser.GetValue("ChkCertificateRevocation", False)
            UseSSL = RegKeyCurrentUser.GetValue("UseSSL", False)
            SecureAvant = SecureSmtp
            UserName = RegKeyCurrentUser.GetValue("UserName", "")
            TestNoMail = RegKeyCurrentUser.GetValue("Test", False)
            If UserName = Nothing Then UserName = ""
            RegTimeOut = RegKeyCurrentUser.GetValue("TempAttente", 10)
            MailDeTest = RegKeyCurrentUser.GetValue("MailDeTest", "")
        Catch ex As Exception
            MessageLog("LectureRegistre.Lecture Erreur " & ex.Message)
            Exit Sub
        End Try
        Try
            ' The password is stored as binary UTF-16 bytes; a non-empty value is unscrambled by
            ' DeCrypeMP below.
            UserPW = LireMot("UserPW", RegKeyCurrentUser)
            If UserPW = Nothing Then UserPW = ""
        Catch ex As Exception
            UserPW = ""
        End Try
        Try
            If UserPW.Length > 0 Then UserPW = DeCrypeMP(UserPW)
            RegKeyCurrentUser.Close()
        Catch ex As Exception
            MessageLog("LectureRegistre.Fin Erreur " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the names of the subkeys, or Nothing if the key cannot be opened or created.
    ''' </summary>
    Function LectureClefRegistre(ByVal NomRegistre As String) As String()
        Dim RegKeyCurrentUser As RegistryKey
        LectureClefRegistre = Nothing
        Try
            RegKeyCurrentUser = Registry.CurrentUser.CreateSubKey(NomRegistre)
        Catch ex As Exception
            MessageLog("LectureRegistre.CreationReg Erreur " & ex.Message)
            Exit Function
        End Try
        LectureClefRegistre = RegKeyCurrentUser.GetSubKeyNames()
        RegKeyCurrentUser.Close()
    End Function
    Sub MessageLog(ByVal Texte As String, Optional ByVal NewNode As Boolean = False, Optional ByVal Rouge As Boolean = False)
        ' Only the XML element gets the time prefix; the tree shows the plain text.
        Dim TextT As String = Now & " " & Texte
        If PasDeLog Then Exit Sub
        Try
            If NewNode Then
                NumeroLog += 1
                ' A new mail entry goes under the first child of the first root node. The XML does
                ' the same under the root's first child, so both structures must already have that
                ' shape.
                Form1.TrV1.Nodes(0).Nodes(0).Nodes.Add(Texte)
                Dim PgmLogXML As XmlElement
                PgmLogXML = XmlLog.CreateElement("Mail")
                PgmLogXML.InnerText = TextT
                XmlLog.ChildNodes(0).ChildNodes(0).AppendChild(PgmLogXML)
            Else
                Dim PgmLogXML As XmlElement
                PgmLogXML = XmlLog.CreateElement("Msg")
                PgmLogXML.InnerText = TextT
                If NumeroLog = 0 Then
                    Form1.TrV1.Nodes.Add(Texte)
                    XmlLog.ChildNodes(0).AppendChild(PgmLogXML)
                Else
                    ' NumeroLog - 1 indexes the most recently added mail entry in both the tree
                    ' and the XML.
                    Form1.TrV1.Nodes(0).Nodes(0).Nodes(NumeroLog - 1).Nodes.Add(Texte)
                    ' Errors are highlighted in red, and the path to the entry is expanded so it
                    ' is visible.
                    If Rouge Then
                        Form1.TrV1.Nodes(0).Nodes(0).Nodes(NumeroLog - 1).BackColor = Color.Red
                        Form1.TrV1.Nodes(0).Nodes(0).Nodes(NumeroLog - 1).ForeColor = Color.White
                        Try
                            Form1.TrV1.Nodes(0).Expand()
                            Form1.TrV1.Nodes(0).Nodes(0).Expand()
                            Form1.TrV1.Nodes(0).Nodes(0).Nodes(NumeroLog - 1).Expand()
                        Catch ex As Exception
                        End Try
                    End If
                    XmlLog.ChildNodes(0).ChildNodes(0).ChildNodes(NumeroLog - 1).AppendChild(PgmLogXML)
                End If
            End If
        Catch ex As Exception
            MsgBox("MessageLog Erreur : " & ex.Message & vbCrLf & Texte)
        End Try
        If LogSave = False Then LogSave = True
    End Sub
    Sub SauveRegistre(ByVal NomRegistre As String)
        Dim RegKeyCurrentUser As RegistryKey
        Try
            RegKeyCurrentUser = Registry.CurrentUser.CreateSubKey(NomRegistre)
        Catch ex As Exception
            MessageLog("SauveRegistre.CreationReg Erreur " & ex.Message)
            Exit Sub
        End Try
        RegKeyCurrentUser.SetValue("Serveur", ServeurSmtp, RegistryValueKind.String)
        RegKeyCurrentUser.SetValue("Port", CStr(PortSmtp), RegistryValueKind.String)
        RegKeyCurrentUser.SetValue("ChkSecure", SecureSmtp)
        RegKeyCurrentUser.SetValue("UseSSL", UseSSL)
        RegKeyCurrentUser.SetValue("ChkCertificateRevocation", ChkCertificateRevocation)
        RegKeyCurrentUser.SetValue("Test", TestNoMail)
        RegKeyCurrentUser.SetValue("TempAttente", RegTimeOut, RegistryValueKind.DWord)
        RegKeyCurrentUser.SetValue("MailDeTest", MailDeTest, RegistryValueKind.String)
        ' The user name and password are written only when authentication is enabled, so clearing
        ' it leaves the previously saved values in place.
        If SecureSmtp Then
            RegKeyCurrentUser.SetValue("UserName", UserName, RegistryValueKind.String)
            Try
                Dim enc As New Text.UnicodeEncoding
                ' Encoding with Unicode matches the Text.Encoding.Unicode decoding in LireMot.
                Dim MPByte As Byte() = enc.GetBytes(CrypeMP(UserPW))
                RegKeyCurrentUser.SetValue("UserPW", MPByte, RegistryValueKind.Binary)
            Catch ex As Exception
                MessageLog("SauveRegistre.Save Mot de passe Erreur :" & ex.Message)
            End Try
        End If
        RegKeyCurrentUser.SetValue("Programme", My.Application.Info.DirectoryPath & "\SendMailV3.Exe")
        RegKeyCurrentUser.SetValue("Version", My.Application.Info.Version.ToString)
        RegKeyCurrentUser.Close()
    End Sub
    ''' <summary>
    ''' Returns the stored bytes decoded as UTF-16. Any failure to read the value or convert it,
    ''' such as when it is missing and the "" default comes back, ends with an empty string.
    ''' </summary>
    Function LireMot(ByVal NomClef As String, ByVal RegKeyCurrentUser As RegistryKey) As String
        LireMot = ""
        Dim MPByte As Byte()
        Try
            MPByte = RegKeyCurrentUser.GetValue(NomClef, "")
        Catch ex As Exception
            Exit Function
        End Try
        Try
            LireMot = Text.Encoding.Unicode.GetString(MPByte)
        Catch ex As Exception
            Exit Function
        End Try
    End Function
End Module
