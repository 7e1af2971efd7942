''' <summary>
''' Synthesis of a study: the chart the calculation filled (the optimum curve, or the bars of the
''' generic tools) and, when asked, the synthesis table of the reports.
''' </summary>
Public Class ucSynthese

    ''' <summary>
    ''' Whether the chart and the synthesis table are shown. The "Synthese" screen (menu "Tableau de
    ''' synthèse", Dordabex2 to 6) shows both; ucSyntheseRetExp sets them for the "Synthese2" screen
    ''' that follows it (the chart, no table).
    ''' </summary>
    Public Property AffichageGraphique As Boolean
    Public Property AffichageTabSynthese As Boolean

    Private Sub ucSynthese_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible OrElse Communs.EcranEnCours Is Nothing Then Exit Sub
        If Communs.EcranEnCours = "Synthese" Then
            AffichageGraphique = True
            AffichageTabSynthese = True
        End If
        UcGraphOptimum1.Visible = AffichageGraphique AndAlso UcGraphOptimum1.ListeDePoints.Count > 0
        UcGraphWPF_Histo1.Visible = AffichageGraphique AndAlso Not UcGraphOptimum1.Visible AndAlso UcGraphWPF_Histo1.ListeDePoints IsNot Nothing AndAlso UcGraphWPF_Histo1.ListeDePoints.Count > 0
        If UcGraphOptimum1.Visible Then UcGraphOptimum1.DessinerGraphiqueOptimum()
        If UcGraphWPF_Histo1.Visible Then UcGraphWPF_Histo1.DessinerGraphique()
        uctabSynthese.Visible = AffichageTabSynthese
        If AffichageTabSynthese Then uctabSynthese.chargefiche(Communs.FenetrePrincipale.UcRapports1.TableauDeSynthese)
    End Sub

End Class
