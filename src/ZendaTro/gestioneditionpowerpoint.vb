Option Compare Text

Imports System.Collections.Generic
Imports System.Windows.Forms
Imports ZendaTro.Welvovo.Core
Imports ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication
Imports ZendaTro.Dordabex

''' <summary>
''' Drives one PowerPoint instance through a fill-in session on a template. OuvrirModele starts a
''' hidden PowerPoint and opens the template into fields that every other instance method uses, so
''' it must be called first. The insertion methods add OLE tables, pasted clipboard objects,
''' pictures, text boxes or a master-background picture to a 1-based slide number; each then takes
''' the newest shape as the last item of the slide's Shapes collection to place and size it.
''' RemplacerLien and InsererRubriquesRapport walk every slide and swap $-delimited codes in
''' hyperlinks and text frames for calculator results or client and user data. Enregistrer writes
''' the result under a new path, and Quitter closes the presentation and PowerPoint. Most methods
''' log failures through LoggingManager and return normally instead of throwing.
''' </summary>
Public Class GestionEditionPowerPoint
#Region "Attributs"
    ''' <summary>
    ''' PowerPoint instance created by OuvrirModele and shut down by Quitter.
    ''' </summary>
    Dim _appPwpt As Microsoft.Office.Interop.PowerPoint.Application
    Dim _docPwpt As Microsoft.Office.Interop.PowerPoint.DocumentWindow
    ''' <summary>
    ''' Open template that every slide operation below works on; it stays Nothing until OuvrirModele
    ''' succeeds.
    ''' </summary>
    Dim _presPwpt As Microsoft.Office.Interop.PowerPoint.Presentation
    ''' <summary>
    ''' Template path kept from the last OuvrirModele call.
    ''' </summary>
    Dim _chemin As String
#End Region

#Region "Méthodes"

    ''' <summary>
    ''' Opens a file for the user in its own new PowerPoint instance: not read-only, not untitled,
    ''' with a window. No reference is kept, so nothing in this class closes that instance.
    ''' </summary>
    Public Shared Sub OuvrirPresentation(ByVal cheminpowerpoint As String)
        Call (New Microsoft.Office.Interop.PowerPoint.Application).Presentations.Open(cheminpowerpoint, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue)
    End Sub

    ''' <summary>
    ''' Returns True once PowerPoint has started and the template is open; on any failure it logs
    ''' and returns False, and the instance fields may then be only partly set.
    ''' </summary>
    Public Function OuvrirModele(ByVal cheminpowerpoint As String) As Boolean
        Try
            _chemin = cheminpowerpoint
            _appPwpt = New Microsoft.Office.Interop.PowerPoint.Application()
            ' Opens the template as editable and titled but with no window, so the whole fill runs
            ' without a visible presentation.
            _presPwpt = _appPwpt.Presentations.Open(_chemin, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoFalse)
            OuvrirModele = True
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionEditionPowerPoint.OuvrirModele", Log_Seul)
            OuvrirModele = False
        End Try
    End Function

    ''' <summary>
    ''' Tests for PowerPoint by looking up its ProgID under HKEY_CLASSES_ROOT, without starting it.
    ''' If the lookup throws, the function keeps its default value and returns False.
    ''' </summary>
    Public Shared Function VerifierPowerPoint() As Boolean
        Try
            Dim registryKey As Microsoft.Win32.RegistryKey
            registryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("PowerPoint.Application")
            VerifierPowerPoint = registryKey IsNot Nothing
            If registryKey IsNot Nothing Then registryKey.Close()
        Catch ex As Exception
            LoggingManager.LogException(ex, "Erreur lors de la vérification de la présence de PowerPoint", Log_Seul)
        End Try
    End Function

    ''' <summary>
    ''' Removes one slide by its 1-based index. Later slides then move down by one, so a caller
    ''' deleting several slides has to go from the highest number to the lowest.
    ''' </summary>
    Public Sub SupprimerPage(ByVal numeroPage As Integer)
        Try
            Call _presPwpt.Slides.Item(numeroPage).Delete()
        Catch ex As Exception
            LoggingManager.LogException(ex, "SupprimerPage", Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Embeds an Excel file as an OLE object. Each optional -999 means "not supplied": position
    ''' falls back to 80, 77.75 and size to 482.25 by 423.875, so the final box never depends on the
    ''' scaling steps.
    ''' </summary>
    Public Sub InsereTableauXL(ByVal cheminXLS As String, ByVal page As Integer, Optional ByVal gauche As Single = -999, Optional ByVal haut As Single = -999, Optional ByVal largeur As Single = -999, Optional ByVal hauteur As Single = -999)
        Try
            ' Adds the object embedded rather than linked (link flag msoFalse) in a 480 by 320 box
            ' at 120, 110.
            Call _presPwpt.Slides.Item(page).Shapes.AddOLEObject(120, 110, 480, 320, "", cheminXLS, Microsoft.Office.Core.MsoTriState.msoFalse, "", 0, "", Microsoft.Office.Core.MsoTriState.msoFalse)
            ' The new shape is the last item of the slide's Shapes collection, which is why
            ' Shapes.Count is used as its index here and below.
            Call _presPwpt.Slides.Item(page).Shapes.Item(_presPwpt.Slides.Item(page).Shapes.Count).ScaleHeight(2.05, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoScaleFrom.msoScaleFromBottomRight)
            Call _presPwpt.Slides.Item(page).Shapes.Item(_presPwpt.Slides.Item(page).Shapes.Count).ScaleWidth(2.05, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoScaleFrom.msoScaleFromTopLeft)
            Dim forme As Microsoft.Office.Interop.PowerPoint.Shape
            forme = _presPwpt.Slides.Item(page).Shapes.Item(_presPwpt.Slides.Item(page).Shapes.Count)

            ' The aspect ratio is unlocked, because width and height are always both set below
            ' and each must be set on its own.
            forme.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoFalse

            If Not gauche = -999 Then
                forme.Left = gauche
            Else
                forme.Left = 80
            End If

            If Not haut = -999 Then
                forme.Top = haut
            Else
                forme.Top = 77.75
            End If

            If Not largeur = -999 Then
                forme.Width = largeur
            Else
                forme.Width = 482.25
            End If

            If Not hauteur = -999 Then
                forme.Height = hauteur
            Else
                forme.Height = 423.875
            End If

            forme = Nothing
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionEditionPowerPoint.insereImage", Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a horizontal text box at the exact given position and size, fills it with the text in
    ''' the given font and size, and applies shape style preset 22. Unlike its neighbours, it has no
    ''' Try block, so errors reach the caller.
    ''' </summary>
    Public Sub InsererZoneTexte(ByVal texte As String, ByVal page As Integer, ByVal police As String, ByVal taillePolice As Single, ByVal gauche As Single, ByVal haut As Single, ByVal largeur As Single, ByVal hauteur As Single)
        Dim objectShape As Microsoft.Office.Interop.PowerPoint.Shape
        Dim objectTextRange As Microsoft.Office.Interop.PowerPoint.TextRange

        objectShape = _presPwpt.Slides(page).Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, gauche, haut, largeur, hauteur)
        objectTextRange = objectShape.TextFrame.TextRange
        objectTextRange.Text = texte
        objectTextRange.Font.Name = police
        objectTextRange.Font.Size = taillePolice
        objectShape.ShapeStyle = Microsoft.Office.Core.MsoShapeStyleIndex.msoShapeStylePreset22
    End Sub

    ''' <summary>
    ''' Places an object through the clipboard. The data object replaces the current clipboard
    ''' content (copy flag False) and is then pasted onto the slide.
    ''' </summary>
    Public Sub InsereObjet(ByVal clipData As DataObject, ByVal page As Integer, Optional ByVal nomFigure As String = "", Optional ByVal gauche As Single = -999, Optional ByVal haut As Single = -999, Optional ByVal largeur As Single = -999, Optional ByVal hauteur As Single = -999)
        Try
            Call Clipboard.SetDataObject(clipData, False)

            With _presPwpt
                Call .Slides.Item(page).Shapes.Paste()
                Dim forme As Microsoft.Office.Interop.PowerPoint.Shape
                ' The pasted shape is taken as the last shape of the slide.
                forme = .Slides.Item(page).Shapes.Item(.Slides.Item(page).Shapes.Count)

                ' Width and height can be set separately only when both are supplied; otherwise
                ' the aspect lock keeps the pasted proportions.
                If largeur <> -999 And hauteur <> -999 Then forme.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoFalse
                If Not String.IsNullOrEmpty(nomFigure) Then forme.Name = nomFigure

                If Not gauche = -999 Then
                    forme.Left = gauche
                Else
                    ' With no position given, the object goes to 150, 100. With no size given, it
                    ' keeps the size it was pasted at.
                    forme.Left = 150
                End If

                If Not haut = -999 Then
                    forme.Top = haut
                Else
                    forme.Top = 100
                End If

                If Not largeur = -999 Then forme.Width = largeur
                If Not hauteur = -999 Then forme.Height = hauteur

                forme = Nothing
            End With
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionEditionPowerPoint.InsereObjet", Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a picture that is embedded and saved with the document (link msoFalse, save
    ''' msoTrue). Any optional value other than -999 then overrides the initial placement.
    ''' </summary>
    Public Sub InsererImage(ByVal cheminImage As String, ByVal page As Integer, Optional ByVal nomFigure As String = "", Optional ByVal gauche As Single = -999, Optional ByVal haut As Single = -999, Optional ByVal largeur As Single = -999, Optional ByVal hauteur As Single = -999, Optional ByVal isLogo As Boolean = False)
        Try
            If isLogo Then
                ' A logo gets a fixed 358 by 64 box at 300, 400.
                _presPwpt.Slides.Item(page).Shapes.AddPicture(cheminImage, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue, CSng(300), CSng(400), CSng(358), CSng(64))
            Else
                ' Any other picture is placed at 150, 150 with no size given, so it keeps its own
                ' dimensions until width or height is supplied.
                _presPwpt.Slides.Item(page).Shapes.AddPicture(cheminImage, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue, 150, 150)
            End If

            Dim forme As Microsoft.Office.Interop.PowerPoint.Shape
            forme = _presPwpt.Slides.Item(page).Shapes.Item(_presPwpt.Slides.Item(page).Shapes.Count)

            If Not String.IsNullOrEmpty(nomFigure) Then forme.Name = nomFigure
            If Not gauche = -999 Then forme.Left = gauche
            If Not haut = -999 Then forme.Top = haut
            If Not largeur = -999 Then forme.Width = largeur
            If Not hauteur = -999 Then forme.Height = hauteur

            forme = Nothing
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionEditionPowerPoint.InsererImage", Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the picture as the background of the title master, when one exists, and of the slide
    ''' master, then makes every slide use that background.
    ''' </summary>
    Public Sub InsererImageFiligrane(ByVal cheminImage As String)
        Try
            Dim masterBg As Microsoft.Office.Interop.PowerPoint.ShapeRange

            If _presPwpt.HasTitleMaster = Microsoft.Office.Core.MsoTriState.msoTrue Then
                masterBg = _presPwpt.TitleMaster.Background
                ' Fill colours and transparency are reset before UserPicture replaces the fill
                ' with the image file.
                masterBg.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
                masterBg.Fill.ForeColor.RGB = RGB(255, 255, 255)
                masterBg.Fill.BackColor.SchemeColor = Microsoft.Office.Interop.PowerPoint.PpColorSchemeIndex.ppAccent1
                masterBg.Fill.Transparency = 0
                masterBg.Fill.UserPicture(cheminImage)
            End If

            masterBg = _presPwpt.SlideMaster.Background
            masterBg.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
            masterBg.Fill.ForeColor.RGB = RGB(255, 255, 255)
            masterBg.Fill.BackColor.SchemeColor = Microsoft.Office.Interop.PowerPoint.PpColorSchemeIndex.ppAccent1
            masterBg.Fill.Transparency = 0
            masterBg.Fill.UserPicture(cheminImage)

            Dim slidesBg As Microsoft.Office.Interop.PowerPoint.SlideRange
            ' Range() with no argument covers all slides, so every slide drops its own background
            ' and shows the master's background and shapes.
            slidesBg = _presPwpt.Slides.Range()
            slidesBg.FollowMasterBackground = Microsoft.Office.Core.MsoTriState.msoTrue
            slidesBg.DisplayMasterShapes = Microsoft.Office.Core.MsoTriState.msoTrue
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionEditionPowerPoint.InsererImageFiligrane", Log_Seul)
        End Try
    End Sub

    Public Sub SupprimerImageFiligrane()
        Try
            Dim masterBg As Microsoft.Office.Interop.PowerPoint.ShapeRange

            If _presPwpt.HasTitleMaster = Microsoft.Office.Core.MsoTriState.msoTrue Then
                If _presPwpt.TitleMaster.Background IsNot Nothing Then
                    _presPwpt.TitleMaster.Background.Delete()
                End If
            End If

            ' The watermark is removed by turning the slide master background back into a solid
            ' fill of the scheme's background colour.
            masterBg = _presPwpt.SlideMaster.Background
            masterBg.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
            masterBg.Fill.ForeColor.SchemeColor = Microsoft.Office.Interop.PowerPoint.PpColorSchemeIndex.ppBackground
            masterBg.Fill.Transparency = 0
            masterBg.Fill.Solid()

            Dim slidesBg As Microsoft.Office.Interop.PowerPoint.SlideRange
            ' All slides are made to follow the master again, so none keeps the picture as its own
            ' background.
            slidesBg = _presPwpt.Slides.Range()
            slidesBg.FollowMasterBackground = Microsoft.Office.Core.MsoTriState.msoTrue
            slidesBg.DisplayMasterShapes = Microsoft.Office.Core.MsoTriState.msoTrue
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionEditionPowerPoint.InsererImageFiligrane", Log_Seul)
        End Try
    End Sub


    ''' <summary>
    ''' Appends text to a shape given by its 1-based index on the slide, or to a new 400 by 300 text
    ''' box at 150, 100 when numFigure is -1. Because the text is appended, repeated calls on the
    ''' same shape add up.
    ''' </summary>
    Public Sub InsereTexte(ByVal texte As String, ByVal page As Integer, ByVal numFigure As Integer, Optional ByVal nomFigure As String = "", Optional ByVal gauche As Single = -999, Optional ByVal haut As Single = -999, Optional ByVal largeur As Single = -999, Optional ByVal hauteur As Single = -999, Optional ByVal taillePolice As Integer = -1)
        Try
            With _presPwpt
                If numFigure = -1 Then
                    Call .Slides.Item(page).Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, 150, 100, 400, 300)
                    ' The new text box is the last shape, so its index is the current count.
                    numFigure = .Slides.Item(page).Shapes.Count
                End If

                .Slides.Item(page).Shapes.Item(numFigure).TextFrame.TextRange.Text &= texte
                Dim forme As Microsoft.Office.Interop.PowerPoint.Shape
                forme = .Slides.Item(page).Shapes.Item(numFigure)
                If Not String.IsNullOrEmpty(nomFigure) Then forme.Name = nomFigure
                If Not gauche = -999 Then forme.Left = gauche
                If Not haut = -999 Then forme.Top = haut
                If Not largeur = -999 Then forme.Width = largeur
                If Not hauteur = -999 Then forme.Height = hauteur

                ' La taille de la police : 
                If Not taillePolice = -1 Then forme.TextFrame.TextRange.Font.Size = CSng(taillePolice)

                forme = Nothing
            End With
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionEditionPowerPoint.insereTexete", Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Saves a copy under the destination path and returns True; on failure it logs and returns
    ''' False. Later saves and closes act on the presentation at its new path.
    ''' </summary>
    Public Function Enregistrer(ByVal destination As String) As Boolean
        Try
            _presPwpt.SaveAs(destination)
            Enregistrer = True
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionEditionPowerPoint.Enregistrer : Exception lors de la sauvegarde du fichier PPT", Log_Seul)
            Enregistrer = False
        End Try
    End Function

    ''' <summary>
    ''' Closes the presentation first, then PowerPoint, each only if it was created. This also works
    ''' after a failed OuvrirModele, where only the application may exist.
    ''' </summary>
    Public Sub Quitter()
        Try
            If Not _presPwpt Is Nothing Then _presPwpt.Close()
            If Not _appPwpt Is Nothing Then _appPwpt.Quit()
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionEditionPowerPoint.Quitter", Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the display text of every hyperlink whose address contains "$", using the code
    ''' found in the address. Returns True after all slides are processed, or False once any error
    ''' is logged.
    ''' </summary>
    Public Function RemplacerLien(ByVal nomFichier As String) As Boolean
        Try
            Dim valeurSortie As String = String.Empty
            Dim slides As Microsoft.Office.Interop.PowerPoint.Slides
            Dim liens As Microsoft.Office.Interop.PowerPoint.Hyperlinks
            slides = _presPwpt.Slides

            For Each _slide As Microsoft.Office.Interop.PowerPoint.Slide In slides
                liens = _slide.Hyperlinks

                ' Hyperlinks collections are 1-based, so the loop runs from 1 to Count.
                For cpt As Integer = 1 To liens.Count
                    Dim lien As Microsoft.Office.Interop.PowerPoint.Hyperlink
                    lien = liens.Item(cpt)

                    If lien.Address IsNot Nothing AndAlso InStr(lien.Address, "$", CompareMethod.Text) <> 0 Then
                        If Not lien.Address.StartsWith("$") Then
                            ' For an address such as "page$CODE$x", splitting on "$" gives "page",
                            ' "CODE" and "x", and the second piece, "CODE", is the code.
                            Dim ta() As String = lien.Address.Split("$"c)
                            If ta.Length > 1 AndAlso ta(1) IsNot Nothing Then
                                valeurSortie = ta(1)
                            End If
                        Else
                            ' When the address starts with "$", the code is everything after the
                            ' first character: "$CODE" gives "CODE", while "$CODE$" gives "CODE$".
                            valeurSortie = lien.Address.Substring(1, lien.Address.Length - 1)
                        End If

                        Dim donnee As DonneesReferences
                        Dim rub As DonneesRubriqueCalcul
                        donnee = leCalculateur.renvoiDonnee(valeurSortie)

                        If Not donnee Is Nothing Then
                            ' A non-zero number wins. A number of 0 falls through to the text, and
                            ' with no text the link shows "DONNEE SANS VALEUR". So a genuine 0
                            ' with no text displays that marker and not "0".
                            If donnee.valeurNumerique <> 0 Then
                                lien.TextToDisplay = donnee.valeurNumerique.ToString

                            ElseIf donnee.valeurText <> Nothing Then
                                lien.TextToDisplay = donnee.valeurText.ToString

                            Else
                                lien.TextToDisplay = "DONNEE SANS VALEUR"

                            End If
                        Else
                            ' Codes unknown as reference data are looked up as calculation
                            ' headings instead; when neither lookup matches, the link text is left
                            ' unchanged.
                            rub = leCalculateur.renvoiRubrique(valeurSortie)
                            If Not rub Is Nothing Then
                                ' On peut avoir deux cas suivant l'état du calcul :
                                ' - Soit un état d'erreur (RUBRIQUE en erreur, Inconnue dans la base de formules, Valeur non calculable)
                                ' sans valeur de retour
                                ' - Soit un état de calcule d'une rubrique de type table, matrice ou vctur, avec une valeur de retour de type DonneesReferences
                                ' La valeur de l'état est indiquée dans le libelle de la page de rapport à la place de la valeur.
                                If rub.resultat Is Nothing Then
                                    ' With no result, the link shows the name of the heading's
                                    ' state enum value, such as its error state, in place of a
                                    ' value.
                                    lien.TextToDisplay = [Enum].GetName(rub.etat.GetType, rub.etat)
                                Else
                                    lien.TextToDisplay = rub.resultat.ToString
                                End If
                            End If
                        End If
                        ' Lets the Windows Forms message loop run between links so the interface
                        ' keeps responding during long passes.
                        System.Windows.Forms.Application.DoEvents()
                    End If
                Next
            Next
            RemplacerLien = True
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionEditionPowerPoint.RemplacerLien", Log_Seul)
            RemplacerLien = False
        End Try
    End Function

    ''' <summary>
    ''' Counts all hyperlinks on all slides. If enumeration throws, the function keeps its default
    ''' value and returns 0.
    ''' </summary>
    Public Function CompterLiens(ByVal nomFichier As String) As Integer
        Try
            Dim nbLiens As Integer = 0
            Dim slides As Microsoft.Office.Interop.PowerPoint.Slides
            Dim liens As Microsoft.Office.Interop.PowerPoint.Hyperlinks
            slides = _presPwpt.Slides

            For Each _slide As Microsoft.Office.Interop.PowerPoint.Slide In slides
                liens = _slide.Hyperlinks

                For Each lien As Microsoft.Office.Interop.PowerPoint.Hyperlink In liens
                    nbLiens += 1
                Next
            Next
            CompterLiens = nbLiens
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionEditionPowerPoint.CompterLiens", Log_Seul)
        End Try

    End Function

    ''' <summary>
    ''' Replaces every $CODE$ in the text of every text-bearing shape. Each code is resolved in this
    ''' order: client data, then user data (which wins when both dictionaries have the key), then
    ''' reference data from the given calculator, and finally GestionEditionsWord.RenvoiValeur.
    ''' </summary>
    Public Function InsererRubriquesRapport(ByRef CalculateurUtilise As Calculateur, NomEtude As String, dicoDonneesClientes As Dictionary(Of String, String), dicoDonneesUtilisateur As Dictionary(Of String, String)) As Boolean
        Dim valeurSortie As String = String.Empty
        Try
            Dim slides As Microsoft.Office.Interop.PowerPoint.Slides
            Dim formes As Microsoft.Office.Interop.PowerPoint.Shapes

            slides = _presPwpt.Slides

            For Each _slide As Microsoft.Office.Interop.PowerPoint.Slide In slides
                formes = _slide.Shapes

                For Each forme As Microsoft.Office.Interop.PowerPoint.Shape In formes
                    ' Shapes without a text frame are skipped, because reading TextFrame on them
                    ' would fail.
                    If forme.HasTextFrame <> Microsoft.Office.Core.MsoTriState.msoFalse Then
                        Dim tTmp As String()
                        ' Splitting on "$" puts the first code at index 1. For example, "Client:
                        ' $NOM$ le $DATE$" gives "Client: ", "NOM", " le ", "DATE" and "".
                        tTmp = Split(forme.TextFrame.TextRange.Text, "$", -1, CompareMethod.Text)

                        ' The loop runs while at least one "$" remains. After "$NOM$" is replaced,
                        ' the text splits into "Client: Dupont le ", "DATE" and "", so the next
                        ' pass handles DATE.
                        While tTmp.Length > 1
                            Dim codeDonnee As String = tTmp(1)

                            ' Si la clé est une donnée cliente, on récupère la valeur à insérer directement dans le dictionnaire de données
                            If dicoDonneesClientes.ContainsKey(codeDonnee) Then
                                valeurSortie = dicoDonneesClientes.Where(Function(obj) obj.Key = codeDonnee).FirstOrDefault.Value
                            End If

                            ' Si la clé est une caractéristique de l'utilisateur, on récupère la valeur à insérer directement dans le dictionnaire de données
                            If dicoDonneesUtilisateur.ContainsKey(codeDonnee) Then
                                valeurSortie = dicoDonneesUtilisateur.Where(Function(obj) obj.Key = codeDonnee).FirstOrDefault.Value
                            End If

                            ' Only a code that neither dictionary resolved to a non-empty value
                            ' goes on to the calculator lookups.
                            If String.IsNullOrEmpty(valeurSortie) Then
                                ' sinon, on cherche si c'est une rubrique de calcul
                                Dim donnee As DonneesReferences = CalculateurUtilise.renvoiDonnee(codeDonnee)

                                If Not donnee Is Nothing Then
                                    ' This follows the same rule as in RemplacerLien: non-zero
                                    ' number, else text, else "DONNEE SANS VALEUR".
                                    If donnee.valeurNumerique <> 0 Then
                                        valeurSortie = donnee.valeurNumerique.ToString
                                    ElseIf donnee.valeurText <> Nothing Then
                                        valeurSortie = donnee.valeurText.ToString
                                    Else
                                        valeurSortie = "DONNEE SANS VALEUR"
                                    End If
                                Else
                                    'sinon on cherche si c'est une rubrique de calcul ou de contexte
                                    valeurSortie = GestionEditionsWord.RenvoiValeur(codeDonnee, CalculateurUtilise, NomEtude)
                                End If
                            End If

                            System.Windows.Forms.Application.DoEvents()
                            ' On remplace la codeDonnee par la valeur dans le shape
                            Dim chaineResultat As String = Replace(forme.TextFrame.TextRange.Text, "$" & codeDonnee & "$", valeurSortie, 1, -1, CompareMethod.Text)
                            ' The loop stops when nothing changed, for example with a lone "$" in
                            ' "Prix 5$": index 1 is then empty and "$$" is not found. Without this
                            ' check, the same split would repeat forever.
                            If chaineResultat = forme.TextFrame.TextRange.Text Then Exit While
                            forme.TextFrame.TextRange.Text = chaineResultat

                            ' on split à nouveau
                            tTmp = Split(forme.TextFrame.TextRange.Text, "$", -1, CompareMethod.Text)
                            ' The value is cleared so the next code's lookup starts from the
                            ' dictionaries again.
                            valeurSortie = String.Empty
                        End While

                    End If
                Next
            Next
            InsererRubriquesRapport = True
        Catch ex As Exception
            LoggingManager.LogException(ex, "GestionEditionsPowerPoint.InsererRubriquesRapport", Log_Seul)
        Finally
            ' Pumps pending UI messages once more after the walk, whether it ended normally or
            ' through a logged exception.
            System.Windows.Forms.Application.DoEvents()
        End Try
    End Function
#End Region
End Class
