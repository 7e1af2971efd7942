<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSyntheseCS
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
        Me.xtraTabCtrlCS = New DevExpress.XtraTab.XtraTabControl()
        Me.tabPageSynthese = New DevExpress.XtraTab.XtraTabPage()
        Me.UcGraphCS1 = New Dordabex.ucGraphCS_PrestationsWPF()
        Me.UcGraphCS2 = New Dordabex.ucGraphCS_PrestationsWPF()
        Me.tabPageIJ = New DevExpress.XtraTab.XtraTabPage()
        Me.UcGraphCS_Prestations1 = New Dordabex.ucGraphCS_PrestationsWPF()
        Me.UcGraphCS_Prestations5 = New Dordabex.ucGraphCS_PrestationsWPF()
        Me.tabPageInval = New DevExpress.XtraTab.XtraTabPage()
        Me.UcGraphCS_Prestations2 = New Dordabex.ucGraphCS_PrestationsWPF()
        Me.UcGraphCS_Prestations6 = New Dordabex.ucGraphCS_PrestationsWPF()
        Me.tabPageDC = New DevExpress.XtraTab.XtraTabPage()
        Me.UcGraphCS_Prestations3 = New Dordabex.ucGraphCS_PrestationsWPF()
        Me.UcGraphCS_Prestations7 = New Dordabex.ucGraphCS_PrestationsWPF()
        Me.tabPageDC2 = New DevExpress.XtraTab.XtraTabPage()
        Me.UcGraphCS_Prestations9 = New Dordabex.ucGraphCS_PrestationsWPF()
        Me.UcGraphCS_Prestations10 = New Dordabex.ucGraphCS_PrestationsWPF()
        Me.tabPageRet = New DevExpress.XtraTab.XtraTabPage()
        Me.UcGraphCS_Prestations4 = New Dordabex.ucGraphCS_PrestationsWPF()
        Me.UcGraphCS_Prestations8 = New Dordabex.ucGraphCS_PrestationsWPF()
        Me.SuspendLayout()
        '
        'UcGraphCS1
        '
        Me.UcGraphCS1.Location = New System.Drawing.Point(8, 8)
        Me.UcGraphCS1.Name = "UcGraphCS1"
        Me.UcGraphCS1.Size = New System.Drawing.Size(779, 500)
        '
        'UcGraphCS2
        '
        Me.UcGraphCS2.Location = New System.Drawing.Point(8, 516)
        Me.UcGraphCS2.Name = "UcGraphCS2"
        Me.UcGraphCS2.Size = New System.Drawing.Size(779, 500)
        '
        'tabPageSynthese
        '
        Me.tabPageSynthese.AutoScroll = True
        Me.tabPageSynthese.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.tabPageSynthese.Appearance.PageClient.Options.UseBackColor = True
        Me.tabPageSynthese.Controls.Add(Me.UcGraphCS1)
        Me.tabPageSynthese.Controls.Add(Me.UcGraphCS2)
        Me.tabPageSynthese.Name = "tabPageSynthese"
        Me.tabPageSynthese.Text = "Synthèse"
        '
        'UcGraphCS_Prestations1
        '
        Me.UcGraphCS_Prestations1.Location = New System.Drawing.Point(8, 8)
        Me.UcGraphCS_Prestations1.Name = "UcGraphCS_Prestations1"
        Me.UcGraphCS_Prestations1.Size = New System.Drawing.Size(779, 500)
        '
        'UcGraphCS_Prestations5
        '
        Me.UcGraphCS_Prestations5.Location = New System.Drawing.Point(8, 516)
        Me.UcGraphCS_Prestations5.Name = "UcGraphCS_Prestations5"
        Me.UcGraphCS_Prestations5.Size = New System.Drawing.Size(779, 500)
        '
        'tabPageIJ
        '
        Me.tabPageIJ.AutoScroll = True
        Me.tabPageIJ.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.tabPageIJ.Appearance.PageClient.Options.UseBackColor = True
        Me.tabPageIJ.Controls.Add(Me.UcGraphCS_Prestations1)
        Me.tabPageIJ.Controls.Add(Me.UcGraphCS_Prestations5)
        Me.tabPageIJ.Name = "tabPageIJ"
        Me.tabPageIJ.Text = "Indemnités journalières"
        '
        'UcGraphCS_Prestations2
        '
        Me.UcGraphCS_Prestations2.Location = New System.Drawing.Point(8, 8)
        Me.UcGraphCS_Prestations2.Name = "UcGraphCS_Prestations2"
        Me.UcGraphCS_Prestations2.Size = New System.Drawing.Size(779, 500)
        '
        'UcGraphCS_Prestations6
        '
        Me.UcGraphCS_Prestations6.Location = New System.Drawing.Point(8, 516)
        Me.UcGraphCS_Prestations6.Name = "UcGraphCS_Prestations6"
        Me.UcGraphCS_Prestations6.Size = New System.Drawing.Size(779, 500)
        '
        'tabPageInval
        '
        Me.tabPageInval.AutoScroll = True
        Me.tabPageInval.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.tabPageInval.Appearance.PageClient.Options.UseBackColor = True
        Me.tabPageInval.Controls.Add(Me.UcGraphCS_Prestations2)
        Me.tabPageInval.Controls.Add(Me.UcGraphCS_Prestations6)
        Me.tabPageInval.Name = "tabPageInval"
        Me.tabPageInval.Text = "Invalidité"
        '
        'UcGraphCS_Prestations3
        '
        Me.UcGraphCS_Prestations3.Location = New System.Drawing.Point(8, 8)
        Me.UcGraphCS_Prestations3.Name = "UcGraphCS_Prestations3"
        Me.UcGraphCS_Prestations3.Size = New System.Drawing.Size(779, 500)
        '
        'UcGraphCS_Prestations7
        '
        Me.UcGraphCS_Prestations7.Location = New System.Drawing.Point(8, 516)
        Me.UcGraphCS_Prestations7.Name = "UcGraphCS_Prestations7"
        Me.UcGraphCS_Prestations7.Size = New System.Drawing.Size(779, 500)
        '
        'tabPageDC
        '
        Me.tabPageDC.AutoScroll = True
        Me.tabPageDC.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.tabPageDC.Appearance.PageClient.Options.UseBackColor = True
        Me.tabPageDC.Controls.Add(Me.UcGraphCS_Prestations3)
        Me.tabPageDC.Controls.Add(Me.UcGraphCS_Prestations7)
        Me.tabPageDC.Name = "tabPageDC"
        Me.tabPageDC.Text = "Décès"
        '
        'UcGraphCS_Prestations9
        '
        Me.UcGraphCS_Prestations9.Location = New System.Drawing.Point(8, 8)
        Me.UcGraphCS_Prestations9.Name = "UcGraphCS_Prestations9"
        Me.UcGraphCS_Prestations9.Size = New System.Drawing.Size(779, 500)
        '
        'UcGraphCS_Prestations10
        '
        Me.UcGraphCS_Prestations10.Location = New System.Drawing.Point(8, 516)
        Me.UcGraphCS_Prestations10.Name = "UcGraphCS_Prestations10"
        Me.UcGraphCS_Prestations10.Size = New System.Drawing.Size(779, 500)
        '
        'tabPageDC2
        '
        Me.tabPageDC2.AutoScroll = True
        Me.tabPageDC2.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.tabPageDC2.Appearance.PageClient.Options.UseBackColor = True
        Me.tabPageDC2.Controls.Add(Me.UcGraphCS_Prestations9)
        Me.tabPageDC2.Controls.Add(Me.UcGraphCS_Prestations10)
        Me.tabPageDC2.Name = "tabPageDC2"
        Me.tabPageDC2.Text = "Décès (rente)"
        '
        'UcGraphCS_Prestations4
        '
        Me.UcGraphCS_Prestations4.Location = New System.Drawing.Point(8, 8)
        Me.UcGraphCS_Prestations4.Name = "UcGraphCS_Prestations4"
        Me.UcGraphCS_Prestations4.Size = New System.Drawing.Size(779, 500)
        '
        'UcGraphCS_Prestations8
        '
        Me.UcGraphCS_Prestations8.Location = New System.Drawing.Point(8, 516)
        Me.UcGraphCS_Prestations8.Name = "UcGraphCS_Prestations8"
        Me.UcGraphCS_Prestations8.Size = New System.Drawing.Size(779, 500)
        '
        'tabPageRet
        '
        Me.tabPageRet.AutoScroll = True
        Me.tabPageRet.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.tabPageRet.Appearance.PageClient.Options.UseBackColor = True
        Me.tabPageRet.Controls.Add(Me.UcGraphCS_Prestations4)
        Me.tabPageRet.Controls.Add(Me.UcGraphCS_Prestations8)
        Me.tabPageRet.Name = "tabPageRet"
        Me.tabPageRet.Text = "Retraite"
        '
        'xtraTabCtrlCS
        '
        Me.xtraTabCtrlCS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xtraTabCtrlCS.Name = "xtraTabCtrlCS"
        Me.xtraTabCtrlCS.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tabPageSynthese, Me.tabPageIJ, Me.tabPageInval, Me.tabPageDC, Me.tabPageDC2, Me.tabPageRet})
        '
        'ucSyntheseCS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.xtraTabCtrlCS)
        Me.Name = "ucSyntheseCS"
        Me.Size = New System.Drawing.Size(850, 574)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents xtraTabCtrlCS As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tabPageSynthese As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UcGraphCS1 As Dordabex.ucGraphCS_PrestationsWPF
    Friend WithEvents UcGraphCS2 As Dordabex.ucGraphCS_PrestationsWPF
    Friend WithEvents tabPageIJ As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UcGraphCS_Prestations1 As Dordabex.ucGraphCS_PrestationsWPF
    Friend WithEvents UcGraphCS_Prestations5 As Dordabex.ucGraphCS_PrestationsWPF
    Friend WithEvents tabPageInval As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UcGraphCS_Prestations2 As Dordabex.ucGraphCS_PrestationsWPF
    Friend WithEvents UcGraphCS_Prestations6 As Dordabex.ucGraphCS_PrestationsWPF
    Friend WithEvents tabPageDC As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UcGraphCS_Prestations3 As Dordabex.ucGraphCS_PrestationsWPF
    Friend WithEvents UcGraphCS_Prestations7 As Dordabex.ucGraphCS_PrestationsWPF
    Friend WithEvents tabPageDC2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UcGraphCS_Prestations9 As Dordabex.ucGraphCS_PrestationsWPF
    Friend WithEvents UcGraphCS_Prestations10 As Dordabex.ucGraphCS_PrestationsWPF
    Friend WithEvents tabPageRet As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UcGraphCS_Prestations4 As Dordabex.ucGraphCS_PrestationsWPF
    Friend WithEvents UcGraphCS_Prestations8 As Dordabex.ucGraphCS_PrestationsWPF
End Class
