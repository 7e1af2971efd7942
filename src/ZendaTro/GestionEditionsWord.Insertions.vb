Option Compare Text
Imports System.IO
Imports Microsoft.Office
Imports Microsoft.Office.Interop

''' <summary>
''' Insertions of GestionEditionsWord that work on the text between two bookmarks (RTF, pictures,
''' files) and on the look of the report (styles, header banner, watermark).
''' </summary>
Partial Public Class GestionEditionsWord

	''' <summary>
	''' Range from the start of the bookmark signetDebut to the end of signetFin, or Nothing when
	''' either bookmark is absent from the document.
	''' </summary>
	Private Function PlageEntreSignets(ByVal signetDebut As String, ByVal signetFin As String) As Word.Range
		If Not (_objDoc.Bookmarks.Exists(signetDebut) AndAlso _objDoc.Bookmarks.Exists(signetFin)) Then Return Nothing
		Return _objDoc.Range(_objDoc.Bookmarks(signetDebut).Range.Start, _objDoc.Bookmarks(signetFin).Range.End)
	End Function

	''' <summary>
	''' Pastes the RTF text contenu in place of the text between the two bookmarks, or after it with
	''' ajouter. The text goes through the clipboard. Nothing is done when a bookmark is missing or
	''' contenu is empty.
	''' </summary>
	Public Sub InsererRTF(ByVal contenu As String, ByVal signetDebut As String, ByVal signetFin As String, Optional ByVal ajouter As Boolean = False)
		Try
			If String.IsNullOrEmpty(contenu) Then Return
			Dim plage As Word.Range = PlageEntreSignets(signetDebut, signetFin)
			If plage Is Nothing Then Return
			If ajouter Then plage.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
			plage.Select()
			Clipboard.SetDataObject(New DataObject(DataFormats.Rtf, contenu), False)
			_appWord.Selection.Paste()
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererRTF : " & signetDebut, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Puts the content of the file fichier (a table exported as HTML) at the bookmark signet.
	''' Returns False when the bookmark is missing or the file cannot be inserted.
	''' </summary>
	Public Function insererFicher(ByVal fichier As String, ByVal signet As String) As Boolean
		Try
			If Not _objDoc.Bookmarks.Exists(signet) Then Return False
			_objDoc.Bookmarks(signet).Range.InsertFile(fichier)
			Return True
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.insererFicher : " & fichier, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
			Return False
		End Try
	End Function

	''' <summary>
	''' Pastes image in place of the text between the two bookmarks. A width or height above 0 is
	''' applied to the picture, with its proportions kept when only one is given.
	''' </summary>
	Public Sub InsererImage(ByVal image As System.Drawing.Image, ByVal signetDebut As String, ByVal signetFin As String, Optional ByVal largeur As Single = 0, Optional ByVal hauteur As Single = 0)
		Try
			If image Is Nothing Then Return
			Dim plage As Word.Range = PlageEntreSignets(signetDebut, signetFin)
			If plage Is Nothing Then Return
			plage.Select()
			Clipboard.SetDataObject(New DataObject(DataFormats.Bitmap, image), False)
			Dim debut As Integer = _appWord.Selection.Start
			_appWord.Selection.PasteAndFormat(Word.WdRecoveryType.wdPasteDefault)
			If largeur > 0 OrElse hauteur > 0 Then
				_objDoc.Range(debut, debut + 1).Select()
				With _objDoc.Range(debut, debut + 1).InlineShapes(1)
					.LockAspectRatio = If(largeur > 0 AndAlso hauteur > 0, Core.MsoTriState.msoFalse, Core.MsoTriState.msoTrue)
					If largeur > 0 Then .Width = largeur
					If hauteur > 0 Then .Height = hauteur
				End With
			End If
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererImage(image, signetDebut, signetFin) : " & signetDebut, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Replaces the text ancienTexte by nouveauTexte in the primary header of every section.
	''' </summary>
	Public Sub ModificationHautDePage(ByVal ancienTexte As String, ByVal nouveauTexte As String)
		Try
			For Each section As Word.Section In _objDoc.Sections
				Dim entete As Word.HeaderFooter = section.Headers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary)
				With entete.Range.Find
					.ClearFormatting()
					.Text = ancienTexte
					.Replacement.Text = nouveauTexte
					.Forward = True
					.Wrap = Word.WdFindWrap.wdFindStop
					.MatchWildcards = False
					.Execute(Replace:=Word.WdReplace.wdReplaceAll)
				End With
			Next
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.ModificationHautDePage", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Gives the title found between the two bookmarks the report's first-level title style.
	''' </summary>
	Public Sub MettreEnFormeTitreAnnexe(ByVal signetDebut As String, ByVal signetFin As String)
		Try
			Dim plage As Word.Range = PlageEntreSignets(signetDebut, signetFin)
			If plage IsNot Nothing Then plage.Style = "Style-Welvovo-Titre1"
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.MettreEnFormeTitreAnnexe", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Sets the font of the document style nomStyle (the user's report settings).
	''' </summary>
	Public Sub ModifierStyle(ByVal nomStyle As String, ByVal police As String, ByVal couleur As Color, ByVal taille As Integer, ByVal gras As Boolean, ByVal souligne As Boolean, ByVal italique As Boolean)
		Try
			With _objDoc.Styles(nomStyle).Font
				If Not String.IsNullOrEmpty(police) Then .Name = police
				' Word colours are BGR: red in the low byte.
				.Color = couleur.R + couleur.G * 256 + couleur.B * 65536
				If taille > 0 Then .Size = taille
				.Bold = gras
				.Underline = If(souligne, Word.WdUnderline.wdUnderlineSingle, Word.WdUnderline.wdUnderlineNone)
				.Italic = italique
			End With
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.ModifierStyle : " & nomStyle, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Puts the picture file strImage as a banner across the top of the primary header of every
	''' section. Nothing is done when the file does not exist.
	''' </summary>
	Public Sub InsererBandeau(ByVal strImage As String)
		Try
			If Not File.Exists(strImage) Then Return
			For Each image As Word.Shape In ImagesEntetes(strImage, "imgBandeau")
				image.Width = 595
				image.Top = -36
				image.Left = -60
			Next
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererBandeau", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Puts the picture file strImage as a watermark behind the text of every page; the pictures are
	''' named imgProjet1, imgProjet2... so that SupprimerImageFiligrane finds them.
	''' </summary>
	Public Sub InsererImageFiligrane(ByVal strImage As String)
		Try
			If Not File.Exists(strImage) Then Return
			For Each image As Word.Shape In ImagesEntetes(strImage, "imgProjet")
				image.WrapFormat.Side = Word.WdWrapSideType.wdWrapBoth
			Next
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererImageFiligrane", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Puts the picture file strImage behind the text of the primary header of every section, its
	''' proportions kept, named prefixe1, prefixe2...; returns the pictures.
	''' </summary>
	Private Function ImagesEntetes(ByVal strImage As String, ByVal prefixe As String) As List(Of Word.Shape)
		Dim images As New List(Of Word.Shape)
		For Each section As Word.Section In _objDoc.Sections
			Dim image As Word.Shape = section.Headers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).Shapes.AddPicture(strImage, False, True)
			image.Name = prefixe & CStr(images.Count + 1)
			image.LockAspectRatio = Core.MsoTriState.msoTrue
			image.ZOrder(Core.MsoZOrderCmd.msoSendBehindText)
			images.Add(image)
		Next
		Return images
	End Function

End Class
