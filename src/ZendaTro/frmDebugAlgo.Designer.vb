Partial Class frmDebugAlgo
    Inherits System.Windows.Forms.Form

    'La méthode substituée Dispose du formulaire pour nettoyer la liste des composants.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents nudTours As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rdbAvance As System.Windows.Forms.RadioButton
    Friend WithEvents rdbStop As System.Windows.Forms.RadioButton
    Friend WithEvents rdbContinue As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblPrime As System.Windows.Forms.Label
    Friend WithEvents lblDividendes As System.Windows.Forms.Label
    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDebugAlgo))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.nudTours = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rdbAvance = New System.Windows.Forms.RadioButton()
        Me.rdbStop = New System.Windows.Forms.RadioButton()
        Me.rdbContinue = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblPrime = New System.Windows.Forms.Label()
        Me.lblDividendes = New System.Windows.Forms.Label()
        CType(Me.nudTours, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.Location = New System.Drawing.Point(120, 208)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "OK"
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(208, 208)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "Annuler"
        '
        'nudTours
        '
        Me.nudTours.Location = New System.Drawing.Point(136, 104)
        Me.nudTours.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudTours.Name = "nudTours"
        Me.nudTours.Size = New System.Drawing.Size(48, 20)
        Me.nudTours.TabIndex = 3
        Me.nudTours.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(280, 23)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Que fait-on ?"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(184, 104)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 23)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "tours "
        '
        'rdbAvance
        '
        Me.rdbAvance.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbAvance.Location = New System.Drawing.Point(16, 104)
        Me.rdbAvance.Name = "rdbAvance"
        Me.rdbAvance.Size = New System.Drawing.Size(120, 24)
        Me.rdbAvance.TabIndex = 7
        Me.rdbAvance.Text = "On avance de "
        '
        'rdbStop
        '
        Me.rdbStop.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbStop.Location = New System.Drawing.Point(16, 136)
        Me.rdbStop.Name = "rdbStop"
        Me.rdbStop.Size = New System.Drawing.Size(272, 24)
        Me.rdbStop.TabIndex = 8
        Me.rdbStop.Text = "On arrête le calcul "
        '
        'rdbContinue
        '
        Me.rdbContinue.Checked = True
        Me.rdbContinue.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbContinue.Location = New System.Drawing.Point(16, 168)
        Me.rdbContinue.Name = "rdbContinue"
        Me.rdbContinue.Size = New System.Drawing.Size(272, 24)
        Me.rdbContinue.TabIndex = 9
        Me.rdbContinue.TabStop = True
        Me.rdbContinue.Text = "On continue sans s'arrêter"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 23)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Bonus en PRIME"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(136, 23)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Bonus en DIVIDENDES"
        '
        'lblPrime
        '
        Me.lblPrime.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrime.ForeColor = System.Drawing.Color.Red
        Me.lblPrime.Location = New System.Drawing.Point(152, 8)
        Me.lblPrime.Name = "lblPrime"
        Me.lblPrime.Size = New System.Drawing.Size(120, 23)
        Me.lblPrime.TabIndex = 12
        '
        'lblDividendes
        '
        Me.lblDividendes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDividendes.ForeColor = System.Drawing.Color.Red
        Me.lblDividendes.Location = New System.Drawing.Point(152, 40)
        Me.lblDividendes.Name = "lblDividendes"
        Me.lblDividendes.Size = New System.Drawing.Size(120, 23)
        Me.lblDividendes.TabIndex = 13
        '
        'frmDebugAlgo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 238)
        Me.Controls.Add(Me.lblDividendes)
        Me.Controls.Add(Me.lblPrime)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.rdbContinue)
        Me.Controls.Add(Me.rdbStop)
        Me.Controls.Add(Me.rdbAvance)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.nudTours)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDebugAlgo"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Debug de l'algorithme"
        CType(Me.nudTours, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
