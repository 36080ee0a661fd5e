<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmParam
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ServeurTxt = New System.Windows.Forms.TextBox()
        Me.PortTxt = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ChkSecure = New System.Windows.Forms.CheckBox()
        Me.TxtUser = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtMp1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtMp2 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.NumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GrpUserMP = New System.Windows.Forms.GroupBox()
        Me.ChkSSL = New System.Windows.Forms.CheckBox()
        Me.TxtMail = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.BtnTest = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ChkCertifRevo = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CmbConfig = New System.Windows.Forms.ComboBox()
        Me.ChkTest = New System.Windows.Forms.CheckBox()
        CType(Me.NumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GrpUserMP.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Serveur :"
        '
        'ServeurTxt
        '
        Me.ServeurTxt.Location = New System.Drawing.Point(68, 56)
        Me.ServeurTxt.Name = "ServeurTxt"
        Me.ServeurTxt.Size = New System.Drawing.Size(125, 20)
        Me.ServeurTxt.TabIndex = 3
        '
        'PortTxt
        '
        Me.PortTxt.Location = New System.Drawing.Point(68, 94)
        Me.PortTxt.MaxLength = 4
        Me.PortTxt.Name = "PortTxt"
        Me.PortTxt.Size = New System.Drawing.Size(40, 20)
        Me.PortTxt.TabIndex = 5
        Me.ToolTip.SetToolTip(Me.PortTxt, "Port Smtp = 25")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 94)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Port :"
        '
        'BtnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(234, 230)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(75, 23)
        Me.BtnOK.TabIndex = 16
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'ChkSecure
        '
        Me.ChkSecure.AutoSize = True
        Me.ChkSecure.Location = New System.Drawing.Point(6, 236)
        Me.ChkSecure.Name = "ChkSecure"
        Me.ChkSecure.Size = New System.Drawing.Size(184, 17)
        Me.ChkSecure.TabIndex = 13
        Me.ChkSecure.Text = "Smtp requiert une authentification"
        Me.ChkSecure.UseVisualStyleBackColor = True
        '
        'TxtUser
        '
        Me.TxtUser.Enabled = False
        Me.TxtUser.Location = New System.Drawing.Point(97, 36)
        Me.TxtUser.Name = "TxtUser"
        Me.TxtUser.Size = New System.Drawing.Size(227, 20)
        Me.TxtUser.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Nom utilisateur"
        '
        'TxtMp1
        '
        Me.TxtMp1.Enabled = False
        Me.TxtMp1.Location = New System.Drawing.Point(97, 62)
        Me.TxtMp1.Name = "TxtMp1"
        Me.TxtMp1.Size = New System.Drawing.Size(125, 20)
        Me.TxtMp1.TabIndex = 3
        Me.TxtMp1.UseSystemPasswordChar = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 62)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(71, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Mot de passe"
        '
        'TxtMp2
        '
        Me.TxtMp2.Enabled = False
        Me.TxtMp2.Location = New System.Drawing.Point(97, 88)
        Me.TxtMp2.Name = "TxtMp2"
        Me.TxtMp2.Size = New System.Drawing.Size(125, 20)
        Me.TxtMp2.TabIndex = 5
        Me.TxtMp2.UseSystemPasswordChar = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 88)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(65, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Confirmation"
        '
        'NumericUpDown
        '
        Me.NumericUpDown.Location = New System.Drawing.Point(142, 130)
        Me.NumericUpDown.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.NumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown.Name = "NumericUpDown"
        Me.NumericUpDown.Size = New System.Drawing.Size(48, 20)
        Me.NumericUpDown.TabIndex = 9
        Me.NumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 132)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(116, 13)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Delai attente (TimeOut)"
        '
        'GrpUserMP
        '
        Me.GrpUserMP.Controls.Add(Me.TxtUser)
        Me.GrpUserMP.Controls.Add(Me.Label3)
        Me.GrpUserMP.Controls.Add(Me.Label4)
        Me.GrpUserMP.Controls.Add(Me.TxtMp2)
        Me.GrpUserMP.Controls.Add(Me.TxtMp1)
        Me.GrpUserMP.Controls.Add(Me.Label5)
        Me.GrpUserMP.Enabled = False
        Me.GrpUserMP.Location = New System.Drawing.Point(6, 268)
        Me.GrpUserMP.Name = "GrpUserMP"
        Me.GrpUserMP.Size = New System.Drawing.Size(370, 129)
        Me.GrpUserMP.TabIndex = 14
        Me.GrpUserMP.TabStop = False
        Me.GrpUserMP.Text = "Authentification"
        '
        'ChkSSL
        '
        Me.ChkSSL.AutoSize = True
        Me.ChkSSL.Location = New System.Drawing.Point(148, 97)
        Me.ChkSSL.Name = "ChkSSL"
        Me.ChkSSL.Size = New System.Drawing.Size(80, 17)
        Me.ChkSSL.TabIndex = 6
        Me.ChkSSL.Text = "Utiliser SSL"
        Me.ChkSSL.UseVisualStyleBackColor = True
        '
        'TxtMail
        '
        Me.TxtMail.Location = New System.Drawing.Point(94, 184)
        Me.TxtMail.Name = "TxtMail"
        Me.TxtMail.Size = New System.Drawing.Size(291, 20)
        Me.TxtMail.TabIndex = 12
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 184)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(67, 13)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Mail de test :"
        '
        'BtnTest
        '
        Me.BtnTest.Location = New System.Drawing.Point(233, 145)
        Me.BtnTest.Name = "BtnTest"
        Me.BtnTest.Size = New System.Drawing.Size(143, 23)
        Me.BtnTest.TabIndex = 10
        Me.BtnTest.Text = "Envoi mail de test"
        Me.BtnTest.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "D:\Mes Documents\Visual Studio 2012\Projects\SendMailV2\Aide\SendMailV3.chm"
        '
        'ChkCertifRevo
        '
        Me.ChkCertifRevo.AutoSize = True
        Me.ChkCertifRevo.Location = New System.Drawing.Point(234, 97)
        Me.ChkCertifRevo.Name = "ChkCertifRevo"
        Me.ChkCertifRevo.Size = New System.Drawing.Size(158, 17)
        Me.ChkCertifRevo.TabIndex = 7
        Me.ChkCertifRevo.Text = "Ignorer contrôles révocation"
        Me.ChkCertifRevo.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(93, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Liste configuration"
        '
        'CmbConfig
        '
        Me.CmbConfig.FormattingEnabled = True
        Me.CmbConfig.Location = New System.Drawing.Point(111, 19)
        Me.CmbConfig.Name = "CmbConfig"
        Me.CmbConfig.Size = New System.Drawing.Size(121, 21)
        Me.CmbConfig.TabIndex = 1
        '
        'ChkTest
        '
        Me.ChkTest.AutoSize = True
        Me.ChkTest.Location = New System.Drawing.Point(15, 422)
        Me.ChkTest.Name = "ChkTest"
        Me.ChkTest.Size = New System.Drawing.Size(143, 17)
        Me.ChkTest.TabIndex = 15
        Me.ChkTest.Text = "Ne pas envoyer les mails"
        Me.ChkTest.UseVisualStyleBackColor = True
        '
        'frmParam
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(403, 453)
        Me.Controls.Add(Me.ChkTest)
        Me.Controls.Add(Me.CmbConfig)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.ChkCertifRevo)
        Me.Controls.Add(Me.ChkSSL)
        Me.Controls.Add(Me.BtnTest)
        Me.Controls.Add(Me.TxtMail)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.GrpUserMP)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.NumericUpDown)
        Me.Controls.Add(Me.ChkSecure)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.PortTxt)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ServeurTxt)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpProvider1.SetHelpKeyword(Me, "1")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmParam"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Parametrage Envoi de Mail"
        CType(Me.NumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GrpUserMP.ResumeLayout(False)
        Me.GrpUserMP.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ServeurTxt As System.Windows.Forms.TextBox
    Friend WithEvents PortTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ChkSecure As System.Windows.Forms.CheckBox
    Friend WithEvents TxtUser As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtMp1 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtMp2 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GrpUserMP As System.Windows.Forms.GroupBox
    Friend WithEvents TxtMail As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents BtnTest As System.Windows.Forms.Button
    Friend WithEvents ChkSSL As System.Windows.Forms.CheckBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ChkCertifRevo As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents CmbConfig As System.Windows.Forms.ComboBox
    Friend WithEvents ChkTest As System.Windows.Forms.CheckBox
End Class
