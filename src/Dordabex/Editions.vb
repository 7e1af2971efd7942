Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports ZendaTro
Imports ZendaTro.Welvovo.Core
Imports Dordabex.Communs

''' <summary>
''' Builds one client report from a Fiche template and writes it to disk, then records it in the
''' EtudeRapport table. The output file's extension picks the generator: Word, Excel or PowerPoint.
''' Shared helpers fill $...$ placeholders, turn table fiches into temporary HTML files, and list,
''' validate or delete recorded reports. Generation reads global state (ClientEnCours,
''' EtudeCourante, monCalculateur, CodeOutilEnCours and the main window's controls), so those must
''' be set up before LanceEdition is called.
''' </summary>
Public Class Editions
#Region "Declaration des variables"
    ''' <summary>
    ''' Output directory. It is joined to _nomFichierFormate with plain concatenation and no
    ''' separator, so it must end with a path separator for the saved file to land inside it.
    ''' </summary>
    Private _cheminFichier As String
    Private _messageErreur As String
    ''' <summary>
    ''' The caller's progress bar and label, written at almost every step. If either is Nothing, the
    ''' first write throws; GenerationEdition catches it and the run fails with its unexpected-error
    ''' message.
    ''' </summary>
    Private _ProgressBar As ProgressBar
    Private _LabelInfo As Label
    ''' <summary>
    ''' Output file name. Its extension selects the generator in GenerationEdition, and the same
    ''' text is stored as ER_rapport and used to find the row in ExisteDeja.
    ''' </summary>
    Private _nomFichierFormate As String
    ''' <summary>
    ''' A copy of the fiche handed to the constructor. FichierWord names the template under
    ''' PathApplicationData\Dordabex\Donnees, and Code and Type key the database row. It stays
    ''' Nothing when no fiche was given, and ExisteDeja then returns False.
    ''' </summary>
    Private _laFiche As Fiche
    ''' <summary>
    ''' Set once by the constructor. When True, LanceEdition regenerates the file but does not
    ''' insert another EtudeRapport row.
    ''' </summary>
    Public _existe As Boolean
    ''' <summary>
    ''' Chooses the branch for Word-type names in GenerationEdition: preparation returns at once,
    ''' intermediaire builds the merged document, and any other value builds the full report.
    ''' </summary>
    Private _type As ucRapports.eTypeRapports
    ''' <summary>
    ''' Written as ER_TypeRapport by InsertEdition. ListeEdition filters on the same column.
    ''' </summary>
    Private _typeRapport As ETypeRapport
    ''' <summary>
    ''' Conclusion sentences, numbered and filtered by the visible bars of the Optimum chart in both
    ''' the Word and PowerPoint outputs.
    ''' </summary>
    Private _tabTexteConclusion As ArrayList
    ''' <summary>
    ''' Summary table fiche, read from the main window when the object is created. The Dordabex7
    ''' PowerPoint path replaces it with the EXP_EVOL fiche for the rest of this instance's life.
    ''' </summary>
    Private _tableauSynthese As Fiche = Communs.FenetrePrincipale.UcRapports1.TableauDeSynthese

    ''' <summary>
    ''' Picks which productivity image is inserted; Aucun, the value used for an empty constructor
    ''' argument, matches no image.
    ''' </summary>
    Private _typeProductivite As Dordabex.Communs.Communs.ETypeProductivite
    ''' <summary>
    ''' Column indexes kept when planifiable tables are rendered. GenereTableau may remove entries
    ''' from this same list and re-append them, so their order can change between calls.
    ''' </summary>
    Private _alColonnesAAfficher As List(Of Integer)

    ' compteurs de temps
    Public TpsDoc1 As DateTime, TpsDoc2 As DateTime, TpsDoc3 As DateTime, TpsDoc4 As DateTime, TpsDoc5 As DateTime
    ''' <summary>
    ''' Stage timestamps written as GenerationEditionDoc advances through its steps; no code in this
    ''' class reads them back.
    ''' </summary>
    Public TpsDoc6 As DateTime, TpsDoc61 As DateTime, TpsDoc7 As DateTime, TpsDoc8 As DateTime, TpsDoc9 As DateTime
    Public TpsDoc10 As DateTime, TpsDoc11 As DateTime, TpsDoc12 As DateTime, TpsDoc81 As DateTime, TpsDoc82 As DateTime
    Public TpsDoc111 As Date, TpsDoc112 As Date, TpsDoc113 As Date, TpsDoc114 As Date
    ''' <summary>
    ''' Report kind stored in ER_TypeRapport. Tous is never stored by this class; ListeEdition uses
    ''' it to drop the type condition from its query.
    ''' </summary>
    Enum ETypeRapport
        Tous = 0
        Rapport = 1
        EditionIntermediaire = 2
    End Enum
#End Region

#Region "Proprietes"
    ''' <summary>
    ''' Replaces the list given to the constructor, so it must be set before LanceEdition for tables
    ''' to use it.
    ''' </summary>
    Public WriteOnly Property ColonnesAAfficher As List(Of Integer)
        Set(value As List(Of Integer))
            _alColonnesAAfficher = value
        End Set
    End Property
    ''' <summary>
    ''' GenerationEdition clears this at the start. It is filled on a bad file name or extension, an
    ''' unexpected exception, an Excel open failure, a PowerPoint template open failure or an
    ''' unknown tool. Other failures show a message box and leave it empty.
    ''' </summary>
    Public Property MessageErreur As String
        'Le getter renvoie les valeurs de la méthode GenerationEdition
        Get
            Return _messageErreur
        End Get
        Set(value As String)
            _messageErreur = value
        End Set
    End Property
#End Region

