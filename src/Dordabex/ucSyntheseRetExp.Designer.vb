<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSyntheseRetExp
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Forms
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Forms
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.xtraTabPageRV = New DevExpress.XtraTab.XtraTabPage()
        Me.uctabSyntheseRV = New Dordabex.ucTableaux()
        Me.ucGraphWPF_RetExp1 = New Dordabex.ucGraphWPF_RetExp()
        Me.xtraTabCtrlRetExp = New DevExpress.XtraTab.XtraTabControl()
        Me.xtraTabPageRT = New DevExpress.XtraTab.XtraTabPage()
        Me.uctabSyntheseRT = New Dordabex.ucTableaux()
        Me.ucGraphWPF_RetExp2 = New Dordabex.ucGraphWPF_RetExp()
        Me.xtraTabPageDeces = New DevExpress.XtraTab.XtraTabPage()
        Me.uctabSyntheseDC = New Dordabex.ucTableaux()
        Me.ucGraphWPF_RetExp3 = New Dordabex.ucGraphWPF_RetExp()
        Me.xtraTabPageDep = New DevExpress.XtraTab.XtraTabPage()
        Me.uctabSyntheseDep = New Dordabex.ucTableaux()
        Me.ucGraphWPF_RetExp4 = New Dordabex.ucGraphWPF_RetExp()
        Me.xtraTabPageRV.SuspendLayout()
        CType(Me.xtraTabCtrlRetExp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.xtraTabCtrlRetExp.SuspendLayout()
        Me.xtraTabPageRT.SuspendLayout()
        Me.xtraTabPageDep.SuspendLayout()
        Me.xtraTabPageDeces.SuspendLayout()
        Me.SuspendLayout()
        '
        'xtraTabPageRV
        '
        Me.xtraTabPageRV.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.xtraTabPageRV.Appearance.PageClient.Options.UseBackColor = True
        Me.xtraTabPageRV.AutoScroll = True
        Me.xtraTabPageRV.Controls.Add(Me.uctabSyntheseRV)
        Me.xtraTabPageRV.Controls.Add(Me.ucGraphWPF_RetExp1)
        Me.xtraTabPageRV.Name = "xtraTabPageRV"
        Me.xtraTabPageRV.Size = New System.Drawing.Size(843, 1604)
        Me.xtraTabPageRV.Text = "Besoins Rente Viagère"
        '
        'uctabSyntheseRV
        '
        Me.uctabSyntheseRV.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uctabSyntheseRV.BackColor = System.Drawing.Color.Transparent
        Me.uctabSyntheseRV.ColonnesAAfficher = Nothing
        Me.uctabSyntheseRV.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.uctabSyntheseRV.Location = New System.Drawing.Point(8, 561)
        Me.uctabSyntheseRV.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.uctabSyntheseRV.Name = "uctabSyntheseRV"
        Me.uctabSyntheseRV.Size = New System.Drawing.Size(831, 1085)
        Me.uctabSyntheseRV.TabIndex = 58
        '
        'ucGraphWPF_RetExp1
        '
        Me.ucGraphWPF_RetExp1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucGraphWPF_RetExp1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucGraphWPF_RetExp1.BackColor = System.Drawing.Color.Transparent
        Me.ucGraphWPF_RetExp1.CoefficientEchelle = 1
        Me.ucGraphWPF_RetExp1.Cursor = System.Windows.Forms.Cursors.Default
        Me.ucGraphWPF_RetExp1.Location = New System.Drawing.Point(8, 8)
        Me.ucGraphWPF_RetExp1.Name = "ucGraphWPF_RetExp1"
        Me.ucGraphWPF_RetExp1.Size = New System.Drawing.Size(827, 545)
        Me.ucGraphWPF_RetExp1.TabIndex = 0
        '
        'xtraTabCtrlRetExp
        '
        Me.xtraTabCtrlRetExp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xtraTabCtrlRetExp.Appearance.BackColor = System.Drawing.Color.White
        Me.xtraTabCtrlRetExp.Appearance.Options.UseBackColor = True
        Me.xtraTabCtrlRetExp.Location = New System.Drawing.Point(0, 0)
        Me.xtraTabCtrlRetExp.Name = "xtraTabCtrlRetExp"
        Me.xtraTabCtrlRetExp.SelectedTabPage = Me.xtraTabPageRV
        Me.xtraTabCtrlRetExp.Size = New System.Drawing.Size(849, 1654)
        Me.xtraTabCtrlRetExp.TabIndex = 56
        Me.xtraTabCtrlRetExp.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.xtraTabPageRV, Me.xtraTabPageRT, Me.xtraTabPageDep, Me.xtraTabPageDeces})
        '
        'xtraTabPageRT
        '
        Me.xtraTabPageRT.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.xtraTabPageRT.Appearance.PageClient.Options.UseBackColor = True
        Me.xtraTabPageRT.AutoScroll = True
        Me.xtraTabPageRT.Controls.Add(Me.uctabSyntheseRT)
        Me.xtraTabPageRT.Controls.Add(Me.ucGraphWPF_RetExp2)
        Me.xtraTabPageRT.Name = "xtraTabPageRT"
        Me.xtraTabPageRT.Size = New System.Drawing.Size(843, 1604)
        Me.xtraTabPageRT.Text = "Besoins Rente Temporaire"
        '
        'uctabSyntheseRT
        '
        Me.uctabSyntheseRT.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uctabSyntheseRT.BackColor = System.Drawing.Color.Transparent
        Me.uctabSyntheseRT.ColonnesAAfficher = Nothing
        Me.uctabSyntheseRT.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.uctabSyntheseRT.Location = New System.Drawing.Point(8, 561)
        Me.uctabSyntheseRT.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.uctabSyntheseRT.Name = "uctabSyntheseRT"
        Me.uctabSyntheseRT.Size = New System.Drawing.Size(831, 1085)
        Me.uctabSyntheseRT.TabIndex = 59
        '
        'ucGraphWPF_RetExp2
        '
        Me.ucGraphWPF_RetExp2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucGraphWPF_RetExp2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucGraphWPF_RetExp2.BackColor = System.Drawing.Color.Transparent
        Me.ucGraphWPF_RetExp2.CoefficientEchelle = 1
        Me.ucGraphWPF_RetExp2.Cursor = System.Windows.Forms.Cursors.Default
        Me.ucGraphWPF_RetExp2.Location = New System.Drawing.Point(8, 8)
        Me.ucGraphWPF_RetExp2.Name = "ucGraphWPF_RetExp2"
        Me.ucGraphWPF_RetExp2.Size = New System.Drawing.Size(827, 545)
        Me.ucGraphWPF_RetExp2.TabIndex = 2
        '
        'xtraTabPageDeces
        '
        Me.xtraTabPageDeces.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.xtraTabPageDeces.Appearance.PageClient.Options.UseBackColor = True
        Me.xtraTabPageDeces.AutoScroll = True
        Me.xtraTabPageDeces.Controls.Add(Me.uctabSyntheseDC)
        Me.xtraTabPageDeces.Controls.Add(Me.ucGraphWPF_RetExp4)
        Me.xtraTabPageDeces.Name = "xtraTabPageDeces"
        Me.xtraTabPageDeces.Size = New System.Drawing.Size(843, 1404)
        Me.xtraTabPageDeces.Text = "Besoins Décès"
        '
        'uctabSyntheseDC
        '
        Me.uctabSyntheseDC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uctabSyntheseDC.BackColor = System.Drawing.Color.Transparent
        Me.uctabSyntheseDC.ColonnesAAfficher = Nothing
        Me.uctabSyntheseDC.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.uctabSyntheseDC.Location = New System.Drawing.Point(8, 561)
        Me.uctabSyntheseDC.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.uctabSyntheseDC.Name = "uctabSyntheseDC"
        Me.uctabSyntheseDC.Size = New System.Drawing.Size(831, 885)
        Me.uctabSyntheseDC.TabIndex = 59
        '
        'ucGraphWPF_RetExp4
        '
        Me.ucGraphWPF_RetExp4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucGraphWPF_RetExp4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucGraphWPF_RetExp4.BackColor = System.Drawing.Color.Transparent
        Me.ucGraphWPF_RetExp4.CoefficientEchelle = 1
        Me.ucGraphWPF_RetExp4.Cursor = System.Windows.Forms.Cursors.Default
        Me.ucGraphWPF_RetExp4.Location = New System.Drawing.Point(8, 8)
        Me.ucGraphWPF_RetExp4.Name = "ucGraphWPF_RetExp4"
        Me.ucGraphWPF_RetExp4.Size = New System.Drawing.Size(827, 545)
        Me.ucGraphWPF_RetExp4.TabIndex = 4
        '
        'xtraTabPageDep
        '
        Me.xtraTabPageDep.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.xtraTabPageDep.Appearance.PageClient.Options.UseBackColor = True
        Me.xtraTabPageDep.AutoScroll = True
        Me.xtraTabPageDep.Controls.Add(Me.uctabSyntheseDep)
        Me.xtraTabPageDep.Controls.Add(Me.ucGraphWPF_RetExp3)
        Me.xtraTabPageDep.Name = "xtraTabPageDep"
        Me.xtraTabPageDep.Size = New System.Drawing.Size(843, 1404)
        Me.xtraTabPageDep.Text = "Besoins Dépendance"
        '
        'uctabSyntheseDep
        '
        Me.uctabSyntheseDep.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uctabSyntheseDep.BackColor = System.Drawing.Color.Transparent
        Me.uctabSyntheseDep.ColonnesAAfficher = Nothing
        Me.uctabSyntheseDep.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.uctabSyntheseDep.Location = New System.Drawing.Point(8, 561)
        Me.uctabSyntheseDep.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.uctabSyntheseDep.Name = "uctabSyntheseDep"
        Me.uctabSyntheseDep.Size = New System.Drawing.Size(831, 885)
        Me.uctabSyntheseDep.TabIndex = 59
        '
        'ucGraphWPF_RetExp3
        '
        Me.ucGraphWPF_RetExp3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucGraphWPF_RetExp3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucGraphWPF_RetExp3.BackColor = System.Drawing.Color.Transparent
        Me.ucGraphWPF_RetExp3.CoefficientEchelle = 1
        Me.ucGraphWPF_RetExp3.Cursor = System.Windows.Forms.Cursors.Default
        Me.ucGraphWPF_RetExp3.Location = New System.Drawing.Point(8, 8)
        Me.ucGraphWPF_RetExp3.Name = "ucGraphWPF_RetExp3"
        Me.ucGraphWPF_RetExp3.Size = New System.Drawing.Size(827, 545)
        Me.ucGraphWPF_RetExp3.TabIndex = 3
        '
        'ucSyntheseRetExp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.xtraTabCtrlRetExp)
        Me.DoubleBuffered = True
        Me.Name = "ucSyntheseRetExp"
        Me.Size = New System.Drawing.Size(849, 1432)
        Me.xtraTabPageRV.ResumeLayout(False)
        CType(Me.xtraTabCtrlRetExp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.xtraTabCtrlRetExp.ResumeLayout(False)
        Me.xtraTabPageRT.ResumeLayout(False)
        Me.xtraTabPageDep.ResumeLayout(False)
        Me.xtraTabPageDeces.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents xtraTabPageRV As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents xtraTabCtrlRetExp As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents ucGraphWPF_RetExp1 As ucGraphWPF_RetExp
    Friend WithEvents uctabSyntheseRV As ucTableaux
    Friend WithEvents xtraTabPageRT As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents xtraTabPageDeces As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents xtraTabPageDep As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ucGraphWPF_RetExp2 As ucGraphWPF_RetExp
    Friend WithEvents ucGraphWPF_RetExp3 As ucGraphWPF_RetExp
    Friend WithEvents ucGraphWPF_RetExp4 As ucGraphWPF_RetExp
    Friend WithEvents uctabSyntheseRT As ucTableaux
    Friend WithEvents uctabSyntheseDC As ucTableaux
    Friend WithEvents uctabSyntheseDep As ucTableaux


End Class
