Option Compare Text

Imports ZendaTro.Welvovo.Core

Namespace Dordabex
Public Class CalculateurOptimum
    Inherits Calculateur
    Public Sub New(Optional ByVal ChargementDesDonnees As Boolean = True, Optional ByVal codeOutil As String = "")
        MyBase.New(ChargementDesDonnees, codeOutil)
    End Sub


    Public Sub New(CodeCalcul As Integer, typeCalcul As Calculateur.eTypeCalcul, label As System.Windows.Forms.Label, Optional ByVal codeOutil As String = "")
        MyBase.New(CodeCalcul, typeCalcul, label, codeOutil)
    End Sub

    ''' <summary>
    ''' Runs the optimisation for the calculator's TypeCalcul and reports whether it counts as done.
    ''' In Calcul mode it returns True whenever optimum returns without throwing, even if optimum
    ''' left early after logging. In Rubrique mode True also needs ResultatDuCalcul to be OK, Vrai
    ''' or Faux. Scenario does nothing, so False is returned after the finished message. Any
    ''' exception is logged and gives False.
    ''' </summary>
    Public Overrides Function LancerCalcul(ByVal codeClient As String, ByVal numeroEtude As Integer, ByVal listeQuestionsPrestationsFacultatives As List(Of Integer)) As Boolean
        Dim Calcul As Boolean = False
        Try
            ' code particulier au calcul appelle en premier la routine soptimum

            AfficheInfos("Calcul en cours...")
            Select Case TypeCalcul
                Case eTypeCalcul.Calcul
                    Dim tresultats As DataTable = Nothing
                    Dim tvaleurcibles As DataTable = Nothing
                    Dim compteur As Integer = 0
                    ' The calculator is prepared and its rubric state reset before optimum, so
                    ' that the first run, which is saved as ACTUEL, starts from a fresh
                    ' evaluation.
                    preparerCalculateur(numeroEtude)
                    ReinitDatatableRubrique()
                    ' optimum takes tresultats, tvaleurcibles and compteur ByRef and fills them,
                    ' but here they are locals and are dropped once it returns. Only the snapshots
                    ' it saves inside the rubrics remain.
                    optimum(tresultats, tvaleurcibles, "20000", compteur, codeClient, numeroEtude)
                    Calcul = True
                Case eTypeCalcul.Rubrique
                    ' code particulier au calcul appelle en premier la routine soptimum
                    Dim tresultats As DataTable = Nothing
                    Dim tvaleurcibles As DataTable = Nothing
                    Dim compteur As Integer = 0
                    ' Rubrique mode prepares with -2 instead of the study number, but still passes
                    ' numeroEtude to optimum for CalculerEtMemoriserRAP.
                    preparerCalculateur(-2)
                    ReinitDatatableRubrique()
                    optimum(tresultats, tvaleurcibles, "20000", compteur, codeClient, numeroEtude)
                    If ResultatDuCalcul = eEtatResultatCalcul.OK OrElse ResultatDuCalcul = eEtatResultatCalcul.Vrai OrElse ResultatDuCalcul = eEtatResultatCalcul.Faux Then
                        Calcul = True
                    End If
                Case eTypeCalcul.Scenario

            End Select
            AfficheInfos("Calcul Terminé")
        Catch ex As Exception
            Calcul = False
            LoggingManager.LogException(ex, "CalculateurCS / LancerCalcul", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
        Return Calcul
    End Function

    ''' <summary>
    ''' Builds one of three tables, chosen by typeparametre. Cible gives the four named scenarios
    ''' that optimum tracks. Sortie gives the empty history table, whose columns are rubric codes.
    ''' Variable gives the single row that describes the swept question. Cible and Sortie return
    ''' Nothing when a required OPTIMUM_ rubric lookup gives Nothing, and optimum treats that as
    ''' fatal.
    ''' </summary>
    Public Overloads Function tableParametreOptimum(ByVal typeparametre As Calculateur.eTypeParametre, Optional ByVal pas As String = Nothing, Optional ByVal DicRub As DataTable = Nothing) As DataTable
        Dim tableRet As New DataTable
        Dim couleur1 As Boolean = True
        Select Case typeparametre
            ' Rows are added in the order ACTUEL, MINIMUM, OPTIMUM, MAXIMUM, and optimum visits
            ' the targets in that order. An objectif of Max lets optimum overwrite that snapshot
            ' only on a strictly greater value. The Egal and Min rows are never overwritten inside
            ' the loop, because their snapshots already exist from the two initial runs.
            Case eTypeParametre.Cible
                tableRet.Columns.Add("nomCalcul")
                tableRet.Columns.Add("nomValeur")
                tableRet.Columns.Add("codeValeur")
                tableRet.Columns.Add("objectif")
                tableRet.Columns.Add("valeurParametre")
                'on affine
                Dim dictresultat As DataRow = tableRet.NewRow()
                dictresultat.Item("nomCalcul") = "ACTUEL"
                dictresultat.Item("nomValeur") = "OPTIMUM_Salaire"
                dictresultat.Item("objectif") = "Egal"
                Dim rub As DonneesRubriqueCalcul
                Dim codeQuestion As Integer = renvoiRubrique("OPTIMUM_Parametre").codeRubrique
                Dim codeQuestionAsked As String = String.Empty
                ' codeQuestionAsked starts empty and is then used as the key into
                ' ReponsesAuxQuestions, so this relies on CalculRubrique writing the asked
                ' question's code into it. ACTUEL's parameter value is that question's current
                ' answer label.
                CalculRubrique(codeQuestion, codeQuestionAsked, codeQuestion, "", False) 'affect les reponses aux questions posées temporairement
                dictresultat.Item("valeurParametre") = ReponsesAuxQuestions.Item(codeQuestionAsked).Libelle
                'une deuxieme colonne avec pour chaque ligne un calcul dont le nom sert d'identifiant unique "MAXIMUM-30" pour la colonne 30
                'dans cette colonne, on indique le calcul effectif (il peut y avoir plusieurs fois le meme calcul. ex:MAX-30 et MAX-31. avec pour calcul max
                Dim dictresultatOther As DataRow = tableRet.NewRow()
                dictresultatOther.Item("nomCalcul") = "MINIMUM"
                dictresultatOther.Item("nomValeur") = "OPTIMUM_Salaire"
                dictresultatOther.Item("objectif") = "Min"
                Dim dictresultat3 As DataRow = tableRet.NewRow()
                Dim dictresultat4 As DataRow
                dictresultat3 = tableRet.NewRow
                dictresultat3.Item("nomCalcul") = "OPTIMUM"
                ' OPTIMUM is the only target measured on disposable income instead of salary, so
                ' it keeps the scenario with the highest OPTIMUM_RevenuDisponible.
                dictresultat3.Item("nomValeur") = "OPTIMUM_RevenuDisponible"
                rub = renvoiRubrique("OPTIMUM_RevenuDisponible")
                If (rub IsNot Nothing) Then
                    dictresultat3.Item("codeValeur") = rub.codeRubrique
                Else
                    Return Nothing
                End If

                dictresultat3.Item("objectif") = "Max"
                dictresultat4 = tableRet.NewRow
                dictresultat4.Item("nomCalcul") = "MAXIMUM"
                dictresultat4.Item("nomValeur") = "OPTIMUM_Salaire"
                ' The salary rubric code is shared by ACTUEL, MINIMUM and MAXIMUM. If the rubric
                ' is missing, the rows already built are dropped and Nothing is returned.
                rub = renvoiRubrique("OPTIMUM_Salaire")
                If (rub IsNot Nothing) Then
                    dictresultat4.Item("codeValeur") = rub.codeRubrique
                    dictresultatOther.Item("codeValeur") = rub.codeRubrique
                    dictresultat.Item("codevaleur") = rub.codeRubrique
                Else
                    Return Nothing
                End If

                dictresultat4.Item("objectif") = "Max"
                tableRet.Rows.Add(dictresultat)
                tableRet.Rows.Add(dictresultatOther)
                tableRet.Rows.Add(dictresultat3)
                tableRet.Rows.Add(dictresultat4)

            ' Each column is named after a rubric code and typed Double: income, then salary, then
            ' dividends. Every history row is filled by looking up HtRubriques with the column
            ' name, so a rubric missing here would break every later row insert.
            Case eTypeParametre.Sortie
                tableRet = New DataTable
                Dim rub As DonneesRubriqueCalcul
                rub = renvoiRubrique("OPTIMUM_RevenuDisponible")
                If (rub IsNot Nothing) Then
                    tableRet.Columns.Add(rub.codeRubrique, System.Type.GetType("System.Double"))
                Else
                    Return Nothing
                End If
                rub = renvoiRubrique("OPTIMUM_Salaire")
                If (rub IsNot Nothing) Then
                    tableRet.Columns.Add(rub.codeRubrique, System.Type.GetType("System.Double"))
                Else
                    Return Nothing
                End If
                rub = renvoiRubrique("OPTIMUM_Dividendes")
                If (rub IsNot Nothing) Then
                    tableRet.Columns.Add(rub.codeRubrique, System.Type.GetType("System.Double"))
                Else
                    Return Nothing
                End If

            ' Describes the swept question. parametre is the key into TempReponsesAuxQuestions,
            ' valeuractuelle is the client's current answer, and valeur is the answer that optimum
            ' advances on each pass.
            Case eTypeParametre.Variable
                tableRet.Columns.Add("parametre")
                tableRet.Columns.Add("valdepart")
                tableRet.Columns.Add("valfin")
                tableRet.Columns.Add("pas")
                tableRet.Columns.Add("valeur")
                tableRet.Columns.Add("valeuractuelle")
                Dim dictresultat As DataRow
                dictresultat = tableRet.NewRow
                Dim codeQuestion As Integer = renvoiRubrique("OPTIMUM_Parametre").codeRubrique
                Dim codeQuestionAsked As String = String.Empty
                CalculRubrique(codeQuestion, codeQuestionAsked, codeQuestion, "", False) 'affect les reponses aux questions posées temporairement
                dictresultat.Item("parametre") = codeQuestionAsked
                dictresultat.Item("valeuractuelle") = ReponsesAuxQuestions.Item(codeQuestionAsked).Libelle


                Dim val As String = String.Empty
                codeQuestion = renvoiRubrique("OPTIMUM_Depart").codeRubrique
                ' valdepart and valeur both start at OPTIMUM_Depart's computed value. Only valeur
                ' is later changed by optimum.
                CalculRubrique(codeQuestion, val, codeQuestion, "", False) 'affect les reponses aux questions posées temporairement
                dictresultat.Item("valdepart") = val
                dictresultat.Item("valfin") = "2000000"
                codeQuestion = renvoiRubrique("OPTIMUM_Pas").codeRubrique
                Dim sDValeur As String = String.Empty
                CalculRubrique(codeQuestion, sDValeur, codeQuestion, "", False)
                ' sDValeur starts as String.Empty, so the fallback step applies when
                ' CalculRubrique leaves it empty or sets it to Nothing.
                If Not String.IsNullOrEmpty(sDValeur) Then
                    dictresultat.Item("pas") = sDValeur
                Else
                    dictresultat.Item("pas") = "3000"
                End If
                dictresultat.Item("valeur") = val
                tableRet.Rows.Add(dictresultat)

        End Select

        Return tableRet
    End Function


    Public Sub AffinerVersementMinimumDividendes(ByVal tresultats As DataTable, ByVal tvaleurcibles As DataTable, ByVal tparametres As DataTable, ByVal htRubriquesCibles As Hashtable, ByVal pas As Integer, ByVal rubriqueAcalculer As String)

    End Sub

    ''' <summary>
    ''' Sweeps the swept question's answer upwards and saves whole-rubric snapshots under scenario
    ''' names. ACTUEL comes from the current answer and MINIMUM from an answer of 0. After that
    ''' there is one evaluation per step while the stop-condition rubric stays true, updating
    ''' OPTIMUM (highest income) and MAXIMUM (highest passing salary). After the loop,
    ''' ameliorerMAXIMUM narrows the last step, and OPTIMUM is re-saved when MAXIMUM has the higher
    ''' income. compteur ends as 2 plus the number of passing steps.
    ''' </summary>
    Public Sub optimum(ByRef tresultats As DataTable, ByRef tvaleurcibles As DataTable, ByVal pas As String, ByRef compteur As Integer, ByVal codeClient As String, ByVal numeroEtude As Integer)
        'tableau de données en sortie
        ' ligne 0 mesure actuelle
        ' ligne 1 mesure deplancée minimum
        Dim codeQuestionCDA As Integer
        Dim RubriqueCDA As DonneesRubriqueCalcul
        Dim tparametres As DataTable
        Dim stopcalcul As Boolean
        Dim RubriqueRAP As DonneesRubriqueCalcul
        Dim newVal As Integer

        Try
            'Permettra à ce qu'à chaque boucle, le RAP soit calculé depuis le dernier calcul significatif
            'Utile pour les calculs optimums avec cycles lorsque le calcul actuel du RAP ne fait pas partie des calculs optimums
            If CalculerEtMemoriserRAP(codeClient, numeroEtude) = False Then
                Exit Sub
            End If

            RubriqueCDA = renvoiRubrique("OPTIMUM_ConditiondArret")
            If (RubriqueCDA IsNot Nothing) Then
                codeQuestionCDA = RubriqueCDA.codeRubrique
            Else
                LoggingManager.LogException(Nothing, "zendaTro->Calculateur->Optimum->Impossible de trouver la rubrique de condition de fin de boucle", LoggingManager.eTypeLogApplication.Log_Et_MsgBox)
                Exit Sub
            End If
            tresultats = tableParametreOptimum(eTypeParametre.Sortie)
            If tresultats Is Nothing Then
                LoggingManager.LogException(Nothing, "zendaTro->Calculateur->Optimum->Impossible de trouver une rubrique du calcul optimum lors de l'initialisation des parametres de sortie", LoggingManager.eTypeLogApplication.Log_Et_MsgBox)
                Exit Sub
            End If
            tparametres = New DataTable
            ' tparametres is not checked for Nothing because the Variable branch never returns it.
            ' A missing rubric there throws instead, and the outer Catch logs it.
            tparametres = tableParametreOptimum(eTypeParametre.Variable, pas)
            tvaleurcibles = tableParametreOptimum(eTypeParametre.Cible)
            If tvaleurcibles Is Nothing Then
                LoggingManager.LogException(Nothing, "zendaTro->Calculateur->Optimum->Impossible de trouver une rubrique du calcul optimum lors de l'initialisation des valeurs cible", LoggingManager.eTypeLogApplication.Log_Et_MsgBox)
                Exit Sub
            End If
            Dim htvaleurcibles As New Hashtable
            stopcalcul = False
            'premier cacul pour stocker la valeur depart en Maximum
            TempReponsesAuxQuestions(tparametres.Rows(0).Item("parametre")).Libelle = tparametres.Rows(0).Item("valeuractuelle")
            ' Every evaluation follows the same order: write an answer into
            ' TempReponsesAuxQuestions, run LancerTousLesCalculs, read or save HtRubriques, then
            ' reset. Named snapshots are therefore the only results carried from one run to the
            ' next.
            LancerTousLesCalculs()
            DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "ACTUEL", "", False)
            ReinitDatatableRubrique()

            'deuxieme calcul pour avoir une base de comparaison
            TempReponsesAuxQuestions(tparametres.Rows(0).Item("parametre")).Libelle = "0"
            ' This answer of 0 gives the MINIMUM baseline. Both ACTUEL and MINIMUM now exist,
            ' which is why the loop's target check never saves them again.
            LancerTousLesCalculs()
            DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "MINIMUM", "", False)
            ReinitDatatableRubrique()


            ' Starts at 2 to count the two baseline runs.
            compteur = 2
            ' Each pass evaluates the current valeur, advances it if the stop condition held,
            ' records the run and updates the targets. The pass where the condition turns false is
            ' neither recorded nor compared.
            While Not stopcalcul

                For Each rowparam As DataRow In tparametres.Rows
                    'nouvelle valeur
                    TempReponsesAuxQuestions(rowparam.Item("parametre")).Libelle = rowparam.Item("valeur")
                Next
                LancerTousLesCalculs()
                'verif de la rubrique d'arret
                Try
                    ' The stop-condition result must convert to Boolean. When it is false, the
                    ' failing answer stays in TempReponsesAuxQuestions, and ameliorerMAXIMUM later
                    ' starts from it.
                    stopcalcul = Not CBool(HtRubriques(codeQuestionCDA).resultat)
                    If Not stopcalcul Then

                        For Each rowparam As DataRow In tparametres.Rows
                            ' The step is read each pass from the OPTIMUM_Pas rubric's result, not
                            ' from the pas column. Both the answer and the step are rounded to
                            ' Integer.
                            newVal = CInt(rowparam.Item("valeur")) + CInt(renvoiRubrique("OPTIMUM_Pas").resultat)
                            ' This makes sure the client's current answer is evaluated when it
                            ' falls strictly inside the next step. Example: valeur 10000, step
                            ' 3000, valeuractuelle 11500 gives next 11500, then 14500, because
                            ' 11500 < 11500 is false.
                            If CInt(rowparam.Item("valeur")) < CInt(rowparam.Item("valeuractuelle")) AndAlso CInt(rowparam.Item("valeuractuelle")) < newVal Then
                                'on n'a pas de risque de perdre le calcul actuel donc on le garde
                                rowparam.Item("valeur") = rowparam.Item("valeuractuelle")
                            Else
                                rowparam.Item("valeur") = newVal.ToString
                            End If
                        Next

                    End If
                Catch ex As Exception
                    ' An unconvertible stop-condition result ends the sweep, and that run is
                    ' treated like a failing one.
                    LoggingManager.LogException(Nothing, "erreur lors du calcul de la fin", LoggingManager.eTypeLogApplication.Log_Seul)
                    stopcalcul = True
                End Try
                'sauvegarde des données du tableau de sortie
                If Not stopcalcul Then
                    compteur += 1
                    Try
                        ' These values come from the run just evaluated. Changing valeur above
                        ' affects only the next run.
                        Dim newligne As DataRow = tresultats.NewRow
                        For Each coltresultats As DataColumn In tresultats.Columns
                            newligne.Item(coltresultats.ColumnName) = CDbl(HtRubriques(coltresultats.ColumnName).resultat)
                        Next
                        tresultats.Rows.Add(newligne)

                    Catch ex As Exception
                        LoggingManager.LogException(Nothing, "erreur de la sauvegarde des valeurs", LoggingManager.eTypeLogApplication.Log_Seul)
                    End Try

                    'verif des valeurs min ou max
                    Try
                        For Each rowCible As DataRow In tvaleurcibles.Rows
                            ' If the target rubric has no stored snapshot under this scenario
                            ' name, it saves unconditionally. The first passing step therefore
                            ' always becomes both OPTIMUM and MAXIMUM.
                            If Not HtRubriques(rowCible("codeValeur")).resultats Is Nothing AndAlso Not HtRubriques(rowCible("codeValeur")).resultats(rowCible.Item("nomCalcul")) Is Nothing Then
                                ' Both sides are converted to Integer, so differences lost in
                                ' rounding do not count. Example: stored 1000.4 and new 1000.2
                                ' both become 1000, and nothing is saved.
                                Dim ancienresultat As Integer = HtRubriques(rowCible("codeValeur")).resultats(rowCible.Item("nomCalcul"))
                                Dim newresultat As Integer = HtRubriques(rowCible("codeValeur")).resultat
                                ' Only Max targets are refreshed here, and only on a strict
                                ' increase, so among equal values the earliest run is kept.
                                ' MAXIMUM follows the rising salary, and OPTIMUM the best income.
                                If rowCible.Item("objectif").ToString = "Max" Then
                                    If ancienresultat < newresultat Then 'Max
                                        DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, rowCible.Item("nomCalcul"), "", False)
                                    End If
                                End If
                            Else
                                DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, rowCible.Item("nomCalcul"), "", False)
                            End If
                        Next
                    Catch ex As Exception
                        LoggingManager.LogException(Nothing, "erreur lors de la recherche d'une valeur cible", LoggingManager.eTypeLogApplication.Log_Seul)
                    End Try
                End If
                ReinitDatatableRubrique() ' Nouveau module la reinit evite de bugger le calcul du rap sur le calcul suivant 

            End While

            'nouveau module 
            'test si le parametre est < au RAP et le passer a la valeur du depart
            Try
                ' ameliorerMAXIMUM reads the failing answer still held in
                ' TempReponsesAuxQuestions. Its errors are logged here, so the final OPTIMUM check
                ' still runs.
                ameliorerMAXIMUM(tparametres, tvaleurcibles, tresultats)

            Catch ex As Exception
                LoggingManager.LogException(Nothing, "erreur lors de la dychotomie", LoggingManager.eTypeLogApplication.Log_Seul)
            End Try

            RubriqueRAP = Me.renvoiRubrique("OPTIMUM_RevenuDisponible")
            ' When the scenario kept as MAXIMUM gives more disposable income than the one kept as
            ' OPTIMUM, values are saved under OPTIMUM with MAXIMUM named as the second argument.
            ' As a result, OPTIMUM never ends below MAXIMUM on income.
            If CDbl(RubriqueRAP.resultats.Item("OPTIMUM")) < CDbl(RubriqueRAP.resultats.Item("MAXIMUM")) Then
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "OPTIMUM", "MAXIMUM", False)
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.optimum", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

    End Sub

    ''' <summary>
    ''' Refines OPTIMUM in two phases around its stored salary. The first phase probes below it with
    ''' a halving step. The second probes above it with a step that grows while the stop condition
    ''' holds and halves when it fails. A probe replaces OPTIMUM and adds a history row only if the
    ''' stop condition holds and income strictly beats the stored OPTIMUM income.
    ''' </summary>
    Public Sub ameliorerOPTIMUM(ByRef tparametres As DataTable, ByRef tvaleurcibles As DataTable, ByRef tresultats As DataTable)
        Dim contcali As Boolean = True
        Dim codeQuestionCDA As Integer
        Dim RubriqueCDA As DonneesRubriqueCalcul = Me.renvoiRubrique("OPTIMUM_ConditiondArret")
        If (RubriqueCDA IsNot Nothing) Then
            codeQuestionCDA = RubriqueCDA.codeRubrique
        End If
        Dim maxscalcul As Double = -1
        Dim maxs As Double
        ' Integer division result is rounded on assignment. Example: a pas of 3000 gives a first
        ' downward step of 1500.
        Dim pasCalcul As Integer = CInt(tparametres.Rows(0).Item("pas")) / 2
        Dim newval As Double
        Dim newDbValeur As Double

        While contcali
            ' on recupere la valeur de depart
            ' on test diminuer
            newDbValeur = renvoiRubrique("OPTIMUM_Salaire").resultats.Item("OPTIMUM")  'get depart
            'on recupere le revenu a la valeur minimum sinon 0
            maxscalcul = renvoiRubrique("OPTIMUM_RevenuDisponible").resultats.Item("OPTIMUM") 'get depart
            ' The base is re-read from the OPTIMUM snapshot on every pass, so a probe that was
            ' saved becomes the starting point for the next, smaller step.
            newval = newDbValeur - pasCalcul

            For Each rowparam As DataRow In tparametres.Rows
                'nouvelle valeur
                TempReponsesAuxQuestions(rowparam.Item("parametre")).Libelle = newval
            Next
            ReinitDatatableRubrique()
            LancerTousLesCalculs()
            'verif de la rubrique d'arret

            ' test si la rubrique OPTIMUM_ConditiondArret==1
            If CBool(HtRubriques(codeQuestionCDA).resultat) Then
                'verif si ope gagnant --> nouveau calcul ou moins
                If CDbl(renvoiRubrique("OPTIMUM_RevenuDisponible").resultat) > maxscalcul Then
                    ' Le calcul possede une valeur OPTIMUM*, on sauvegarde celle ci en remplacant la valeur MAXIMUM pre-existante par sa valeur
                    DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "OPTIMUM", "", False)
                    'Ajout de la donnée à l'historique des calculs
                    Dim newligne As DataRow = tresultats.NewRow
                    ' The history row uses the run just made, which is also the one just saved as
                    ' OPTIMUM.
                    For Each coltresultats As DataColumn In tresultats.Columns
                        newligne.Item(coltresultats.ColumnName) = CDbl(HtRubriques(coltresultats.ColumnName).resultat)
                    Next
                    tresultats.Rows.Add(newligne)
                End If

            End If
            'on divise par 2 le pas 
            pasCalcul = pasCalcul / 2

            ' Halving uses rounding half to even. Example from 1500: 750, 375, 188, 94, 47, 24,
            ' 12, 6, 3, 2, then 1 ends the loop, so a step of 1 is never tried in this phase.
            If (pasCalcul <= 1) Then
                contcali = False
            End If

        End While

        'test si la valeur soustraite défini un calcul nouveau et optimum ou le cout est supérieur au cout OPTIMUM* stocké
        contcali = True
        ' The upward phase starts again from the full step, not from the halved one.
        pasCalcul = tparametres.Rows(0).Item("pas")

        While contcali
            'on recupere le revenu a la valeur minimum sinon 0
            maxs = renvoiRubrique("OPTIMUM_Salaire").resultats.Item("OPTIMUM") 'get depart
            maxscalcul = renvoiRubrique("OPTIMUM_RevenuDisponible").resultats.Item("OPTIMUM")
            ' Even when a probe passes but is not saved, the base stays at OPTIMUM's salary while
            ' the step grows, so the next probe reaches further.
            newval = maxs + pasCalcul
            For Each rowparam As DataRow In tparametres.Rows
                'nouvelle valeur
                TempReponsesAuxQuestions(rowparam.Item("parametre")).Libelle = newval
            Next
            ReinitDatatableRubrique()
            LancerTousLesCalculs()
            'verif de la rubrique d'arret
            If CBool(HtRubriques(codeQuestionCDA).resultat) Then
                'verif si ope gagnant --> nouveau calcul ou moins
                If CDbl(renvoiRubrique("OPTIMUM_RevenuDisponible").resultat) > maxscalcul Then
                    DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "OPTIMUM", "", False)
                    'Ajout de la donnée à l'historique des calculs
                    Dim newligne As DataRow = tresultats.NewRow
                    For Each coltresultats As DataColumn In tresultats.Columns
                        newligne.Item(coltresultats.ColumnName) = CDbl(HtRubriques(coltresultats.ColumnName).resultat)
                    Next
                    tresultats.Rows.Add(newligne)
                End If
                ' A pass grows the step by half. Example: 3000 becomes 4500; a fail then gives
                ' 2250, then 1125. Only repeated failures bring it down to 1 and end the loop.
                pasCalcul = pasCalcul + CInt(pasCalcul / 2)
            Else
                pasCalcul = pasCalcul / 2
            End If
            If (pasCalcul <= 1) Then
                contcali = False
            End If
        End While

    End Sub

    ''' <summary>
    ''' Runs the same two-phase refinement of OPTIMUM as ameliorerOPTIMUM, line for line: a halving
    ''' downward search below the stored OPTIMUM salary, then an upward search whose step grows on a
    ''' pass and halves on a fail. It saves OPTIMUM and adds history rows under the same income
    ''' rule.
    ''' </summary>
    Public Sub ameliorerOPTIMUM_TOD(ByRef tparametres As DataTable, ByRef tvaleurcibles As DataTable, ByRef tresultats As DataTable)
        Dim contcali As Boolean = True
        Dim codeQuestionCDA As Integer
        Dim RubriqueCDA As DonneesRubriqueCalcul = Me.renvoiRubrique("OPTIMUM_ConditiondArret")
        If (RubriqueCDA IsNot Nothing) Then
            codeQuestionCDA = RubriqueCDA.codeRubrique
        End If
        Dim maxscalcul As Double = -1
        Dim maxs As Double
        ' With a pas of 3000 this starts at 1500, exactly as in ameliorerOPTIMUM.
        Dim pasCalcul As Integer = CInt(tparametres.Rows(0).Item("pas")) / 2
        Dim newval As Double
        Dim newDbValeur As Double

        While contcali
            ' on recupere la valeur de depart
            ' on test diminuer
            newDbValeur = renvoiRubrique("OPTIMUM_Salaire").resultats.Item("OPTIMUM")  'get depart
            'on recupere le revenu a la valeur minimum sinon 0
            maxscalcul = renvoiRubrique("OPTIMUM_RevenuDisponible").resultats.Item("OPTIMUM") 'get depart
            newval = newDbValeur - pasCalcul

            For Each rowparam As DataRow In tparametres.Rows
                'nouvelle valeur
                TempReponsesAuxQuestions(rowparam.Item("parametre")).Libelle = newval
            Next
            ReinitDatatableRubrique()
            LancerTousLesCalculs()
            'verif de la rubrique d'arret

            ' test si la rubrique OPTIMUM_ConditiondArret==1
            If CBool(HtRubriques(codeQuestionCDA).resultat) Then
                'verif si ope gagnant --> nouveau calcul ou moins
                If CDbl(renvoiRubrique("OPTIMUM_RevenuDisponible").resultat) > maxscalcul Then
                    ' Le calcul possede une valeur OPTIMUM*, on sauvegarde celle ci en remplacant la valeur MAXIMUM pre-existante par sa valeur
                    DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "OPTIMUM", "", False)
                    'Ajout de la donnée à l'historique des calculs
                    Dim newligne As DataRow = tresultats.NewRow
                    For Each coltresultats As DataColumn In tresultats.Columns
                        newligne.Item(coltresultats.ColumnName) = CDbl(HtRubriques(coltresultats.ColumnName).resultat)
                    Next
                    tresultats.Rows.Add(newligne)
                End If

            End If
            'on divise par 2 le pas 
            pasCalcul = pasCalcul / 2

            If (pasCalcul <= 1) Then
                contcali = False
            End If

        End While

        'test si la valeur soustraite défini un calcul nouveau et optimum ou le cout est supérieur au cout OPTIMUM* stocké
        contcali = True
        pasCalcul = tparametres.Rows(0).Item("pas")

        While contcali
            'on recupere le revenu a la valeur minimum sinon 0
            maxs = renvoiRubrique("OPTIMUM_Salaire").resultats.Item("OPTIMUM") 'get depart
            maxscalcul = renvoiRubrique("OPTIMUM_RevenuDisponible").resultats.Item("OPTIMUM")
            newval = maxs + pasCalcul
            For Each rowparam As DataRow In tparametres.Rows
                'nouvelle valeur
                TempReponsesAuxQuestions(rowparam.Item("parametre")).Libelle = newval
            Next
            ReinitDatatableRubrique()
            LancerTousLesCalculs()
            'verif de la rubrique d'arret
            If CBool(HtRubriques(codeQuestionCDA).resultat) Then
                'verif si ope gagnant --> nouveau calcul ou moins
                If CDbl(renvoiRubrique("OPTIMUM_RevenuDisponible").resultat) > maxscalcul Then
                    DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "OPTIMUM", "", False)
                    'Ajout de la donnée à l'historique des calculs
                    Dim newligne As DataRow = tresultats.NewRow
                    For Each coltresultats As DataColumn In tresultats.Columns
                        newligne.Item(coltresultats.ColumnName) = CDbl(HtRubriques(coltresultats.ColumnName).resultat)
                    Next
                    tresultats.Rows.Add(newligne)
                End If
                ' Same growth as ameliorerOPTIMUM. Example: 3000 becomes 4500, and 5 becomes 7
                ' because 2.5 rounds to 2.
                pasCalcul = pasCalcul + CInt(pasCalcul / 2)
            Else
                pasCalcul = pasCalcul / 2
            End If
            If (pasCalcul <= 1) Then
                contcali = False
            End If
        End While

    End Sub

    ''' <summary>
    ''' Narrows the last sweep step to find a higher salary that still passes the stop condition. It
    ''' uses a binary search between the last passing answer and the failing one. Passing probes
    ''' move the base up, failing probes only shrink the step. MAXIMUM is re-saved, with a history
    ''' row, only when a probe's salary beats the stored MAXIMUM salary.
    ''' </summary>
    Public Sub ameliorerMAXIMUM(ByRef tparametres As DataTable, ByRef tvaleurcibles As DataTable, ByRef tresultats As DataTable)
        Dim contcali As Boolean = True
        Dim codeQuestionCDA As Integer
        Dim RubriqueCDA As DonneesRubriqueCalcul = Me.renvoiRubrique("OPTIMUM_ConditiondArret")
        If (RubriqueCDA IsNot Nothing) Then
            codeQuestionCDA = RubriqueCDA.codeRubrique
        End If
        Dim newval As Double
        ' The failing answer minus one step is the last answer that passed, when the sweep
        ' advanced by the pas value without jumping to valeuractuelle. Example: failing 19000 with
        ' pas 3000 gives a base of 16000.
        Dim newDbValeur As Double = CDbl(TempReponsesAuxQuestions(tparametres.Rows(0).Item("parametre")).Libelle) - CInt(tparametres.Rows(0).Item("pas"))
        Dim maxscalcul As Double = -1
        ' Example: a pas of 3000 gives a first probe step of 1500, so the first try is 17500.
        Dim pasCalcul As Integer = CInt(CInt(tparametres.Rows(0).Item("pas")) / 2)

        Dim newligne As DataRow
        While contcali
            ' Here maxscalcul holds the MAXIMUM snapshot's salary, re-read each pass so a new save
            ' raises the bar.
            maxscalcul = renvoiRubrique("OPTIMUM_Salaire").resultats.Item("MAXIMUM")
            newval = newDbValeur + pasCalcul
            For Each rowparam As DataRow In tparametres.Rows
                'nouvelle valeur
                TempReponsesAuxQuestions(rowparam.Item("parametre")).Libelle = newval
            Next
            ReinitDatatableRubrique()
            LancerTousLesCalculs()
            ' The check is made before halving because Math.Ceiling keeps a step of 1 at 1. The
            ' run with step 1 is the last one.
            If (pasCalcul <= 1) Then contcali = False
            ' A failing probe keeps the base. Example: base 17500 and step 750 probes 18250; a
            ' fail makes the step 375, and the next probe is 17875.
            If Not CBool(HtRubriques(codeQuestionCDA).resultat) Then
                'verif de la rubrique d'arret
                pasCalcul = Math.Ceiling(pasCalcul / 2)
            Else
                'verif si un nouveau calcul est DEJA OPTIMUM
                If CDbl(renvoiRubrique("OPTIMUM_Salaire").resultat) > maxscalcul Then
                    ' Le calcul possede une valeur MAXIMUM, on sauvegarde celle ci en laissant la valeur OPTIMUM pre-existante
                    DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "MAXIMUM", "", False)
                    'Ajout de la donnée à l'historique des calculs
                    newligne = tresultats.NewRow
                    For Each coltresultats As DataColumn In tresultats.Columns
                        newligne.Item(coltresultats.ColumnName) = CDbl(HtRubriques(coltresultats.ColumnName).resultat)
                    Next
                    tresultats.Rows.Add(newligne)
                End If

                ' A passing probe becomes the new base even when its salary did not beat MAXIMUM,
                ' so the search keeps narrowing upward.
                newDbValeur = newval
                pasCalcul = Math.Ceiling(pasCalcul / 2)
            End If

        End While
    End Sub


End Class
End Namespace