#Region "constructeur"
    ''' <summary>
    ''' Creates the output directory if needed; a failure there is logged and does not stop
    ''' construction. Then it copies the fiche and decides whether a database row already exists.
    ''' The productivity name is parsed here, so an unknown name makes the constructor itself throw.
    ''' </summary>
    Public Sub New(CheminFichier As String, nomfichier As String, Info As Label, Bar As ProgressBar, _
                   safiche As Fiche, Optional typeRapport As ucRapports.eTypeRapports = ucRapports.eTypeRapports.editions, _
                   Optional tabTexteConclusion As ArrayList = Nothing, Optional typeProductivite As String = "", _
                   Optional alColonnesAAfficher As List(Of Integer) = Nothing, Optional monTypeRapport As ETypeRapport = ETypeRapport.Rapport _
                   , Optional etudeCouranteFusion As Etude = Nothing)
        ' On initialise les propriétés
        _cheminFichier = CheminFichier
        Try
            ' A Nothing or empty path skips directory creation. The later save then goes to a path
            ' made of the file name alone.
            If _cheminFichier IsNot Nothing AndAlso Not String.IsNullOrEmpty(_cheminFichier) Then
                If Not Directory.Exists(_cheminFichier) Then
                    Directory.CreateDirectory(_cheminFichier)
                End If
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "New Editions : création du répertoire " & _cheminFichier & " pour les rapports")
        End Try
        _ProgressBar = Bar
        _LabelInfo = Info
        If safiche IsNot Nothing Then
            ' Only code, type, scenario, name, description, template file and RTF content are
            ' carried over; the other constructor slots get Nothing or False.
            _laFiche = New Fiche(safiche.Code, safiche.Type, safiche.CodeScenario, safiche.Nom, safiche.Description, safiche.FichierWord, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, safiche.Contenu)
        End If
        _nomFichierFormate = nomfichier
        'récupération de l'état de productivité
        _type = typeRapport
        ' Only these two kinds query the database. Every other kind is marked as existing, so
        ' LanceEdition never inserts a row for it; a preparation run therefore records nothing.
        If _type = ucRapports.eTypeRapports.editions OrElse _type = ucRapports.eTypeRapports.intermediaire Then
            _existe = ExisteDeja(etudeCouranteFusion)
        Else
            _existe = True
        End If
        _tabTexteConclusion = tabTexteConclusion
        If Not String.IsNullOrEmpty(typeProductivite) Then
            ' The parse ignores case, so "liberal" gives Liberal. A name that is not in the enum
            ' throws ArgumentException, which leaves the constructor.
            _typeProductivite = [Enum].Parse(GetType(Communs.Communs.ETypeProductivite), typeProductivite, True)
        Else
            _typeProductivite = Communs.Communs.ETypeProductivite.Aucun
        End If
        _alColonnesAAfficher = alColonnesAAfficher
        _typeRapport = monTypeRapport
    End Sub
#End Region

#Region "Procedures Fonctions"
    ''' <summary>
    ''' Cette méthode lance la génération du document
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LanceEdition(Optional AfficherDonneesSaisies As Boolean = True, Optional AfficherGraphique As Boolean = True, _
                                 Optional AfficherTabSynthese As Boolean = True, Optional ListeTableauxAImprimer As Hashtable = Nothing, _
                                 Optional estFusionRetraite As Boolean = False, Optional lafiche As Fiche = Nothing, Optional avecCaisses As Boolean = False, _
                                 Optional etudeCouranteFusion As Etude = Nothing, _
                                 Optional ListeRelevesCarrieres As Hashtable = Nothing, Optional WordToPDF As Boolean = False) As Boolean
        ' Generates the file first. The database row is written only after a successful
        ' generation, and only when the constructor found no existing row. The lafiche slot is
        ' passed as omitted, so the fiche copied in the constructor is the one used.
        If GenerationEdition(AfficherDonneesSaisies, AfficherGraphique, AfficherTabSynthese, ListeTableauxAImprimer _
                             , estFusionRetraite, , avecCaisses, ListeRelevesCarrieres, WordToPDF) Then
            ' insertion de l edition dans la base
            If Not _existe Then
                ' The result is True only when the INSERT reports exactly one affected row.
                Return InsertEdition(etudeCouranteFusion)
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' On lance la génération de rapports en fonction de la méthode à créer
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GenerationEdition(Optional AfficherDonneesSaisies As Boolean = True, Optional AfficherGraphique As Boolean = True, _
                                      Optional AfficherTabSynthese As Boolean = True, Optional ListeTableauxAImprimer As Hashtable = Nothing, _
                                      Optional estFusionRetraite As Boolean = False, Optional lafiche As Fiche = Nothing, _
                                      Optional avecCaisses As Boolean = False, Optional ListeRelevesCarrieres As Hashtable = Nothing, _
                                      Optional WordToPDF As Boolean = False) As Boolean
        ' The extension is recomputed on every call from _nomFichierFormate. This local is not
        ' shared with GenerationEditionDoc, which derives its own from the template.
        Dim extension As String = [String].Empty

        Try
            TpsDoc1 = Now
            _LabelInfo.Text = "Création du fichier de sortie"
            ' DoEvents lets the label and progress bar repaint during this long synchronous work
            ' on the UI thread. It also processes any pending user input at that moment.
            Application.DoEvents()

            Dim bWordToPDF As Boolean = False
            _messageErreur = [String].Empty

            ' Names of four characters or fewer are rejected. For longer names the text after the
            ' last dot is taken: "bilan.docx" gives "docx". A name with no dot gives the whole
            ' name, which then falls to the invalid-format case.
            If _nomFichierFormate.Length > 4 Then
                extension = _nomFichierFormate.Substring(_nomFichierFormate.LastIndexOf("."c) + 1)
            Else
                _messageErreur = "Le fichier est incorrect"
                Return False
            End If
            ' UCase makes the match case-insensitive, so "Rapport.DOCX" and "rapport.docx" take
            ' the same branch. PDF names also go through the Word generators.
            Select Case UCase(extension)
                Case "DOC", "DOCX", "PDF"
                    ' A preparation run succeeds without writing any file.
                    If _type = ucRapports.eTypeRapports.preparation Then
                        Return True
                    Else
                        If _type = ucRapports.eTypeRapports.intermediaire Then
                            ' The merged variant ignores the display flags and the table and
                            ' career lists; only avecCaisses reaches it.
                            Return GenerationEditionFusionnee(avecCaisses)
                        Else
                            ' estFusionRetraite is passed as False here whatever the caller asked
                            ' for.
                            Return GenerationEditionDoc(AfficherDonneesSaisies, AfficherGraphique, AfficherTabSynthese, ListeTableauxAImprimer, _
                                               False, ListeRelevesCarrieres, WordToPDF)
                        End If
                    End If

                ' The Excel path fills the workbook found at the output path itself; there is no
                ' template step.
                Case "XLSX", "XLS"
                    Return GenerationEditionXLS()

                ' PowerPoint covers four extensions; the template is named by the fiche, not by
                ' this file name.
                Case "PPTX", "PPT", "PPTM", "PPSM"
                    Return GenerationEditionPWPT()

                ' An unknown extension sets the message and falls through to the final Return
                ' False.
                Case Else
                    _messageErreur = "Le format du fichier est incorrect"
            End Select
        Catch ex As Exception
            ' Any exception from a generator that escapes its own handling ends here. The error
            ' text is appended after a carriage return.
            LoggingManager.LogException(ex, "Editions.GenerationEdition")
            _messageErreur = "Erreur non prévue" & vbCr & ex.Message
        End Try

        ' Reached only from the Case Else branch or after an exception.
        Return False
    End Function

    ''' <summary>
    ''' Génération du fichier de type xls
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GenerationEditionXLS() As Boolean
        ' Opens the workbook already at the output path and rewrites its cells in place. Each
        ' non-empty value in A1:K70 of every sheet is treated as a key and replaced through
        ' RenvoiValeur.
        Dim xlApp As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim xlWorkBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim misValue As Object = System.Reflection.Missing.Value
        Dim Valeur As String
        Dim nbSheet As Integer
        Dim validWriteData As Boolean
        Try
            validWriteData = False
            _LabelInfo.Text = "Ouverture du fichier Excel"
            System.Windows.Forms.Application.DoEvents()

            ' The open is wrapped on its own so a missing or locked file gives a clear message and
            ' an immediate False, before any cell is touched.
            Try
                xlApp = New Microsoft.Office.Interop.Excel.Application()
                xlWorkBook = xlApp.Workbooks.Open(_cheminFichier & _nomFichierFormate, misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue)
                nbSheet = xlWorkBook.Worksheets.Count
            Catch
                _messageErreur = "Impossible d'ouvrir le document"
                Return False
            End Try

            ' Interop sheet collections start at 1, so the loop runs from 1 to Count.
            For i As Integer = 1 To nbSheet
                xlWorkSheet = xlWorkBook.Worksheets(i)
                System.Windows.Forms.Application.DoEvents()
                ' Only A1:K70 is scanned: 11 columns by 70 rows, which is 770 cells per sheet.
                ' Content outside this block is never replaced.
                Dim xlWorkRange As Microsoft.Office.Interop.Excel.Range = xlWorkSheet.Range("a1", "k70")
                _LabelInfo.Text = "Mise à jour des données du document " & xlWorkSheet.Name
                System.Windows.Forms.Application.DoEvents()
                'On initialise la progressBar;
                Dim maxvaleur As Integer = xlWorkRange.Cells.Count
                ' The bar restarts for each sheet with Maximum set to the cell count, so each
                ' value it shows is a cell position within the current sheet.
                _ProgressBar.Maximum = maxvaleur
                Dim cpt As Integer = 0
                For Each cellule As Microsoft.Office.Interop.Excel.Range In xlWorkRange.Cells
                    cpt += 1
                    _ProgressBar.Value = cpt
                    System.Windows.Forms.Application.DoEvents()

                    ' Empty cells are skipped without calling RenvoiValeur.
                    If cellule.Value IsNot Nothing Then
                        ' The cell text is passed with the True flag. A Nothing or empty result
                        ' leaves the original cell text in place.
                        Valeur = RenvoiValeur(cellule.Value.ToString, True)

                        If Not [String].IsNullOrEmpty(Valeur) Then
                            cellule.Value = Valeur
                        End If
                    End If
                Next

            Next


            ' Saves through ActiveWorkbook, which is the workbook opened above because no other
            ' one is opened in this instance.
            xlApp.ActiveWorkbook.Save()

            xlWorkSheet = Nothing

            ' The workbook is closed before Quit so Excel shuts down without a pending document.
            xlWorkBook.Close(misValue, misValue, misValue)
            xlWorkBook = Nothing
            xlApp.Quit()
            xlApp = Nothing
            validWriteData = True
        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.GenerationEditionXLS")

            ' On failure the same close-and-quit sequence runs, guarded against objects that were
            ' never created, and the function returns False.
            xlWorkSheet = Nothing
            If xlWorkBook IsNot Nothing Then
                xlWorkBook.Close(misValue, misValue, misValue)
                xlWorkBook = Nothing
            End If
            If xlApp IsNot Nothing Then
                xlApp.Quit()
                xlApp = Nothing
            End If
            validWriteData = False
        End Try
        Return validWriteData
    End Function

    ''' <summary>
    ''' Génération du fichier de type doc
    ''' </summary>
    ''' <param name="AfficherDonneesSaisies"></param>
    ''' <param name="AfficherGraphique"></param>
    ''' <param name="AfficherTabSynthese"></param>
    ''' <param name="ListeTableauxAImprimer"></param>
    ''' <param name="estFusionRetraite"></param>
    ''' <remarks></remarks>
    Private Function GenerationEditionDoc(Optional AfficherDonneesSaisies As Boolean = True, Optional AfficherGraphique As Boolean = True, Optional AfficherTabSynthese As Boolean = True, _
                                          Optional ListeTableauxAImprimer As Hashtable = Nothing, Optional estFusionRetraite As Boolean = False, _
                                          Optional ListeRelevesCarriere As Hashtable = Nothing, Optional WordToPDF As Boolean = False) As Boolean
        ' Builds the full Word report from the fiche's template. Steps run in a fixed order:
        ' client and user bookmarks, entered data, summary table, annex tables, annex numbering,
        ' career statements, sub-reports, charts, conclusion, productivity image, calculated
        ' fields, conditional paragraphs and table of contents. Then come personalisation,
        ' protection for users without the modify right, and the save. Each step removes its
        ' template section when its option is off, so the template must contain the start and end
        ' bookmarks named here.
        Dim Docword As GestionEditionsWord = New GestionEditionsWord()
        Dim okCreationDocument As Boolean
        Dim fichierdot As String
        Dim extension As String = String.Empty

        ' Built before the Try: client field values keyed by "$NAME$" and handed to
        ' InsererRubriquesRapport. It is Nothing if reading the client failed.
        Dim ht_cab As Hashtable = CreationHashtableChampsClientsUser()
        Try
            ' création d'un objet GestionEditionsWord pour la création du document final
            If Not Docword.VerifierWord() Then
                MessageBoxONYX("Microsoft Word n'est pas installé sur ce poste")
                _LabelInfo.Text = "Création interrompue"
                Application.DoEvents()
                Return False
            End If
            ' Templates live under PathApplicationData\Dordabex\Donnees. The template's extension,
            ' not the output name's, decides the saved format further down.
            fichierdot = _laFiche.FichierWord
            extension = fichierdot.Substring(fichierdot.LastIndexOf("."c) + 1)
            ' A missing template stops the run before Word opens any document.
            If Not System.IO.File.Exists(DorvoTor.PathApplicationData & "Dordabex\Donnees\" & fichierdot) Then
                MessageBoxONYX("Le modèle de rapport (" & DorvoTor.PathApplicationData & "Dordabex\Donnees\" & fichierdot & ") n'existe pas, impossible de générer cette édition")
                _LabelInfo.Text = "Création impossible"
                Application.DoEvents()
                Return False
            End If
            TpsDoc2 = Now
            _LabelInfo.Text = "Création du document"
            _ProgressBar.Value = 5
            Application.DoEvents()
            ' Opens a document from the template. When this fails the filling block is skipped,
            ' but personalisation, protection and the save below still run.
            okCreationDocument = Docword.CreerDocument(DorvoTor.PathApplicationData & "Dordabex\Donnees\" & fichierdot, Nothing)


            If okCreationDocument Then
                ' Insertion du rapport dans le document
                TpsDoc3 = Now
                _LabelInfo.Text = "Insertion du rapport principal"
                _ProgressBar.Value = 10
                Application.DoEvents()
                TpsDoc4 = Now
                ' The bookmark dictionary is cleared and re-read from the document just opened,
                ' because the insert helpers look bookmarks up by name.
                Docword.Bookmarks.Clear()
                Docword.LireSignets()

                _LabelInfo.Text = "Insertion des données client"
                Application.DoEvents()
                ' Client values come before user values; both write into fixed bookmark names and
                ' ignore the display flags.
                InsereSignetsClient(Docword)
                _ProgressBar.Value = 15
                Application.DoEvents()
                TpsDoc5 = Now
                _LabelInfo.Text = "Insertion des données utlisateur"
                Application.DoEvents()
                InsereSignetsUtilisateur(Docword)
                _ProgressBar.Value = 20
                Application.DoEvents()
                'insertion des valeurs ds la fiche
                TpsDoc6 = Now
                _LabelInfo.Text = "Insertion des réponses aux questions"
                Application.DoEvents()

                ' The entered-data annex needs both the flag and the DonneesSaisies bookmark.
                ' Otherwise the whole Deb_Annexe1 to Fin_Annexe1 range is removed.
                If AfficherDonneesSaisies AndAlso Docword.Bookmarks.ContainsKey("DonneesSaisies") Then
                    Dim Contenu As String = InsertDonneesSaisies()

                    TpsDoc61 = Now
                    ' Uses the RTF built by InsertDonneesSaisies; that helper returns Nothing if
                    ' it fails.
                    Docword.InsererRTF(Contenu, "DonneesSaisies", "DonneesSaisies")
                Else
                    Docword.SupprimerSelection("Deb_Annexe1", "Fin_Annexe1")
                End If

                TpsDoc7 = DateTime.Now
                '__ Création du tableau de synthese
                If AfficherTabSynthese Then
                    ' A failure while building or inserting the summary table is logged and the
                    ' report continues without it.
                    Try
                        _LabelInfo.Text = "Insertion du tableau de synthèse"
                        ' The table is generated only when a study is loaded. Otherwise the
                        ' TableauSynthese bookmark is left as the template has it.
                        If EtudeCourante IsNot Nothing Then
                            ' GenereTableau returns a bare file name; the temp folder path is
                            ' prepended when inserting.
                            fichierdot = Editions.GenereTableau(_tableauSynthese, EModeSortiteFichier.Fichier, "", "", _alColonnesAAfficher)
                            Docword.insererFicher(DorvoTor.PathRepertoireTemp & fichierdot, "TableauSynthese")
                        End If
                        _ProgressBar.Value = 25
                        Application.DoEvents()
                    Catch ex As Exception
                        LoggingManager.LogException(ex, "Editions.GénérationEditionDoc : Insertion tableau synthèse")
                    End Try
                Else
                    ' Removing the range takes the summary section out of the report entirely.
                    Docword.SupprimerSelection("DEB_TABSYNTHESE", "FIN_TABSYNTHESE")
                End If

                ' On cherche le nombre d'entrées et on le passe en paramètre de retour
                TpsDoc8 = DateTime.Now
                ' Ordered tables come first and the summary tables are appended after them. Both
                ' the Signet_Annexe2 layout and the per-code layout walk this combined list.
                Dim listeDesTableaux As ArrayList = FenetrePrincipale.UcRapports1.listeDesTableauxOrdonnee
                listeDesTableaux.AddRange(FenetrePrincipale.UcRapports1.TableauxDeSynthese)
                ' nbt is the position in the combined list and starts at -1 so the first element
                ' is 0. nbtmis counts tables actually inserted; it later decides whether annex 2
                ' is kept.
                Dim nbt As Integer = -1, nbtmis As Integer = 0
                ' There are two layouts. A template with Signet_Annexe2 gets all selected tables
                ' stacked there, each with its description and a page break. Otherwise each table
                ' goes to a bookmark named after its own code.
                If Docword.SignetExiste("Signet_Annexe2") Then
                    Docword.PlacerCurseur("Signet_Annexe2")
                    For Each FicheTableau As Fiche In listeDesTableaux
                        nbt += 1
                        ' A table is printed when ListeTableauxAImprimer holds a true value for
                        ' its code, the fiche is a Tableau, and the rapports control displays it.
                        ' A code missing from the Hashtable yields Nothing, and CBool(Nothing) is
                        ' False, so it is skipped.
                        If ( _
                            CBool(ListeTableauxAImprimer(FicheTableau.Code)) AndAlso FicheTableau.Type = Fiche.eTypeFiche.TableauDordabex AndAlso _
                            FenetrePrincipale.UcRapports1.affiche(FicheTableau) _
                            ) Then
                            nbtmis += 1
                            TpsDoc81 = DateTime.Now
                            ' Each table becomes temp<code>.html in the temp folder before
                            ' insertion.
                            fichierdot = Editions.GenereTableau(FicheTableau, EModeSortiteFichier.Fichier, "", "", _alColonnesAAfficher)
                            ' The shared bookmark is re-placed before each piece of text, table
                            ' and break, so every insertion follows the previous one at the same
                            ' anchor.
                            Docword.AjouterDeplacerSignet("Signet_Annexe2")
                            ' Texte d'introduction
                            Docword.InsererRTF(FicheTableau.Description, "Signet_Annexe2", "Signet_Annexe2", True)
                            Docword.InsererRetourLigne()
                            Docword.InsererRetourLigne()

                            ' Tableau
                            Docword.AjouterDeplacerSignet("Signet_Annexe2")
                            Docword.insererFicher(DorvoTor.PathRepertoireTemp & fichierdot, "Signet_Annexe2")
                            Docword.InsererRetourLigne()
                            Docword.AjouterDeplacerSignet("Signet_Annexe2")

                            ' Saut de page
                            If nbt <> listeDesTableaux.Count - 1 Then ' Ce n'est pas le dernier tableau
                                ' The break test uses list position, not the number of printed
                                ' tables. With three tables where only the first two print, the
                                ' second still gets a break after it.
                                Docword.SautDePage()
                                Docword.AjouterDeplacerSignet("Signet_Annexe2")
                            End If
                            ' Each table adds 5 while the bar is at or below 60, so this stage can
                            ' take it to 65 at most.
                            If _ProgressBar.Value <= 60 Then _ProgressBar.Value += 5
                            _LabelInfo.Text = "Insertion des tableaux"
                            TpsDoc82 = DateTime.Now

                        End If
                    Next
                Else
                    ' In the per-code layout ListeTableauxAImprimer is not consulted, and nbtmis
                    ' stays 0, so annex 2 is removed further down.
                    For Each FicheTableau As Fiche In listeDesTableaux
                        If FicheTableau.Type = Fiche.eTypeFiche.TableauDordabex AndAlso _
                            FenetrePrincipale.UcRapports1.affiche(FicheTableau) Then
                            TpsDoc81 = DateTime.Now
                            fichierdot = Editions.GenereTableau(FicheTableau, EModeSortiteFichier.Fichier, "", "", _alColonnesAAfficher)
                            ' A page break is added only when the HTML file exists and insertion
                            ' at the code's bookmark reports success.
                            If IO.File.Exists(DorvoTor.PathRepertoireTemp & fichierdot) AndAlso _
                                Docword.insererFicher(DorvoTor.PathRepertoireTemp & fichierdot, FicheTableau.Code) Then
                                Docword.SautDePage()
                            End If
                            If _ProgressBar.Value <= 60 Then _ProgressBar.Value += 5
                            _LabelInfo.Text = "Insertion des tableaux"
                            TpsDoc82 = DateTime.Now

                        End If
                    Next

                End If

                ' Insertion des annexes
                Dim totalAnte As Integer = 0
                ' Title numbers follow the shown sections. With charts and the summary shown,
                ' Titre1 to Titre5 read 1, 2, 3, 4, 5. With charts only they read 1, 2, unchanged,
                ' 3, 4.
                Dim annexe As Integer = 1
                ' Titre1 is numbered 1 in every case; Titre4 and Titre5 take the next two numbers
                ' after the last shown section.
                Docword.InsererTexte(" - " & annexe & " - ", "Titre1")
                If AfficherGraphique Then
                    annexe += 1
                    Docword.InsererTexte(" - " & annexe & " - ", "Titre2")
                End If
                If AfficherTabSynthese Then
                    annexe += 1
                    Docword.InsererTexte(" - " & annexe & " - ", "Titre3")
                End If
                Docword.InsererTexte(" - " & annexe + 1 & " - ", "Titre4")
                Docword.InsererTexte(" - " & annexe + 2 & " - ", "Titre5")
                ' totalAnte counts appendices shown so far, so later appendix numbers close up
                ' when earlier ones are absent.
                If AfficherDonneesSaisies Then
                    Docword.InsererTexte("Annexe 1 - ", "Titre_Annexe1")
                    totalAnte += 1
                End If

                ' Example: entered data shown and two tables printed gives Annexe 1, Annexe 2, a
                ' header of Annexe 3, Annexe 4, then ANNEXE 5. With no entered data and no tables,
                ' the numbers start at Annexe 1 in the header.
                If nbtmis > 0 Then
                    Docword.InsererTexte("Annexe " & totalAnte + 1 & " - ", "Titre_Annexe2")
                    totalAnte += 1
                Else
                    Docword.SupprimerSelection("Deb_Annexe2", "Fin_Annexe2")
                End If
                ' The header text of the Annexe3 section is rewritten rather than a bookmark being
                ' filled.
                Docword.ModificationHautDePage("Annexe3", "Annexe " & (totalAnte + 1).ToString)
                ' Titre_Annexe4 is always numbered; Titre_Annexe5 gets totalAnte + 3 after the
                ' sub-reports.
                Docword.InsererTexte("Annexe " & totalAnte + 2 & " - ", "Titre_Annexe4")
                Dim totalImageReleves As Integer = 0
                ' Career statements are handled for Dordabex2 only. Each regime can add a statement
                ' image and one image per career period.
                If CodeOutilEnCours = "Dordabex2" Then
                    For Each Regimes As Regimes In monCalculateur.ArrayListeRegimes
                        '' Insertion des relevés de carrieres
                        If Regimes.DonneeAffichageReleveCarriere IsNot Nothing AndAlso Regimes.DonneeAffichageReleveCarriere.valeurNumerique = 1 Then


                            ' Looks up calculated statements for this client, regime and study;
                            ' the -1 and Nothing arguments leave the other criteria open.
                            Dim relevesExistent As DataSet = ReleveCarriere.SelectRelevesCarrieres(ClientEnCours.Code, Regimes.Code, _
                                         numEtude:=EtudeCourante.Numero, monTypeCarriere:=ReleveCarriere.eTypeCarriere.LesDeux)

                            ' An image is inserted only when stored statements exist, a bitmap was
                            ' captured for the regime, and the caller's list holds a numeric true
                            ' value for it. IsNumeric is checked first so a non-numeric entry is
                            ' skipped instead of making CBool throw.
                            If relevesExistent.Tables.Count > 0 AndAlso relevesExistent.Tables(0).Rows.Count > 0 AndAlso _
                               monCalculateur.HtListeImpressionsReleves.ContainsKey(Regimes.Code) AndAlso _
                               IsNumeric(ListeRelevesCarriere(Regimes.Code)) AndAlso CBool(ListeRelevesCarriere(Regimes.Code)) Then

                                ' Bitmaps are looked up by regime code in the calculator's print
                                ' table.
                                Dim monReleveCarriere As Bitmap = monCalculateur.HtListeImpressionsReleves(Regimes.Code)

                                If monReleveCarriere IsNot Nothing Then
                                    ' Images taller than 840 pixels are scaled to that height,
                                    ' keeping the aspect ratio. A 1200x1680 capture becomes
                                    ' 600x840, since 1200 x 840 / 1680 = 600.
                                    If monReleveCarriere.Height > 840 Then
                                        ' The new bitmap keeps the source pixel format.
                                        Dim img2 As New Bitmap(CInt(monReleveCarriere.Width * (840 / monReleveCarriere.Height)), 840, monReleveCarriere.PixelFormat)
                                        Dim offscreen As Graphics = Graphics.FromImage(img2)
                                        offscreen.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                                        offscreen.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                                        offscreen.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                                        offscreen.DrawImage(monReleveCarriere, 0, 0, img2.Width, img2.Height)
                                        ' The drawing surface is disposed once the scaled copy
                                        ' exists, and the scaled bitmap replaces the original for
                                        ' insertion.
                                        offscreen.Dispose()
                                        monReleveCarriere = img2
                                    End If
                                    ' Each image goes to the same RELEVES_CARRIERE bookmark, one
                                    ' after another.
                                    Docword.InsererImage(monReleveCarriere, "RELEVES_CARRIERE", "RELEVES_CARRIERE")
                                    totalImageReleves += 1
                                End If

                            End If
                        End If

                        ' Insertion fiche carrières passées
                        InsererCarrieresPasseesFutures(Docword, Regimes)
                    Next
                    ' With no statement image, both title bookmarks and the image bookmark are
                    ' removed so no empty heading is left.
                    If totalImageReleves = 0 Then
                        ' supprimer les 2 boomarks si aucun graph
                        Docword.SupprimerSelection("RELEVES_CARRIERE_Titre", "RELEVES_CARRIERE_Titre")
                        Docword.SupprimerSelection("RELEVES_CARRIERE_Titre2", "RELEVES_CARRIERE_Titre2")
                        Docword.SupprimerSelection("RELEVES_CARRIERE", "RELEVES_CARRIERE")
                    End If
                End If
                ' The bar jumps to 70 whatever value the table loop left.
                _ProgressBar.Value = 70

                ' A failing sub-report is logged and the rest of the report continues.
                Try
                    ' on insère les sous rapports
                    _LabelInfo.Text = "Insertion des Annexes"
                    Application.DoEvents()
                    For Each sousRapport As Fiche In FenetrePrincipale.UcRapports1.ListeSousRapport
                        ' A sub-report is inserted when it is an Annexe, is displayed, has a
                        ' bookmark named after its code, and is selected in
                        ' ListeTableauxAImprimer.
                        If sousRapport.Type = Fiche.eTypeFiche.SousRapportDordabex AndAlso FenetrePrincipale.UcRapports1.affiche(sousRapport) AndAlso _
                            Docword.Bookmarks(sousRapport.Code) IsNot Nothing AndAlso CBool(ListeTableauxAImprimer(sousRapport.Code)) Then
                            ' When Contenu is Nothing, the fiche is only reloaded into the loop
                            ' variable and nothing is inserted for it in this pass. Content goes
                            ' in only for fiches that already carry Contenu.
                            If sousRapport.Contenu Is Nothing Then
                                Dim listeFicheAnnexe As ArrayList = Fiche.ListeFiche(sousRapport.Code, sousRapport.Type, sousRapport.CodeScenario)
                                If listeFicheAnnexe IsNot Nothing AndAlso listeFicheAnnexe.Count > 0 Then sousRapport = CType(listeFicheAnnexe(0), Fiche)
                            Else
                                ' Contenu is passed ByRef as a property, so VB writes the
                                ' substituted text back to it after each call; client placeholders
                                ' go first, then user placeholders.
                                InsereDonneesClient(sousRapport.Contenu)
                                InsereDonneesUtilisateur(sousRapport.Contenu)
                                Docword.InsererRTF(sousRapport.Contenu, sousRapport.Code, sousRapport.Code)
                            End If

                        End If
                    Next
                    _ProgressBar.Value = 72
                    Application.DoEvents()
                Catch ex As Exception
                    LoggingManager.LogException(ex, "Editions.GénérationEditionDoc : Insertion des sous rapports")
                End Try

                ' Titre_Annexe5 uses upper-case "ANNEXE" and comes after totalAnte + 2.
                Docword.InsererTexte("ANNEXE " & totalAnte + 3 & " - ", "Titre_Annexe5")
                _ProgressBar.Value = 75
                TpsDoc9 = DateTime.Now

                ' The upper-cased internal note of the selected study picks both the chart set and
                ' whether the conclusion text is written.
                Dim noteInterneEtude As String = CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ObjetGraphique).NoteInterne.ToUpper

                ' With charts turned off, the DEB_GRAPHIQUE to FIN_GRAPHIQUE range is removed
                ' instead.
                If AfficherGraphique Then
                    Select Case noteInterneEtude
                        Case "OPTIMUM"
                            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSynthese1.UcGraphOptimum1.chartCtrl), "Courbe", "Courbe")

                        Case "OPTIMUM BONUS ENTREPRISE", "OPTIMUM BONUS DIRIGEANT"
                            InsererGraphiqueHisto(Docword)

                        Case "ERE"
                            InsererGraphiqueHisto(Docword)

                        Case Else
                            ' Studies whose note is not one of the named ones fall back to a chart
                            ' set chosen by CodeOutilEnCours. An unknown tool inserts no chart and
                            ' removes nothing.
                            If CodeOutilEnCours = "Dordabex1" Then
                                InsererGraphiquesCS(Docword)
                            ElseIf CodeOutilEnCours = "Dordabex2" Then
                                ' Dordabex2 images are PNG files already saved in the temp folder,
                                ' named <prefix><client code>_<n>.png. With client code C12 and n
                                ' = 3, the file read is friseC12_3.png.
                                Dim nbtImage As Integer
                                Dim Imagefrise As Image
                                ' The order number is taken from ObtenirDernierNumeroOrdre for the
                                ' prefix. Zero, or a missing file, skips that image.
                                nbtImage = FileHelper.ObtenirDernierNumeroOrdre(DorvoTor.PathRepertoireTemp, "frise" & ClientEnCours.Code & "*")
                                If (nbtImage > 0 AndAlso IO.File.Exists(String.Format("{0}frise{1}_{2}.png", DorvoTor.PathRepertoireTemp, ClientEnCours.Code, nbtImage))) Then
                                    Imagefrise = New Bitmap(String.Format("{0}frise{1}_{2}.png", DorvoTor.PathRepertoireTemp, ClientEnCours.Code, nbtImage))
                                    Docword.InsererImage(Imagefrise, "Frise", "Frise")
                                    ' Each bitmap loaded from disk is disposed right after
                                    ' insertion, which also releases its lock on the file.
                                    Imagefrise.Dispose()
                                End If
                                nbtImage = FileHelper.ObtenirDernierNumeroOrdre(DorvoTor.PathRepertoireTemp, "DroitsRetraite" & ClientEnCours.Code & "*")
                                If (nbtImage > 0 AndAlso IO.File.Exists(String.Format("{0}DroitsRetraite{1}_{2}.png", DorvoTor.PathRepertoireTemp, ClientEnCours.Code, nbtImage))) Then
                                    Imagefrise = New Bitmap(String.Format("{0}DroitsRetraite{1}_{2}.png", DorvoTor.PathRepertoireTemp, ClientEnCours.Code, nbtImage))
                                    Docword.InsererImage(Imagefrise, "DroitsRetraite", "DroitsRetraite")
                                    Imagefrise.Dispose()
                                End If
                                nbtImage = FileHelper.ObtenirDernierNumeroOrdre(DorvoTor.PathRepertoireTemp, "CumulEmploiRetraite" & ClientEnCours.Code & "*")
                                If (nbtImage > 0 AndAlso IO.File.Exists(String.Format("{0}CumulEmploiRetraite{1}_{2}.png", DorvoTor.PathRepertoireTemp, ClientEnCours.Code, nbtImage))) Then
                                    Imagefrise = New Bitmap(String.Format("{0}CumulEmploiRetraite{1}_{2}.png", DorvoTor.PathRepertoireTemp, ClientEnCours.Code, nbtImage))
                                    Docword.InsererImage(Imagefrise, "CumulEmploiRetraite", "CumulEmploiRetraite")
                                    Imagefrise.Dispose()
                                End If

                                ' The spouse timeline needs the answer to question 964 to read
                                ' "OUI" in any case, and a spouse on the current client.
                                If monCalculateur.ReponsesAuxQuestions.ContainsKey(964) Then
                                    Dim reponseConjoint As Reponse = monCalculateur.ReponsesAuxQuestions(964)
                                    If ClientEnCours.Conjoint IsNot Nothing AndAlso reponseConjoint.Libelle.ToUpper() = "OUI" Then
                                        nbtImage = FileHelper.ObtenirDernierNumeroOrdre(DorvoTor.PathRepertoireTemp, "frise" & ClientEnCours.Conjoint.Code & "*")
                                        If (nbtImage > 0 AndAlso IO.File.Exists(String.Format("{0}frise{1}_{2}.png", DorvoTor.PathRepertoireTemp, ClientEnCours.Conjoint.Code, nbtImage))) Then
                                            Docword.InsererImage(Image.FromFile(String.Format("{0}frise{1}_{2}.png", DorvoTor.PathRepertoireTemp, ClientEnCours.Conjoint.Code, nbtImage)), "FriseConjoint", "FriseConjoint")
                                        End If
                                    End If
                                End If

                                InsererGraphiquePensions(Docword)

                            ElseIf CodeOutilEnCours = "Dordabex7" AndAlso noteInterneEtude <> "STANDARD" Then
                                InsererGraphiquesRetExp(Docword)

                            ElseIf CodeOutilEnCours = "Dordabex8" Then
                                InsererGraphiquesAP(Docword)

                            End If

                    End Select
                Else
                    ' With charts off, the whole chart section is removed.
                    Docword.SupprimerSelection("DEB_GRAPHIQUE", "FIN_GRAPHIQUE")
                End If

                _ProgressBar.Value = 80
                _LabelInfo.Text = "Insertion de l'analyse de la courbe"
                Application.DoEvents()

                Dim Phrase_conclu As String
                ' Conclusion lines are written for the OPTIMUM note with charts shown. The first
                ' text is always numbered 1. Texts 2 to 4 are added only when chart bars 1 to 3
                ' are shown, and they keep their position numbers. With texts A to D and bar 2
                ' hidden, the result is "1 - A", "2 - B", "4 - D" on separate lines.
                If AfficherGraphique AndAlso noteInterneEtude = "OPTIMUM" Then
                    ' On inscrit le texte de conclusion de la courbe précédemment calculé
                    Phrase_conclu = String.Empty
                    Dim i As Integer = 0
                    If _tabTexteConclusion IsNot Nothing Then
                        For Each Texte As String In _tabTexteConclusion
                            i += 1
                            If String.IsNullOrEmpty(Phrase_conclu) Then
                                Phrase_conclu = "1 - " & Texte
                            Else
                                Select Case i
                                    Case 2
                                        If FenetrePrincipale.UcSynthese1.UcGraphOptimum1.Barre1Affichee Then
                                            Phrase_conclu = Phrase_conclu & vbCrLf & i & " - " & Texte
                                        End If
                                    Case 3
                                        If FenetrePrincipale.UcSynthese1.UcGraphOptimum1.Barre2Affichee Then
                                            Phrase_conclu = Phrase_conclu & vbCrLf & i & " - " & Texte
                                        End If
                                    Case 4
                                        If FenetrePrincipale.UcSynthese1.UcGraphOptimum1.Barre3Affichee Then
                                            Phrase_conclu = Phrase_conclu & vbCrLf & i & " - " & Texte
                                        End If
                                    Case Else
                                        ' A fifth or later text is logged and left out.
                                        LoggingManager.LogException(Nothing, "parcours du tableau des textes de conclusion : valeur improbable i=" & i)
                                End Select
                            End If
                        Next
                    End If
                    ' Writes only when the bookmark exists and some text was built.
                    If Docword.Bookmarks("OPT_TextConclu") IsNot Nothing AndAlso Phrase_conclu <> [String].Empty Then
                        Docword.InsererTexte(Phrase_conclu, "OPT_TextConclu")
                    End If
                End If
                _ProgressBar.Value = 85
                TpsDoc10 = DateTime.Now

                ' Bookmarks are re-read because the insertions above can add or remove them.
                Docword.LireSignets()
                ' The productivity image and the Titre_Annexe5 formatting are both applied only
                ' when the template has OPT_Productivite.
                If Docword.Bookmarks("OPT_Productivite") IsNot Nothing Then
                    Dim CheminPhoto As String = String.Empty
                    _LabelInfo.Text = "Insertion des graphiques de productivité"
                    ' Each productivity type maps to a fixed PNG under Dordabex\Donnees; Aucun
                    ' leaves the path empty and no image is inserted.
                    Select Case _typeProductivite
                        Case Communs.Communs.ETypeProductivite.Commercant
                            CheminPhoto = DorvoTor.PathApplicationData & "Dordabex\Donnees\imgCommercant.png"
                        Case Communs.Communs.ETypeProductivite.Liberal
                            CheminPhoto = DorvoTor.PathApplicationData & "Dordabex\Donnees\imgLiberal.png"
                        Case Communs.Communs.ETypeProductivite.Salarie
                            CheminPhoto = DorvoTor.PathApplicationData & "Dordabex\Donnees\imgSalarie.png"
                        Case Communs.Communs.ETypeProductivite.Artisan
                            CheminPhoto = DorvoTor.PathApplicationData & "Dordabex\Donnees\imgArtisan.png"
                    End Select

                    ' A missing image file is skipped silently.
                    If Not String.IsNullOrEmpty(CheminPhoto) AndAlso IO.File.Exists(CheminPhoto) Then
                        Docword.InsererImage(New Bitmap(CheminPhoto), "OPT_Productivite", "OPT_Productivite")
                    End If
                    Docword.MettreEnFormeTitreAnnexe("Titre_Annexe5", "FinTitreAnnexe5")
                End If
                _ProgressBar.Value = 90
                TpsDoc11 = DateTime.Now
                _LabelInfo.Text = "Insertion des éléments calculés"
                _ProgressBar.Value = 92
                ' Calculated fields are filled after all other content, using the calculator, the
                ' study note and the client field table.
                Docword.InsererRubriquesRapport(monCalculateur, CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ObjetGraphique).NoteInterne.ToUpper(), ht_cab)
                TpsDoc111 = DateTime.Now
                ' Conditional paragraphs are handled after field insertion, then
                ' content/discontent pictos are placed.
                Docword.GererConditionsAffichagesParagraphes(monCalculateur)

                TpsDoc112 = DateTime.Now
                Docword.InsérerPictosContentPasContent(monCalculateur, My.Resources.Tete_Content, My.Resources.Tete_Mecontent)
                TpsDoc113 = DateTime.Now
                ' The table of contents is refreshed after every insertion, so it reflects the
                ' final headings.
                Docword.MAJ_TOC()
                TpsDoc114 = DateTime.Now
            End If
            ' Personalisation runs whether or not the template opened.
            PersonnaliserRapportDoc(Docword)

            System.Windows.Forms.Application.DoEvents()
            ' Users without the modify right get the projet.png watermark and a protected
            ' document. InsertEdition stores the same condition as ER_projet, and ValideProjet
            ' later removes both.
            If Not DorvoTor.ProfilCourant.DroitModifRapports Then
                ' marquage et projet 
                Docword.InsererImageFiligrane(DorvoTor.PathApplicationData & "Dordabex\Donnees\projet.png")
                ' protection des données du document
                Docword.ProtegerDocument()
            End If

            ' Receives the calculator and the client code, just before the save.
            Docword.GenerationGraphiqueXLSRetraite(monCalculateur, ClientEnCours.Code)

            _LabelInfo.Text = "Sauvegarde du rapport"
            _ProgressBar.Value = 95


            ' The saved format follows the template: dot gives doc, dotx gives docx, anything else
            ' gives docx.
            Dim ext_new As String
            Select Case extension.ToUpper
                Case "DOT"
                    ext_new = "doc"
                Case "DOTX"
                    ext_new = "docx"
                Case Else
                    ext_new = "docx"
            End Select


            ' Saved to the output directory under the output name.
            Docword.SauverDocument(_cheminFichier & _nomFichierFormate, Nothing, ext_new)
            ' Word is closed after the save so the document process does not linger.
            Docword.FermerWord()

            _ProgressBar.Value = 100
            System.Windows.Forms.Application.DoEvents()
            TpsDoc12 = DateTime.Now
            Return True
        Catch ex As Exception
            ' Errors are shown in a message box, not in MessageErreur, and Word is closed before
            ' returning False.
            LoggingManager.LogException(ex, "Editions.GenerationEditionDoc")
            MessageBoxONYX("Erreur lors de la génération du rapport : " & ex.Message)
            Docword.FermerWord()
            Return False

        Finally
            System.Windows.Forms.Application.DoEvents()
        End Try
        Return False
    End Function

    ' The WPF charts are read in their own methods: a method that names them cannot run where WPF is missing (Mono),
    ' so the reports of the other tools are written there too.

    ''' <summary>The histogram of the Optimum synthesis (WPF chart), for the Bonus and ERE studies.</summary>
    Private Sub InsererGraphiqueHisto(ByVal Docword As GestionEditionsWord)
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.chartCtrl), "Courbe", "Courbe")
    End Sub

    ''' <summary>The charts of the status choice synthesis (Dordabex1, WPF charts).</summary>
    Private Sub InsererGraphiquesCS(ByVal Docword As GestionEditionsWord)
        ' Insertion du graphique 
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS1.chartCtrl), "Courbe", "Courbe")
        If FenetrePrincipale.UcSyntheseCS1.GraphiquePhase2 Then
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS2.chartCtrl), "Courbe_Phase2", "Courbe_Phase2")
        End If
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations1.chartCtrl), "CourbeIJ", "CourbeIJ")
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations2.chartCtrl), "CourbePI", "CourbePI")
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations3.chartCtrl), "CourbeDC", "CourbeDC")
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations9.chartCtrl), "CourbeDC2", "CourbeDC2")
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations4.chartCtrl), "CourbeRT", "CourbeRT")
        If FenetrePrincipale.UcSyntheseCS1.GraphiquePhase2 Then
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations5.chartCtrl), "CourbeIJ_Phase2", "CourbeIJ_Phase2")
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations6.chartCtrl), "CourbePI_Phase2", "CourbePI_Phase2")
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations7.chartCtrl), "CourbeDC_Phase2", "CourbeDC_Phase2")
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations10.chartCtrl), "CourbeDC2_Phase2", "CourbeDC2_Phase2")
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations8.chartCtrl), "CourbeRT_Phase2", "CourbeRT_Phase2")
        End If
    End Sub

    ''' <summary>The pension chart (WPF), for Dordabex2 and Dordabex7.</summary>
    Private Sub InsererGraphiquePensions(ByVal Docword As GestionEditionsWord)
        ' The pension chart is left out when either retirement age test is
        ' true for the calculator.
        If Not ZendaTro.Dordabex.FonctionsRetraite.EstOuSeraVieux(monCalculateur) AndAlso Not ZendaTro.Dordabex.FonctionsRetraite.EstTropJeune(monCalculateur) Then
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.ucGraphWPF_Histo_PR.chartCtrl), "CourbePensions", "CourbePensions")
        End If
    End Sub

    ''' <summary>The pension and retirement charts of a Dordabex7 study (WPF charts).</summary>
    Private Sub InsererGraphiquesRetExp(ByVal Docword As GestionEditionsWord)
        ' For Dordabex7 studies other than STANDARD, the pension chart
        ' follows the same age rule as Dordabex2. Each retirement chart is
        ' then inserted only when its display flag is set.
        InsererGraphiquePensions(Docword)

        ' Insertion du graphique 
        If FenetrePrincipale.ucSyntheseRetExp1.Affichage_RV Then
            ' The RV, RT, Dep and DC charts are each gated by their own
            ' display flag.
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseRetExp1.ucGraphWPF_RetExp1.chartCtrl), "CourbeRV", "CourbeRV")
        End If
        If FenetrePrincipale.ucSyntheseRetExp1.Affichage_RT Then
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseRetExp1.ucGraphWPF_RetExp2.chartCtrl), "CourbeRT", "CourbeRT")
        End If
        If FenetrePrincipale.ucSyntheseRetExp1.Affichage_Dep Then
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseRetExp1.ucGraphWPF_RetExp3.chartCtrl), "CourbeDep", "CourbeDep")
        End If
        If FenetrePrincipale.ucSyntheseRetExp1.Affichage_DC Then
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseRetExp1.ucGraphWPF_RetExp4.chartCtrl), "CourbeDC", "CourbeDC")
        End If

        ' Phase 2 uses the same chart controls as phase 1, written again
        ' into the _Phase2 bookmarks.
        If FenetrePrincipale.ucSyntheseRetExp1.GraphiquePhase2 Then
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.ucGraphWPF_Histo_PR.chartCtrl), "CourbePension_Phase2s", "CourbePensions_Phase2")

            ' Insertion du graphique 
            If FenetrePrincipale.ucSyntheseRetExp1.Affichage_RV Then
                Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseRetExp1.ucGraphWPF_RetExp1.chartCtrl), "CourbeRV_Phase2", "CourbeRV_Phase2")
            End If
            If FenetrePrincipale.ucSyntheseRetExp1.Affichage_RT Then
                Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseRetExp1.ucGraphWPF_RetExp2.chartCtrl), "CourbeRT_Phase2", "CourbeRT_Phase2")
            End If
            If FenetrePrincipale.ucSyntheseRetExp1.Affichage_Dep Then
                Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseRetExp1.ucGraphWPF_RetExp3.chartCtrl), "CourbeDep_Phase2", "CourbeDep_Phase2")
            End If
            If FenetrePrincipale.ucSyntheseRetExp1.Affichage_DC Then
                Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseRetExp1.ucGraphWPF_RetExp4.chartCtrl), "CourbeDC_Phase2", "CourbeDC_Phase2")
            End If
        End If
    End Sub

    ''' <summary>The protection audit charts of Dordabex8 (WPF charts).</summary>
    Private Sub InsererGraphiquesAP(ByVal Docword As GestionEditionsWord)
        ' Dordabex8 uses the overload whose third argument is a number: 100
        ' for every chart except the PD_RD pair, which gets 80.
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_IJ.chartCtrl), "CourbeIJ", 100)
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PI.chartCtrl), "CourbePI", 100)
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PD.chartCtrl), "CourbePD_RD", 80)
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PD2.chartCtrl), "CourbePD_RC", 100)
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PD3.chartCtrl), "CourbePD_RE", 100)
        Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_FG.chartCtrl), "CourbeFG", 100)

        ' Phase 2 repeats the six charts into the _Phase2 bookmarks with
        ' the same numbers.
        If FenetrePrincipale.ucSyntheseGraphAP1.GraphiquePhase2 Then
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_IJ.chartCtrl), "CourbeIJ_Phase2", 100)
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PI.chartCtrl), "CourbePI_Phase2", 100)
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PD.chartCtrl), "CourbePD_RD_Phase2", 80)
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PD2.chartCtrl), "CourbePD_RC_Phase2", 100)
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PD3.chartCtrl), "CourbePD_RE_Phase2", 100)
            Docword.InsererImage(ObtenirImageGraphique(FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_FG.chartCtrl), "CourbeFG_Phase2", 100)
        End If
    End Sub

    ''' <summary>
    ''' Inserts a logo between LogoDebut and LogoFin at 256 by 80, read from PathUserData\Images. A
    ''' missing file is skipped silently.
    ''' </summary>
    Private Sub InsererLogoRapport(ByVal rapport As GestionEditionsWord, nomImageLogo As String)
        If System.IO.File.Exists(DorvoTor.PathUserData & "Images\" & nomImageLogo) Then
            Dim monImage As Image = Image.FromFile(DorvoTor.PathUserData & "Images\" & nomImageLogo)
            rapport.InsererImage(monImage, "LogoDebut", "LogoFin", 256, 80)
        End If
    End Sub

    Private Sub InsererLogoPersonnalise(ByVal rapport As GestionEditionsWord)
        ' User personalisation takes priority over the client-wide parameters; with neither
        ' active, no logo is added.
        If DorvoTor.UtilisateurCourant.PersonnalisationRapportActive Then
            InsererLogoRapport(rapport, DorvoTor.UtilisateurCourant.ImageLogoRapport)
        ElseIf DorvoTor.ObjParametresClient.PersonnalisationRapportActive Then
            InsererLogoRapport(rapport, DorvoTor.ObjParametresClient.ImageLogoRapport)
        End If
    End Sub

    ''' <summary>
    ''' Applies header, footer, background, banner, page numbers and four named styles. The same
    ''' priority applies as for the logo: user settings first, client parameters otherwise, nothing
    ''' when neither is active.
    ''' </summary>
    Private Sub PersonnaliserRapportDoc(ByVal rapport As GestionEditionsWord)
        ' Variables
        Dim monLogoPath As String = String.Empty

        InsererLogoPersonnalise(rapport)

        ' Only file names are kept from stored image paths. They are always resolved under
        ' PathUserData\Images, so "D:\old\logo.png" becomes "<PathUserData>Images\logo.png".
        If DorvoTor.UtilisateurCourant.PersonnalisationRapportActive Then
            Dim monImagePath As String = String.Empty

            'Insertion du logo
            If [String].IsNullOrEmpty(DorvoTor.UtilisateurCourant.ImageLogoRapport) Then
                ' Ne rien insérer
                monLogoPath = String.Empty

            Else
                ' With no logo set, an empty logo path is passed to the header method.
                monImagePath = ObtenirNomFichier(DorvoTor.UtilisateurCourant.ImageLogoRapport)
                monLogoPath = DorvoTor.PathUserData & "Images\" & monImagePath

            End If

            ' An empty header or footer text is replaced by three spaces, which overwrites
            ' whatever text the template had there.
            If Not [String].IsNullOrEmpty(DorvoTor.UtilisateurCourant.TexteEntete) Then
                rapport.ModifierTexteEnteteEtAjouterLogo(DorvoTor.UtilisateurCourant.TexteEntete, monLogoPath)
            Else
                rapport.ModifierTexteEnteteEtAjouterLogo("   ", monLogoPath)
            End If
            If Not [String].IsNullOrEmpty(DorvoTor.UtilisateurCourant.TextePied) Then
                rapport.ModifierTextePied(DorvoTor.UtilisateurCourant.TextePied)
            Else
                rapport.ModifierTextePied("   ")
            End If

            ' Background and banner are added only when a file name is set.
            monImagePath = ObtenirNomFichier(DorvoTor.UtilisateurCourant.ImageFondRapport)
            If Not String.IsNullOrEmpty(monImagePath) Then
                rapport.InsererImageFond(DorvoTor.PathUserData & "Images\" & monImagePath)
            End If

            monImagePath = ObtenirNomFichier(DorvoTor.UtilisateurCourant.ImagebandeauRapport)
            If Not String.IsNullOrEmpty(monImagePath) Then
                rapport.InsererBandeau(DorvoTor.PathUserData & "Images\" & monImagePath)
            End If

            ' Page numbers can go in the header, the footer, or both, independently.
            If DorvoTor.UtilisateurCourant.NumeroPageDansEntete Then
                rapport.InsererNumeroPageDansEntete()
            End If
            If DorvoTor.UtilisateurCourant.NumeroPageDansPied Then
                rapport.InsererNumeroPageDansPied()
            End If

            ' The four named template styles get the user's font, colour, size, bold, underline
            ' and italic settings, so the template must define styles with these exact names.
            rapport.ModifierStyle("Style-Welvovo-Titre1", DorvoTor.UtilisateurCourant.Titre1Police,
                                  DorvoTor.UtilisateurCourant.Titre1Couleur, DorvoTor.UtilisateurCourant.Titre1Taille,
                                  DorvoTor.UtilisateurCourant.Titre1Gras, DorvoTor.UtilisateurCourant.Titre1Souligne,
                                  DorvoTor.UtilisateurCourant.Titre1Italique)
            rapport.ModifierStyle("Style-Welvovo-Titre2", DorvoTor.UtilisateurCourant.Titre2Police,
                                  DorvoTor.UtilisateurCourant.Titre2Couleur, DorvoTor.UtilisateurCourant.Titre2Taille,
                                  DorvoTor.UtilisateurCourant.Titre2Gras, DorvoTor.UtilisateurCourant.Titre2Souligne,
                                  DorvoTor.UtilisateurCourant.Titre2Italique)
            rapport.ModifierStyle("Style-Welvovo-Texte1", DorvoTor.UtilisateurCourant.Texte1Police,
                                  DorvoTor.UtilisateurCourant.Texte1Couleur, DorvoTor.UtilisateurCourant.Texte1Taille,
                                  DorvoTor.UtilisateurCourant.Texte1Gras, DorvoTor.UtilisateurCourant.Texte1Souligne,
                                  DorvoTor.UtilisateurCourant.Texte1Italique)
            rapport.ModifierStyle("Style-Welvovo-Texte2", DorvoTor.UtilisateurCourant.Texte2Police,
                                  DorvoTor.UtilisateurCourant.Texte2Couleur, DorvoTor.UtilisateurCourant.Texte2Taille,
                                  DorvoTor.UtilisateurCourant.Texte2Gras, DorvoTor.UtilisateurCourant.Texte2Souligne,
                                  DorvoTor.UtilisateurCourant.Texte2Italique)
        ElseIf DorvoTor.ObjParametresClient.PersonnalisationRapportActive Then
            ' Same steps as the user branch, using the client-wide parameters.
            Dim monImagePath As String = String.Empty
            'Insertion du logo
            If [String].IsNullOrEmpty(DorvoTor.ObjParametresClient.ImageLogoRapport) Then
                ' Ne rien insérer
                monLogoPath = String.Empty
            Else
                monImagePath = ObtenirNomFichier(DorvoTor.ObjParametresClient.ImageLogoRapport)
                monLogoPath = DorvoTor.PathUserData & "Images\" & monImagePath
            End If

            If Not [String].IsNullOrEmpty(DorvoTor.ObjParametresClient.TexteEntete) Then
                rapport.ModifierTexteEnteteEtAjouterLogo(DorvoTor.ObjParametresClient.TexteEntete, monLogoPath)
            Else
                rapport.ModifierTexteEnteteEtAjouterLogo("   ", monLogoPath)
            End If
            If Not [String].IsNullOrEmpty(DorvoTor.ObjParametresClient.TextePied) Then
                rapport.ModifierTextePied(DorvoTor.ObjParametresClient.TextePied)

            Else
                rapport.ModifierTextePied("   ")
            End If

            monImagePath = ObtenirNomFichier(DorvoTor.ObjParametresClient.ImageFondRapport)
            If Not String.IsNullOrEmpty(monImagePath) Then
                rapport.InsererImageFond(DorvoTor.PathUserData & "Images\" & monImagePath)
            End If

            monImagePath = ObtenirNomFichier(DorvoTor.ObjParametresClient.ImagebandeauRapport)
            If Not String.IsNullOrEmpty(monImagePath) Then
                rapport.InsererBandeau(DorvoTor.PathUserData & "Images\" & monImagePath)
            End If

            If DorvoTor.ObjParametresClient.NumeroPageDansEntete Then
                rapport.InsererNumeroPageDansEntete()
            End If
            If DorvoTor.ObjParametresClient.NumeroPageDansPied Then
                rapport.InsererNumeroPageDansPied()
            End If

            rapport.ModifierStyle("Style-Welvovo-Titre1", DorvoTor.ObjParametresClient.Titre1Police, DorvoTor.ObjParametresClient.Titre1Couleur, DorvoTor.ObjParametresClient.Titre1Taille, DorvoTor.ObjParametresClient.Titre1Gras, DorvoTor.ObjParametresClient.Titre1Souligne, DorvoTor.ObjParametresClient.Titre1Italique)
            rapport.ModifierStyle("Style-Welvovo-Titre2", DorvoTor.ObjParametresClient.Titre2Police, DorvoTor.ObjParametresClient.Titre2Couleur, DorvoTor.ObjParametresClient.Titre2Taille, DorvoTor.ObjParametresClient.Titre2Gras, DorvoTor.ObjParametresClient.Titre2Souligne, DorvoTor.ObjParametresClient.Titre2Italique)
            rapport.ModifierStyle("Style-Welvovo-Texte1", DorvoTor.ObjParametresClient.Texte1Police, DorvoTor.ObjParametresClient.Texte1Couleur, DorvoTor.ObjParametresClient.Texte1Taille, DorvoTor.ObjParametresClient.Texte1Gras, DorvoTor.ObjParametresClient.Texte1Souligne, DorvoTor.ObjParametresClient.Texte1Italique)
            rapport.ModifierStyle("Style-Welvovo-Texte2", DorvoTor.ObjParametresClient.Texte2Police, DorvoTor.ObjParametresClient.Texte2Couleur, DorvoTor.ObjParametresClient.Texte2Taille, DorvoTor.ObjParametresClient.Texte2Gras, DorvoTor.ObjParametresClient.Texte2Souligne, DorvoTor.ObjParametresClient.Texte2Italique)
        End If
    End Sub

    ''' <summary>
    ''' Returns the text after the last directory separator; Nothing gives Nothing and an empty
    ''' string gives an empty string.
    ''' </summary>
    Private Function ObtenirNomFichier(ByVal aPath As String) As String
        ' On renvoit le nom du fichier.
        Return System.IO.Path.GetFileName(aPath)
    End Function

    ''' <summary>
    ''' Adds, under the regime's label, one rendered image per career period of the current client
    ''' in that regime, ordered by start year. Nothing is written when the calculator has no career
    ''' data or the regime has no rows.
    ''' </summary>
    Private Sub InsererCarrieresPasseesFutures(ByRef rapport As GestionEditionsWord, ByRef regime As Regimes)
        ' Récupération des objets CarrieresPeriodes du régime
        If monCalculateur.htCarrieres IsNot Nothing AndAlso monCalculateur.tableIndexCarrieres IsNot Nothing Then

            ' The client code goes into the filter unquoted and the regime code quoted. Client 15
            ' and regime "RG" give "Client=15 AND Regime = 'RG'", sorted by AnneeDebut.
            Dim drs() As DataRow = monCalculateur.tableIndexCarrieres.Select("Client=" & ClientEnCours.Code & " AND Regime = '" & regime.Code & "'", "AnneeDebut")
            Dim lesImpressionsPeriodes() As Bitmap = {}
            ' The regime title goes in only when the regime has at least one row.
            If drs.Length > 0 Then
                rapport.InsererTexte(vbCrLf & vbCrLf & regime.Libelle & vbCrLf, "CARRIERES_PASSEES_FUTURES", True)
                For Each dr As DataRow In drs
                    ' Periods are found by the row's CleCarriere text; a lookup giving Nothing
                    ' skips that row.
                    Dim periode As CarrieresPeriodes = monCalculateur.htCarrieres(dr("CleCarriere").ToString())
                    If periode IsNot Nothing Then
                        ' Years and trimester counts are passed to the control as strings, and the
                        ' control is captured as a bitmap.
                        Dim Ucc As New UcImpressionCarrieres() With {.AnneeDebut = periode.DateDebut.Year.ToString(), .AnneeFin = periode.DateFin.Year.ToString(), .TrimestresCotises = periode.TrimCotises.ToString(), .TrimestresAssimiles = periode.TrimAssimiles.ToString(), .TrimestresEquivalents = periode.TrimEquivalents.ToString(), .TrimestresTotaux = periode.NbTrimestres.ToString()}

                        Dim monReleveCarriere As Bitmap = Ucc.CaptureImage
                        If monReleveCarriere IsNot Nothing Then
                            rapport.InsererImage(monReleveCarriere, "CARRIERES_PASSEES_FUTURES", "CARRIERES_PASSEES_FUTURES")
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the merged (intermediate) document for the current client. A fiche without RTF
    ''' content goes through its template file. Otherwise a blank document receives the RTF and is
    ''' filled from the calculator, client, user and optionally the retirement fund.
    ''' </summary>
    Private Function GenerationEditionFusionnee(avecCaisses As Boolean) As Boolean
        Dim gewe As New GestionEditionsWord()
        Dim ht_cab As Hashtable = CreationHashtableChampsClientsUser()
        ' The wait cursor is reset only on the successful RTF path.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' An empty Contenu sends generation through the template file, whose result is returned.
        If String.IsNullOrEmpty(_laFiche.Contenu) Then ' Ancienne façon de gérer les ficches en ".doc" (maintenant on travaille en RTF)
            Return GenerationEditionFusionneeDocWord(avecCaisses)
        Else ' on travaille maintenant avec le contenu de la fiche (RTF)
            Try
                ' création d'un objet GestionEditionsWord pour la création du document final
                If Not gewe.VerifierWord() Then
                    MessageBoxONYX("Microsoft Word n'est pas installé sur ce poste")
                    Return False
                End If
                Dim fichierdot As String = _laFiche.FichierWord
                ' A blank document gets a Contenu bookmark so the fiche's RTF has an anchor.
                Dim okCreationDocument As Boolean = gewe.NouveauDocument()

                If okCreationDocument Then
                    ' Insertion du rapport dans le document
                    gewe.AjouterDeplacerSignet("Contenu")
                    ' The bookmark read before the RTF insert finds Contenu; the re-read after it
                    ' finds the bookmarks the RTF brought in.
                    gewe.LireSignets()
                    ' Fields are filled once right after the RTF goes in, then again after client
                    ' and user data, over the re-read bookmarks.
                    gewe.InsererRTF(_laFiche.Contenu, "Contenu", "Contenu")
                    'Insertion des éléments calculés
                    gewe.InsererRubriquesRapport(monCalculateur, CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ObjetGraphique).NoteInterne.ToUpper(), ht_cab)
                    _ProgressBar.Value = 10
                    Application.DoEvents()
                    ' Clearing before re-reading makes the dictionary match the document after the
                    ' RTF insert.
                    gewe.Bookmarks.Clear()
                    gewe.LireSignets()
                    InsereSignetsClient(gewe)
                    InsereSignetsUtilisateur(gewe)
                    InsererLogoPersonnalise(gewe)
                    'Insertion des éléments calculés
                    gewe.InsererRubriquesRapport(monCalculateur, CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ObjetGraphique).NoteInterne.ToUpper(), ht_cab)
                    ' Fund fields are filled only on request; they read CaisseRetraiteEnCours.
                    If avecCaisses Then
                        InsereSignetsCaissesRetraite(gewe)
                    End If
                    ' Conditional paragraphs are resolved last, after every field is filled.
                    gewe.GererConditionsAffichagesParagraphes(monCalculateur)
                    ' The save uses Word's default for the output name; no extension is forced.
                    gewe.SauverDocument(_cheminFichier & _nomFichierFormate, Nothing)
                    gewe.FermerWord()

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    Return True
                Else
                    MsgBox("Création impossible")
                    Application.DoEvents()
                    MsgBox("Erreur lors de la génération")
                    Return False
                End If


            Catch ex As Exception
                LoggingManager.LogException(ex, "Editions.GenerationEditionDoc")
                MessageBoxONYX("Erreur lors de la génération du rapport : " & ex.Message)
                gewe.FermerWord()
                Return False

            Finally
                System.Windows.Forms.Application.DoEvents()
            End Try
            Return False
        End If
    End Function

    ''' <summary>
    ''' The template-file variant of the merged document: same fills as the RTF path but a single
    ''' field pass and no conditional paragraphs.
    ''' </summary>
    Private Function GenerationEditionFusionneeDocWord(avecCaisses As Boolean) As Boolean
        Dim gewe As New GestionEditionsWord()
        Dim ht_cab As Hashtable = CreationHashtableChampsClientsUser()

        Try
            ' création d'un objet GestionEditionsWord pour la création du document final
            If Not gewe.VerifierWord() Then
                MessageBoxONYX("Microsoft Word n'est pas installé sur ce poste")
                Return False
            End If
            Dim fichierdot As String = _laFiche.FichierWord
            If Not System.IO.File.Exists(DorvoTor.PathApplicationData & "Dordabex\Donnees\" & fichierdot) Then
                MessageBoxONYX("Le modèle de rapport (" & DorvoTor.PathApplicationData & "Dordabex\Donnees\" & fichierdot & ") n'existe pas, impossible de générer cette édition")
                Return False
            End If
            ' The template must exist under Dordabex\Donnees, otherwise a message box is shown and
            ' the result is False.
            Dim okCreationDocument As Boolean = gewe.CreerDocument(DorvoTor.PathApplicationData & "Dordabex\Donnees\" & fichierdot, Nothing)

            If okCreationDocument Then
                ' Insertion du rapport dans le document
                _ProgressBar.Value = 10
                Application.DoEvents()
                ' Bookmarks are rebuilt from the opened template before anything is inserted.
                gewe.Bookmarks.Clear()
                gewe.LireSignets()
                InsereSignetsClient(gewe)
                InsereSignetsUtilisateur(gewe)
                InsererLogoPersonnalise(gewe)
                'Insertion des éléments calculés
                gewe.InsererRubriquesRapport(monCalculateur, CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ObjetGraphique).NoteInterne.ToUpper(), ht_cab)
                ' Fund fields follow the calculated fields, as in the RTF path.
                If avecCaisses Then
                    InsereSignetsCaissesRetraite(gewe)
                End If
                gewe.SauverDocument(_cheminFichier & _nomFichierFormate, Nothing)
                gewe.FermerWord()
                Return True
            Else
                MsgBox("Création impossible")
                Application.DoEvents()
                MsgBox("Erreur lors de la génération")
                Return False
            End If


        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.GenerationEditionDoc")
            MessageBoxONYX("Erreur lors de la génération du rapport : " & ex.Message)
            gewe.FermerWord()
            Return False

        Finally
            System.Windows.Forms.Application.DoEvents()
        End Try
        Return False
    End Function

    'Génération du fichier de sortie RTF
    Private Function GenerationEditionRTF() As Boolean
        ' Writes the fiche's raw RTF content to the output path, reloading the fiche from the
        ' database when its content is empty.
        Dim gewe As New GestionEditionsWord()
        Dim _contenu As String
        Dim monStreamer As StreamWriter

        Try
            _ProgressBar.Value = 5
            Application.DoEvents()

            Try
                ' Insertion du contenu de la Rubrique ds le fichier RTF
                _LabelInfo.Text = "Génération en cours..."
                _ProgressBar.Value = 20
                Application.DoEvents()

                ' In VB, comparing a string with = Nothing is also true for an empty string, so an
                ' empty Contenu triggers the reload too.
                If _laFiche.Contenu = Nothing Then
                    Dim ListeRubriques As ArrayList = ZendaTro.Fiche.ListeFiche(_laFiche.Code, _laFiche.Type, _laFiche.CodeScenario)
                    If ListeRubriques IsNot Nothing AndAlso ListeRubriques.Count > 0 Then _laFiche = CType(ListeRubriques(0), Fiche)
                End If
                _contenu = _laFiche.Contenu
                ' The file is overwritten, not appended, and encoded as ISO-8859-1.
                monStreamer = New StreamWriter(_cheminFichier & _nomFichierFormate, False, System.Text.Encoding.GetEncoding("ISO-8859-1"))
                monStreamer.Write(_contenu)
                monStreamer.Close()

            Catch ex As Exception
                Return False
            End Try

            _LabelInfo.Text = "Génération terminée"
            _ProgressBar.Value = 95
            System.Windows.Forms.Application.DoEvents()
            Return True

        Catch ex As Exception
            MessageBoxONYX("Erreur lors de la génération du rapport : " & ex.Message)
            gewe.FermerWord()
            Return False

        Finally
            System.Windows.Forms.Application.DoEvents()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Opens the PowerPoint file named by the fiche as the working presentation. It adds a
    ''' watermark and logo, fills slides by study note and tool through
    ''' GenererSpecifiqueLogicielEditionPWPT, and saves under the output name.
    ''' </summary>
    Private Function GenerationEditionPWPT() As Boolean
        Dim OkCreateDocument As Boolean
        Dim templateTitle As String = String.Empty
        Dim editionPWPT As GestionEditionPowerPoint = Nothing
        Dim nomFichierTemplate As String = String.Empty
        Dim cheminFichierTemplate As String = String.Empty

        Try
            ' Without PowerPoint, the run stops and updates the label only.
            If Not GestionEditionPowerPoint.VerifierPowerPoint() Then
                MessageBoxONYX("Microsoft Powerpoint n'est pas installé sur ce poste")
                MajInterfaceProgression("Création interrompue", Nothing)
                Return False
            End If

            ' Pas d'ouverture du "template", car il ne s'agit pas d'un modèle
            editionPWPT = New GestionEditionPowerPoint()

            ' The template name comes from FichierWord, the same field used for Word templates.
            nomFichierTemplate = _laFiche.FichierWord
            cheminFichierTemplate = DorvoTor.PathApplicationData & "Dordabex\Donnees\" & nomFichierTemplate

            If Not System.IO.File.Exists(cheminFichierTemplate) Then
                MessageBoxONYX("Le modèle de présentation (" & cheminFichierTemplate & ") n'existe pas, impossible de générer cette édition")
                MajInterfaceProgression("Création impossible", Nothing)
                Return False
            End If


            ' Ouverture du Template ou de tout type de fichier PWPT
            MajInterfaceProgression("Démarrage de la création de la présentation", 5)
            ' The file is opened as it stands; the result is saved to a new path, so the original
            ' stays unchanged.
            OkCreateDocument = editionPWPT.OuvrirModele(cheminFichierTemplate)

            If OkCreateDocument Then

                ' Same watermark rule as Word, but using projet.jpg.
                If Not DorvoTor.ProfilCourant.DroitModifRapports Then
                    ' marquage et projet 
                    editionPWPT.InsererImageFiligrane(DorvoTor.PathApplicationData & "Dordabex\Donnees\projet.jpg")
                End If


                ' Récupération des données clientes
                MajInterfaceProgression("Insertion des données clientes", 15)

                ' These dictionaries carry the field values for InsererRubriquesRapport; keys have
                ' no $ signs.
                Dim DictionnaireDonneesClientes As New Dictionary(Of String, String)
                Dim DictionnaireDonneesUtilisateur As New Dictionary(Of String, String)

                ' The user's logo goes on slide 1 as imgLogo, only when a logo is set and its file
                ' exists.
                If Not String.IsNullOrEmpty(DorvoTor.UtilisateurCourant.ImageLogoRapport) AndAlso System.IO.File.Exists(DorvoTor.PathUserData & "Images\" & ObtenirNomFichier(DorvoTor.UtilisateurCourant.ImageLogoRapport)) Then
                    editionPWPT.InsererImage(DorvoTor.PathUserData & "Images\" & ObtenirNomFichier(DorvoTor.UtilisateurCourant.ImageLogoRapport), 1, "imgLogo", -999, -999, -999, -999, True)
                End If


                InitialiseDicoDonneesClientes(DictionnaireDonneesClientes)
                InitialiseDicoDonneesUtilisateur(DictionnaireDonneesUtilisateur)


                ' Slide content depends on the study note and CodeOutilEnCours.
                GenererSpecifiqueLogicielEditionPWPT(editionPWPT, DictionnaireDonneesClientes, DictionnaireDonneesUtilisateur)
                ' GenerationEdition cleared the message before this call, so a non-empty value
                ' here comes from the unknown-tool branch and stops the save.
                If Not String.IsNullOrEmpty(_messageErreur) Then Return False

                ' Sauvegarde finale
                MajInterfaceProgression("Sauvegarde de la présentation", 95)
                ' The result of the save is the result of the run.
                Return editionPWPT.Enregistrer(_cheminFichier & _nomFichierFormate)

            Else
                ' The label text gets the error appended to its current text.
                MajInterfaceProgression(_LabelInfo.Text & "Erreur lors de l'ouverture du modèle " & nomFichierTemplate, Nothing)
                _messageErreur = "Erreur lors de la génération : Erreur lors de l'ouverture du modèle " & nomFichierTemplate
                Return False
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.generationEditionPWPT")
            MessageBoxONYX("Erreur lors de la génération de la présentation : " & ex.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Errors are logged and shown in a message box, and the dictionary is left with the keys added
    ''' so far.
    ''' </summary>
    Private Sub InitialiseDicoDonneesUtilisateur(ByVal dicoDonneesUtilisateur As Dictionary(Of String, String))

        Try
            ' Four user keys; InsereDonneesUtilisateur uses the same names with $ signs.
            dicoDonneesUtilisateur.Add("UTILISATEURNOM", DorvoTor.UtilisateurCourant.Nom)
            dicoDonneesUtilisateur.Add("UTILISATEURPRENOM", DorvoTor.UtilisateurCourant.Prenom)
            dicoDonneesUtilisateur.Add("UTILISATEURLOGIN", DorvoTor.UtilisateurCourant.Login)
            dicoDonneesUtilisateur.Add("UTILISATEURCABINET", DorvoTor.UtilisateurCourant.Cabinet)
        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.InitialiseDicoDonneesUtilisateur")
            MessageBoxONYX("Erreur lors de l'initialisation du dictionnaire des donnees utilisateurs : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' The same 21 client fields as InsereDonneesClient and CreationHashtableChampsClientsUser; a
    ''' new field has to be added to all three.
    ''' </summary>
    Private Sub InitialiseDicoDonneesClientes(ByVal dicoDonneesClientes As Dictionary(Of String, String))

        Try
            dicoDonneesClientes.Add("NOM", ClientEnCours.Nom)
            dicoDonneesClientes.Add("PRENOM", ClientEnCours.Prenom)
            ' JOUR is the generation date in the current culture's long date format.
            dicoDonneesClientes.Add("JOUR", DateTime.Now.ToLongDateString())
            dicoDonneesClientes.Add("CIVILITE", ClientEnCours.Civilite)
            dicoDonneesClientes.Add("ADRESSE", ClientEnCours.Adresse)
            dicoDonneesClientes.Add("ADRESSE2", ClientEnCours.Adresse2)
            dicoDonneesClientes.Add("CODEPOSTAL", ClientEnCours.CodePostal)
            dicoDonneesClientes.Add("VILLE", ClientEnCours.Ville)
            dicoDonneesClientes.Add("EMAIL", ClientEnCours.Email)
            dicoDonneesClientes.Add("WEB", ClientEnCours.Web)
            dicoDonneesClientes.Add("FAX", ClientEnCours.Fax)
            dicoDonneesClientes.Add("TELEPHONE", ClientEnCours.Telephone)
            dicoDonneesClientes.Add("PORTABLE", ClientEnCours.Portable)
            dicoDonneesClientes.Add("PAYS", ClientEnCours.Pays)
            dicoDonneesClientes.Add("LIEUNAISSANCE", ClientEnCours.LieuNaissance)
            dicoDonneesClientes.Add("DATENAISSANCE", ClientEnCours.DateNaissance.ToShortDateString)
            dicoDonneesClientes.Add("SOCIETE", ClientEnCours.Societe)
            dicoDonneesClientes.Add("DATECREATIONSOCIETE", ClientEnCours.DateCreationSociete.ToShortDateString)
            dicoDonneesClientes.Add("DATEDERNIEREETUDE", ClientEnCours.DateDerniereEtude.ToShortDateString)
            dicoDonneesClientes.Add("VERSION", DorvoTor.objParametresDordabex.VersionWelvovo)
            ' The social security number is grouped by MettreEnFormeNoSecu.
            dicoDonneesClientes.Add("NUMEROSECU", MettreEnFormeNoSecu(ClientEnCours.NumeroSecu))
        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.InitialiseDicoDonneesClientes")
            MessageBoxONYX("Erreur lors de l'initialisation du dictionnaire des donnees clientes : " & ex.Message)

        End Try
    End Sub

    ' Note Interne Welvovo : Code à différencier pour le passage sur d'autres logiciels
    ' Gère l'insertion de graphiques sur les pages spécifiques (MODELE WORD)
    Private Sub GenererSpecifiqueLogicielEditionPWPT(ByRef editionpwpt As GestionEditionPowerPoint, ByVal dicoDonneesClientes As Dictionary(Of String, String), ByVal dicoDonneesUtilisateur As Dictionary(Of String, String))

        ' The upper-cased internal note of the selected study picks the slides and charts.
        Dim MyEtude As ObjetGraphique = CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ObjetGraphique)

        ' Slide numbers are fixed per note: for OPTIMUM the curve goes on 4, the summary on 5,
        ' taxes on 6 and the conclusion on 7.
        Select Case MyEtude.NoteInterne.ToUpper
            Case "OPTIMUM"
                ' Code Optimum
                MajInterfaceProgression("Insertion de la courbe de synthèse", 30)

                ' The chart is captured from the live control, so it shows what the screen shows
                ' at generation time.
                Dim imageCourbe As Image = ObtenirImageGraphique(FenetrePrincipale.UcSynthese1.UcGraphOptimum1.chartCtrl)
                ' Captures wider than 800 pixels use the first placement and narrower ones the
                ' second.
                If imageCourbe.Width > 800 Then
                    editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe), 4, "imgCourbe", 40, 120, 640)
                Else
                    editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe), 4, "imgCourbe", 80, 90, 560)
                End If

                ' Création du tableau de synthèse
                PwptInsertionTableauSynthese(editionpwpt, 5, 80, 90, 620, 423.875, True)

                ' The taxes image uses the same productivity mapping as the Word productivity
                ' image.
                MajInterfaceProgression("Insertion du diagramme sur le pourcentage de taxes", 80)
                ' On insert le graphe sur les pourcentages de taxes dans le cas Optimum
                Dim CheminPhoto As String = String.Empty

                Select Case _typeProductivite
                    Case Communs.Communs.ETypeProductivite.Commercant
                        CheminPhoto = DorvoTor.PathApplicationData & "Dordabex\Donnees\imgCommercant.png"
                    Case Communs.Communs.ETypeProductivite.Liberal
                        CheminPhoto = DorvoTor.PathApplicationData & "Dordabex\Donnees\imgLiberal.png"
                    Case Communs.Communs.ETypeProductivite.Salarie
                        CheminPhoto = DorvoTor.PathApplicationData & "Dordabex\Donnees\imgSalarie.png"
                    Case Communs.Communs.ETypeProductivite.Artisan
                        CheminPhoto = DorvoTor.PathApplicationData & "Dordabex\Donnees\imgArtisan.png"
                End Select

                ' A missing image file is skipped.
                If Not String.IsNullOrEmpty(CheminPhoto) AndAlso System.IO.File.Exists(CheminPhoto) Then
                    editionpwpt.InsererImage(CheminPhoto, 6, "imgTaxes", 100, 80, 552, 326)
                End If

                ' On inscrit le texte de conclusion de la courbe précédemment calculé
                MajInterfaceProgression("Insertion de la conclusion", 85)
                ' The same numbering rule as the Word conclusion: text 1 always, texts 2 to 4 only
                ' when bars 1 to 3 are shown.
                Dim Phrase_conclu As String = String.Empty
                Dim i As Integer = 0
                If _tabTexteConclusion IsNot Nothing Then
                    For Each Texte As String In _tabTexteConclusion
                        i += 1
                        If String.IsNullOrEmpty(Phrase_conclu) Then
                            Phrase_conclu = "1 - " & Texte
                        Else
                            Select Case i
                                Case 2
                                    If FenetrePrincipale.UcSynthese1.UcGraphOptimum1.Barre1Affichee Then
                                        Phrase_conclu = Phrase_conclu & vbCrLf & i & " - " & Texte
                                    End If
                                Case 3
                                    If FenetrePrincipale.UcSynthese1.UcGraphOptimum1.Barre2Affichee Then
                                        Phrase_conclu = Phrase_conclu & vbCrLf & i & " - " & Texte
                                    End If
                                Case 4
                                    If FenetrePrincipale.UcSynthese1.UcGraphOptimum1.Barre3Affichee Then
                                        Phrase_conclu = Phrase_conclu & vbCrLf & i & " - " & Texte
                                    End If
                                Case Else
                                    LoggingManager.LogException(Nothing, "parcours du tableau des textes de conclusion : valeur improbable i=" & i)
                            End Select
                        End If
                    Next
                End If
                ' The conclusion is written to slide 7 even when it is empty.
                editionpwpt.InsereTexte(Phrase_conclu, 7, 2, "txtConclusion", -999, -999, -999, -999, 18)


                ' Insertion des éléments calculés
                editionpwpt.InsererRubriquesRapport(monCalculateur, CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ObjetGraphique).NoteInterne.ToUpper(), dicoDonneesClientes, dicoDonneesUtilisateur)

            ' The bonus notes get the histogram on slide 4 and the summary on slide 3, with the
            ' last line kept.
            Case "OPTIMUM BONUS ENTREPRISE", "OPTIMUM BONUS DIRIGEANT"
                MajInterfaceProgression("Insertion du graphique", 40)

                Dim imageCourbe As Image = ObtenirImageGraphique(FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.chartCtrl)
                If imageCourbe.Width > 800 Then
                    editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe), 4, "imgCourbe", 0, 150, 720)
                Else
                    editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe), 4, "imgCourbe", 20, 100, 700)
                End If

                ' Création du tableau de synthèse
                PwptInsertionTableauSynthese(editionpwpt, 3, 40, 130, 700, 500, False)

            Case Else
                ' Other notes are handled by tool; a tool not listed here sets MessageErreur and
                ' the save is skipped.
                If CodeOutilEnCours = "Dordabex1" Then
                    ' Insertion du graphique 
                    MajInterfaceProgression("Insertion du graphique", 40)
                    Dim imageCourbe As Image = ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS1.chartCtrl)
                    Dim imageCourbe2 As Image = Nothing
                    ' The phase 2 curve is captured only when the control reports phase 2.
                    If FenetrePrincipale.UcSyntheseCS1.GraphiquePhase2 Then imageCourbe2 = ObtenirImageGraphique(FenetrePrincipale.UcSyntheseCS1.UcGraphCS2.chartCtrl)
                    ' Insertion du graphique
                    If imageCourbe2 IsNot Nothing Then
                        ' With phase 2, the two curves are stacked on slide 4; otherwise a single
                        ' taller curve is placed.
                        editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe), 4, "imgCourbe", 30, 90, 660, 150)
                        editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe2), 4, "imgCourbe2", 30, 250, 660, 150)

                        ' Création du tableau de synthèse
                        PwptInsertionTableauSynthese(editionpwpt, 5, 40, 85, 920, 430, True)
                    Else
                        ' Both cases put the summary on slide 5 at the same size.
                        editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe), 4, "imgCourbe", 30, 110, 660, 300)

                        PwptInsertionTableauSynthese(editionpwpt, 5, 40, 85, 920, 430, True)
                    End If
                ElseIf CodeOutilEnCours = "Dordabex2" Then
                    ' Insertion du graphique 
                    MajInterfaceProgression("Insertion du graphique", 40)
                    Dim nbtImage As Integer
                    ' Dordabex2 reads the latest timeline PNG of the client from the temp folder,
                    ' using the same naming as the Word path.
                    nbtImage = FileHelper.ObtenirDernierNumeroOrdre(DorvoTor.PathRepertoireTemp, "frise" & ClientEnCours.Code & "*")
                    If (nbtImage > 0 AndAlso IO.File.Exists(String.Format("{0}frise{1}_{2}.png", DorvoTor.PathRepertoireTemp, ClientEnCours.Code, nbtImage))) Then
                        Dim imageCourbe As Bitmap = New Bitmap(String.Format("{0}frise{1}_{2}.png", DorvoTor.PathRepertoireTemp, ClientEnCours.Code, nbtImage))
                        editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe), 4, "imgFrise", 100, 120, 524, 286)
                    End If

                    ' The summary table and pension chart on slide 5 are added only when both age
                    ' tests are false.
                    If Not ZendaTro.Dordabex.FonctionsRetraite.EstOuSeraVieux(monCalculateur) AndAlso Not ZendaTro.Dordabex.FonctionsRetraite.EstTropJeune(monCalculateur) Then
                        ' Création du tableau de synthèse
                        PwptInsertionTableauSynthese(editionpwpt, 5, 150, 100, 500, 200, True)
                        Dim imageCourbe As Image = ObtenirImageGraphique(FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.ucGraphWPF_Histo_PR.chartCtrl)
                        ' Both widths use the same placement here.
                        If imageCourbe.Width > 800 Then
                            editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe), 5, "imgPensions", 40, 300, 638, 220)
                        Else
                            editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe), 5, "imgPensions", 40, 300, 638, 220)
                        End If
                    End If

                    ' The latest rights PNG goes on slide 6.
                    nbtImage = FileHelper.ObtenirDernierNumeroOrdre(DorvoTor.PathRepertoireTemp, "DroitsRetraite" & ClientEnCours.Code & "*")
                    If (nbtImage > 0 AndAlso IO.File.Exists(String.Format("{0}DroitsRetraite{1}_{2}.png", DorvoTor.PathRepertoireTemp, ClientEnCours.Code, nbtImage))) Then
                        Dim imageCourbe As Bitmap = New Bitmap(String.Format("{0}DroitsRetraite{1}_{2}.png", DorvoTor.PathRepertoireTemp, ClientEnCours.Code, nbtImage))
                        editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe), 6, "imgDroitsRetraite", 140, 90, -999, 429)
                    End If

                    Dim _val As String = String.Empty
                    ' The report field is evaluated through RenvoiValeur with the calculator and
                    ' study note. A "0" removes slide 7.
                    _val = GestionEditionsWord.RenvoiValeur("BRCE_condi_affi_édition_réversion_marié", monCalculateur, CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ObjetGraphique).NoteInterne.ToUpper())
                    If _val = "0" Then
                        editionpwpt.SupprimerPage(7)
                    End If
                    ' Slide 7 is removed before slide 5. If slide numbers are positions, removing
                    ' 5 first would move the old slide 7 to position 6.
                    If ZendaTro.Dordabex.FonctionsRetraite.EstOuSeraVieux(monCalculateur) OrElse ZendaTro.Dordabex.FonctionsRetraite.EstTropJeune(monCalculateur) Then
                        editionpwpt.SupprimerPage(5)
                    End If

                    ' Calculated fields are filled after the slide removals.
                    editionpwpt.InsererRubriquesRapport(monCalculateur, CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ObjetGraphique).NoteInterne.ToUpper(), dicoDonneesClientes, dicoDonneesUtilisateur)
                ElseIf CodeOutilEnCours = "Dordabex7" Then
                    ' Dordabex7 shows the pension chart on slide 6 and the evolution table on slide
                    ' 4; otherwise it removes 6 then 4, higher number first.
                    If Not ZendaTro.Dordabex.FonctionsRetraite.EstOuSeraVieux(monCalculateur) AndAlso Not ZendaTro.Dordabex.FonctionsRetraite.EstTropJeune(monCalculateur) Then
                        Dim imageCourbe As Image = ObtenirImageGraphique(FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.ucGraphWPF_Histo_PR.chartCtrl)
                        If imageCourbe.Width > 800 Then
                            editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe), 6, "imgPensions", 40, 120, 640, 300)
                        Else
                            editionpwpt.InsereObjet(New DataObject(DataFormats.Bitmap, imageCourbe), 6, "imgPensions", 40, 100, 640)
                        End If

                        ' The EXP_EVOL fiche replaces the summary table in this instance, so later
                        ' summary insertions use it too.
                        Dim dataset As ArrayList = Fiche.ListeFiche("EXP_EVOL")
                        If dataset IsNot Nothing AndAlso dataset.Count > 0 AndAlso dataset(0) IsNot Nothing Then
                            _tableauSynthese = CType(dataset(0), Fiche)
                        End If
                        ' Création du tableau de synthèse
                        PwptInsertionTableauSynthese(editionpwpt, 4, 80, 95, 600, 400, True)
                    Else
                        ' Slide 6 goes before slide 4 for the same reason as in the Dordabex2
                        ' branch.
                        editionpwpt.SupprimerPage(6)
                        editionpwpt.SupprimerPage(4)
                    End If
                Else
                    ' autre logiciel, à coder...
                    MajInterfaceProgression("Logiciel inconnu - Création impossible", Nothing)
                    ' This sets the message that GenerationEditionPWPT checks before saving.
                    _messageErreur = "Erreur lors de la génération"
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Generates the summary table as HTML in the temp folder, converts it to an Excel file and
    ''' inserts it on the given slide at the given position and size. The flag trims trailing empty
    ''' rows from planifiable tables.
    ''' </summary>
    Private Sub PwptInsertionTableauSynthese(ByRef editionpwpt As GestionEditionPowerPoint, numeroPage As Integer, gauche As Single, haut As Single, largeur As Single, hauteur As Single, avecSuppressionDerniereLigne As Boolean)
        Dim fichierTableauHTML As String = String.Empty

        MajInterfaceProgression("Insertion du tableau de synthèse", 60)
        ' With no summary fiche, nothing is inserted.
        If _tableauSynthese IsNot Nothing Then
            fichierTableauHTML = GenereTableau(_tableauSynthese, EModeSortiteFichier.Fichier, "", "", _alColonnesAAfficher, Nothing, avecSuppressionDerniereLigne)
        End If

        MajInterfaceProgression(String.Empty, 80)
        ' GenereTableau returns Nothing for a non-table fiche or empty HTML, which skips the
        ' insertion.
        If Not String.IsNullOrEmpty(fichierTableauHTML) Then
            Dim CheminTableau As String = Dordabex.Communs.EditionsHelper.ConvertirHTMLenXL(DorvoTor.PathRepertoireTemp & fichierTableauHTML)
            editionpwpt.InsereTableauXL(CheminTableau, numeroPage, gauche, haut, largeur, hauteur)
        End If
    End Sub

    ''' <summary>
    ''' Updates the label and bar, then lets the window repaint.
    ''' </summary>
    Private Sub MajInterfaceProgression(message As String, pourcentageProgression As Integer?)
        ' An empty message leaves the current label text in place.
        If Not String.IsNullOrEmpty(message) Then
            _LabelInfo.Text = message
        End If
        ' A percentage of Nothing leaves the bar where it is; any value given must be inside the
        ' bar's range, or WinForms throws.
        If pourcentageProgression.HasValue Then
            _ProgressBar.Value = pourcentageProgression.Value
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Remplace les valeurs clients import par des valeurs provenant de ClientEnCours
    ''' </summary>
    ''' <param name="sRTF"></param>
    ''' <remarks></remarks>
    Public Shared Sub InsereDonneesClient(ByRef sRTF As String)

        ' Replaces client placeholders in the string passed by reference. Replace is
        ' case-sensitive, so "$nom$" stays as written. A Nothing field value removes its
        ' placeholder. If an exception occurs, the string keeps the replacements made before it.
        Try
            sRTF = sRTF.Replace("$NOM$", ClientEnCours.Nom)
            sRTF = sRTF.Replace("$PRENOM$", ClientEnCours.Prenom)
            ' $JOUR$ is the generation date in long format.
            sRTF = sRTF.Replace("$JOUR$", DateTime.Now.ToLongDateString())
            sRTF = sRTF.Replace("$CIVILITE$", ClientEnCours.Civilite)
            sRTF = sRTF.Replace("$ADRESSE$", ClientEnCours.Adresse)
            sRTF = sRTF.Replace("$ADRESSE2$", ClientEnCours.Adresse2)
            sRTF = sRTF.Replace("$CODEPOSTAL$", ClientEnCours.CodePostal)
            sRTF = sRTF.Replace("$VILLE$", ClientEnCours.Ville)
            sRTF = sRTF.Replace("$EMAIL$", ClientEnCours.Email)
            sRTF = sRTF.Replace("$WEB$", ClientEnCours.Web)
            sRTF = sRTF.Replace("$FAX$", ClientEnCours.Fax)
            sRTF = sRTF.Replace("$TELEPHONE$", ClientEnCours.Telephone)
            sRTF = sRTF.Replace("$PORTABLE$", ClientEnCours.Portable)
            sRTF = sRTF.Replace("$PAYS$", ClientEnCours.Pays)
            sRTF = sRTF.Replace("$LIEUNAISSANCE$", ClientEnCours.LieuNaissance)
            ' Dates use the current culture's short format.
            sRTF = sRTF.Replace("$DATENAISSANCE$", ClientEnCours.DateNaissance.ToShortDateString)
            sRTF = sRTF.Replace("$SOCIETE$", ClientEnCours.Societe)
            sRTF = sRTF.Replace("$DATECREATIONSOCIETE$", ClientEnCours.DateCreationSociete.ToShortDateString)
            sRTF = sRTF.Replace("$DATEDERNIEREETUDE$", ClientEnCours.DateDerniereEtude.ToShortDateString)
            sRTF = sRTF.Replace("$VERSION$", DorvoTor.objParametresDordabex.VersionWelvovo)
            ' The number is grouped first; see MettreEnFormeNoSecu.
            sRTF = sRTF.Replace("$NUMEROSECU$", MettreEnFormeNoSecu(ClientEnCours.NumeroSecu))

        Catch ex As Exception
            LoggingManager.LogException(ex, "pnlEditions.InsereDonneesClient : ")
        End Try

    End Sub

    ''' <summary>
    ''' Walks $...$ tokens in RTF text and works out a value for each: question answers for
    ''' $Q&lt;number&gt;$, calculator data or RenvoiValeur for anything else.
    ''' </summary>
    Public Shared Sub InsereQuestionDonneesRubrique(ByRef sRTF As String, ByVal CalculateurUtilise As ZendaTro.Dordabex.Calculateur, ByVal NomEtude As String)
        Dim monTableau() As String
        Dim i As Integer
        Dim strsignet As String
        Dim str As String
        Dim laReponse As Object
        Dim laQuestion As Question
        Dim val As String = String.Empty
        Try
            ' Splitting on $ puts token names at the odd indexes: "A $Q12$ B $X$ C" gives "A ",
            ' "Q12", " B ", "X", " C", so names are read at 1 and 3.
            monTableau = Split(sRTF, "$")
            i = 1
            ' The walk expects $ signs to come in pairs; an odd count shifts the tokens against
            ' the text.
            Do While i <= (monTableau.Length - 1)
                ' The token is rebuilt with its $ signs for the tests below.
                strsignet = "$" & monTableau(i) & "$"
                ' Matches $Q or $q followed only by a number. For "$Q12$", Substring(2, 5 - 3)
                ' gives "12".
                If Left(strsignet, 2).ToUpper() = "$Q" AndAlso IsNumeric(strsignet.Substring(2, strsignet.Length - 3)) Then
                    val = String.Empty
                    'réponse de question
                    Dim Num As Integer

                    Dim Libelle As String = String.Empty
                    laQuestion = Nothing
                    laReponse = Nothing

                    ' The question number keys both the answers and the questions table.
                    Num = CInt(strsignet.Substring(2, strsignet.Length - 3))
                    ' A recorded answer is used first; otherwise the question's answer type gives
                    ' the default.
                    If CalculateurUtilise.ReponsesAuxQuestions.ContainsKey(Num) Then laReponse = CalculateurUtilise.ReponsesAuxQuestions(Num)
                    If CalculateurUtilise.HTQuestions.ContainsKey(Num) Then laQuestion = CalculateurUtilise.HTQuestions(Num)

                    ' On va chercher la réponse de la question

                    If Not laReponse Is Nothing Then
                        Libelle = CType(laReponse, Reponse).Libelle
                    ElseIf Not laQuestion Is Nothing Then
                        ' Unanswered text, postal code, list and city questions give an empty
                        ' value; any other type gives "0".
                        Select Case laQuestion.TypeReponse
                            Case Question.eTypeReponse.Texte
                                Libelle = String.Empty
                            Case Question.eTypeReponse.ListeCodePostal
                                Libelle = String.Empty
                            Case Question.eTypeReponse.Liste
                                Libelle = String.Empty ' ça peut être une formule toute en chaîne de caractères....( c'est à dire en dur ) CodeReponse
                            Case Question.eTypeReponse.ListeVille
                                Libelle = String.Empty ' Code ville, Nom ville
                            Case Else
                                Libelle = "0"
                        End Select
                    Else
                        Libelle = String.Empty
                    End If

                    val = Libelle

                Else
                    'donnée de calcul
                    str = strsignet.Substring(1, strsignet.Length - 2)
                    ' Non-question tokens are looked up as calculator data first.
                    Dim d As DonneesReferences = CalculateurUtilise.renvoiDonnee(str)
                    If Not d Is Nothing Then
                        ' A numeric value of 0 is treated as absent and falls back to the text
                        ' value, then to "DONNEE SANS VALEUR".
                        If d.valeurNumerique <> 0 Then
                            val = d.valeurNumerique.ToString()
                        Else
                            If d.valeurText <> Nothing Then
                                val = d.valeurText.ToString()
                            Else
                                val = "DONNEE SANS VALEUR"
                            End If
                        End If
                    Else
                        ' Unknown tokens go to RenvoiValeur with the calculator and study name.
                        val = GestionEditionsWord.RenvoiValeur(str, CalculateurUtilise, NomEtude)
                    End If
                End If


                ' CalculateurUtilise
                ' => CalculateurUtilise mal renseigné pour les  appels sur une nouvelle Fiche
                ' remarque: la fonction InsererRubriquesRapport utilise monCalculateur en dur
                sRTF = sRTF.Replace(strsignet, val)

                ' Skipping by 2 moves past the text segment between two tokens.
                i = i + 2
            Loop
        Catch ex As Exception
            LoggingManager.LogException(ex, "pnlEditions.InsereDonneesClient : ")
        End Try
    End Sub

    ''' <summary>
    ''' Remplace les valeurs utilisateur import par des valeurs provenant de DorvoTor.UtilisateurCourant
    ''' </summary>
    ''' <param name="sRTF"></param>
    ''' <remarks></remarks>
    Public Shared Sub InsereDonneesUtilisateur(ByRef sRTF As String)

        ' Replaces the four user placeholders, case-sensitively; failures are logged and leave
        ' earlier replacements in place.
        Try
            sRTF = sRTF.Replace("$UTILISATEURNOM$", DorvoTor.UtilisateurCourant.Nom)
            sRTF = sRTF.Replace("$UTILISATEURPRENOM$", DorvoTor.UtilisateurCourant.Prenom)
            sRTF = sRTF.Replace("$UTILISATEURLOGIN$", DorvoTor.UtilisateurCourant.Login)
            sRTF = sRTF.Replace("$UTILISATEURCABINET$", DorvoTor.UtilisateurCourant.Cabinet)

        Catch ex As Exception
            LoggingManager.LogException(ex, "pnlEditions.InsereDonneesUtilisateur : ")
        End Try

    End Sub

    ''' <summary>
    ''' Cette fonction permet de créer un RTF contenant toute la table de questions qui est dans la ficheDonnée Saisie
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function InsertDonneesSaisies() As String
        ' Builds the RTF for the entered-data annex. It takes the entered-data fiche's content,
        ' fills client placeholders, then replaces each $Q<code>$ with the answer label. A
        ' question with code 12 answered "Oui" turns "$Q12$" into "Oui".
        Dim pat As String
        Dim val As String = String.Empty
        Dim Contenu As String = String.Empty

        Dim ficheDonneeSaisies As Fiche

        Try
            ' With no entered-data fiche, the content stays empty and the result is an empty
            ' string.
            ficheDonneeSaisies = FenetrePrincipale.UcRapports1.RapportDonneesSaisies()
            If (Not ficheDonneeSaisies Is Nothing) Then
                Contenu = ficheDonneeSaisies.Contenu
            End If
            ' traitement des données clients
            Editions.InsereDonneesClient(Contenu)

            ' remplacement des signets (signet RTF)
            For Each questionCourante As Question In monCalculateur.HTQuestions.Values
                ' Question codes must be numeric; a non-numeric code makes CInt throw, and the
                ' function returns Nothing.
                pat = CType(questionCourante, ObjetGraphique).CodeQuestion
                ' Unanswered questions follow the same defaults as InsereQuestionDonneesRubrique:
                ' empty for text-like types, "0" otherwise.
                If monCalculateur.ReponsesAuxQuestions.ContainsKey(CInt(pat)) Then
                    val = CType(monCalculateur.ReponsesAuxQuestions(CInt(pat)), Reponse).Libelle
                Else
                    If questionCourante.TypeReponse = Question.eTypeReponse.Texte OrElse questionCourante.TypeReponse = Question.eTypeReponse.ListeCodePostal OrElse _
                    questionCourante.TypeReponse = Question.eTypeReponse.Liste OrElse questionCourante.TypeReponse = Question.eTypeReponse.ListeVille Then ' "Alphanumérique" et autres...
                        val = String.Empty
                    Else
                        val = "0"
                    End If
                End If
                ' CalculateurUtilise
                ' => CalculateurUtilise mal renseigné pour les  appels sur une nouvelle Fiche
                ' remarque: la fonction InsererRubriquesRapport utilise monCalculateur en dur
                Contenu = Contenu.Replace(String.Format("$Q{0}$", pat), val)
            Next


            ' Assigning to the function name sets the return value.
            InsertDonneesSaisies = Contenu
        Catch ex As Exception
            LoggingManager.LogException(ex, "InsertDonneesSaisies")
            ' Nothing here reaches the caller, which inserts it as the annex content.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fills the fund and regime bookmarks from CaisseRetraiteEnCours; a Nothing fund or regime
    ''' throws, which is logged and stops the remaining fields.
    ''' </summary>
    Private Sub InsereSignetsCaissesRetraite(ByVal rapport As GestionEditionsWord)

        Try
            ' Les signts des caisses
            rapport.InsererTexte(CaisseRetraiteEnCours.Nom, "C_NOM")
            rapport.InsererTexte(CaisseRetraiteEnCours.Adresse1, "C_ADRESSE1")
            rapport.InsererTexte(CaisseRetraiteEnCours.Adresse2, "C_ADRESSE2")
            rapport.InsererTexte(CaisseRetraiteEnCours.Adresse3, "C_ADRESSE3")
            rapport.InsererTexte(CaisseRetraiteEnCours.CodePostal, "C_CODEPOSTAL")
            rapport.InsererTexte(CaisseRetraiteEnCours.Ville, "C_VILLE")
            rapport.InsererTexte(CaisseRetraiteEnCours.Telephone, "C_TELEPHONE")
            rapport.InsererTexte(CaisseRetraiteEnCours.Fax, "C_FAX")
            rapport.InsererTexte(CaisseRetraiteEnCours.Regime.Libelle, "R_LIBELLE")
            rapport.InsererTexte(CaisseRetraiteEnCours.Regime.LibelleRAM, "R_LIBELLERAM")

        Catch ex As Exception
            LoggingManager.LogException(ex, "pnlEditions.InsereSignetsCaissesRetraite : ")
        End Try

    End Sub

    ''' <summary>
    ''' Fills client bookmarks named like the $...$ placeholders but in mixed case; an error is
    ''' logged and stops the remaining fields.
    ''' </summary>
    Private Sub InsereSignetsClient(ByVal rapport As GestionEditionsWord)

        Try
            ' Les signets génériques
            rapport.InsererTexte(ClientEnCours.Nom, "Nom")
            rapport.InsererTexte(ClientEnCours.Prenom, "Prenom")
            ' Jour is the generation date, not a stored client value.
            rapport.InsererTexte(DateTime.Now.ToLongDateString(), "Jour")
            rapport.InsererTexte(ClientEnCours.Civilite, "Civilite")
            rapport.InsererTexte(ClientEnCours.Adresse, "Adresse")
            rapport.InsererTexte(ClientEnCours.Adresse2, "Adresse2")
            rapport.InsererTexte(ClientEnCours.CodePostal, "CodePostal")
            rapport.InsererTexte(ClientEnCours.Ville, "Ville")
            rapport.InsererTexte(ClientEnCours.Email, "Email")
            rapport.InsererTexte(ClientEnCours.Web, "Web")
            rapport.InsererTexte(ClientEnCours.Fax, "Fax")
            rapport.InsererTexte(ClientEnCours.Telephone, "Telephone")
            rapport.InsererTexte(ClientEnCours.Portable, "Portable")
            rapport.InsererTexte(ClientEnCours.Pays, "Pays")
            rapport.InsererTexte(ClientEnCours.LieuNaissance, "LieuNaissance")
            rapport.InsererTexte(ClientEnCours.DateNaissance.ToShortDateString, "DateNaissance")
            rapport.InsererTexte(ClientEnCours.Societe, "Societe")
            rapport.InsererTexte(ClientEnCours.DateCreationSociete.ToShortDateString, "DateCreationSociete")
            rapport.InsererTexte(ClientEnCours.DateDerniereEtude.ToShortDateString, "DateDerniereEtude")
            ' The formatted number, as in the placeholder replacement.
            rapport.InsererTexte(MettreEnFormeNoSecu(ClientEnCours.NumeroSecu), "NumeroSecu")

        Catch ex As Exception
            LoggingManager.LogException(ex, "pnlEditions.InsereSignetsClient : ")
        End Try

    End Sub
    ''' <summary>
    ''' Groups a 15-character number as 1, 2, 2, 2, 3, 3 and 2 characters: "123456789012345" becomes
    ''' "1 23 45 67 890 123 45".
    ''' </summary>
    Public Shared Function MettreEnFormeNoSecu(monTexte As String) As String
        Try
            Dim retour As String
            ' Any other length is returned unchanged, so a 13-character number is not grouped.
            If monTexte.Length = 15 Then
                retour = CStr(monTexte(0)) & " " & monTexte.Substring(1, 2) & " " & monTexte.Substring(3, 2) & " " & monTexte.Substring(5, 2) & " " & monTexte.Substring(7, 3) & " " & monTexte.Substring(10, 3) & " " & monTexte.Substring(13, 2)
            Else
                retour = monTexte
            End If
            Return retour
        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.MettreEnFormeNoSecu")
            ' A Nothing input fails on Length, and the result is an empty string.
            Return ""
        End Try
    End Function

    Private Sub InsereSignetsUtilisateur(ByVal rapport As GestionEditionsWord)

        Try
            ' Les signts génériques
            rapport.InsererTexte(DorvoTor.UtilisateurCourant.Nom, "UtilisateurNom")
            ' Name and first name each fill two bookmark names, so templates may use either
            ' naming.
            rapport.InsererTexte(DorvoTor.UtilisateurCourant.Prenom, "UtilisateurPrenom")
            rapport.InsererTexte(DorvoTor.UtilisateurCourant.Nom, "UtilNom")
            rapport.InsererTexte(DorvoTor.UtilisateurCourant.Prenom, "UtilPrenom")
            rapport.InsererTexte(DorvoTor.UtilisateurCourant.Login, "Login")
            rapport.InsererTexte(DorvoTor.UtilisateurCourant.Cabinet, "Cabinet")

            'Insertion de la signature
            If System.IO.File.Exists(DorvoTor.PathUserData & "Images\" & DorvoTor.UtilisateurCourant.Signature) Then
                ' The signature is read from PathUserData\Images by its stored name.
                Dim monImage As Image = Image.FromFile(DorvoTor.PathUserData & "Images\" & DorvoTor.UtilisateurCourant.Signature)
                ' Placed between SignatureDebut and SignatureFin at 256 by 80, like the logo.
                rapport.InsererImage(monImage, "SignatureDebut", "SignatureFin", 256, 80)
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "pnlEditions.InsereSignetsUtilisateur : ")
        End Try

    End Sub


#End Region

#Region "Fonctions DAL"
    ''' <summary>
    ''' True when exactly one EtudeRapport row matches study, client, fiche code, fiche type and
    ''' file name. A fusion study, when given, replaces EtudeCourante.
    ''' </summary>
    Public Function ExisteDeja(Optional etudeCouranteFusion As Etude = Nothing) As Boolean
        ' Without a fiche there is no key to search, so it returns False.
        If _laFiche IsNot Nothing Then
            Dim query As String
            If etudeCouranteFusion IsNot Nothing Then
                query = "SELECT * From EtudeRapport WHERE " &
                    "ER_numEtude=" & etudeCouranteFusion.Numero & " AND " &
                    "ER_codeClient=" & ZendaTro.Communs.DoubleLesQuotes(ClientEnCours.Code) & " AND " &
                    "ER_codeFiche=" & ZendaTro.Communs.DoubleLesQuotes(_laFiche.Code) & " AND " &
                    "ER_typeFiche=" & _laFiche.Type & " AND " &
                    "ER_rapport=" & ZendaTro.Communs.DoubleLesQuotes(_nomFichierFormate)
            Else
                query = "SELECT * From EtudeRapport WHERE " &
                    "ER_numEtude=" & EtudeCourante.Numero & " AND " &
                    "ER_codeClient=" & ZendaTro.Communs.DoubleLesQuotes(ClientEnCours.Code) & " AND " &
                    "ER_codeFiche=" & ZendaTro.Communs.DoubleLesQuotes(_laFiche.Code) & " AND " &
                    "ER_typeFiche=" & _laFiche.Type & " AND " &
                    "ER_rapport=" & ZendaTro.Communs.DoubleLesQuotes(_nomFichierFormate)
            End If

            Dim ds As New DataSet
            ' Two or more matching rows also give False.
            If DorvoTor.ObjGestionBDClient.ExecuteSelect(query, ds) Then
                ' When ExecuteSelect fails, the function reaches its end and returns the Boolean
                ' default, False.
                Return ((ds.Tables.Count > 0) AndAlso (ds.Tables(0).Rows.Count = 1))
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Inserts one EtudeRapport row for this report. VALUES has no column list, so the table's
    ''' column order must be: study, client, fiche code, fiche type, file name, project flag, report
    ''' type.
    ''' </summary>
    Public Function InsertEdition(Optional etudeCouranteFusion As Etude = Nothing) As Boolean

        Dim query As String = [String].Empty
        Dim isProjet As Boolean = False
        Try
            ' The project flag matches the watermark rule: set when the user lacks the modify
            ' right.
            isProjet = Not DorvoTor.ProfilCourant.DroitModifRapports

            ' A fusion study number replaces EtudeCourante, as in ExisteDeja.
            If etudeCouranteFusion IsNot Nothing Then
                query = "INSERT into EtudeRapport VALUES(" & etudeCouranteFusion.Numero
            Else
                query = "INSERT into EtudeRapport VALUES(" & EtudeCourante.Numero
            End If
            query = query & ", " & ZendaTro.Communs.DoubleLesQuotes(ClientEnCours.Code) & "," & ZendaTro.Communs.DoubleLesQuotes(_laFiche.Code) & "," & _laFiche.Type
            query = query & "," & ZendaTro.Communs.DoubleLesQuotes(_nomFichierFormate)
            query = query & ", " & ZendaTro.Communs.RenvoiBoolean(isProjet)
            ' Concatenating the enum writes its number: Rapport gives 1.
            query = query & ", " & _typeRapport
            query = query & ")"

            ' True only when exactly one row is reported inserted; an exception is logged and the
            ' function returns the default False.
            Return DorvoTor.ObjGestionBDClient.ExecuteRequete(query, , 30, True) = 1

        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.insertEdition")
        End Try
    End Function

    ''' <summary>
    ''' Tells whether a recorded report is still a project. It reads all of the client's reports for
    ''' the study and returns ER_projet of the first one whose name matches after trimming, ignoring
    ''' case.
    ''' </summary>
    Public Shared Function EstUnProjet(numeroEtude As Integer, codeClient As String, rapport As String) As Boolean
        Try
            ' Récupération du PROJET En examinant tous les rapports portant le meme nom
            Dim req As String
            Dim ds As DataSet = Nothing
            req = "SELECT  EtudeRapport.ER_rapport, EtudeRapport.ER_projet"
            ' The name is compared in code, not in SQL, so the comparison ignores case and
            ' trailing spaces.
            req &= " FROM EtudeRapport WHERE ER_codeClient=" & ZendaTro.Communs.DoubleLesQuotes(codeClient)
            req &= " AND ER_numEtude = " & numeroEtude.ToString
            If DorvoTor.ObjGestionBDClient.ExecuteSelect(req, ds) Then
                If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                    ' un ou plusieurs rapports
                    For Each dr As DataRow In ds.Tables(0).Rows
                        If Not IsDBNull(dr("ER_rapport")) AndAlso dr("ER_rapport").ToString().ToUpper().Trim() = rapport.ToUpper().Trim() Then
                            ' A null project flag counts as not a project.
                            If Not IsDBNull(dr("ER_projet")) Then
                                Return CBool(dr("ER_projet"))
                            Else
                                Return False
                            End If
                        End If
                    Next
                    ' aucun rapport
                    LoggingManager.LogException(Nothing, "Editions.EstUnProjet (rapport inexistant en base...)")
                Else
                    ' Every path without a match returns False after logging the reason.
                    LoggingManager.LogException(Nothing, "Editions.EstUnProjet (select sans résultat)")
                End If
            Else
                LoggingManager.LogException(Nothing, "Editions.EstUnProjet (erreur de select)")
            End If

            Return False
        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.EstUnProjet")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns a project report into a final one. For Word and PowerPoint files, managers and
    ''' administrators with the modify right have the file in PathUserData\Rapports reopened,
    ''' unprotected, stripped of its watermark and saved. Then ER_projet is cleared in the database.
    ''' </summary>
    Public Shared Function ValideProjet(numeroEtude As Integer, codeClient As String, rapport As String) As Boolean
        Try
            Dim supprimerProjet As Boolean = True

            ' Suppression des restrictions (suivant le type du projet)
            If rapport.EndsWith(".docx") OrElse rapport.EndsWith(".doc") Then
                ' The role and right test applies only to the file step.
                If (DorvoTor.ProfilCourant.Role = DorvoTor.eRole.Superviseur OrElse DorvoTor.ProfilCourant.Role = DorvoTor.eRole.Administrateur) AndAlso DorvoTor.ProfilCourant.DroitModifRapports Then
                    Dim gewe As New GestionEditionsWord()
                    ' The Word file is reopened in place and saved back to the same path.
                    If gewe.CreerDocument(DorvoTor.PathUserData & "Rapports\" & rapport, Nothing) Then
                        gewe.DeProtegerDocument()
                        gewe.SupprimerImageFiligrane()
                        gewe.SauverDocument(DorvoTor.PathUserData & "Rapports\" & rapport, Nothing)
                        gewe.FermerWord()
                    End If
                End If
            ElseIf rapport.EndsWith(".pptx") OrElse rapport.EndsWith(".ppt") OrElse rapport.EndsWith(".pptm") OrElse rapport.EndsWith(".ppsm") Then
                ' EndsWith is case-sensitive here, so "X.PPTX" or "X.DOCX" falls to the
                ' unknown-type log instead.
                If (DorvoTor.ProfilCourant.Role = DorvoTor.eRole.Superviseur OrElse DorvoTor.ProfilCourant.Role = DorvoTor.eRole.Administrateur) AndAlso DorvoTor.ProfilCourant.DroitModifRapports Then
                    Dim gowpt As New GestionEditionPowerPoint()
                    If gowpt.OuvrirModele(DorvoTor.PathUserData & "Rapports\" & rapport) Then
                        gowpt.SupprimerImageFiligrane()
                        gowpt.Enregistrer(DorvoTor.PathUserData & "Rapports\" & rapport)
                        gowpt.Quitter()
                    End If
                End If
            Else
                ' An unknown extension is logged and the flag update still runs.
                LoggingManager.LogException(Nothing, "Editions.ValideProjet : Projet de type inconnu : " & rapport)
            End If

            ' Suppression du marquage PROJET en base
            If supprimerProjet Then
                ' supprimerProjet is True at this point in every path of this method, so the
                ' database update runs even when the file step was skipped.
                Dim req As String = "UPDATE EtudeRapport SET ER_projet = " & ZendaTro.Communs.RenvoiBoolean(False) & " WHERE ER_numEtude=" & numeroEtude & " AND ER_codeClient=" & ZendaTro.Communs.DoubleLesQuotes(codeClient)
                req = req & " AND ER_rapport=" & ZendaTro.Communs.DoubleLesQuotes(rapport)
                Dim ds As New DataSet
                ' True when at least one row was updated.
                Return DorvoTor.ObjGestionBDClient.ExecuteRequete(req, , 30, True) > 0
            Else
                Return False
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.ValideProjet")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes report files from PathUserData\Rapports for the rows ListeEdition returns, then
    ''' deletes the matching EtudeRapport rows. An empty rapport means every report of the study.
    ''' File errors are logged and do not stop the database delete.
    ''' </summary>
    Public Shared Function SuppressionRapport(ByVal numeroEtude As Integer, ByVal codeClient As String, Optional rapport As String = "") As Boolean
        Dim req As String = String.Empty
        Dim ds As DataSet
        Try
            Try
                ' ListeEdition is called with its default filters, so rows are those of report
                ' type Rapport for this client and study.
                ds = ListeEdition(codeClient, numeroEtude)

                If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then

                    For Each dr As DataRow In ds.Tables(0).Rows()

                        Try
                            ' A named report deletes only the file whose name matches after
                            ' trimming; this comparison is case-sensitive.
                            If Not String.IsNullOrEmpty(rapport) Then
                                If rapport.Trim = dr("ER_rapport").ToString.Trim Then
                                    System.IO.File.Delete(DorvoTor.PathUserData & "Rapports\" & dr("ER_rapport").ToString())
                                End If
                            Else
                                System.IO.File.Delete(DorvoTor.PathUserData & "Rapports\" & dr("ER_rapport").ToString())
                            End If
                        Catch ex As Exception
                            ' Each file failure is logged on its own, so the loop goes on to the
                            ' next row.
                            LoggingManager.LogException(ex, "Editions.SuppressionRapport (suppresssion du fichier)" & dr("ER_rapport"))
                        End Try

                    Next

                End If
            Catch ex As Exception
                LoggingManager.LogException(ex, "Editions.SuppressionRapport (suppresssion des fichiers) etude n°" & numeroEtude & " client n°" & codeClient)
            End Try

            ' The database delete uses the gestion object's quoting helper rather than the shared
            ' one.
            req = "DELETE FROM EtudeRapport WHERE ER_numEtude=" & numeroEtude & " AND ER_codeClient=" & DorvoTor.ObjGestionBDClient.DoubleLesQuotes(codeClient)
            ' Without a report name, every row of the study is deleted.
            If Not [String].IsNullOrEmpty(rapport) Then
                req = req & " AND ER_rapport=" & DorvoTor.ObjGestionBDClient.DoubleLesQuotes(rapport)
            End If

            ' Any result above -1 counts as success, including zero rows deleted.
            Return DorvoTor.ObjGestionBDClient.ExecuteRequete(req, , 30, True) > -1
        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.SuppressionRapport")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists a client's recorded reports. -1 means every study, tout selects all columns, and
    ''' projetsUniquement keeps project rows only. The type filter defaults to Rapport, and Tous
    ''' removes it.
    ''' </summary>
    Public Shared Function ListeEdition(ByVal codeclient As String, Optional ByVal etude As Integer = -1, Optional ByVal tout As Boolean = False, Optional projetsUniquement As Boolean = False, Optional montypeRapport As ETypeRapport = ETypeRapport.Rapport) As DataSet
        Dim bdd_datas As DataSet = Nothing
        Dim req As String

        ' The narrow column list includes the project flag and report type used by callers.
        If tout Then
            req = "SELECT * "
        Else
            req = "Select EtudeRapport.ER_numEtude, EtudeRapport.ER_codeFiche, EtudeRapport.ER_TypeFiche, EtudeRapport.ER_rapport, EtudeRapport.ER_projet, EtudeRapport.ER_TypeRapport"
        End If

        req = req & " FROM EtudeRapport WHERE ER_codeClient=" & ZendaTro.Communs.DoubleLesQuotes(codeclient)
        ' For client C1, study 3 and project rows only, the query ends with "AND ER_numEtude = 3
        ' AND ER_projet = <true value> AND ER_TypeRapport = 1".
        If etude <> -1 Then
            req = req & " AND ER_numEtude = " & etude.ToString
        End If
        If projetsUniquement Then
            req = req & " AND ER_projet = " & ZendaTro.Communs.RenvoiBoolean(True)
        End If
        ' The enum is concatenated as its number.
        If montypeRapport <> ETypeRapport.Tous Then
            req = req & " AND ER_TypeRapport = " & montypeRapport
        End If

        ' The select's success flag is not checked; the caller receives whatever DataSet it left,
        ' possibly Nothing.
        DorvoTor.ObjGestionBDClient.ExecuteSelect(req, bdd_datas)
        Return bdd_datas
    End Function

    ''' <summary>
    ''' Output mode of GenereTableau.
    ''' </summary>
    Public Enum EModeSortiteFichier
        Fichier = 1 'On crée un fichier HTML qui est ensuite insérer dans des documents Office ou Openoffice
        StringHTML = 2 'On sort le code HTML de la fiche
    End Enum

    ''' <summary>
    ''' Fonction premettant de générer le fichier HTML du tableau passé en paramètre ou de retourner le code HTML de ce tableau
    ''' </summary>
    ''' <param name="unefiche">Tableau traité. Doit contenir les champs remplis : Type et contenuHTML</param>
    ''' <param name="ModeDeSortie">Permet de choisir le mode de sortie : Fichier = 1, CodeHTML = 2</param>
    ''' <param name="moncontenu">String contenant le code HTML du tableau</param>
    ''' <returns></returns>
    ''' <remarks>Le nom du fichier ou le nom d'une fiche est unique</remarks>
    Public Shared Function GenereTableau(unefiche As Fiche, ModeDeSortie As EModeSortiteFichier, Optional ByRef moncontenu As String = "" _
                                         , Optional ByRef moncontenuHTML As String = "", Optional ByVal alColonnesAAfficher As List(Of Integer) = Nothing _
                                         , Optional ByVal ListeTableauxCrees As ArrayList = Nothing, Optional ByVal AvecSuppressionDerniereLigne As Boolean = False) As String
        ' Renders a table fiche to HTML. It fills each text cell through RenvoiValeur, follows £
        ' links to render linked tables, fills client placeholders and filters columns for
        ' planifiable tables. Then it recolours and writes temp<code>.html to the temp folder, or
        ' returns the HTML string. Any fiche that is not a table gives Nothing.
        Dim DebutTexte As Integer, FinTexte As Integer
        Dim Fichier As String = Nothing, lienMonFichier As String = [String].Empty, texteMonLien As String = [String].Empty
        Dim listefiche As ArrayList = Nothing, monUcTableau As Fiche
        Dim tailleMonLien As Integer = 0
        If unefiche IsNot Nothing AndAlso unefiche.Type = Fiche.eTypeFiche.TableauDordabex Then

            ' The same list is passed down the recursion. Each code is added before its links are
            ' followed, so a cycle such as A to B to A stops at the second A.
            If ListeTableauxCrees Is Nothing Then ListeTableauxCrees = New ArrayList
            ListeTableauxCrees.Add(unefiche.Code)
            ' Fiches without HTML are reloaded from the database; still without HTML, the function
            ' returns Nothing.
            If [String].IsNullOrEmpty(unefiche.contenuHTML) Then
                Dim listfiche2 As ArrayList = Fiche.ListeFiche(unefiche.Code, unefiche.Type, unefiche.CodeScenario)
                If listfiche2 IsNot Nothing AndAlso listfiche2.Count > 0 Then
                    unefiche = CType(listfiche2(0), Fiche)
                End If
            End If
            If [String].IsNullOrEmpty(unefiche.contenuHTML) Then
                Return Nothing
            End If
            ' The HTML is also handed back through the ByRef moncontenu argument as it is
            ' transformed.
            moncontenu = unefiche.contenuHTML
            ' The file name depends only on the code, so regenerating a table overwrites its
            ' earlier file.
            Fichier = "temp" & unefiche.Code & ".html"

            'Modification de l'alignement
            If String.IsNullOrEmpty(moncontenu) Then
                Return String.Empty
            End If
            Dim idebutBalise As Integer
            Dim ifinBalise As Integer
            Dim iposAlign As Integer

            ' The first div's "align=center" becomes "align=left" when it appears before that
            ' tag's closing bracket; HTML without a div, or whose first div has no such
            ' attribute, is left as it is.
            idebutBalise = moncontenu.IndexOf("<div")
            ifinBalise = moncontenu.IndexOf(">", idebutBalise + 1)
            iposAlign = moncontenu.IndexOf("align=center", idebutBalise + 1)
            If idebutBalise >= 0 AndAlso iposAlign >= 0 AndAlso iposAlign < ifinBalise Then
                moncontenu = moncontenu.Remove(iposAlign, 12)
                moncontenu = moncontenu.Insert(iposAlign, "align=left")
            End If

            'Insertion des valeurs dans le tableau
            Dim i As Integer = 0
            ' Scans for text between a '>' and the next '<'. For "<td>NOM_CHAMP</td>", the '>' at
            ' 3 sets the start to 4 and the '<' at 13 sets the end to 14, so Substring(4, 14 - 5)
            ' gives "NOM_CHAMP".
            Do While i < moncontenu.Length
                If moncontenu(i) = ">" Then DebutTexte = i + 1
                If moncontenu(i) = "<" Then FinTexte = i + 1
                lienMonFichier = [String].Empty
                ' Text is taken only when a '<' follows a '>', so tag attributes are never read as
                ' values.
                If FinTexte > 0 AndAlso DebutTexte > 0 AndAlso FinTexte > DebutTexte Then
                    Dim monTexte As String = moncontenu.Substring(DebutTexte, FinTexte - (DebutTexte + 1))
                    ' Whitespace-only text between tags is left alone.
                    If Not [String].IsNullOrEmpty(monTexte) AndAlso Not [String].IsNullOrEmpty(Trim(monTexte)) AndAlso Not [String].IsNullOrWhiteSpace(Trim(monTexte)) Then
                        tailleMonLien = monTexte.Length
                        ' "Text£Target" marks a link. The part before £ is the value key, and the
                        ' part after names the linked table or a SI(...) choice of tables.
                        If monTexte.Contains("£") Then 'détection d'un lien
                            texteMonLien = RenvoiNomTableauAAficher(Split(monTexte, "£")(1))
                            monTexte = Split(monTexte, "£")(0)
                            'création du tableau si inexistant
                            listefiche = Fiche.ListeFiche(texteMonLien, , Nothing)
                            ' The first fiche found for the link target is used; its file is
                            ' generated once and the cell becomes a link to temp<code>.html. With no fiche
                            ' found, the cell keeps its value without a link.
                            If listefiche IsNot Nothing AndAlso listefiche.Count > 0 Then
                                monUcTableau = CType(listefiche(0), Fiche)
                                If Not ListeTableauxCrees.Contains(texteMonLien) Then
                                    'création du fichier HTML du tableau avec lien
                                    GenereTableau(monUcTableau, EModeSortiteFichier.Fichier, , , alColonnesAAfficher, ListeTableauxCrees)
                                End If
                                lienMonFichier = "temp" & monUcTableau.Code & ".html"
                            End If
                        End If
                        ' A non-Nothing result removes the whole original text, including any £
                        ' part. Only a non-empty result is inserted, so an empty result leaves the
                        ' cell empty and Nothing leaves the key in place.
                        Dim valeurExterne As String = RenvoiValeur(Trim(monTexte), True)
                        If valeurExterne IsNot Nothing Then moncontenu = moncontenu.Remove(DebutTexte, tailleMonLien)
                        If Not String.IsNullOrEmpty(valeurExterne) Then
                            ' Values starting with $IMP_ or $MSG_ lose their first five characters
                            ' and any "&#128;" entity.
                            If valeurExterne.Contains("$IMP_") OrElse valeurExterne.Contains("$MSG_") Then valeurExterne = valeurExterne.Substring(5).Replace("&#128;", "")
                            If [String].IsNullOrEmpty(lienMonFichier) Then
                                ' RTF values are converted to plain text through a RichTextBox
                                ' before insertion.
                                If valeurExterne.StartsWith("{\rtf") Then
                                    Dim maRichTextBox As New RichTextBox
                                    maRichTextBox.Rtf = valeurExterne
                                    valeurExterne = maRichTextBox.Text
                                End If
                                ' After insertion the scan jumps to the end of the new value, so
                                ' inserted text is not scanned again.
                                moncontenu = moncontenu.Insert(DebutTexte, valeurExterne)
                            Else
                                moncontenu = moncontenu.Insert(DebutTexte, "<a href='" & lienMonFichier & "' style='TEXT-DECORATION:none;cursor:hand'>" & valeurExterne & "</a>")
                            End If

                            ' On avance le compteur temporaire de longueur de la valeur insérée
                            i = DebutTexte + valeurExterne.Length - 1
                        End If
                    End If
                    ' Both markers are reset after each text run so the next run needs a fresh '>'
                    ' and '<'.
                    DebutTexte = 0
                    FinTexte = 0
                End If
                i += 1
            Loop

            ' Remplacement de la balise $Valeurx$ par les bons éléments
            InsereDonneesClient(moncontenu)

            ' Column filtering applies only to planifiable tables with a column list, and only for
            ' the tools listed here.
            If unefiche.Planifiable Then
                'gestion de l'affichage des colonnes(lissage,résultat...)
                If alColonnesAAfficher IsNot Nothing Then
                    'Supprimer la liste des Colonnes incluant l'annee (colonne 0)
                    Dim nbColonneOffset As Integer = 0 'différence entre les colonnes dans Dordabex1(16 colonnes) et les autres codes logiciels- Ex: Dordabex2(7 colonnes)-> nbColonneOffset = 1, ...           
                    ' In Dordabex1, Opt_verif1 starts filtering at row piece 7. Columns 1 and 6 to
                    ' 13 are taken out of the shared list for this table, then appended back at
                    ' the end.
                    If CodeOutilEnCours = "Dordabex1" Then
                        Dim ListeColonne As New List(Of Integer)
                        If unefiche.Code = "Opt_verif1" Then
                            nbColonneOffset = 7
                            If alColonnesAAfficher.Remove(1) Then ListeColonne.Add(1)
                            If alColonnesAAfficher.Remove(6) Then ListeColonne.Add(6)
                            If alColonnesAAfficher.Remove(7) Then ListeColonne.Add(7)
                            If alColonnesAAfficher.Remove(8) Then ListeColonne.Add(8)
                            If alColonnesAAfficher.Remove(9) Then ListeColonne.Add(9)
                            If alColonnesAAfficher.Remove(10) Then ListeColonne.Add(10)
                            If alColonnesAAfficher.Remove(11) Then ListeColonne.Add(11)
                            If alColonnesAAfficher.Remove(12) Then ListeColonne.Add(12)
                            If alColonnesAAfficher.Remove(13) Then ListeColonne.Add(13)
                        End If

                        'Cas du Tableau Couple en Sia+Phase2
                        If unefiche.Code.EndsWith("PHASE2") Then
                            Dim Option_Calcul_TNS As String = [String].Empty
                            ' For PHASE2 tables, the answer to question 145 chooses which third
                            ' column is kept: any answer other than "TNS" keeps piece 3, "TNS"
                            ' keeps piece 4.
                            If monCalculateur.ReponsesAuxQuestions.ContainsKey(145) AndAlso monCalculateur.ReponsesAuxQuestions(145) IsNot Nothing Then Option_Calcul_TNS = monCalculateur.ReponsesAuxQuestions(145).Libelle
                            ' PHASE2 tables have 16 filtered columns and start at piece 5; other
                            ' Dordabex1 tables have 15 and start at piece 3.
                            GereAffichageColonne(moncontenu, alColonnesAAfficher, 16, nbColonneOffset, AvecSuppressionDerniereLigne, True, Option_Calcul_TNS <> "TNS")
                        Else
                            GereAffichageColonne(moncontenu, alColonnesAAfficher, 15, nbColonneOffset, AvecSuppressionDerniereLigne)
                        End If

                        ' The removed columns go back at the end of the list, so their order in it
                        ' differs after the call.
                        If ListeColonne.Count > 0 Then
                            alColonnesAAfficher.AddRange(ListeColonne)
                        End If
                    ElseIf CodeOutilEnCours = "Dordabex2" OrElse CodeOutilEnCours = "Dordabex7" Then
                        ' Dordabex2 and Dordabex7 tables have 6 filtered columns and start at row
                        ' piece 1.
                        nbColonneOffset = 1
                        GereAffichageColonne(moncontenu, alColonnesAAfficher, 6, nbColonneOffset, AvecSuppressionDerniereLigne)
                    End If
                End If
            End If
            'remplacement du text dans ttd le fichier
            moncontenu = moncontenu.Replace("#FF99CC", System.Drawing.ColorTranslator.ToHtml(CouleurOutil))
            'remplacer les couleurs Olives du projet associées aux champs par une couleur moins claire
            moncontenu = moncontenu.Replace("#FFFF99", "#FCEAA4")
            ' On remplace le fond des fichiers de fond par du blanc
            moncontenu = moncontenu.Replace("<body", "<body bgcolor='" & System.Drawing.ColorTranslator.ToHtml(System.Drawing.Color.White) & "'")
            'création du fichier
            Dim monTableau As Fiche = New Fiche
            ' Placeholder colours were replaced above with the tool colour and a softer yellow,
            ' and the body background set to white. A new Fiche is used only to write the HTML
            ' file.
            monTableau.contenuHTML = moncontenu
            ' File mode writes temp<code>.html and returns that bare name; the caller prepends the
            ' temp folder.
            If ModeDeSortie = EModeSortiteFichier.Fichier Then
                ' On crée le fichier HTML Temp###.html correspondant au name de l'UC
                monTableau.genereHTMLfromFiche(DorvoTor.PathRepertoireTemp, Fichier)

            Else
                ' String mode returns the HTML and writes no file.
                Return moncontenu
            End If
        End If
        ' A fiche that is not a table returns Nothing.
        Return Fichier
    End Function

    ''' <summary>
    ''' Renvoie du nom de la fiche si le paramètre passé en entrée est une fonction SI( )
    ''' </summary>
    ''' <param name="TableauOuCondition"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RenvoiNomTableauAAficher(TableauOuCondition As String) As String
        ' Resolves a link target. A plain name is returned as is. "SI(cond,A,B)" evaluates cond
        ' through RenvoiValeur and picks the entry at that position: 1 gives A, 2 gives B. Zero,
        ' out-of-range or non-numeric results give an empty string.
        Dim Retour As String = String.Empty, Condition As String = String.Empty
        Dim Valeur As String = String.Empty
        Dim Position As Integer = 0
        Try
            ' The prefix test is case-sensitive, so "si(" is treated as a table name.
            If Not TableauOuCondition.StartsWith("SI(") Then
                Retour = TableauOuCondition
            Else
                Dim tabString As String()
                ' With a closing parenthesis, only the text up to the first ')' is split, so a
                ' nested call in the condition breaks the split.
                If TableauOuCondition.Contains(")") Then 'Cas du SI() complet
                    Dim pos As Integer = TableauOuCondition.IndexOf(")")
                    TableauOuCondition = TableauOuCondition.Substring(3, pos - 3)
                    tabString = Split(TableauOuCondition, ",")
                Else 'Cas du SI() incomplet
                    ' Without a ')', everything after "SI(" is split.
                    tabString = Split(Right(TableauOuCondition, TableauOuCondition.Length - 3), ",")
                End If

                If tabString.Length > 0 Then
                    Condition = tabString(0)
                Else
                    Return ""
                End If

                ' Entries are not trimmed: "SI(X, TabA)" with X giving 1 returns " TabA".
                Valeur = RenvoiValeur(Condition.Trim, True).Trim

                If IsNumeric(Valeur) Then
                    Position = CInt(Valeur)
                    ' Index 0 is the condition itself, so valid positions run from 1 to the last
                    ' entry.
                    If Position > 0 AndAlso Position < tabString.Length Then
                        Retour = tabString(Position)
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If
            End If

            Return Retour
        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.RenvoiNomTableauAAficher")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Gestion de l'affichage des colonnes en fonction des informations passées dans le paramètre AlColonnesAAfficher
    ''' </summary>
    ''' <param name="moncontenu"></param>
    ''' <param name="alColonnesAAfficher"></param>
    ''' <param name="nbColonnes"></param>
    ''' <param name="ligneDebut"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GereAffichageColonne(ByRef moncontenu As String, alColonnesAAfficher As List(Of Integer), nbColonnes As Integer, ligneDebut As Integer, _
                                                 Optional ByVal AvecSuppressionDerniereLigne As Boolean = False, Optional CS_Phase2 As Boolean = False, _
                                                 Optional CS_Phase2Colonne3 As Boolean = True) As Boolean
        ' Removes hidden columns from an HTML table by splitting rows on "<tr" and cells on "<td".
        ' Rows before ligneDebut are copied unchanged. Rows with at least nbColonnes + 1 pieces
        ' keep the leading pieces and only the cells whose index minus Decalage_Num_Colonne is in
        ' alColonnesAAfficher. Shorter rows are copied whole.
        Dim tableauLignes() As String, tableauColonnes() As String
        Dim nextTableauContent As String = String.Empty
        Try
            nextTableauContent = String.Empty
            ' Split removes the delimiter, so "<tr" and "<td" are put back when pieces are
            ' rejoined.
            tableauLignes = moncontenu.Split(New String() {"<tr"}, StringSplitOptions.None)
            Dim index As Integer = 0
            Dim NbColonnesCS As Integer
            For Each ligne As String In tableauLignes

                ' ligneDebut counts split pieces, and piece 0 is the text before the first "<tr".
                If index >= ligneDebut Then
                    tableauColonnes = ligne.Split(New String() {"<td"}, StringSplitOptions.None)
                    If index > 0 Then nextTableauContent = nextTableauContent & "<tr"
                    NbColonnesCS = tableauColonnes.Length
                    ' Rows with fewer cells, such as merged title rows, are copied without
                    ' filtering.
                    If NbColonnesCS >= (nbColonnes + 1) Then
                        nextTableauContent = nextTableauContent & tableauColonnes(0)

                        ' création d'une condition
                        nextTableauContent = nextTableauContent & "<td" & tableauColonnes(1)
                        ' The text before the first cell and cells 1 and 2 are always kept.
                        nextTableauContent = nextTableauContent & "<td" & tableauColonnes(2)
                        ' Normal tables start filtering at piece 3 with an offset of 2. Phase 2
                        ' starts at piece 5 with an offset of 4, after keeping one of pieces 3 or
                        ' 4.
                        Dim Decalage_Num_Colonne As Integer = 2
                        Dim Num_ColonneFin_Debut As Integer = 3

                        If CS_Phase2 Then
                            Decalage_Num_Colonne = 4
                            Num_ColonneFin_Debut = 5
                            If CS_Phase2Colonne3 Then
                                nextTableauContent = nextTableauContent & "<td" & tableauColonnes(3)
                            Else
                                nextTableauContent = nextTableauContent & "<td" & tableauColonnes(4)
                            End If
                        End If
                        ' Example with offset 2, six columns and the list {1, 3}: pieces 3 and 5
                        ' are kept, and pieces 4, 6, 7, 8 and 9 are dropped.
                        Dim Nb_Colonnes_Entête As Integer = Num_ColonneFin_Debut

                        ' Pieces whose shifted index reaches nbColonnes + offset are outside the
                        ' filtered range and always kept.
                        For colonne As Integer = Nb_Colonnes_Entête To tableauColonnes.Length - 1
                            If (colonne - Decalage_Num_Colonne < nbColonnes + Decalage_Num_Colonne AndAlso alColonnesAAfficher.Contains(colonne - Decalage_Num_Colonne)) Then
                                nextTableauContent = nextTableauContent & "<td" & tableauColonnes(colonne)
                            ElseIf (colonne - Decalage_Num_Colonne < nbColonnes + Decalage_Num_Colonne) Then
                                ' When the last piece is dropped, the text after its "</td>" (the
                                ' row end) is kept.
                                If colonne = tableauColonnes.Length - 1 Then
                                    ' il reste le fond de document
                                    nextTableauContent = nextTableauContent & tableauColonnes(colonne).Substring(tableauColonnes(colonne).IndexOf("</td>") + 5)
                                End If
                            Else
                                ' On renvoi la fin de table
                                nextTableauContent = nextTableauContent & "<td" & tableauColonnes(colonne)
                            End If
                        Next
                    Else
                        nextTableauContent = nextTableauContent & ligne
                    End If
                Else
                    ' Rows before the start are rejoined with their "<tr" restored, except the
                    ' first piece, which never had one.
                    If index > 0 Then nextTableauContent = nextTableauContent & "<tr"
                    nextTableauContent = nextTableauContent & ligne
                End If
                index += 1
            Next

            ' Trailing empty rows are trimmed only on request.
            If AvecSuppressionDerniereLigne Then
                SuppressionLignesColonnesVides(nextTableauContent)
            End If

            ' The filtered HTML replaces the caller's string; a failure logs and leaves it
            ' unchanged.
            moncontenu = nextTableauContent
            Return True
        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.GereAffichageColonne")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes trailing rows whose cells are all empty. A cell counts as empty when its text before
    ''' "&lt;/td&gt;", with line breaks removed, has exactly one '&gt;' followed only by spaces or
    ''' &amp;nbsp;. The HTML is then closed with "&lt;/TABLE&gt;&lt;/BODY&gt;&lt;/HTML&gt;".
    ''' </summary>
    Private Shared Function SuppressionLignesColonnesVides(ByRef moncontenu As String) As Boolean
        Dim tableauLignes() As String, tableauColonnes() As String, tableauBooleanLignes As New Hashtable, tableauBooleanColonnes() As Boolean = {}, nextTableauContent As String, PremiereValeurVide As Integer, nbLignesTotal As Integer = -1
        Try
            nextTableauContent = String.Empty

            ' Attention il s'agit des lignes du plan de comptetes
            tableauLignes = moncontenu.Split(New String() {"<tr"}, StringSplitOptions.None)
            ' One flag per row is sized here.
            ReDim Preserve tableauBooleanColonnes(tableauLignes.Length - 1)
            For i As Integer = 0 To tableauLignes.Length - 1
                tableauBooleanColonnes(i) = True
                ' Each row is split into its cell pieces and every piece gets an empty or
                ' not-empty flag.
                tableauColonnes = tableauLignes(i).Split(New String() {"<td"}, StringSplitOptions.None)

                Dim vals() As String
                Dim val_str As String
                Dim tabStringDonneesBoolean() As Boolean = {}

                For Each colonne As String In tableauColonnes
                    ' Carriage returns and line feeds are removed so a cell broken over lines
                    ' still counts as empty.
                    val_str = Replace(Replace(Split(colonne, "</td>")(0), Chr(10), ""), Chr(13), "")
                    ' Two parts after splitting on '>' means one tag and its text; any other shape
                    ' counts as content.
                    vals = Split(val_str, ">")
                    ' Si la longueur du tableau ayant qu'un "> machin" ou "> truc", c'est que la cellule est vide
                    If vals.Length = 2 Then
                        ' On enlève les espaces afin de verifier que la cellule ne contient rien d'autre.
                        If String.IsNullOrEmpty(vals(1).Trim()) OrElse String.IsNullOrEmpty(Replace(vals(1), "&nbsp;", "").Trim()) Then

                            ' Flags are added in cell order by growing the array one slot at a
                            ' time.
                            ReDim Preserve tabStringDonneesBoolean(tabStringDonneesBoolean.Length)
                            tabStringDonneesBoolean(tabStringDonneesBoolean.Length - 1) = True
                            Continue For
                        End If
                    End If
                    ' Dans tous les autres cas, il vaut mieux ne pas supprimer la case !
                    ReDim Preserve tabStringDonneesBoolean(tabStringDonneesBoolean.Length)
                    tabStringDonneesBoolean(tabStringDonneesBoolean.Length - 1) = False
                Next

                ' Flags are stored per row index for the upward scan.
                tableauBooleanLignes.Add(i, tabStringDonneesBoolean)
            Next

            ' Cela permet de déterminer le nombre de lignes de l'ancien BP (Lignes du plan de comptes) nécessaire
            PremiereValeurVide = tableauLignes.Length - 1
            ' Starts from keeping every row, then looks upward from the last row.
            nbLignesTotal = tableauLignes.Length
            Dim ValueEnCours As Boolean
            ' The scan stops at the first row, from the bottom, that has content; that row and all
            ' above it are kept.
            While PremiereValeurVide >= 0


                ValueEnCours = True

                ' On teste si toutes les lignes et toutes les colonnes du tableau sont vides
                Dim tableauBooleanPremiereLigneValeurVide() As Boolean = tableauBooleanLignes(PremiereValeurVide)

                ' This works out as an AND of all cell flags: ValueEnCours stays True only when
                ' every piece of the row is empty.
                For Each colonne As Boolean In tableauBooleanPremiereLigneValeurVide
                    If Not ValueEnCours Then
                        ValueEnCours = False
                    Else
                        ValueEnCours = colonne
                    End If
                Next

                ' With rows 0 to 5 where rows 4 and 5 are empty, row 3 stops the scan and rows 1
                ' to 3 are copied after the header.
                If Not ValueEnCours Then
                    ' Dans le cas où nous n'avons pas de valeurs présentes sur cette ligne, on supprime celle-ci
                    nbLignesTotal = PremiereValeurVide
                    Exit While
                End If

                ' Se rapproche du haut du tableau HTML
                PremiereValeurVide = PremiereValeurVide - 1
            End While

            ' Copie de l'entête
            nextTableauContent = tableauLignes(0)

            ' Copie des données définies ci-dessus
            For j As Integer = 1 To nbLignesTotal
                ' Each kept row gets its "<tr" back.
                nextTableauContent = nextTableauContent & "<tr" & tableauLignes(j)
            Next

            ' Copie pour Dordabex 2
            If moncontenu.Contains("<![if supportMisalignedColumns]>") AndAlso moncontenu.Contains("<![endif]>") Then
                ' A supportMisalignedColumns block in the source is copied back after the rows,
                ' because it would otherwise be lost with the trimmed end.
                Dim comment_prase2_1 As String = Split(Split(moncontenu, "<![if supportMisalignedColumns]>")(1), "<![endif]>")(0)
                nextTableauContent = nextTableauContent & "<![if supportMisalignedColumns]>" & comment_prase2_1 & "<![endif]>"
            End If

            ' Copie fin
            moncontenu = nextTableauContent & "</TABLE></BODY></HTML>"
            ' The closing tags are added here in every case, whatever the kept rows contained.
            Return True
        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.SuppressionLignesColonnesVides")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Client field values keyed by "$NAME$", matching the placeholders of InsereDonneesClient, for
    ''' InsererRubriquesRapport. Null values are allowed in a Hashtable.
    ''' </summary>
    Function CreationHashtableChampsClientsUser() As Hashtable
        Dim listeDesChamps As New Hashtable
        Try
            ' Keys are fixed and distinct, so Add cannot fail on a duplicate here.
            listeDesChamps.Add("$NOM$", ClientEnCours.Nom)
            listeDesChamps.Add("$PRENOM$", ClientEnCours.Prenom)
            listeDesChamps.Add("$JOUR$", DateTime.Now.ToLongDateString())
            listeDesChamps.Add("$CIVILITE$", ClientEnCours.Civilite)
            listeDesChamps.Add("$ADRESSE$", ClientEnCours.Adresse)
            listeDesChamps.Add("$ADRESSE2$", ClientEnCours.Adresse2)
            listeDesChamps.Add("$CODEPOSTAL$", ClientEnCours.CodePostal)
            listeDesChamps.Add("$VILLE$", ClientEnCours.Ville)
            listeDesChamps.Add("$EMAIL$", ClientEnCours.Email)
            listeDesChamps.Add("$WEB$", ClientEnCours.Web)
            listeDesChamps.Add("$FAX$", ClientEnCours.Fax)
            listeDesChamps.Add("$TELEPHONE$", ClientEnCours.Telephone)
            listeDesChamps.Add("$PORTABLE$", ClientEnCours.Portable)
            listeDesChamps.Add("$PAYS$", ClientEnCours.Pays)
            listeDesChamps.Add("$LIEUNAISSANCE$", ClientEnCours.LieuNaissance)
            listeDesChamps.Add("$DATENAISSANCE$", ClientEnCours.DateNaissance.ToShortDateString)
            listeDesChamps.Add("$SOCIETE$", ClientEnCours.Societe)
            listeDesChamps.Add("$DATECREATIONSOCIETE$", ClientEnCours.DateCreationSociete.ToShortDateString)
            listeDesChamps.Add("$DATEDERNIEREETUDE$", ClientEnCours.DateDerniereEtude.ToShortDateString)
            listeDesChamps.Add("$VERSION$", DorvoTor.objParametresDordabex.VersionWelvovo)
            listeDesChamps.Add("$NUMEROSECU$", MettreEnFormeNoSecu(ClientEnCours.NumeroSecu))
            ' Returned only when all fields were read.
            Return listeDesChamps
        Catch ex As Exception
            LoggingManager.LogException(ex, "Editions.CreationHashtableChampsClientsUser")
            ' A failure reading the client gives Nothing, which the Word generators then pass on
            ' as their field table.
            Return Nothing
        End Try
    End Function

#End Region

End Class
