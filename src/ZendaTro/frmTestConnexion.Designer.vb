<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTestConnexion
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTestConnexion))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.gbTypeProxy = New System.Windows.Forms.GroupBox()
        Me.rdb4 = New System.Windows.Forms.RadioButton()
        Me.rdb3 = New System.Windows.Forms.RadioButton()
        Me.rdb2 = New System.Windows.Forms.RadioButton()
        Me.rdb1 = New System.Windows.Forms.RadioButton()
        Me.rdb0 = New System.Windows.Forms.RadioButton()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.lblMdp = New System.Windows.Forms.Label()
        Me.lblLogin = New System.Windows.Forms.Label()
        Me.lblAdresse = New System.Windows.Forms.Label()
        Me.txtMdpProxy = New System.Windows.Forms.TextBox()
        Me.txtLoginProxy = New System.Windows.Forms.TextBox()
        Me.txtProxy = New System.Windows.Forms.TextBox()
        Me.lblDomaine = New System.Windows.Forms.Label()
        Me.txtDomaine = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.btnEnregistrer = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.btnAnnuler = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.gbTypeProxy.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.gbTypeProxy)
        Me.GroupBox1.Controls.Add(Me.lblPort)
        Me.GroupBox1.Controls.Add(Me.txtPort)
        Me.GroupBox1.Controls.Add(Me.lblMdp)
        Me.GroupBox1.Controls.Add(Me.lblLogin)
        Me.GroupBox1.Controls.Add(Me.lblAdresse)
        Me.GroupBox1.Controls.Add(Me.txtMdpProxy)
        Me.GroupBox1.Controls.Add(Me.txtLoginProxy)
        Me.GroupBox1.Controls.Add(Me.txtProxy)
        Me.GroupBox1.Controls.Add(Me.lblDomaine)
        Me.GroupBox1.Controls.Add(Me.txtDomaine)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 64)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(496, 224)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Paramètres Proxy"
        '
        'gbTypeProxy
        '
        Me.gbTypeProxy.Controls.Add(Me.rdb4)
        Me.gbTypeProxy.Controls.Add(Me.rdb3)
        Me.gbTypeProxy.Controls.Add(Me.rdb2)
        Me.gbTypeProxy.Controls.Add(Me.rdb1)
        Me.gbTypeProxy.Controls.Add(Me.rdb0)
        Me.gbTypeProxy.Location = New System.Drawing.Point(8, 24)
        Me.gbTypeProxy.Name = "gbTypeProxy"
        Me.gbTypeProxy.Size = New System.Drawing.Size(184, 192)
        Me.gbTypeProxy.TabIndex = 16
        Me.gbTypeProxy.TabStop = False
        Me.gbTypeProxy.Text = "Type de Proxy"
        '
        'rdb4
        '
        Me.rdb4.Location = New System.Drawing.Point(8, 160)
        Me.rdb4.Name = "rdb4"
        Me.rdb4.Size = New System.Drawing.Size(168, 24)
        Me.rdb4.TabIndex = 9
        Me.rdb4.Tag = "4"
        Me.rdb4.Text = "Paramètres de IE"
        Me.rdb4.Visible = False
        '
        'rdb3
        '
        Me.rdb3.Location = New System.Drawing.Point(8, 120)
        Me.rdb3.Name = "rdb3"
        Me.rdb3.Size = New System.Drawing.Size(168, 32)
        Me.rdb3.TabIndex = 8
        Me.rdb3.Tag = "3"
        Me.rdb3.Text = "Script de configuration automatique"
        '
        'rdb2
        '
        Me.rdb2.Location = New System.Drawing.Point(8, 88)
        Me.rdb2.Name = "rdb2"
        Me.rdb2.Size = New System.Drawing.Size(168, 24)
        Me.rdb2.TabIndex = 7
        Me.rdb2.Tag = "2"
        Me.rdb2.Text = "Avec authentification"
        '
        'rdb1
        '
        Me.rdb1.Location = New System.Drawing.Point(8, 56)
        Me.rdb1.Name = "rdb1"
        Me.rdb1.Size = New System.Drawing.Size(168, 24)
        Me.rdb1.TabIndex = 6
        Me.rdb1.Tag = "1"
        Me.rdb1.Text = "Adresse-Port"
        '
        'rdb0
        '
        Me.rdb0.Checked = True
        Me.rdb0.Location = New System.Drawing.Point(8, 24)
        Me.rdb0.Name = "rdb0"
        Me.rdb0.Size = New System.Drawing.Size(168, 24)
        Me.rdb0.TabIndex = 5
        Me.rdb0.TabStop = True
        Me.rdb0.Tag = "0"
        Me.rdb0.Text = "Aucun - pas de proxy"
        '
        'lblPort
        '
        Me.lblPort.Enabled = False
        Me.lblPort.Location = New System.Drawing.Point(208, 56)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(200, 16)
        Me.lblPort.TabIndex = 13
        Me.lblPort.Text = "Port"
        '
        'txtPort
        '
        Me.txtPort.Enabled = False
        Me.txtPort.Location = New System.Drawing.Point(208, 72)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(272, 20)
        Me.txtPort.TabIndex = 1
        '
        'lblMdp
        '
        Me.lblMdp.Enabled = False
        Me.lblMdp.Location = New System.Drawing.Point(208, 136)
        Me.lblMdp.Name = "lblMdp"
        Me.lblMdp.Size = New System.Drawing.Size(200, 16)
        Me.lblMdp.TabIndex = 11
        Me.lblMdp.Text = "Mot de passe"
        '
        'lblLogin
        '
        Me.lblLogin.Enabled = False
        Me.lblLogin.Location = New System.Drawing.Point(208, 96)
        Me.lblLogin.Name = "lblLogin"
        Me.lblLogin.Size = New System.Drawing.Size(208, 16)
        Me.lblLogin.TabIndex = 10
        Me.lblLogin.Text = "Nom d'utilisateur"
        '
        'lblAdresse
        '
        Me.lblAdresse.Enabled = False
        Me.lblAdresse.Location = New System.Drawing.Point(208, 16)
        Me.lblAdresse.Name = "lblAdresse"
        Me.lblAdresse.Size = New System.Drawing.Size(200, 16)
        Me.lblAdresse.TabIndex = 9
        Me.lblAdresse.Text = "Adressse"
        '
        'txtMdpProxy
        '
        Me.txtMdpProxy.Enabled = False
        Me.txtMdpProxy.Location = New System.Drawing.Point(208, 152)
        Me.txtMdpProxy.Name = "txtMdpProxy"
        Me.txtMdpProxy.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtMdpProxy.Size = New System.Drawing.Size(272, 20)
        Me.txtMdpProxy.TabIndex = 3
        '
        'txtLoginProxy
        '
        Me.txtLoginProxy.Enabled = False
        Me.txtLoginProxy.Location = New System.Drawing.Point(208, 112)
        Me.txtLoginProxy.Name = "txtLoginProxy"
        Me.txtLoginProxy.Size = New System.Drawing.Size(272, 20)
        Me.txtLoginProxy.TabIndex = 2
        '
        'txtProxy
        '
        Me.txtProxy.Enabled = False
        Me.txtProxy.Location = New System.Drawing.Point(208, 32)
        Me.txtProxy.Name = "txtProxy"
        Me.txtProxy.Size = New System.Drawing.Size(272, 20)
        Me.txtProxy.TabIndex = 0
        '
        'lblDomaine
        '
        Me.lblDomaine.Enabled = False
        Me.lblDomaine.Location = New System.Drawing.Point(208, 176)
        Me.lblDomaine.Name = "lblDomaine"
        Me.lblDomaine.Size = New System.Drawing.Size(216, 16)
        Me.lblDomaine.TabIndex = 3
        Me.lblDomaine.Text = "Domaine"
        '
        'txtDomaine
        '
        Me.txtDomaine.Enabled = False
        Me.txtDomaine.Location = New System.Drawing.Point(208, 192)
        Me.txtDomaine.Name = "txtDomaine"
        Me.txtDomaine.Size = New System.Drawing.Size(272, 20)
        Me.txtDomaine.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Image = CType(resources.GetObject("Label1.Image"), System.Drawing.Image)
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Location = New System.Drawing.Point(16, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(376, 48)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "          Paramétrage de la connexion Internet"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnTest
        '
        Me.btnTest.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnTest.Location = New System.Drawing.Point(16, 344)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(120, 24)
        Me.btnTest.TabIndex = 16
        Me.btnTest.Text = "Tester la connexion"
        '
        'btnEnregistrer
        '
        Me.btnEnregistrer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEnregistrer.Location = New System.Drawing.Point(392, 344)
        Me.btnEnregistrer.Name = "btnEnregistrer"
        Me.btnEnregistrer.Size = New System.Drawing.Size(120, 24)
        Me.btnEnregistrer.TabIndex = 17
        Me.btnEnregistrer.Text = "Enregistrer et Fermer"
        '
        'lblInfo
        '
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(24, 296)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(488, 40)
        Me.lblInfo.TabIndex = 18
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnAnnuler
        '
        Me.btnAnnuler.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAnnuler.Location = New System.Drawing.Point(264, 344)
        Me.btnAnnuler.Name = "btnAnnuler"
        Me.btnAnnuler.Size = New System.Drawing.Size(120, 24)
        Me.btnAnnuler.TabIndex = 19
        Me.btnAnnuler.Text = "Annuler"
        '
        'frmTestConnexion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(528, 374)
        Me.Controls.Add(Me.btnAnnuler)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.btnEnregistrer)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTestConnexion"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Paramètres et test de connexion"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbTypeProxy.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbTypeProxy As System.Windows.Forms.GroupBox
    Friend WithEvents rdb4 As System.Windows.Forms.RadioButton
    Friend WithEvents rdb3 As System.Windows.Forms.RadioButton
    Friend WithEvents rdb2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdb1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdb0 As System.Windows.Forms.RadioButton
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents lblMdp As System.Windows.Forms.Label
    Friend WithEvents lblLogin As System.Windows.Forms.Label
    Friend WithEvents lblAdresse As System.Windows.Forms.Label
    Friend WithEvents txtMdpProxy As System.Windows.Forms.TextBox
    Friend WithEvents txtLoginProxy As System.Windows.Forms.TextBox
    Friend WithEvents txtProxy As System.Windows.Forms.TextBox
    Friend WithEvents lblDomaine As System.Windows.Forms.Label
    Friend WithEvents txtDomaine As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents btnEnregistrer As System.Windows.Forms.Button
    Friend WithEvents btnAnnuler As System.Windows.Forms.Button
End Class
