<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucTableaux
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
        Me.lblTitre = New System.Windows.Forms.Label()
        Me.dgvTableau = New System.Windows.Forms.DataGridView()
        CType(Me.dgvTableau, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitre
        '
        Me.lblTitre.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitre.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitre.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblTitre.Name = "lblTitre"
        Me.lblTitre.Size = New System.Drawing.Size(850, 25)
        '
        'dgvTableau
        '
        Me.dgvTableau.AllowUserToAddRows = False
        Me.dgvTableau.AllowUserToDeleteRows = False
        Me.dgvTableau.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvTableau.BackgroundColor = System.Drawing.Color.White
        Me.dgvTableau.ColumnHeadersVisible = False
        Me.dgvTableau.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvTableau.Name = "dgvTableau"
        Me.dgvTableau.ReadOnly = True
        Me.dgvTableau.RowHeadersVisible = False
        '
        'ucTableaux
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.dgvTableau)
        Me.Controls.Add(Me.lblTitre)
        Me.Name = "ucTableaux"
        Me.Size = New System.Drawing.Size(850, 470)
        CType(Me.dgvTableau, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitre As System.Windows.Forms.Label
    Friend WithEvents dgvTableau As System.Windows.Forms.DataGridView
End Class
