<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TrV1 = New System.Windows.Forms.TreeView()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Gag2 = New System.Windows.Forms.ProgressBar()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Gag1 = New System.Windows.Forms.ProgressBar()
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.OuvrirFichierToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ParametresToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StopEnvoiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RepriseEnvoiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.MainMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TrV1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox1, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 24)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(947, 669)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'TrV1
        '
        Me.TrV1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TrV1.Location = New System.Drawing.Point(3, 103)
        Me.TrV1.Name = "TrV1"
        Me.TrV1.Size = New System.Drawing.Size(941, 563)
        Me.TrV1.TabIndex = 9
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Gag2)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(3, 53)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(941, 44)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "GroupBox2"
        Me.GroupBox2.Visible = False
        '
        'Gag2
        '
        Me.Gag2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Gag2.Location = New System.Drawing.Point(3, 16)
        Me.Gag2.Name = "Gag2"
        Me.Gag2.Size = New System.Drawing.Size(935, 25)
        Me.Gag2.TabIndex = 3
        Me.Gag2.Value = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Gag1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(941, 44)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'Gag1
        '
        Me.Gag1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Gag1.Location = New System.Drawing.Point(3, 16)
        Me.Gag1.Name = "Gag1"
        Me.Gag1.Size = New System.Drawing.Size(935, 25)
        Me.Gag1.TabIndex = 6
        Me.Gag1.Value = 1
        Me.Gag1.Visible = False
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OuvrirFichierToolStripMenuItem, Me.ParametresToolStripMenuItem, Me.StopEnvoiToolStripMenuItem, Me.RepriseEnvoiToolStripMenuItem})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Size = New System.Drawing.Size(947, 24)
        Me.MainMenu.TabIndex = 1
        Me.MainMenu.Text = "MenuStrip1"
        '
        'OuvrirFichierToolStripMenuItem
        '
        Me.OuvrirFichierToolStripMenuItem.Name = "OuvrirFichierToolStripMenuItem"
        Me.OuvrirFichierToolStripMenuItem.Size = New System.Drawing.Size(90, 20)
        Me.OuvrirFichierToolStripMenuItem.Text = "Ouvrir Fichier"
        '
        'ParametresToolStripMenuItem
        '
        Me.ParametresToolStripMenuItem.Name = "ParametresToolStripMenuItem"
        Me.ParametresToolStripMenuItem.Size = New System.Drawing.Size(78, 20)
        Me.ParametresToolStripMenuItem.Text = "Paramètres"
        '
        'StopEnvoiToolStripMenuItem
        '
        Me.StopEnvoiToolStripMenuItem.Enabled = False
        Me.StopEnvoiToolStripMenuItem.Name = "StopEnvoiToolStripMenuItem"
        Me.StopEnvoiToolStripMenuItem.Size = New System.Drawing.Size(75, 20)
        Me.StopEnvoiToolStripMenuItem.Text = "Stop Envoi"
        '
        'RepriseEnvoiToolStripMenuItem
        '
        Me.RepriseEnvoiToolStripMenuItem.Name = "RepriseEnvoiToolStripMenuItem"
        Me.RepriseEnvoiToolStripMenuItem.Size = New System.Drawing.Size(89, 20)
        Me.RepriseEnvoiToolStripMenuItem.Text = "Reprise Envoi"
        Me.RepriseEnvoiToolStripMenuItem.Visible = False
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "D:\Mes Documents\Visual Studio 2012\Projects\SendMailV2\Aide\SendMailV3.chm"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(947, 693)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.MainMenu)
        Me.HelpProvider1.SetHelpKeyword(Me, "2")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "Form1"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "SendMailV3"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Gag1 As System.Windows.Forms.ProgressBar
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Gag2 As System.Windows.Forms.ProgressBar
    Friend WithEvents TrV1 As System.Windows.Forms.TreeView
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents ParametresToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents StopEnvoiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RepriseEnvoiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OuvrirFichierToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

End Class
