<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFicheClient
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.lblCivilite = New System.Windows.Forms.Label()
        Me.lblCivilite.Location = New System.Drawing.Point(20, 23)
        Me.lblCivilite.Name = "lblCivilite"
        Me.lblCivilite.Size = New System.Drawing.Size(150, 20)
        Me.lblCivilite.Text = "Civilité"
        Me.txtCivilite = New System.Windows.Forms.TextBox()
        Me.txtCivilite.Location = New System.Drawing.Point(180, 20)
        Me.txtCivilite.Name = "txtCivilite"
        Me.txtCivilite.Size = New System.Drawing.Size(300, 20)
        Me.txtCivilite.TabIndex = 0
        Me.lblNom = New System.Windows.Forms.Label()
        Me.lblNom.Location = New System.Drawing.Point(20, 53)
        Me.lblNom.Name = "lblNom"
        Me.lblNom.Size = New System.Drawing.Size(150, 20)
        Me.lblNom.Text = "Nom"
        Me.txtNom = New System.Windows.Forms.TextBox()
        Me.txtNom.Location = New System.Drawing.Point(180, 50)
        Me.txtNom.Name = "txtNom"
        Me.txtNom.Size = New System.Drawing.Size(300, 20)
        Me.txtNom.TabIndex = 1
        Me.lblPrenom = New System.Windows.Forms.Label()
        Me.lblPrenom.Location = New System.Drawing.Point(20, 83)
        Me.lblPrenom.Name = "lblPrenom"
        Me.lblPrenom.Size = New System.Drawing.Size(150, 20)
        Me.lblPrenom.Text = "Prénom"
        Me.txtPrenom = New System.Windows.Forms.TextBox()
        Me.txtPrenom.Location = New System.Drawing.Point(180, 80)
        Me.txtPrenom.Name = "txtPrenom"
        Me.txtPrenom.Size = New System.Drawing.Size(300, 20)
        Me.txtPrenom.TabIndex = 2
        Me.lblSociete = New System.Windows.Forms.Label()
        Me.lblSociete.Location = New System.Drawing.Point(20, 113)
        Me.lblSociete.Name = "lblSociete"
        Me.lblSociete.Size = New System.Drawing.Size(150, 20)
        Me.lblSociete.Text = "Société"
        Me.txtSociete = New System.Windows.Forms.TextBox()
        Me.txtSociete.Location = New System.Drawing.Point(180, 110)
        Me.txtSociete.Name = "txtSociete"
        Me.txtSociete.Size = New System.Drawing.Size(300, 20)
        Me.txtSociete.TabIndex = 3
        Me.lblDateNaissance = New System.Windows.Forms.Label()
        Me.lblDateNaissance.Location = New System.Drawing.Point(20, 143)
        Me.lblDateNaissance.Name = "lblDateNaissance"
        Me.lblDateNaissance.Size = New System.Drawing.Size(150, 20)
        Me.lblDateNaissance.Text = "Date de naissance"
        Me.txtDateNaissance = New System.Windows.Forms.TextBox()
        Me.txtDateNaissance.Location = New System.Drawing.Point(180, 140)
        Me.txtDateNaissance.Name = "txtDateNaissance"
        Me.txtDateNaissance.Size = New System.Drawing.Size(300, 20)
        Me.txtDateNaissance.TabIndex = 4
        Me.lblAdresse = New System.Windows.Forms.Label()
        Me.lblAdresse.Location = New System.Drawing.Point(20, 173)
        Me.lblAdresse.Name = "lblAdresse"
        Me.lblAdresse.Size = New System.Drawing.Size(150, 20)
        Me.lblAdresse.Text = "Adresse"
        Me.txtAdresse = New System.Windows.Forms.TextBox()
        Me.txtAdresse.Location = New System.Drawing.Point(180, 170)
        Me.txtAdresse.Name = "txtAdresse"
        Me.txtAdresse.Size = New System.Drawing.Size(300, 20)
        Me.txtAdresse.TabIndex = 5
        Me.lblCodePostal = New System.Windows.Forms.Label()
        Me.lblCodePostal.Location = New System.Drawing.Point(20, 203)
        Me.lblCodePostal.Name = "lblCodePostal"
        Me.lblCodePostal.Size = New System.Drawing.Size(150, 20)
        Me.lblCodePostal.Text = "Code postal"
        Me.txtCodePostal = New System.Windows.Forms.TextBox()
        Me.txtCodePostal.Location = New System.Drawing.Point(180, 200)
        Me.txtCodePostal.Name = "txtCodePostal"
        Me.txtCodePostal.Size = New System.Drawing.Size(300, 20)
        Me.txtCodePostal.TabIndex = 6
        Me.lblVille = New System.Windows.Forms.Label()
        Me.lblVille.Location = New System.Drawing.Point(20, 233)
        Me.lblVille.Name = "lblVille"
        Me.lblVille.Size = New System.Drawing.Size(150, 20)
        Me.lblVille.Text = "Ville"
        Me.txtVille = New System.Windows.Forms.TextBox()
        Me.txtVille.Location = New System.Drawing.Point(180, 230)
        Me.txtVille.Name = "txtVille"
        Me.txtVille.Size = New System.Drawing.Size(300, 20)
        Me.txtVille.TabIndex = 7
        Me.lblTelephone = New System.Windows.Forms.Label()
        Me.lblTelephone.Location = New System.Drawing.Point(20, 263)
        Me.lblTelephone.Name = "lblTelephone"
        Me.lblTelephone.Size = New System.Drawing.Size(150, 20)
        Me.lblTelephone.Text = "Téléphone"
        Me.txtTelephone = New System.Windows.Forms.TextBox()
        Me.txtTelephone.Location = New System.Drawing.Point(180, 260)
        Me.txtTelephone.Name = "txtTelephone"
        Me.txtTelephone.Size = New System.Drawing.Size(300, 20)
        Me.txtTelephone.TabIndex = 8
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.lblEmail.Location = New System.Drawing.Point(20, 293)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(150, 20)
        Me.lblEmail.Text = "E-mail"
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.txtEmail.Location = New System.Drawing.Point(180, 290)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(300, 20)
        Me.txtEmail.TabIndex = 9
        '
        'ucFicheClient
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.lblCivilite)
        Me.Controls.Add(Me.txtCivilite)
        Me.Controls.Add(Me.lblNom)
        Me.Controls.Add(Me.txtNom)
        Me.Controls.Add(Me.lblPrenom)
        Me.Controls.Add(Me.txtPrenom)
        Me.Controls.Add(Me.lblSociete)
        Me.Controls.Add(Me.txtSociete)
        Me.Controls.Add(Me.lblDateNaissance)
        Me.Controls.Add(Me.txtDateNaissance)
        Me.Controls.Add(Me.lblAdresse)
        Me.Controls.Add(Me.txtAdresse)
        Me.Controls.Add(Me.lblCodePostal)
        Me.Controls.Add(Me.txtCodePostal)
        Me.Controls.Add(Me.lblVille)
        Me.Controls.Add(Me.txtVille)
        Me.Controls.Add(Me.lblTelephone)
        Me.Controls.Add(Me.txtTelephone)
        Me.Controls.Add(Me.lblEmail)
        Me.Controls.Add(Me.txtEmail)
        Me.Name = "ucFicheClient"
        Me.Size = New System.Drawing.Size(850, 574)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCivilite As System.Windows.Forms.Label
    Friend WithEvents txtCivilite As System.Windows.Forms.TextBox
    Friend WithEvents lblNom As System.Windows.Forms.Label
    Friend WithEvents txtNom As System.Windows.Forms.TextBox
    Friend WithEvents lblPrenom As System.Windows.Forms.Label
    Friend WithEvents txtPrenom As System.Windows.Forms.TextBox
    Friend WithEvents lblSociete As System.Windows.Forms.Label
    Friend WithEvents txtSociete As System.Windows.Forms.TextBox
    Friend WithEvents lblDateNaissance As System.Windows.Forms.Label
    Friend WithEvents txtDateNaissance As System.Windows.Forms.TextBox
    Friend WithEvents lblAdresse As System.Windows.Forms.Label
    Friend WithEvents txtAdresse As System.Windows.Forms.TextBox
    Friend WithEvents lblCodePostal As System.Windows.Forms.Label
    Friend WithEvents txtCodePostal As System.Windows.Forms.TextBox
    Friend WithEvents lblVille As System.Windows.Forms.Label
    Friend WithEvents txtVille As System.Windows.Forms.TextBox
    Friend WithEvents lblTelephone As System.Windows.Forms.Label
    Friend WithEvents txtTelephone As System.Windows.Forms.TextBox
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
End Class
