<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucOnglets
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    Friend WithEvents MonControleOnglets As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl3 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.MonControleOnglets = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        CType(Me.MonControleOnglets, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MonControleOnglets.SuspendLayout()
        Me.SuspendLayout()
        '
        'MonControleOnglets
        '
        Appearance1.AlphaLevel = CType(255, Short)
        Appearance1.FontData.BoldAsString = "True"
        Appearance1.FontData.SizeInPoints = 10.0!
        Me.MonControleOnglets.ActiveTabAppearance = Appearance1
        Appearance10.BackColor = System.Drawing.Color.White
        Appearance10.BackColor2 = System.Drawing.Color.White
        Me.MonControleOnglets.Appearance = Appearance10
        Me.MonControleOnglets.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.MonControleOnglets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MonControleOnglets.Location = New System.Drawing.Point(0, 0)
        Me.MonControleOnglets.Name = "MonControleOnglets"
        Me.MonControleOnglets.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.MonControleOnglets.Size = New System.Drawing.Size(809, 563)
        Me.MonControleOnglets.TabIndex = 0
        Me.MonControleOnglets.TabSize = New System.Drawing.Size(100, 40)
        Me.MonControleOnglets.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Standard
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(2, 21)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(805, 540)
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(805, 537)
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(805, 537)
        '
        'UltraTabPageControl3
        '
        Me.UltraTabPageControl3.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
        Me.UltraTabPageControl3.Size = New System.Drawing.Size(805, 537)
        '
        'ucOnglets
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.MonControleOnglets)
        Me.DoubleBuffered = True
        Me.Name = "ucOnglets"
        Me.Size = New System.Drawing.Size(809, 563)
        CType(Me.MonControleOnglets, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MonControleOnglets.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
