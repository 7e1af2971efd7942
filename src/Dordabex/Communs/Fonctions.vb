Namespace Communs
''' <summary>
''' Module-level helpers that read the shared calculator monCalculateur, the study reader Lecteur
''' and the tool code CodeOutilEnCours, so their results depend on which tool and study are selected
''' when they are called.
''' </summary>
Module Fonctions


    ''' <summary>
    ''' Turns a field reference into display text by trying, in order, a questionnaire answer, a
    ''' study calculation result, then a global reference datum. Returns Nothing when none matches
    ''' or on error; errors are logged under "Editions.RenvoiValeur".
    ''' </summary>
    Public Function RenvoiValeur(ByVal valeur As String, Optional ByVal eurosHtml As Boolean = True, Optional ByVal nombreDecimales As Integer? = Nothing) As String
        Dim ValeurATransmettre As String = String.Empty
        Try
            Dim EuroString As String
            ' A euro sign anywhere in the reference is removed before lookup and kept as a suffix,
            ' either the HTML entity or a plain " €". Only the calculation-result and global-datum
            ' paths append it.
            If valeur.Contains("€") Then
                If eurosHtml Then
                    EuroString = " " & "&#128;"
                Else
                    EuroString = " €"
                End If
                valeur = Trim(valeur.Replace("€"c, " "c))
            Else
                EuroString = String.Empty
            End If

            Dim Reponse As ZendaTro.Reponse
            Dim Question As ZendaTro.Question

            ' "Q12" and "$Q12" both look up question 12 by number; any other text, such as a
            ' field name beginning with Q, is used as the lookup key as it stands.
            If valeur.StartsWith("Q") AndAlso IsNumeric(valeur.Substring(1)) Then
                valeur = valeur.Substring(1)
                Reponse = monCalculateur.RenvoiReponse(CInt(valeur))
                Question = monCalculateur.renvoiQuestion(CInt(valeur))
            ElseIf valeur.StartsWith("$Q") Then
                valeur = valeur.Substring(2)
                Reponse = monCalculateur.RenvoiReponse(CInt(valeur))
                Question = monCalculateur.renvoiQuestion(CInt(valeur))
            Else
                Reponse = monCalculateur.RenvoiReponse(valeur)
                Question = monCalculateur.renvoiQuestion(valeur)
            End If

            ' An answer with a non-empty label is formatted and returned here. An empty label
            ' falls through to the result lookups with the same valeur.
            If Reponse IsNot Nothing Then
                ValeurATransmettre = Reponse.Libelle
                If System.String.IsNullOrEmpty(ValeurATransmettre) Then

                Else
                    ' Only EUROS and POURCENT answers are reformatted, and other types return the
                    ' label unchanged. EUROS always gets the HTML entity, whatever eurosHtml says.
                    Select Case Question.TypeReponse
                        Case ZendaTro.Question.eTypeReponse.Montant
                            If nombreDecimales.HasValue Then
                                ValeurATransmettre = CDbl(ValeurATransmettre).ToString("F" & nombreDecimales.Value)
                            Else
                                ValeurATransmettre = CDbl(ValeurATransmettre).ToString("### ### ##0.####")
                            End If
                            ValeurATransmettre = ValeurATransmettre & " " & "&#128;"

                        Case ZendaTro.Question.eTypeReponse.Pourcentage

                            ValeurATransmettre = CDbl(ValeurATransmettre).ToString()

                            ' The comma split assumes a culture whose decimal separator is a
                            ' comma, and the third decimal digit sets the precision. "12,345"
                            ' keeps three decimals, giving "12,345 %". "12,3405" has a zero there
                            ' and keeps two. "12,5" is too short and gives "12,50 %".
                            Dim tableau() As String = ValeurATransmettre.Split(New Char() {","c})
                            If tableau IsNot Nothing AndAlso tableau.Length > 1 AndAlso tableau(1) IsNot Nothing AndAlso tableau(1).Length > 2 Then
                                If CStr(tableau(1)(2)) <> "0" Then
                                    ValeurATransmettre = CDbl(ValeurATransmettre).ToString("### ### ##0.000")
                                    ValeurATransmettre = ValeurATransmettre & " " & "%"
                                Else
                                    ValeurATransmettre = CDbl(ValeurATransmettre).ToString("### ### ##0.00")
                                    ValeurATransmettre = ValeurATransmettre & " " & "%"
                                End If
                            Else
                                ValeurATransmettre = CDbl(ValeurATransmettre).ToString("### ### ##0.00")
                                ValeurATransmettre = ValeurATransmettre & " " & "%"
                            End If


                    End Select
                    Return ValeurATransmettre
                End If
            ElseIf Question IsNot Nothing Then
                Select Case Question.TypeReponse
                    Case ZendaTro.Question.eTypeReponse.CHOIXMULTI_TEXTE, ZendaTro.Question.eTypeReponse.CHOIXMULTI_NUM, ZendaTro.Question.eTypeReponse.LIGNE_CREUSABLE
                        Return "$MSG_"
                    Case Else
                        Return "0"
                End Select

            End If

            Dim rubrique As String
            Dim champ As String
            ' "Capital$retraite" splits into champ "Capital" and rubrique "RETRAITE"; without a
            ' dollar sign the rubrique defaults to "ACTUEL".
            If valeur.Contains("$") Then
                rubrique = valeur.Split(New Char() {"$"c})(1).ToUpper
                champ = valeur.Split(New Char() {"$"c})(0)
            Else
                champ = valeur
                rubrique = "ACTUEL"
            End If
            Dim donneesRubrique As ZendaTro.DonneesRubriqueCalcul = monCalculateur.renvoiRubrique(champ)

            If donneesRubrique IsNot Nothing Then
                If Not rubrique Is Nothing Then
                    ' AndAlso binds tighter than OrElse, so the RVC test only narrows Dordabex2.
                    ' The listed tools and the RELEVES and FUSION studies read the per-rubrique
                    ' result table; the others read the single result, or the comment for text
                    ' results.
                    If CodeOutilEnCours = "Dordabex1" OrElse CodeOutilEnCours = "Dordabex2" AndAlso CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ZendaTro.ObjetGraphique).NoteInterne.ToUpper() <> "RVC" OrElse CodeOutilEnCours = "Dordabex3" OrElse CodeOutilEnCours = "Dordabex6" OrElse CodeOutilEnCours = "Dordabex7" OrElse CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ZendaTro.ObjetGraphique).NoteInterne.ToUpper() = "RELEVES" OrElse CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ZendaTro.ObjetGraphique).NoteInterne.ToUpper() = "FUSION" Then
                        If donneesRubrique.resultats IsNot Nothing Then
                            ValeurATransmettre = CStr(donneesRubrique.resultats(rubrique))
                        End If
                    Else
                        If donneesRubrique.typeresultat = ZendaTro.DonneesReferences.eNatureDonnee.TEXTE Then
                            ValeurATransmettre = donneesRubrique.commentaire
                        ElseIf donneesRubrique.resultat IsNot Nothing Then
                            ValeurATransmettre = donneesRubrique.resultat
                        End If
                    End If
                End If

                ' An empty result skips all formatting and returns the empty string below.
                If Not String.IsNullOrEmpty(ValeurATransmettre) Then
                    ' A rubrique comment that holds the "$MSG_" marker replaces the value,
                    ' whatever the nature.
                    If (CodeOutilEnCours = "Dordabex1" OrElse CodeOutilEnCours = "Dordabex2" OrElse CodeOutilEnCours = "Dordabex3" OrElse CodeOutilEnCours = "Dordabex6" OrElse CodeOutilEnCours = "Dordabex7" OrElse
                        CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ZendaTro.ObjetGraphique).NoteInterne.ToUpper() = "RELEVES" OrElse CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ZendaTro.ObjetGraphique).NoteInterne.ToUpper() = "FUSION") AndAlso
                        donneesRubrique.Commentaires IsNot Nothing AndAlso donneesRubrique.Commentaires(rubrique) IsNot Nothing AndAlso CStr(donneesRubrique.Commentaires(rubrique)).Contains("$MSG_") Then
                        ValeurATransmettre = CStr(donneesRubrique.Commentaires(rubrique))
                    ElseIf donneesRubrique.Commentaires IsNot Nothing AndAlso donneesRubrique.Commentaires(rubrique) IsNot Nothing AndAlso CStr(donneesRubrique.Commentaires(rubrique)).Contains("$MSG_") Then
                        ValeurATransmettre = CStr(donneesRubrique.Commentaires(rubrique))
                    Else
                        Select Case donneesRubrique.typeresultat
                            ' Percentages are stored as fractions. 0.0125 becomes 1.25, whose
                            ' decimal part "25" is too short for the third-digit test, so the
                            ' result is "1,25 %".
                            Case ZendaTro.DonneesReferences.eNatureDonnee.POURCENTAGE
                                Dim pourcent As Double = CDbl(ValeurATransmettre)
                                pourcent = pourcent * 100
                                ValeurATransmettre = pourcent.ToString()
                                Dim tableau() As String = ValeurATransmettre.Split(New Char() {","c})
                                If tableau IsNot Nothing AndAlso tableau.Length > 1 AndAlso tableau(1) IsNot Nothing AndAlso tableau(1).Length > 2 Then
                                    If CStr(tableau(1)(2)) <> "0" Then
                                        ValeurATransmettre = pourcent.ToString("### ### ##0.000")
                                        ValeurATransmettre = ValeurATransmettre & " " & "%"
                                    Else
                                        ValeurATransmettre = pourcent.ToString("### ### ##0.00")
                                        ValeurATransmettre = ValeurATransmettre & " " & "%"
                                    End If
                                Else
                                    ValeurATransmettre = pourcent.ToString("### ### ##0.00")
                                    ValeurATransmettre = ValeurATransmettre & " " & "%"
                                End If
                            Case ZendaTro.DonneesReferences.eNatureDonnee.ENTIER
                                ' Rounds on the first decimal digit, away from zero: "12,7" gives
                                ' 13, "12,4" gives 12 and "-12,7" gives -13. A parse error leaves
                                ' the raw text in place.
                                If ValeurATransmettre.Contains(",") Then
                                    Try
                                        Dim prefixe As Integer = CInt(ValeurATransmettre.Split(New Char() {","c})(1).Substring(0, 1))
                                        If prefixe >= 5 Then
                                            ValeurATransmettre = (CInt(ValeurATransmettre.Split(New Char() {","c})(0)) + If(ValeurATransmettre.StartsWith("-"), -1, 1)).ToString("### ### ##0.####")
                                        Else
                                            ValeurATransmettre = CInt(ValeurATransmettre.Split(New Char() {","c})(0)).ToString("### ### ##0.####")
                                        End If
                                    Catch ex As Exception

                                    End Try
                                ElseIf ValeurATransmettre = "0" Then
                                Else
                                    ValeurATransmettre = CInt(ValeurATransmettre).ToString("### ### ##0.####")
                                End If
                            Case ZendaTro.DonneesReferences.eNatureDonnee.BOOLEEN
                                ' Any value other than 1 reads as "Non"; non-numeric text throws
                                ' and ends in the outer handler.
                                If CInt(ValeurATransmettre) = 1 Then
                                    ValeurATransmettre = "Oui"
                                Else
                                    ValeurATransmettre = "Non"
                                End If
                            Case ZendaTro.DonneesReferences.eNatureDonnee.MEMO
                                ' MEMO values drop their decimal part without rounding, so "7,9"
                                ' becomes 7.
                                If ValeurATransmettre.Contains(",") Then
                                    ValeurATransmettre = ValeurATransmettre.Split(New Char() {","c})(0)
                                    ValeurATransmettre = CInt(ValeurATransmettre).ToString("### ### ##0.####")
                                End If
                            Case ZendaTro.DonneesReferences.eNatureDonnee.TEXTE
                                ValeurATransmettre = ValeurATransmettre
                            ' With nombreDecimales the value is first rounded by the F format,
                            ' then reparsed and reformatted, which drops trailing zeros. With 2
                            ' decimals, 12.3456 gives "12,35" and 12.3 gives "12,3".
                            Case Else
                                If nombreDecimales.HasValue Then
                                    ValeurATransmettre = CDbl(ValeurATransmettre).ToString("F" & nombreDecimales.Value)
                                End If
                                ValeurATransmettre = CDbl(ValeurATransmettre).ToString("### ### ##0.####")
                        End Select
                    End If

                    ' A single space is returned bare, without the euro suffix.
                    If ValeurATransmettre <> " " Then
                        Return ValeurATransmettre & EuroString
                    Else
                        Return ValeurATransmettre
                    End If

                End If
                Return ""

            End If

            ' Reached only when the reference matched no answer, no question and no calculation
            ' rubrique.
            Dim donneeGlobale As ZendaTro.DonneesReferences = monCalculateur.renvoiDonnee(champ)

            If donneeGlobale IsNot Nothing Then
                Try
                    If donneeGlobale.nature = ZendaTro.DonneesReferences.eNatureDonnee.TEXTE Then
                        ValeurATransmettre = donneeGlobale.valeurText
                    Else
                        ' Numeric data are rounded to four decimals, and a per-rubrique override
                        ' below is rounded the same way.
                        ValeurATransmettre = Math.Round(donneeGlobale.valeurNumerique, 4).ToString()
                    End If

                    If Not rubrique Is Nothing Then
                        If donneeGlobale.nature = ZendaTro.DonneesReferences.eNatureDonnee.TEXTE Then
                            If donneeGlobale.ValeursTextess IsNot Nothing AndAlso donneeGlobale.ValeursTextess.ContainsKey(rubrique) Then
                                ValeurATransmettre = donneeGlobale.ValeursTextess(rubrique)
                            End If
                        Else
                            If donneeGlobale.ValeursNumeriques IsNot Nothing AndAlso donneeGlobale.ValeursNumeriques.ContainsKey(rubrique) Then
                                ValeurATransmettre = Math.Round(donneeGlobale.ValeursNumeriques(rubrique), 4).ToString()
                            End If
                        End If
                    End If

                    ' Text data return as stored, without the euro suffix.
                    If donneeGlobale.nature = ZendaTro.DonneesReferences.eNatureDonnee.TEXTE Then
                        Return ValeurATransmettre
                    Else
                        If Not String.IsNullOrEmpty(ValeurATransmettre) Then
                            Select Case donneeGlobale.nature
                                ' Unlike the rubrique path, the stored figure is not multiplied by
                                ' 100; the third-digit test is the same.
                                Case ZendaTro.DonneesReferences.eNatureDonnee.POURCENTAGE
                                    ValeurATransmettre = CDbl(ValeurATransmettre).ToString()

                                    Dim tableau() As String = ValeurATransmettre.Split(New Char() {","c})
                                    If tableau IsNot Nothing AndAlso tableau.Length > 1 AndAlso tableau(1) IsNot Nothing AndAlso tableau(1).Length > 2 Then
                                        If CStr(tableau(1)(2)) <> "0" Then
                                            ValeurATransmettre = CDbl(ValeurATransmettre).ToString("### ### ##0.000")
                                            ValeurATransmettre = ValeurATransmettre & " " & "%"
                                        Else
                                            ValeurATransmettre = CDbl(ValeurATransmettre).ToString("### ### ##0.00")
                                            ValeurATransmettre = ValeurATransmettre & " " & "%"
                                        End If
                                    Else
                                        ValeurATransmettre = CDbl(ValeurATransmettre).ToString("### ### ##0.00")
                                        ValeurATransmettre = ValeurATransmettre & " " & "%"
                                    End If
                                Case ZendaTro.DonneesReferences.eNatureDonnee.ENTIER
                                    ValeurATransmettre = CInt(ValeurATransmettre).ToString("### ### ##0.####")
                                Case ZendaTro.DonneesReferences.eNatureDonnee.[float]
                                    If nombreDecimales.HasValue Then
                                        ValeurATransmettre = CDbl(ValeurATransmettre).ToString("F" & nombreDecimales.Value)
                                    Else
                                        ValeurATransmettre = CDbl(ValeurATransmettre).ToString("### ### ##0.####")
                                    End If

                                    ValeurATransmettre = CDbl(ValeurATransmettre).ToString("### ### ##0.####")
                                Case ZendaTro.DonneesReferences.eNatureDonnee.BOOLEEN
                                    ' CBool accepts "True" or numeric text, and any non-zero
                                    ' number reads as "Oui".
                                    If CBool(ValeurATransmettre) Then
                                        ValeurATransmettre = "Oui"
                                    Else
                                        ValeurATransmettre = "Non"
                                    End If
                            End Select
                            Return ValeurATransmettre & EuroString
                        End If
                    End If

                Catch ex As Exception

                End Try
            End If

            ' Reached when no global datum matches, when its value is empty, or when the block
            ' above threw; that error is swallowed without logging.
            Return Nothing

        Catch ex As Exception
            ' This also covers a null valeur, which throws at the first Contains.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "Editions.RenvoiValeur")

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts calendar-year and calendar-month boundaries, so days are not compared. Born 15 Nov
    ''' 1960 and measured on 10 Mar 2025, it gets 65 years and 772 - 780 = -8 months, corrected to
    ''' 64 years 4 months.
    ''' </summary>
    Public Function CalculerAge(ByVal dateNaissance As Date, ByVal dateAge As Date) As Communs.Age
        Dim nbAnnee As Double = DateDiff(DateInterval.Year, dateNaissance, dateAge)
        Dim nbMois As Double = DateDiff(DateInterval.Month, dateNaissance, dateAge) - (nbAnnee * 12)
        Dim _age As Communs.Age
        ' A negative month remainder means the birth month is still ahead in the final year, so
        ' one year is borrowed as 12 months.
        If nbMois < 0 Then
            _age.Annees = CInt(nbAnnee - 1)
            _age.Mois = CInt(Math.Floor(12 + nbMois))
        Else
            _age.Annees = CInt(nbAnnee)
            _age.Mois = CInt(Math.Floor(nbMois))
        End If

        Return _age
    End Function

    ''' <summary>
    ''' Renvoyer le nom des different pension de retraite
    ''' </summary>
    Public Function RenvoyerLibellesAgesPensionsRetraite(ByVal ageDepartTauxPlein As Age, ByVal nbAnneesPension As Integer) As String()
        ' Builds nbAnneesPension + 1 labels, youngest first. From 62 years 4 months with 2 it
        ' gives 60, 61 and 62 ans, each followed by "et 4 mois" on a new line. A zero year count
        ' or a negative nbAnneesPension returns an empty array.
        Dim libellesAges(-1) As String
        If ageDepartTauxPlein.Annees <> 0 Then
            For i As Integer = nbAnneesPension To 0 Step -1
                ' Grows the array by one slot per label, keeping the labels already written.
                ReDim Preserve libellesAges(libellesAges.Length)

                If ageDepartTauxPlein.Mois <> 0 Then
                    libellesAges(libellesAges.Length - 1) = String.Format("{0} ans" & vbLf & "et {1} mois", ageDepartTauxPlein.Annees - i, ageDepartTauxPlein.Mois)
                Else
                    libellesAges(libellesAges.Length - 1) = String.Format("{0} ans", ageDepartTauxPlein.Annees - i)
                End If
            Next

        End If
        Return libellesAges
    End Function

    ''' <summary>
    ''' Loads the client's answers into the shared calculator that RenvoiValeur reads, then sets the
    ''' calculator's tool version for the same client.
    ''' </summary>
    Public Sub ChargerReponsesQuestions(ByVal codeclient As String, Optional ByVal numeroEtude As Integer = 0, Optional ByVal avecEtudePreliminaire As Boolean = False)
        monCalculateur.ReponsesAuxQuestions = ZendaTro.Reponse.ListeReponseHT(codeclient, numeroEtude, Nothing, avecEtudePreliminaire, False)

        ' With the zero default, answers load with study 0, but the version step gets the open
        ' study's number, or -1 when none is open.
        If numeroEtude = 0 Then
            numeroEtude = -1
            If EtudeCourante IsNot Nothing Then
                numeroEtude = EtudeCourante.Numero
            End If
        End If
        monCalculateur.DeterminerVersionOutilPrincipal(CodeOutilEnCours, numeroEtude, codeclient, True)
    End Sub

End Module
End Namespace
