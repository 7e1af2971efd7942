Imports System.Collections.Generic

Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects

Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Forms.Integration

Imports ClosedXML.Excel
Imports ZendaTro
Imports ZendaTro.Welvovo.Core


Imports Dordabex.Communs.Communs

Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinTabControl

Partial Public Class frmPrincipale
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each screen has a fixed integer value, so a stored or compared number keeps meaning the same
    ''' screen; Aucune = 0 is also the value an unset field of this type holds.
    ''' </summary>
    Public Enum eFenetre As Integer
        Aucune = 0
        ChoixEtude = 1
        Question = 2
        RechercheClient = 3
        Rapports = 4
        QuestionPreliminaire = 5
        Tableaux = 6
        DebutEtude = 7
        FicheClient = 8
        FicheClientCreation = 9
        Calcul = 10
        Synthese = 11
        Preparation = 12
        ChoixOptimisation = 13
        Synthese2 = 14
        SyntheseAP = 15
        SynthesePensionsRetraite = 16
        DebutOptimisation = 17
        SyntheseCS = 18
        SyntheseRetExp = 19

        'Pour les onglets questions :
        Question2 = 99

    End Enum

#Region "Procedures qui ne sont plus utilisées"
    ''' <summary>
    ''' Callers are flagged as using an obsolete member; it writes the end-of-work year under key
    ''' 765 and month under key 764, both derived from the answer under key 987.
    ''' </summary>
    <Obsolete()>
    Private Sub GereDateDepartAvantReforme()

        Dim lReponse As Reponse = Nothing

        Dim lReponseFinActivite As Reponse = Nothing

        Try

            ' With no answers collection there is nothing to read or update, so the routine stops
            ' before any lookup.
            If monCalculateur.ReponsesAuxQuestions Is Nothing Then Exit Sub

            ' If key 987 is absent, lReponse stays Nothing and the birth-date fallback below is
            ' used.
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(987) Then lReponse = monCalculateur.ReponsesAuxQuestions.Item(987)

            Dim lAnneeDepart As Integer
            Dim lMoisDepart As Integer

            'Date de départ en retraite :
            If lReponse IsNot Nothing AndAlso IsDate(lReponse.Libelle) Then

                ' The IsDate check guarantees CDate succeeds here; both parse Libelle with the
                ' current culture.
                lAnneeDepart = CDate(lReponse.Libelle).Year
                lMoisDepart = CDate(lReponse.Libelle).Month
            Else
                ' Fallback example: a client born 10 Mar 1962 gets year 2022 and month 4, the
                ' month after the birth month.
                lAnneeDepart = ClientEnCours.DateNaissance.Year + 60
                lMoisDepart = DateAdd(DateInterval.Month, 1, ClientEnCours.DateNaissance).Month

            End If

            If monCalculateur.ReponsesAuxQuestions.ContainsKey(765) Then lReponseFinActivite = monCalculateur.ReponsesAuxQuestions.Item(765)


            If lReponseFinActivite Is Nothing OrElse String.IsNullOrEmpty(lReponseFinActivite.Libelle) Then
                lReponseFinActivite = New Reponse("765", ClientEnCours.Code, -1, CStr(lAnneeDepart), "", Now, "", False, Nothing)
                If monCalculateur.ReponsesAuxQuestions.ContainsKey(765) Then monCalculateur.ReponsesAuxQuestions.Remove(765)
            Else
                lReponseFinActivite.Libelle = CStr(lAnneeDepart)
                ' The entry is removed so that the Add below does not fail on an existing key.
                monCalculateur.ReponsesAuxQuestions.Remove(765)
            End If

            monCalculateur.ReponsesAuxQuestions.Add(765, lReponseFinActivite)
            ' The stored entry is flagged as modified, whether it was just created or already
            ' present.
            monCalculateur.ReponsesAuxQuestions.Item(765).modifie = True


            ' Clearing the reference stops the 764 step from reusing the 765 object and
            ' overwriting its year with the month.
            lReponseFinActivite = Nothing

            If monCalculateur.ReponsesAuxQuestions.ContainsKey(764) Then lReponseFinActivite = monCalculateur.ReponsesAuxQuestions.Item(764)

            If lReponseFinActivite Is Nothing OrElse String.IsNullOrEmpty(lReponseFinActivite.Libelle) Then
                lReponseFinActivite = New Reponse("764", ClientEnCours.Code, -1, CStr(lMoisDepart), "", Now, "", False, Nothing)
                If monCalculateur.ReponsesAuxQuestions.ContainsKey(764) Then monCalculateur.ReponsesAuxQuestions.Remove(764)
            Else
                lReponseFinActivite.Libelle = CStr(lMoisDepart)
                monCalculateur.ReponsesAuxQuestions.Remove(764)
            End If

            monCalculateur.ReponsesAuxQuestions.Add(764, lReponseFinActivite)
            monCalculateur.ReponsesAuxQuestions.Item(764).modifie = True

        Catch ex As Exception
            ' Any error is logged and swallowed, so answers already written stay as they are.
            LoggingManager.LogException(ex, "GereDateDepartAvantReforme")
        End Try

    End Sub

#End Region

End Class
