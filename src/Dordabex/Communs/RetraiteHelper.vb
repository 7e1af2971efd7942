Imports ZendaTro.Dordabex
Imports ZendaTro
Imports ZendaTro.Welvovo.Core

Namespace Communs
    ''' <summary>
    ''' Stateless helpers for pension calculations; everything they read or write lives in the
    ''' Calculateur passed in, in career-record queries or in lookup tables, so callers must supply
    ''' a Calculateur whose regimes, data items and rubriques are already loaded.
    ''' </summary>
    Friend Module RetraiteHelper

        ''' <summary>
        ''' Moves the birth date to the first day of the following month and measures the age from
        ''' there, so for a birth on 15 March 1960 the age is counted from 1 April 1960.
        ''' </summary>
        Public Function CalculerAgeTheorique(ByVal dateNaissance As DateTime, ByVal dateAge As DateTime) As Communs.Age

            Dim dateNaissancePlusUnMois As DateTime = dateNaissance.AddMonths(1)
            ' Day 1 of the month after birth; building it from AddMonths(1) keeps December births
            ' correct by rolling into January of the next year.
            Dim dateAgeTheorique As DateTime = New Date(dateNaissancePlusUnMois.Year, dateNaissancePlusUnMois.Month, 1)

            Return CalculerAge(dateAgeTheorique, dateAge)

        End Function

        ''' <summary>
        ''' Start year of the career record: birth year plus 14, raised to 1973 for ORGANIC and AVA,
        ''' then raised to 1947 for every regime.
        ''' </summary>
        Public Function ObtenirAnneeDebutReleveCarriere(ByVal anneeNaissanceClient As Integer, ByVal regime As Regimes) As Integer
            Dim anneDebutReleve = anneeNaissanceClient + 14
            ' Example: born 1950 in ORGANIC gives 1964, which is raised to 1973; the same birth
            ' year in RG stays at 1964.
            If anneDebutReleve < 1973 AndAlso (regime.Code = "ORGANIC" OrElse regime.Code = "AVA") Then
                anneDebutReleve = 1973
            End If
            ' This floor applies to every regime and is checked after the regime-specific one, so
            ' a result of 1944 (born 1930) becomes 1947.
            If anneDebutReleve < 1947 Then
                anneDebutReleve = 1947
            End If
            Return anneDebutReleve
        End Function
        ''' <summary>
        ''' Renvoie l'année de fin du relevé de carrière.
        ''' Cette valeur est la date de départ anticipé si elle est renseignée. Ou l'année où l'âge client atteindra 90 ans
        ''' </summary>
        ''' <param name="anneeNaissanceClient"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ObtenirAnneeFinReleveCarriere(ByVal anneeNaissanceClient As Integer, ByVal calculateur As ZendaTro.Dordabex.Calculateur) As Integer
            ' When answer 765 exists, its label is read as the end year; CInt raises an error if
            ' the label is not numeric.
            If calculateur.ReponsesAuxQuestions.ContainsKey(765) Then
                Return CInt(calculateur.ReponsesAuxQuestions(765).Libelle)
            Else
                ' Without that answer the record runs to the year the client turns 90, e.g. 2040
                ' for a client born in 1950.
                Return anneeNaissanceClient + 90
            End If
        End Function
        ''' <summary>
        ''' Renvoie le nombre de trimestres travaillés par son client jusqu'à son départ à la retraite. 
        ''' </summary>
        ''' <param name="codeClient"></param>
        ''' <param name="anneeFin"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ObtenirNombreTrimestresTravailles(ByVal codeClient As String, ByVal anneeFin As Integer) As Integer
            ' Total des Trimestres
            Dim dsReleveCarrieres As DataSet = ReleveCarriere.SelectRelevesCarrieres(codeClient, Nothing, -1, -1, -1, -1, -1, Nothing, anneeFin, EtudeCourante.Numero)

            ' Sums cr_TrimTotaux over all returned rows with DataTable.Compute; an empty table
            ' gives 0 quarters.
            If dsReleveCarrieres.Tables.Count > 0 Then
                Dim dt As DataTable = dsReleveCarrieres.Tables(0)
                If dt.Rows.Count > 0 Then
                    Return CInt(dt.Compute("SUM(cr_TrimTotaux)", ""))
                Else
                    Return 0
                End If
            Else
                ' When the query returns no table at all, a debug assertion fires and a fixed 168
                ' quarters is returned so the calculation can go on.
                Debug.Assert(False, "forcer à 168 trimestres totaux")
                Return 168
            End If
        End Function

        ''' <summary>
        ''' Calculer le salaire annuel moyen arrété à la dernière annee du releve de carriere
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculerSAM(ByVal nbMeilleuresAnnees As Integer, ByVal nbAnneesPrisesEnCompte As Integer, ByVal listeSalaireAnnuels As Dictionary(Of Integer, Double), ByVal plafondAnnuel As Double) As Double
            ' Averages the first nbAnneesPrisesEnCompte values in the dictionary's enumeration
            ' order, then caps the result at the annual ceiling.
            Dim sam As Double = 0.0
            Dim somme As Double = 0.0

            ' The values must already be in descending order (see the Dictionary overload of
            ' TrierSalaireRevalorises) so that the first entries are the best years;
            ' nbAnneesPrisesEnCompte is capped at the number of entries by
            ' CalculerNombreAnneesProratise, so the index stays within range.
            For i As Integer = 0 To nbAnneesPrisesEnCompte - 1
                somme += CType(listeSalaireAnnuels.Values(i), Double)
            Next

            ' Zero years leaves sam at 0 instead of dividing by zero.
            If nbAnneesPrisesEnCompte > 0 Then
                sam = somme / nbAnneesPrisesEnCompte
            End If

            ' Example: best salaries 30000, 25000 and 20000 with 2 years counted give 55000 / 2 =
            ' 27500, kept only if it is below plafondAnnuel.
            sam = Math.Min(sam, plafondAnnuel)

            Return sam
        End Function

        ''' <summary>
        ''' Calculer le nombre d'annees prises en compte
        ''' </summary>
        ''' <param name="nbMeilleuresAnnees"></param>
        ''' <param name="nbTrimestresTravailles"></param>
        ''' <param name="totalTrimestres"></param>
        ''' <param name="nbSalairesAnnuelsConnus"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculerNombreAnneesProratise(ByVal nbMeilleuresAnnees As Integer, ByVal nbTrimestresTravailles As Integer, ByVal totalTrimestres As Integer, ByVal nbSalairesAnnuelsConnus As Integer, ByVal anneeNaissanceClient As Integer) As Integer
            'Calculer le nombre d'annees au prorata
            If Not FonctionsRetraite.EstClientLURA(anneeNaissanceClient) AndAlso nbTrimestresTravailles > totalTrimestres Then
                ' Only for clients who are not LURA, and only when the first quarter count is
                ' larger than the second. The Double result of the division is rounded into the
                ' Integer, e.g. 25 * 100 / 160 = 15.625 becomes 16. CalculerSAMsPensions passes
                ' the all-record quarters as nbTrimestresTravailles and the regime's own quarters
                ' as totalTrimestres.
                nbMeilleuresAnnees = (nbMeilleuresAnnees * totalTrimestres) / nbTrimestresTravailles
            End If
            ' The count can never exceed the number of salaries actually held, so CalculerSAM
            ' never reads past the end of its list.
            Return Math.Min(nbMeilleuresAnnees, nbSalairesAnnuelsConnus)
        End Function


        ''' <summary>
        ''' Obtenir le nombre de meilleures annees au moment du departe à la retraite d'un client
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ObtenirNombreMeilleuresAnnees(ByVal anneeNaissanceClient As Integer, ByVal codeRegime As String) As Integer
            ' Reads RV_Valeur from the first row of lookup "17" for this birth year and regime,
            ' and converts it to Integer on return.
            Try
                Return Recherche.Selectvaleur("17", anneeNaissanceClient, codeRegime).Tables(0).Rows(0)("RV_Valeur")
            Catch
                ' Any failure, such as no table, no row or an unconvertible value, falls back to
                ' 25 best years.
                Return 25
            End Try
        End Function

        ''' <summary>
        ''' Recomputes only the display rubriques mapped to codeRegime; id stays empty and is passed
        ''' by reference to CalculRubrique.
        ''' </summary>
        Public Sub CalculerRubriquesAffichageSAMs(ByVal calculateur As ZendaTro.Dordabex.Calculateur, ByVal codeRegime As String, listeCodesRubriquesAffichageSAMs As Dictionary(Of Integer, String))
            Dim id As String = String.Empty

            ' The recalculation flag is raised only around this loop, so that these rubriques are
            ' recomputed now rather than served from earlier results, and it is lowered
            ' afterwards.
            calculateur.forcerrecalcul = True
            For Each rub As Integer In listeCodesRubriquesAffichageSAMs.Keys
                If listeCodesRubriquesAffichageSAMs(rub) = codeRegime Then
                    calculateur.CalculRubrique(rub, id, rub, "", False)
                End If
            Next
            calculateur.forcerrecalcul = False
        End Sub


        'Initialiser les résultats des calculs de SAM
        Public Sub InitialiserResultatsCalculsSAMsPensions(ByVal calculateur As ZendaTro.Dordabex.Calculateur, ByRef listeCodesRubriquesAffichageSAMs As Dictionary(Of Integer, String))

            ' The ByRef parameter is replaced with a new, fully built map, so the caller's
            ' dictionary reference changes.
            ObtenirListeCalculsSAMsPensions(calculateur, listeCodesRubriquesAffichageSAMs)

            'Initialisation des résultats des rubriques de SAM
            Dim DR As DonneesRubriqueCalcul
            For Each rub As Integer In listeCodesRubriquesAffichageSAMs.Keys
                ' Every code in the map must already exist in HtRubriques; a missing rubrique
                ' leaves DR as Nothing and the next line fails.
                DR = calculateur.HtRubriques(rub)
                If DR.resultats Is Nothing Then DR.resultats = New Hashtable

                ' Resets the slots that MemoriserResultatsCalculsSAMsPensions later fills: ACTUEL
                ' and N0 to N5, which covers at most six pension years.
                DR.resultats("ACTUEL") = 0
                For i As Integer = 0 To 5
                    DR.resultats("N" & i) = 0
                Next
            Next

        End Sub

        ''' <summary>
        ''' Builds a new map from display rubrique code to regime code;
        ''' MemoriserResultatsCalculsSAMsPensions and CalculerRubriquesAffichageSAMs filter it by
        ''' the regime being stored, so a rubrique is refreshed only for its own regime. The ByRef
        ''' argument is overwritten and each key must stay unique because Add rejects duplicates.
        ''' </summary>
        Private Sub ObtenirListeCalculsSAMsPensions(ByVal calculateur As ZendaTro.Dordabex.Calculateur, ByRef listeCodesRubriquesAffichageSAMs As Dictionary(Of Integer, String))

            listeCodesRubriquesAffichageSAMs = New Dictionary(Of Integer, String)

            ' Ajout des SAMS de pension
            listeCodesRubriquesAffichageSAMs.Add(311931, "RG")
            listeCodesRubriquesAffichageSAMs.Add(312432, "RG")
            listeCodesRubriquesAffichageSAMs.Add(200905, "RG")
            listeCodesRubriquesAffichageSAMs.Add(311932, "AVA")
            listeCodesRubriquesAffichageSAMs.Add(312434, "AVA")
            listeCodesRubriquesAffichageSAMs.Add(200903, "AVA")
            listeCodesRubriquesAffichageSAMs.Add(311933, "ORGANIC")
            listeCodesRubriquesAffichageSAMs.Add(312433, "ORGANIC")
            listeCodesRubriquesAffichageSAMs.Add(200904, "ORGANIC")
            listeCodesRubriquesAffichageSAMs.Add(416450, "LURA")
            listeCodesRubriquesAffichageSAMs.Add(416459, "LURA")

        End Sub

        ''' <summary>
        ''' True only for ORGANIC, when both the SuiteMafOrganic and RetraiteAnticipeOrganic answers
        ''' exist and read "OUI" in any letter case, and the year is before 2004. AndAlso checks
        ''' that each key exists before the answer is read.
        ''' </summary>
        Public Function NecessiteCalculNRCO(ByVal annee As Integer, ByVal calculateur As ZendaTro.Dordabex.Calculateur, ByVal codeRegime As String) As Boolean
            Return codeRegime = "ORGANIC" AndAlso
                calculateur.ReponsesAuxQuestions.ContainsKey(QuestionEnum.SuiteMafOrganic) AndAlso calculateur.ReponsesAuxQuestions(QuestionEnum.SuiteMafOrganic).Libelle.ToUpper = "OUI" AndAlso
                calculateur.ReponsesAuxQuestions.ContainsKey(QuestionEnum.RetraiteAnticipeOrganic) AndAlso calculateur.ReponsesAuxQuestions(QuestionEnum.RetraiteAnticipeOrganic).Libelle.ToUpper = "OUI" AndAlso
                annee < 2004
        End Function

        ''' <summary>
        ''' Turns a lookup table into a year-to-value map, with RV_Valeur1 as the year key and
        ''' RV_Valeur as the amount; ObtenirSommesReleveCarriere uses it for lookups "16", "15" and
        ''' "30".
        ''' </summary>
        Public Function ObtenirValeursRechercheParAnnee(ByVal codeRecherche As String) As Dictionary(Of Integer, Double)
            Dim salairesMinimumValidantTrimestreParAnnees As New Dictionary(Of Integer, Double)
            Dim ds As DataSet = Recherche.Selectvaleur(codeRecherche)
            Dim dt As DataTable
            ' The DataSet must hold at least one table; when the first table has no rows the
            ' function returns Nothing rather than an empty map.
            If ds.Tables(0).Rows.Count <> 0 Then
                dt = ds.Tables(0)
            Else
                Return Nothing
            End If


            If Not dt Is Nothing Then
                For Each dr As DataRow In dt.Rows
                    ' A year that appears twice in the table makes Add raise an exception.
                    salairesMinimumValidantTrimestreParAnnees.Add(CInt(dr("RV_Valeur1")), CDbl(dr("RV_Valeur")))
                Next
            Else
                Return Nothing
            End If

            Return salairesMinimumValidantTrimestreParAnnees
        End Function

        ''' <summary>
        ''' Walks every year from anneeDebut to anneeFin, at most to anneeFinReleve. For each year it adds that
        ''' year's quarters to the ByRef totals and puts that year's revalued salary into
        ''' listeSalairesAnnuels. The totals are increased and never reset here, so a caller that
        ''' reuses the same variables accumulates across calls.
        ''' </summary>
        Private Sub ObtenirSommesReleveCarriere(ByVal calculateur As ZendaTro.Dordabex.Calculateur, ByVal codeClient As String, ByVal anneeNaissanceClient As Integer, ByVal codeRegime As String, ByVal anneeDebut As Integer, ByVal anneeFin As Integer, ByVal anneeFinReleve As Integer, ByRef totalTrimestres As Integer, ByRef trimestresAutresTotal As Integer, ByRef listeSalairesAnnuels As Dictionary(Of Integer, Double))
            Dim trimestresTotaux As Integer = 0
            Dim trimestresAutres As Integer = 0
            Dim trimestresEquivalents As Integer = 0
            Dim salairesMinimumValidantTrimestreParAnnees As Dictionary(Of Integer, Double)
            Dim valeursCotisationParAnnee As Dictionary(Of Integer, Double)
            Dim nbTrimestresCotisesMaxDernieresAnnees As Integer
            Dim tauxRevalorisation As Dictionary(Of Integer, Double)
            ' The caller's list is created on the first call and kept afterwards, so later calls
            ' add to the years already collected.
            If listeSalairesAnnuels Is Nothing Then listeSalairesAnnuels = New Dictionary(Of Integer, Double)

            Try
                ' The loop never goes past the end of the career record, e.g. anneeFin 2035 with a
                ' record ending in 2030 scans up to 2030.
                If anneeFinReleve < anneeFin Then anneeFin = anneeFinReleve

                valeursCotisationParAnnee = ObtenirValeursRechercheParAnnee("16")
                tauxRevalorisation = ObtenirValeursRechercheParAnnee("15")

                ' Obtention des salaires minimum validant un trimestre par année'
                salairesMinimumValidantTrimestreParAnnees = ObtenirValeursRechercheParAnnee("30")
                ' The cap on quarters that count for the final record year, taken from the
                ' departure month answers; it is used only on the LURA path.
                nbTrimestresCotisesMaxDernieresAnnees = CalculerNombreTrimestresMaxDerniereAnnee(calculateur)

                For Année As Integer = anneeDebut To anneeFin
                    Dim salaireAnnuelPourTrimestres As Double = 0
                    Dim salaireAnnuel As Double = 0

                    ' Every scanned year must be in both lookups; a missing year raises
                    ' KeyNotFoundException, which the Catch below logs, leaving the totals and
                    ' list as they were up to the previous year.
                    Dim plafondSalaireRevalorise = valeursCotisationParAnnee(Année)
                    Dim coefficientRevalorisationAnnuel = tauxRevalorisation(Année)
                    trimestresTotaux = 0

                    'Obtention du relevé de carriere de l'année
                    Dim releveCarriere = ZendaTro.ReleveCarriere.ObtenirReleveCarriere(codeClient, codeRegime, Année, EtudeCourante.Numero)

                    ' The values are cleared again so that a year with no record for this regime
                    ' adds nothing and carries no figures from the previous year.
                    trimestresTotaux = 0
                    salaireAnnuelPourTrimestres = 0.0
                    trimestresAutres = 0
                    trimestresEquivalents = 0
                    salaireAnnuel = 0

                    'Obtenir les infos du relevé de carriere
                    If Not releveCarriere Is Nothing Then
                        trimestresTotaux = releveCarriere.TrimTotaux
                        salaireAnnuelPourTrimestres = releveCarriere.SalaireRevalorise
                        ' trimestresAutres takes TrimEquivalents and trimestresEquivalents takes
                        ' TrimAssimiles; the LURA call below passes them in that same pairing.
                        trimestresAutres = releveCarriere.TrimEquivalents
                        trimestresEquivalents = releveCarriere.TrimAssimiles
                        salaireAnnuel = releveCarriere.Salaire
                    End If



                    ' LURA clients pool all regimes: the revalued salary and the raw salary absorb
                    ' the other regimes' records for the year, and the quarters are recomputed
                    ' from the pooled salary instead of taken from the record.
                    If FonctionsRetraite.EstClientLURA(anneeNaissanceClient) Then
                        salaireAnnuelPourTrimestres = CalculerSalaireAnnuelRevaloriseLURA(salaireAnnuelPourTrimestres, Année, plafondSalaireRevalorise, coefficientRevalorisationAnnuel, codeRegime, codeClient, anneeNaissanceClient, EtudeCourante.Numero, salaireAnnuel, trimestresEquivalents, trimestresAutres)

                        Dim montantSal1Trim As Double
                        ' When no threshold is listed for the year, a message box is shown and
                        ' montantSal1Trim stays at 0.
                        If Not salairesMinimumValidantTrimestreParAnnees.ContainsKey(Année) Then
                            MsgBox("Le salaire minimum pour valider un trimestre n'est pas référencé pour l'année " & Année)
                        Else
                            montantSal1Trim = salairesMinimumValidantTrimestreParAnnees(Année)
                        End If

                        ' salaireAnnuel already includes the other regimes' salaries, added
                        ' through the ByRef argument above.
                        If montantSal1Trim > 0 Then trimestresTotaux = CalculerTrimestresTotauxLURA(Année, salaireAnnuel, trimestresEquivalents, montantSal1Trim, anneeFinReleve, nbTrimestresCotisesMaxDernieresAnnees)
                    End If


                    ' Running totals across all scanned years, returned to the caller through
                    ' ByRef.
                    trimestresAutresTotal += trimestresAutres
                    totalTrimestres = totalTrimestres + trimestresTotaux

                    'Trier(insérer) les salaires revalorisés par ordre décroissant dans la liste des salaires annuels récupérés
                    listeSalairesAnnuels = TrierSalaireRevalorises(Année, salaireAnnuelPourTrimestres, trimestresTotaux, listeSalairesAnnuels)
                Next
            Catch ex As Exception
                LoggingManager.LogException(ex, "RetraiteHelper.ObtenirSommesReleveCarriere")
            End Try
        End Sub


        ''' <summary>
        ''' For each pension year from anneeFinTauxPlein minus the number of pension years up to
        ''' anneeFinTauxPlein, this gathers the career salaries and counts the years to use. It then
        ''' computes the SAM and stores it in the regime's data items. For LURA clients it also
        ''' stores it under the LURA regime. The data items must be configured before the loop; a
        ''' missing one raises an exception.
        ''' </summary>
        Public Sub CalculerSAMsPensions(ByVal calculateur As ZendaTro.Dordabex.Calculateur, ByVal regime As Regimes, ByVal anneeNaissanceClient As Integer, ByVal codeClient As String,
                                        anneeFinTauxPlein As Integer, avecRemplissageDesRubriquesAffichage As Boolean, numeroEtude As Integer)

            ' These start values are placeholders; the loop sets both years on every pass.
            Dim anneeDebut As Integer = 1950
            Dim anneeFin As Integer = 1950
            Dim trimestresAutres As Integer
            Dim listeSalairesAnnuels As Dictionary(Of Integer, Double) = Nothing
            Dim regimeLURA As Regimes = Nothing
            Dim regimeOrigine As Regimes = regime
            ' True only for LURA clients; it makes the quarters and results be written a second
            ' time, under the LURA regime.
            Dim prendreEnCompteSalaireSAMAnneesAnterieures As Boolean = False
            Dim sam_annees_anterieures As Double = 0.0
            Dim samdonneemodifieememaniereautomatique As Boolean = False
            Dim listeCodesRubriquesAffichageSAMs As Dictionary(Of Integer, String)

            ' ------- Préparation Affichage (si { remplissage listeCodesRubriquesAffichageSAMs = Nothing })  ------- '
            listeCodesRubriquesAffichageSAMs = Nothing

            If avecRemplissageDesRubriquesAffichage Then
                ObtenirListeCalculsSAMsPensions(calculateur, listeCodesRubriquesAffichageSAMs)
            End If

            ' ------- Préparation calcul SAM  ------- '
            ' Préparation SAM (avec et sans LURA)

            ' -> Préparation SAM LURA 
            If FonctionsRetraite.EstClientLURA(anneeNaissanceClient) Then
                prendreEnCompteSalaireSAMAnneesAnterieures = True
                ' The LURA regime must be present in HtListeRegimes; from here on regimeLURA
                ' supplies the question codes used for the quarters cap and the SAM override.
                regimeLURA = calculateur.HtListeRegimes("LURA")
                regime = regimeLURA

                If regimeLURA.DonneeSalaireAnnuelMoyen Is Nothing Then
                    Throw New Exception($"la donnée DonneeSalaireAnnuelMoyen du régime {regimeLURA.Libelle} n'est pas paramétrée !")
                End If
                ' MemoriserResultatsCalculsSAMsPensions writes into ValeursNumeriques by key, so
                ' each dictionary must exist before the loop.
                If calculateur.HtDonnees(regimeLURA.DonneeSalaireAnnuelMoyen.codeDonnee).ValeursNumeriques Is Nothing Then
                    calculateur.HtDonnees(regimeLURA.DonneeSalaireAnnuelMoyen.codeDonnee).ValeursNumeriques = New Dictionary(Of String, Double)
                End If

                If Not regimeLURA.DonneeProrataAnnees Is Nothing Then
                    If calculateur.HtDonnees(regimeLURA.DonneeProrataAnnees.codeDonnee).ValeursNumeriques Is Nothing Then
                        calculateur.HtDonnees(regimeLURA.DonneeProrataAnnees.codeDonnee).ValeursNumeriques = New Dictionary(Of String, Double)
                    End If
                End If
            Else
                ' For a client who is not LURA, the same regime object is used, so the question
                ' codes read through regimeLURA belong to the original regime.
                regimeLURA = regime
            End If

            ' -> Initialisation SAM regime dans toute tous les cas
            If regimeOrigine.DonneeSalaireAnnuelMoyen Is Nothing Then
                Throw New Exception($"la donnée DonneeSalaireAnnuelMoyen du régime {regimeOrigine.Libelle} n'est pas paramétrée !")
            End If
            If calculateur.HtDonnees(regimeOrigine.DonneeSalaireAnnuelMoyen.codeDonnee).ValeursNumeriques Is Nothing Then
                calculateur.HtDonnees(regimeOrigine.DonneeSalaireAnnuelMoyen.codeDonnee).ValeursNumeriques = New Dictionary(Of String, Double)
            End If

            ' -> Initialisation Nb annees au prorata
            If regimeOrigine.DonneeProrataAnnees Is Nothing Then
                Throw New Exception($"la donnée DonneeProrataAnnees du régime {regimeOrigine.Libelle} n'est pas paramétrée !")
            End If

            If calculateur.HtDonnees(regimeOrigine.DonneeProrataAnnees.codeDonnee).ValeursNumeriques Is Nothing Then
                calculateur.HtDonnees(regimeOrigine.DonneeProrataAnnees.codeDonnee).ValeursNumeriques = New Dictionary(Of String, Double)
            End If


            ' -> autres préparatifs nécessaires avant boucle de calcul de SAMS
            Dim nbAnneesPensions As Integer = FonctionsRetraite.ObtenirNbAnneesPensions(monCalculateur)
            Dim nbMeilleureAnnees As Integer
            Dim nbAnneesProratisees As Integer
            Dim nbTrimestresTravailles As Integer
            Dim sam As Double
            Dim nbSalairesAnnuels As Integer
            ' Every call below shares one end year for the career record: answer 765 if present,
            ' otherwise birth year plus 90.
            Dim anneeFinReleveCarriere As Integer = ObtenirAnneeFinReleveCarriere(anneeNaissanceClient, calculateur)
            Dim plafondAnnuel As Double = calculateur.renvoiDonnee("Plafond_Annuel").valeurNumerique
            Dim nbTrimestresMaxRetenuPourAnneeEncours As Integer
            ' Quarters already acquired for the current year, from the temporary answers; when
            ' absent this stays 0 and nothing is subtracted below.
            If calculateur.TempReponsesAuxQuestions.ContainsKey(regimeLURA.QuestionTrimAcquisSynthese.CodeQuestion) Then
                nbTrimestresMaxRetenuPourAnneeEncours = calculateur.TempReponsesAuxQuestions(regimeLURA.QuestionTrimAcquisSynthese.CodeQuestion).Libelle
            End If


            ' Boucle de calcul des SAM de pensions
            For i As Integer = 0 To nbAnneesPensions
                ' The loop runs nbAnneesPensions + 1 times. With 5 pension years and
                ' anneeFinTauxPlein 2030, anneeFin goes from 2025 (i = 0) to 2030 (i = 5).
                anneeFin = anneeFinTauxPlein - nbAnneesPensions + i
                If i = 0 Then
                    ' The first pass reads the record from its start year. Later passes begin at
                    ' anneeFin and reuse the salary list and quarter totals already gathered,
                    ' which the call below adds to.
                    anneeDebut = ObtenirAnneeDebutReleveCarriere(anneeNaissanceClient, regimeOrigine)
                Else
                    anneeDebut = anneeFin
                End If

                'Obtient la somme des trimestres équivalents
                ObtenirSommesReleveCarriere(
                    calculateur,
                    codeClient,
                    anneeNaissanceClient,
                    regimeOrigine.Code,
                    anneeDebut,
                    anneeFin,
                    anneeFinReleveCarriere,
                    nbTrimestresTravailles,
                    trimestresAutres,
                    listeSalairesAnnuels)


                ' Affectation nb trim à acquérir (avec et sans LURA)
                AffecterTrimestresAAcquerir(nbTrimestresTravailles - nbTrimestresMaxRetenuPourAnneeEncours,
                                                     regimeOrigine,
                                                     calculateur,
                                                     codeClient,
                                                     numeroEtude)

                If prendreEnCompteSalaireSAMAnneesAnterieures Then
                    AffecterTrimestresAAcquerir(nbTrimestresTravailles - nbTrimestresMaxRetenuPourAnneeEncours,
                                                 regimeLURA,
                                                 calculateur,
                                                 codeClient,
                                                 numeroEtude)
                End If


                'Calculer le nombre d'années que l'on prend dans le calcul du SAM
                nbMeilleureAnnees = ObtenirNombreMeilleuresAnnees(anneeNaissanceClient, regimeOrigine.Code)


                ' Only salary years strictly before anneeFin count, so the year being projected
                ' and later scanned years are left out.
                nbSalairesAnnuels = listeSalairesAnnuels.Where(Function(kvp) kvp.Key < anneeFin).Count

                'Calculer le nombre d'années que l'ont prend réellement dans le calcul du SAM
                nbAnneesProratisees = CalculerNombreAnneesProratise(nbMeilleureAnnees, ObtenirNombreTrimestresTravailles(codeClient, anneeFin), nbTrimestresTravailles, nbSalairesAnnuels, anneeNaissanceClient)

                'Calcul du SAM (avec ou sans LURA)
                sam = CalculerSAM(nbMeilleureAnnees, nbAnneesProratisees, listeSalairesAnnuels.Where(Function(kvp) kvp.Key < anneeFin).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value), plafondAnnuel)

                ' ------------------------ Dérogation calcul SAM   ----------------------------------
                ' Si cas particulier => on l'impose  
                If i = 0 AndAlso calculateur.ReponsesAuxQuestions.ContainsKey(regimeLURA.QuestionSAMSynthese.CodeQuestion) Then
                    Dim rep As Reponse = calculateur.ReponsesAuxQuestions(regimeLURA.QuestionSAMSynthese.CodeQuestion)
                    If Not rep Is Nothing AndAlso Not String.IsNullOrEmpty(rep.Libelle) AndAlso IsNumeric(rep.Libelle) Then
                        sam_annees_anterieures = rep.Libelle
                        If CInt(sam) <> CInt(sam_annees_anterieures) Then
                            samdonneemodifieememaniereautomatique = True
                            sam = sam_annees_anterieures
                        End If
                    End If
                End If
                ' Once the answer has overridden the first year, the same value is imposed on
                ' every later pension year as well.
                If samdonneemodifieememaniereautomatique Then
                    sam = sam_annees_anterieures
                End If
                ' ----------------------------------------------------------------------------------


                'Memorisation des résultats des calculs
                MemoriserResultatsCalculsSAMsPensions(calculateur, regimeOrigine, nbAnneesPensions, nbAnneesPensions - i, sam, nbAnneesProratisees, listeCodesRubriquesAffichageSAMs)


                If prendreEnCompteSalaireSAMAnneesAnterieures Then
                    MemoriserResultatsCalculsSAMsPensions(calculateur, regimeLURA, nbAnneesPensions, nbAnneesPensions - i, sam, nbAnneesProratisees, listeCodesRubriquesAffichageSAMs)
                End If

            Next

        End Sub

        Private Sub AffecterTrimestresAAcquerir(ByVal nombreTrimestreAAffecter As Integer,
                                                ByVal regime As Regimes,
                                                ByVal calculateur As ZendaTro.Dordabex.Calculateur,
                                                ByVal codeClient As String,
                                                ByVal numeroEtude As Integer)
            ' Writes only to regimes in the future regimes list. The count goes to the regime's
            ' own quarters-to-acquire question when it has a code, and also to its group's
            ' question when the group is Reg_PL.
            If FonctionsRetraite.ObtenirRegimesFuturs(calculateur).Contains(regime) Then
                If regime.QuestionTrimAAcquerirSynthese IsNot Nothing AndAlso
                       Not String.IsNullOrEmpty(regime.QuestionTrimAAcquerirSynthese.CodeQuestion) Then
                    AffecterValeurAUneReponse(calculateur,
                                          regime.QuestionTrimAAcquerirSynthese.CodeQuestion,
                                          nombreTrimestreAAffecter.ToString,
                                          True,
                                          codeClient,
                                          numeroEtude,
                                          True
                                          )
                End If

                If regime.GroupeID = "Reg_PL" Then
                    Dim regimeGroupe = RegimesGroupes.ObtenirRegimesGroupes(regime.GroupeID)
                    If regimeGroupe.QuestionTrimAAcquerirSynthese IsNot Nothing AndAlso
                       Not String.IsNullOrEmpty(regimeGroupe.QuestionTrimAAcquerirSynthese.CodeQuestion) Then
                        AffecterValeurAUneReponse(calculateur,
                                              regimeGroupe.QuestionTrimAAcquerirSynthese.CodeQuestion,
                                              nombreTrimestreAAffecter.ToString,
                                              True,
                                              codeClient,
                                              numeroEtude,
                                              True
                                              )
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Stores one pension year's SAM and year count in the regime's data items: first as the
        ''' current value, then in the N slot and, for the first year, in ACTUEL. The display
        ''' rubriques are recomputed before their results are copied.
        ''' </summary>
        Private Sub MemoriserResultatsCalculsSAMsPensions(ByVal calculateur As ZendaTro.Dordabex.Calculateur, ByVal regime As Regimes, ByVal nbAnneesPensions As Integer, ByVal numeroDansLaBoucle As Integer,
                                          ByVal sam As Double, ByVal nbAnneesPrisesEnCompte As Integer, ByVal listeCodesRubriquesAffichageSAMs As Dictionary(Of Integer, String))
            Dim DR As DonneesRubriqueCalcul
            Dim indice As String

            'On assigne le resultat du calcul à la donnee du pointeur
            calculateur.HtDonnees(regime.DonneeSalaireAnnuelMoyen.codeDonnee).valeurNumerique = sam
            If Not regime.DonneeProrataAnnees Is Nothing Then
                calculateur.HtDonnees(regime.DonneeProrataAnnees.codeDonnee).valeurNumerique = CDbl(nbAnneesPrisesEnCompte)
            End If


            'remplir table des données pour calculer rubriques intervenant dans l'affichage des SAM
            If Not listeCodesRubriquesAffichageSAMs Is Nothing Then
                ' Must come before the copy further down, because DR.resultat is read there and
                ' holds this year's figure only after the recomputation.
                CalculerRubriquesAffichageSAMs(calculateur, regime.Code, listeCodesRubriquesAffichageSAMs)
            End If

            'Gestion des pointeurs de memorisation temporaire
            indice = "N" & CStr(nbAnneesPensions - numeroDansLaBoucle)

            ' The dictionary must already exist; CalculerSAMsPensions creates it when it was
            ' Nothing.
            calculateur.HtDonnees(regime.DonneeSalaireAnnuelMoyen.codeDonnee).ValeursNumeriques(indice) = sam
            If Not regime.DonneeProrataAnnees Is Nothing Then
                calculateur.HtDonnees(regime.DonneeProrataAnnees.codeDonnee).ValeursNumeriques(indice) = CDbl(nbAnneesPrisesEnCompte)
            End If

            'Enregistrer aussi dans le pointeur "ACTUEL" si le pointeur demande correspond à l'année actuelle
            If numeroDansLaBoucle = nbAnneesPensions Then
                calculateur.HtDonnees(regime.DonneeSalaireAnnuelMoyen.codeDonnee).ValeursNumeriques("ACTUEL") = sam
                If Not regime.DonneeProrataAnnees Is Nothing Then
                    calculateur.HtDonnees(regime.DonneeProrataAnnees.codeDonnee).ValeursNumeriques("ACTUEL") = CDbl(nbAnneesPrisesEnCompte)
                End If
            End If

            If Not listeCodesRubriquesAffichageSAMs Is Nothing Then
                For Each rub As Integer In listeCodesRubriquesAffichageSAMs.Keys
                    If listeCodesRubriquesAffichageSAMs(rub) = regime.Code Then
                        DR = calculateur.HtRubriques(rub)

                        If DR.resultats Is Nothing Then
                            DR.resultats = New Hashtable
                        End If

                        ' Keeps a copy of each rubrique's freshly computed result for this pension
                        ' year, for later display.
                        DR.resultats(indice) = DR.resultat

                        If numeroDansLaBoucle = nbAnneesPensions Then
                            DR.resultats("ACTUEL") = DR.resultat
                        End If

                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Writes the same SAM as the SAM answer for each of the five listed regimes that have such
        ''' a question, replacing any existing answer. Each new answer is flagged as changed.
        ''' CalculerSAMsPensions reads this answer on its first pass and imposes it when it differs
        ''' from the computed SAM. Nothing is written when sam has no value.
        ''' </summary>
        Public Sub MemoriserSAMLURA(ByVal calculateur As ZendaTro.Dordabex.Calculateur, ByVal codeClient As String, ByVal numeroEtude As Integer, sam As Double?)
            ' Each code must be present in HtListeRegimes, because its regime is read before its
            ' question is checked.
            Dim regimes As List(Of String) = New List(Of String)({"LURA", "RG", "ORGANIC", "AVA", "SA_MSA"})
            If sam.HasValue Then
                For Each regime In regimes
                    Dim monRegime = CType(calculateur.HtListeRegimes(regime), Regimes)
                    If monRegime.QuestionSAMSynthese IsNot Nothing Then
                        If calculateur.ReponsesAuxQuestions.ContainsKey(monRegime.QuestionSAMSynthese.CodeQuestion) Then
                            calculateur.ReponsesAuxQuestions.Remove(monRegime.QuestionSAMSynthese.CodeQuestion)
                        End If
                        ' The value is stored as text in the current culture, which the IsNumeric
                        ' check in CalculerSAMsPensions later reads.
                        Dim rep = New Reponse(monRegime.QuestionSAMSynthese.CodeQuestion, codeClient, numeroEtude, CStr(sam.Value), "", Now, "", False, Nothing)
                        rep.modifie = True
                        calculateur.ReponsesAuxQuestions.Add(monRegime.QuestionSAMSynthese.CodeQuestion, rep)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Quarters paid through contributions, derived from salary, plus assimilated quarters with
        ''' no upper cap on the sum. E.g. 7000 with a threshold of 1600 gives 4, plus 1 assimilated
        ''' gives 5.
        ''' </summary>
        Public Function CalculerTrimestresTotauxLURA(ByVal annee As Integer, ByVal salaireAnnuelLURA As Double, ByVal trimestresAssimilesLURA As Integer, ByVal valeurValidation1Trimestre As Double, anneeFinReleve As Integer, nbTrimestresMaxDerniereAnnee As Integer) As Integer
            Return CalculerTrimestresCotises(salaireAnnuelLURA, annee, valeurValidation1Trimestre, anneeFinReleve, nbTrimestresMaxDerniereAnnee) + trimestresAssimilesLURA
        End Function

        ''' <summary>
        ''' Suivant les regles de calculs décrites dans la page confluence 5798 calcule le nombre de trimestres cotises. La valeur 4 si plus de 3 trimestres totaux
        ''' </summary>
        ''' <param name="salaireAnnuel"></param>
        ''' <param name="annee"></param>
        ''' <param name="valeurValidation1Trimestre"></param>
        ''' <param name="anneeFinReleve"></param>
        ''' <param name="nbTrimestresMaxDerniereAnnee"></param>
        ''' <returns></returns>
        ''' <remarks>Correction du calcul des trimestres pour le réalignement du calculateur Dordabex.
        ''' Seul l'année de départ à la retraite est concernée</remarks>
        Public Function CalculerTrimestresCotises(ByVal salaireAnnuel As Double, ByVal annee As Integer, valeurValidation1Trimestre As Double, anneeFinReleve As Integer, nbTrimestresMaxDerniereAnnee As Integer) As Integer

            ' Whole quarters paid for: salary divided by the amount that validates one quarter,
            ' truncated, e.g. 5000 / 1600 = 3.125 gives 3.
            Dim trimestresTotaux As Integer = CInt(Math.Truncate(salaireAnnuel / valeurValidation1Trimestre))
            ' No year can give more than 4 contribution quarters.
            If trimestresTotaux > 4 Then trimestresTotaux = 4
            ' Only the final record year is limited by the departure month, e.g. 3 falls to 2 when
            ' the cap is 2.
            If annee = anneeFinReleve Then trimestresTotaux = Math.Min(trimestresTotaux, nbTrimestresMaxDerniereAnnee)

            Return trimestresTotaux
        End Function
        ''' <summary>
        ''' Obtient le nombre de trimestres cotises l'année en cours pour calcul du déclenchement MDA
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculerNombreTrimestresMaxDerniereAnnee(calculateur As ZendaTro.Dordabex.Calculateur) As Integer
            ' A full year of 4 quarters applies unless a departure date answer gives a month.
            Dim nombreTrimEnCours As Integer = 4
            Dim repAnneeEnCoursPourMDA As Reponse = Nothing

            'A0987 - Si MDA : départ anticipé du régime principal
            If calculateur.ReponsesAuxQuestions.ContainsKey(QuestionEnum.DepartAgeAnticipeRegPrinc) Then
                repAnneeEnCoursPourMDA = calculateur.ReponsesAuxQuestions(QuestionEnum.DepartAgeAnticipeRegPrinc)
            End If

            'A1243 - Sinon, MDA : date de départ pour AMD de la FP
            If repAnneeEnCoursPourMDA Is Nothing AndAlso calculateur.ReponsesAuxQuestions.ContainsKey(QuestionEnum.DateDepartFp) Then
                repAnneeEnCoursPourMDA = calculateur.ReponsesAuxQuestions(QuestionEnum.DateDepartFp)
            End If


            ' A label that is not a date leaves the default of 4.
            If repAnneeEnCoursPourMDA IsNot Nothing AndAlso IsDate(repAnneeEnCoursPourMDA.Libelle) Then
                nombreTrimEnCours = ObtenirNombreTrimestreCotisesMaxDerniereAnnee(CType(repAnneeEnCoursPourMDA.Libelle, Date).Month)
            End If

            Return nombreTrimEnCours
        End Function

        Public Function CalculerSalaireAnnuelRevaloriseLURA(ByVal salaireAnnuelReValorise As Double,
                                                   ByVal annee As Integer,
                                                   ByVal plafondSalaireRevalorise As Double,
                                                   ByVal coefficientRevalorisationAnnuel As Double,
                                                   ByVal codeRegime As String,
                                                   ByVal codeClient As String,
                                                   ByVal anneeNaissanceClient As Integer,
                                                   ByVal numeroEtude As Integer,
                                                   ByRef salaireAnnuelLURA As Double,
                                                   ByRef trimestresAssimilesLURA As Integer,
                                                   ByRef trimestresEquivalentsLURA As Integer
                                  ) As Double
            Dim total As Double = 0.0
            total = salaireAnnuelReValorise
            Dim listeReleveCarriere As Dictionary(Of String, ReleveCarriere)
            'Obtenir les infos du relevé de carriere
            listeReleveCarriere = ReleveCarriere.ListeRelevesCarrieres(codeClient, Nothing, annee, numeroEtude)

            ' The dictionary holds every regime's record for the year. The record for codeRegime
            ' is skipped, since its revalued salary is already the starting total. Records with no
            ' positive revalued salary are skipped too.
            For Each releve In listeReleveCarriere.Values
                If releve.CodeRegime <> codeRegime AndAlso releve.SalaireRevalorise > 0 Then
                    ' The raw salary and both quarter counts go back to the caller through ByRef;
                    ' CalculerTrimestresTotauxLURA later computes the pooled quarters from them.
                    salaireAnnuelLURA += releve.Salaire

                    trimestresAssimilesLURA += releve.TrimAssimiles
                    trimestresEquivalentsLURA += releve.TrimEquivalents
                    ' Before 2002 the salary is first divided by the fixed divisor 6.55957 and
                    ' then revalued; from 2002 on it is only multiplied by the coefficient.
                    If annee < 2002 Then
                        ' Formatting with "c" rounds the amount to the current culture's currency
                        ' decimals before it is turned back into a Double.
                        total += CType($"{(releve.Salaire / 6.55957 * coefficientRevalorisationAnnuel):c}", Double)
                    Else
                        total += CType($"{(releve.Salaire * coefficientRevalorisationAnnuel):c}", Double)
                    End If
                End If
            Next
            ' Example: own revalued salary 10000, plus another regime's 5000 at coefficient 1.1 in
            ' 2010, gives 15500, which is then capped at the year's ceiling.
            If total > plafondSalaireRevalorise Then total = plafondSalaireRevalorise

            Return total
        End Function

        ''' <summary>
        ''' Puts the salary into a list kept in descending order, but only when both the salary and
        ''' the quarters are positive. It goes before the first entry it equals or exceeds:
        ''' inserting 20 into [30, 20, 10] gives [30, 20, 20, 10].
        ''' </summary>
        Public Sub TrierSalaireRevalorises(ByVal salaireAnnuelRevalorise As Double, ByVal trimestresTotaux As Integer, ByRef listeSalaireAnnuels As List(Of Double))
            If salaireAnnuelRevalorise > 0 AndAlso trimestresTotaux > 0 Then
                If listeSalaireAnnuels.Count = 0 Then
                    listeSalaireAnnuels.Add(salaireAnnuelRevalorise)
                Else
                    Dim i As Integer
                    For i = 0 To listeSalaireAnnuels.Count - 1
                        Select Case salaireAnnuelRevalorise >= CDbl(listeSalaireAnnuels(i))
                            Case True
                                listeSalaireAnnuels.Insert(i, salaireAnnuelRevalorise)
                                Exit Sub
                        End Select
                    Next

                    ' No entry was smaller, so i equals Count when the loop ends and the salary is
                    ' added at the end, e.g. 5 goes after 10.
                    listeSalaireAnnuels.Insert(i, salaireAnnuelRevalorise)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Year-keyed version used by ObtenirSommesReleveCarriere; it returns a dictionary whose
        ''' enumeration order runs from highest to lowest salary.
        ''' </summary>
        Public Function TrierSalaireRevalorises(ByVal annee As Integer, ByVal salaireAnnuelRevalorise As Double, ByVal trimestresTotaux As Integer, ByVal listeSalaireAnnuels As Dictionary(Of Integer, Double)) As Dictionary(Of Integer, Double)

            ' Removing the year first means a year that is scanned again replaces its old value;
            ' if the new salary or quarters are not positive, the year stays out.
            If listeSalaireAnnuels.ContainsKey(annee) Then
                listeSalaireAnnuels.Remove(annee)
            End If

            If salaireAnnuelRevalorise > 0 AndAlso trimestresTotaux > 0 Then
                If listeSalaireAnnuels.Count = 0 Then
                    listeSalaireAnnuels.Add(annee, salaireAnnuelRevalorise)
                Else
                    listeSalaireAnnuels.Add(annee, salaireAnnuelRevalorise)
                    ' A new dictionary is built from the sorted entries, so the caller must use
                    ' the returned reference to see the new order.
                    listeSalaireAnnuels = (From entry In listeSalaireAnnuels
                                               Order By entry.Value Descending
                                                 Select entry).ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value)
                End If
            End If

            Return listeSalaireAnnuels
        End Function

        ''' <summary>
        ''' Quarters counted in the departure year by month: January to March gives 0, April to June
        ''' 1, July to September 2, October to December 3.
        ''' </summary>
        Public Function ObtenirNombreTrimestreCotisesMaxDerniereAnnee(ByVal moisDeDepartEnRetraite As Integer) As Integer
            If moisDeDepartEnRetraite > 9 Then
                Return 3
            ElseIf moisDeDepartEnRetraite > 6 Then
                Return 2
            ElseIf moisDeDepartEnRetraite > 3 Then
                Return 1
            Else
                Return 0
            End If
        End Function

        Public Function MinimumContributifDeclenche(ByVal calculateur As ZendaTro.Dordabex.Calculateur) As Boolean
            ' The minimum counts as triggered only when this rubrique has a non-empty result above
            ' zero.
            Dim idRubrique As Integer = CodeMaquette.A_318727_Minimum_contributif
            Dim dor As DonneesRubriqueCalcul = calculateur.renvoiRubrique(idRubrique)
            If dor IsNot Nothing AndAlso Not String.IsNullOrEmpty(dor.resultat) Then
                Return CType(dor.resultat, Double) > 0
            End If
            Return False
        End Function

        Public Function RegimeGeneralDansSaCarriere(ByVal calculateur As ZendaTro.Dordabex.Calculateur) As Boolean
            ' True when either the general-regime career answer or the continuous-career MDA
            ' answer reads "OUI" in any letter case; AndAlso checks that each key exists before
            ' the answer is read.
            Return ((calculateur.ReponsesAuxQuestions.ContainsKey(QuestionEnum.CarriereDansRegimeGeneral) AndAlso calculateur.ReponsesAuxQuestions(QuestionEnum.CarriereDansRegimeGeneral).Libelle.ToUpper = "OUI") OrElse (calculateur.ReponsesAuxQuestions.ContainsKey(QuestionEnum.MdaDepartCarriereContinueRG) AndAlso calculateur.ReponsesAuxQuestions(QuestionEnum.MdaDepartCarriereContinueRG).Libelle.ToUpper = "OUI"))
        End Function
    End Module
End Namespace
