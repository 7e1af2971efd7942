Imports DevExpress.Xpf.Charts

Partial Public Class ucGraphWPF_RetExp

    ''' <summary>
    ''' Puts the title and the colour palette on the pie before its points are drawn.
    ''' </summary>
    Private Sub InitialiserElementsGraphique()
        If chartCtrl Is Nothing Then Exit Sub
        If chartCtrl.Titles.Count > 0 Then CType(chartCtrl.Titles(0), Title).Content = _titre
        If PaletteCouleurs.Count > 0 Then
            Dim pale As New CustomPalette
            For Each c As String In PaletteCouleurs
                pale.Colors.Add(CType(System.Windows.Media.ColorConverter.ConvertFromString(c), System.Windows.Media.Color))
            Next
            chartCtrl.Palette = pale
        End If
    End Sub

End Class
