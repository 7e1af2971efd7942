Option Compare Text
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Partial Public Class GestionEditionsWord
	''' <summary>
	''' The single Word instance that every instance method drives. It is started by NouveauDocument
	''' or CreerDocument and released by FermerWord. The cursor-based methods all work through its
	''' Selection, so their output lands wherever the previous call left the cursor.
	''' </summary>
	Private _appWord As Word.Application
	''' <summary>
	''' The document being built, created by NouveauDocument or CreerDocument. Most methods use it
	''' without a null check, so one of those two must succeed first.
	''' </summary>
	Private _objDoc As Word.Document
	''' <summary>
	''' Bookmark names known for the current document. CreerDocument resets it to an empty table,
	''' and AjouterDeplacerSignet creates it only if it is absent. Lookups here are plain Hashtable
	''' key tests, which are case-sensitive: Option Compare Text does not apply to them.
	''' </summary>
	Private _bookmarks As Hashtable
	Private _chemin As String

	''' <summary>
	''' Returns the same Hashtable instance as _bookmarks, not a copy, so bookmark names a caller
	''' adds to it are seen at once by SignetExiste, the bookmark-based InsererImage and the
	''' µCA_/µPI_ loops.
	''' </summary>
	Public ReadOnly Property Bookmarks() As Hashtable
		Get
			Return _bookmarks
		End Get
	End Property

	''' <summary>
	''' True for any Word protection, including the form-field protection set by ProtegerDocument or
	''' ProtegerSection. False when no document is loaded.
	''' </summary>
	Public ReadOnly Property estProtege() As Boolean
		Get
			If Not (_objDoc Is Nothing) Then
				Return _objDoc.ProtectionType <> Word.WdProtectionType.wdNoProtection
			Else
				Return False
			End If
		End Get
	End Property

	''' <summary>
	''' Saves the document at filename and returns True on success. If filename ends with pdf, the
	''' document is first saved in its native DOCX or DOC format under the same name with the
	''' extension swapped, and then exported to PDF. Paths longer than 255 characters are truncated
	''' and reported. Every failure is caught: it is written to sw if given, otherwise logged and
	''' shown, and the method returns False.
	''' </summary>
	Public Function SauverDocument(ByVal filename As String, Optional sw As StreamWriter = Nothing, Optional extensionOriginale As String = Nothing) As Boolean
		Dim rep As String = String.Empty
		Dim reptemp As String
		Try
			' Marking the attached template as saved stops Word from treating the template as
			' modified, so it is never written back or prompted for when the document is saved or
			' closed.
			_objDoc.AttachedTemplate.Saved = True
			If filename.Length <= 255 Then
				reptemp = Path.GetDirectoryName(filename)
				If Not Directory.Exists(reptemp) Then
					Directory.CreateDirectory(reptemp)
				End If
				' When extensionOriginale is not given, it is taken from filename. For example,
				' "C:\Out\bilan.docx" gives "docx". With "C:\Out\bilan.pdf" and extensionOriginale
				' "docx", rep becomes "C:\Out\bilan.docx"; the DOCX is saved there and the PDF is
				' written beside it.
				If String.IsNullOrEmpty(extensionOriginale) Then
					extensionOriginale = filename.Substring(filename.LastIndexOf(Chr(46)) + 1)
				End If

				' String.EndsWith ignores Option Compare Text, so it is given a case-insensitive
				' comparison and both "pdf" and "PDF" endings take the PDF path.
				If filename.EndsWith("pdf", StringComparison.OrdinalIgnoreCase) Then
					rep = Path.ChangeExtension(filename, extensionOriginale)
				Else
					rep = filename
				End If

				' Select Case does follow Option Compare Text, so "DOCX" and "docx" both match.
				' A "pdf" extension gets no native copy here, and any other extension is saved
				' in the document's current format.
				Select Case extensionOriginale
					Case "docx"
						_objDoc.SaveAs(rep, Word.WdSaveFormat.wdFormatXMLDocument)

					Case "doc"
						_objDoc.SaveAs(rep, Word.WdSaveFormat.wdFormatDocument)

					Case "pdf"

					Case Else
						_objDoc.SaveAs(rep)
				End Select

				' The PDF export runs after the native save. If the export throws, the DOCX or DOC
				' is already on disk, yet the method still returns False through the Catch.
				If filename.EndsWith("pdf", StringComparison.OrdinalIgnoreCase) Then
					_objDoc.SaveAs(filename, Word.WdSaveFormat.wdFormatPDF)
				End If
			Else
				' The folder is taken from the truncated path, because that is where the file is
				' actually written. SaveAs is called with no format argument in this branch.
				reptemp = Path.GetDirectoryName(filename.Substring(0, 255))
				If Not Directory.Exists(reptemp) Then
					Directory.CreateDirectory(reptemp)
				End If

				_objDoc.SaveAs(filename.Substring(0, 255))

				If sw IsNot Nothing Then
					sw.WriteLine()
					sw.WriteLine("Erreur lors de la sauvegarde du fichier Word : le nom était trop long ( " & filename & " ), il a été tronqué.")
					sw.WriteLine()
				Else
					Communs.MessageBoxONYX("Erreur lors de la sauvegarde du fichier Word : le nom était trop long ( " & filename & " ), il a été tronqué.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
				End If
			End If

			Return True
		Catch ex As Exception
			' With a StreamWriter, the failure goes only to that log. Without one, it is logged
			' and also shown in a message box, so passing sw keeps the failure out of dialogs.
			If sw IsNot Nothing Then
				sw.WriteLine()
				sw.WriteLine("Exception lors de la sauvegarde du fichier Word " & filename & " : " & ex.Message)
				sw.WriteLine()
			Else
				Welvovo.Core.LoggingManager.LogException(ex, "Exception lors de la sauvegarde du fichier Word : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
				Communs.MessageBoxONYX("Exception lors de la sauvegarde du fichier Word : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
			End If

			Return False
		End Try
	End Function

	''' <summary>
	''' Starts a hidden Word instance holding a blank document and selects its whole range. Unlike
	''' CreerDocument, it leaves _bookmarks as it was.
	''' </summary>
	Public Function NouveauDocument() As Boolean
		Try
			_appWord = New Word.Application
			_appWord.Visible = False
			_objDoc = _appWord.Documents.Add()
			_objDoc.Range().Select()
			Return True
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionWord.NouveauDocument", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
			Return False
		End Try
	End Function

	''' <summary>
	''' Starts a hidden Word instance and creates a new document based on the template file modele.
	''' A missing template is reported to sw or in a message box, and no Word instance is started.
	''' Only a successful creation resets _bookmarks to an empty table, so any names collected for a
	''' previous document are dropped.
	''' </summary>
	Public Function CreerDocument(ByVal modele As String, Optional sw As StreamWriter = Nothing) As Boolean
		Try
			'Création d'une nouvelle instance de Word
			If File.Exists(modele) Then
				_appWord = New Word.Application
				_appWord.Visible = False
				_objDoc = _appWord.Documents.Add(modele)
				_objDoc.AttachedTemplate.Saved = True

			Else
				If sw Is Nothing Then
					Communs.MessageBoxONYX("Fichier Word introuvable : " & modele, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Else
					sw.WriteLine()
					sw.WriteLine("Fichier Word introuvable : " & modele)
					sw.WriteLine()
				End If
				Return False
			End If
			_bookmarks = New Hashtable
			Return True
		Catch ex As Exception
			If sw IsNot Nothing Then
				sw.WriteLine()
				sw.WriteLine("Erreur lors de l'ouverture du modèle Word (GestionEditionWord.CreerDocument) : " & ex.Message)
				sw.WriteLine()
			End If
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de l'ouverture du modèle Word (GestionEditionWord.CreerDocument) : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
			Return False
		End Try
	End Function

	''' <summary>
	''' Pastes image at the bookmark NomSignet and, when pourcentage is not 100, scales its width by
	''' that percentage. It does nothing for a null image, or when the name is absent from either
	''' _bookmarks or the document. Errors are only logged.
	''' </summary>
	Public Sub InsererImage(ByVal image As System.Drawing.Image, ByVal NomSignet As String, ByVal pourcentage As Integer)
		Try
			If image Is Nothing Then
				Return
			End If
			If _bookmarks.ContainsKey(NomSignet) Then
				If _objDoc.Bookmarks.Exists(NomSignet) Then
					' The bitmap travels through the Windows clipboard, replacing whatever the
					' user had copied. The False argument means it is not kept after the
					' application exits.
					Clipboard.SetDataObject(New DataObject(DataFormats.Bitmap, image), False)
					If _appWord.Selection IsNot Nothing Then CType(_appWord.Selection, Word.Selection).GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:=NomSignet)
					Dim debutCollage As Integer = If(_appWord.Selection IsNot Nothing, _appWord.Selection.Start, 0)
					If _appWord.Selection IsNot Nothing Then _appWord.Selection.PasteAndFormat(Word.WdRecoveryType.wdPasteDefault)

					' For example, pourcentage 50 on a shape 300 points wide sets the width to
					' 150, and the locked aspect ratio scales the height to match. The shape
					' resized is the first inline shape of the range just pasted.
					If pourcentage <> 100 Then

						Dim debut As Integer = _appWord.Selection.Start
						Dim fin As Integer = _appWord.Selection.Start + 1
						CType(_objDoc, Word.Document).Range(debut, fin).Select()
						_objDoc.Range(debutCollage, debut).InlineShapes(1).LockAspectRatio = Core.MsoTriState.msoCTrue
						_objDoc.Range(debutCollage, debut).InlineShapes(1).Width = _objDoc.Range(debutCollage, debut).InlineShapes(1).Width * pourcentage / 100

					End If
				End If
			End If
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererImage(image, NomSignet,pourcentage) Erreur lors de l'écriture de l'image dans le fichier Word : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Same bookmark paste as the percentage overload, but sized in points. With both sizes left at
	''' 0, the picture keeps its pasted size. This overload is the one chosen when only an image and
	''' a bookmark are passed.
	''' </summary>
	Public Sub InsererImage(ByVal image As System.Drawing.Image, ByVal NomSignet As String, Optional hauteur As Single = 0, Optional largeur As Single = 0)
		Try
			If image Is Nothing Then
				Return
			End If
			If _bookmarks.ContainsKey(NomSignet) Then
				If _objDoc.Bookmarks.Exists(NomSignet) Then
					Clipboard.SetDataObject(New DataObject(DataFormats.Bitmap, image), False)
					If _appWord.Selection IsNot Nothing Then CType(_appWord.Selection, Word.Selection).GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:=NomSignet)
					If _appWord.Selection IsNot Nothing Then _appWord.Selection.PasteAndFormat(Word.WdRecoveryType.wdPasteDefault)
					' With only hauteur, the height is set and the locked ratio adjusts the width.
					' With only largeur, the width is set the same way. With both, the ratio is
					' unlocked and both values are applied exactly, so the picture can be
					' stretched.
					If largeur > 0 OrElse hauteur > 0 Then
						Dim debut As Integer = _appWord.Selection.Start
						Dim fin As Integer = _appWord.Selection.Start + 1
						CType(_objDoc, Word.Document).Range(debut, fin).Select()
						_appWord.Selection.Sections(1).Range.InlineShapes(1).LockAspectRatio = Core.MsoTriState.msoCTrue
						If largeur = 0 Then
							_appWord.Selection.Sections(1).Range.InlineShapes(1).Height = hauteur
						ElseIf hauteur = 0 Then
							_appWord.Selection.Sections(1).Range.InlineShapes(1).Width = largeur
						Else
							_appWord.Selection.Sections(1).Range.InlineShapes(1).LockAspectRatio = Core.MsoTriState.msoFalse
							_appWord.Selection.Sections(1).Range.InlineShapes(1).Width = largeur
							_appWord.Selection.Sections(1).Range.InlineShapes(1).Height = hauteur
						End If

					End If
				End If
			End If
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererImage(image, NomSignet,hauteru, largeur) Erreur lors de l'écriture de l'image dans le fichier Word : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Pastes image onto the selection obtained by selecting the whole document. There is no
	''' bookmark or size handling, and a null image is ignored.
	''' </summary>
	Public Sub InsererImage(ByVal image As System.Drawing.Image)
		Try
			If image Is Nothing Then
				Return
			End If
			Clipboard.SetDataObject(New DataObject(DataFormats.Bitmap, image), False)
			Me._objDoc.Select()
			If _appWord.Selection IsNot Nothing Then _appWord.Selection.Paste()
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererImage(image) : Erreur lors de l'écriture de l'image dans le fichier Word ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Puts the picture file strImage behind the text in the primary header of every section, so it
	''' shows on each page of that section. It does nothing when the file does not exist.
	''' </summary>
	Public Sub InsererImageFond(ByVal strImage As String)
		Dim intItem As Integer = 1
		Try
			If File.Exists(strImage) Then
				For Each head As Word.Section In _objDoc.Sections

					Dim hFirst As Word.HeaderFooter = head.Headers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary)
					Try
						' AddPicture with LinkToFile False and SaveWithDocument True embeds the
						' picture, so the saved document does not depend on strImage afterwards.
						With hFirst.Shapes.AddPicture(strImage, False, True, , , , , )
							' Pictures are named imgFond1, imgFond2 and so on, in section order.
							.Name = "imgFond" & CStr(intItem)
							.LockAspectRatio = Core.MsoTriState.msoFalse
							.ZOrder(Core.MsoZOrderCmd.msoSendBehindText)
							.WrapFormat.Side = Word.WdWrapSideType.wdWrapBoth
							' A fixed size in points with negative Top and Left places the picture
							' starting beyond the header's top-left corner. Sending it behind the
							' text keeps the body text on top.
							.Height = 842
							.Width = 595
							.Top = -36
							.Left = -60
						End With
					Catch ex As Exception
						' A failure in one section is logged with its index, and the loop goes on
						' to the next section.
						Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de InsererImageFond : Page n°" & CStr(intItem), Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
					End Try
					hFirst = Nothing
					intItem += 1
				Next
			End If
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de InsererImageFond : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' For each section's primary header, replaces the header text when strNouveauTexte is not
	''' empty, then adds the logo file when it exists. Each section is handled in its own Try, so
	''' one failing header does not stop the others.
	''' </summary>
	Public Sub ModifierTexteEnteteEtAjouterLogo(ByVal strNouveauTexte As String, ByVal strImage As String)
		Dim intItem As Integer = 1
		Try
			For Each head As Word.Section In _objDoc.Sections
				Dim hFirst As Word.HeaderFooter = head.Headers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary)
				If hFirst.IsHeader Then
					Try
						'Remplacement du texte
						If Not String.IsNullOrEmpty(strNouveauTexte) Then
							hFirst.Range.Select()
							' Assigning Range.Text replaces everything in the header range,
							' including any text the template had there.
							hFirst.Range.Text = strNouveauTexte
						End If

						'Test de l'existence de l'image
						If Not String.IsNullOrEmpty(strImage) AndAlso File.Exists(strImage) Then
							'Mise à jour du logo
							Dim MyPicture As Shape = hFirst.Shapes.AddPicture(strImage, False, True)
							If Not MyPicture Is Nothing Then
								' Logos are named imgLogoEntete1, imgLogoEntete2 and so on per
								' section, the same names InsererLogoEntete uses.
								MyPicture.Name = "imgLogoEntete" & CStr(intItem)
								MyPicture.LockAspectRatio = Core.MsoTriState.msoTrue
								MyPicture.WrapFormat.Type = Word.WdWrapType.wdWrapTight
								MyPicture.WrapFormat.Side = Word.WdWrapSideType.wdWrapLargest
								' With the aspect ratio locked, setting the height to 40 points
								' scales the width proportionally. After a 200 ms pause, the logo
								' is pinned at the header's 0,0 corner in front of the text.
								MyPicture.Height = 40
								Threading.Thread.Sleep(200)
								MyPicture.Left = 0
								MyPicture.Top = 0
								MyPicture.ZOrder(Core.MsoZOrderCmd.msoBringInFrontOfText)
							End If
						End If
					Catch ex As Exception
						Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de ModifierTexteEntete : Page n°" & CStr(intItem), Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
					End Try
				End If
				hFirst = Nothing
				intItem += 1
			Next
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de ModifierTexteEntete : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Sets the text of every section's primary footer. There is no empty check here, unlike the
	''' header method, so an empty string clears those footers.
	''' </summary>
	Public Sub ModifierTextePied(ByVal strNouveauTexte As String)
		Try
			For Each head As Word.Section In _objDoc.Sections
				Dim hFirst As Word.HeaderFooter = head.Footers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary)
				hFirst.Range.Select()
				hFirst.Range.Text = strNouveauTexte
			Next
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de ModifierTextePied : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	Public Sub InsererNumeroPageDansEntete()
		Try
			For Each head As Word.Section In _objDoc.Sections
				Dim hFirst As Word.HeaderFooter = head.Headers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary)
				hFirst.PageNumbers.NumberStyle = WdPageNumberStyle.wdPageNumberStyleArabicLetter1
				' PageNumbers.Add with FirstPage True puts a right-aligned number on the first
				' page as well. The header variant uses the ArabicLetter1 style, while the footer
				' variant below uses plain arabic numbers.
				hFirst.PageNumbers.Add(WdPageNumberAlignment.wdAlignPageNumberRight, True)
			Next
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de InsererNumeroPageDansEntete : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	Public Sub InsererNumeroPageDansPied()
		Try
			For Each head As Word.Section In _objDoc.Sections
				Dim hFirst As Word.HeaderFooter = head.Footers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary)
				hFirst.PageNumbers.NumberStyle = WdPageNumberStyle.wdPageNumberStyleArabic
				hFirst.PageNumbers.Add(WdPageNumberAlignment.wdAlignPageNumberRight, True)
			Next
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de InsererNumeroPageDansPied : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Adds the logo to every section's primary header, 40 points high with the ratio locked, at
	''' the top-left corner in front of the text. It changes no header text and skips everything
	''' when the file is missing.
	''' </summary>
	Public Sub InsererLogoEntete(ByVal strImage As String)
		Dim intItem As Integer = 1
		Try
			If File.Exists(strImage) Then
				For Each head As Word.Section In _objDoc.Sections
					Dim hFirst As Word.HeaderFooter = head.Headers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary)
					With hFirst.Shapes.AddPicture(strImage, False, True)
						.Name = "imgLogoEntete" & CStr(intItem)
						.Top = 0
						.Left = 0
						.LockAspectRatio = Core.MsoTriState.msoTrue
						.Height = 40
						.ZOrder(Core.MsoZOrderCmd.msoBringInFrontOfText)
						.WrapFormat.Type = Word.WdWrapType.wdWrapTight
						.WrapFormat.Side = Word.WdWrapSideType.wdWrapLargest
					End With
					intItem += 1
				Next
			End If
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de InsererLogoEntete : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' In each section's primary header, deletes the first shape whose name starts with imgProjet.
	''' </summary>
	Public Sub SupprimerImageFiligrane()
		Try
			For Each head As Word.Section In _objDoc.Sections
				Dim hFirst As Word.HeaderFooter = head.Headers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary)
				For Each shp As Word.Shape In hFirst.Shapes
					If shp.Name.StartsWith("imgProjet") Then
						shp.Delete()
						' Exiting right after the delete removes at most one matching shape per
						' section, and stops enumerating the Shapes collection as soon as it has
						' changed.
						Exit For
					End If
				Next
				hFirst = Nothing
			Next
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de SupprimerImageFiligrane : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	Public Sub MAJ_TOC()
		Try
			' The table-of-contents update only runs when the document has at least one table of
			' contents. It goes through the late-bound WordBasic object after the whole range has
			' been selected.
			If _objDoc.TablesOfContents.Count > 0 Then
				_objDoc.Range().Select()
				_appWord.WordBasic.UpdateTableOfContents()
			End If
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.MAJ_TOC", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Gives the paragraphs of the passed selection a gold background, removes their four borders,
	''' and sets a padding of 1 point above and below and 4 points left and right.
	''' </summary>
	<CLSCompliant(False)>
	Public Sub CouleurFondParagraphe(ByVal paragrapheSelectionne As Selection)
		Try
			With paragrapheSelectionne.ParagraphFormat
				With .Shading
					.Texture = WdTextureIndex.wdTextureNone
					.ForegroundPatternColor = WdColor.wdColorAutomatic
					.BackgroundPatternColor = WdColor.wdColorGold
				End With
				'THE BORDERS
				.Borders(WdBorderType.wdBorderLeft).LineStyle = WdLineStyle.wdLineStyleNone
				.Borders(WdBorderType.wdBorderRight).LineStyle = WdLineStyle.wdLineStyleNone
				.Borders(WdBorderType.wdBorderTop).LineStyle = WdLineStyle.wdLineStyleNone
				.Borders(WdBorderType.wdBorderBottom).LineStyle = WdLineStyle.wdLineStyleNone
				With .Borders
					.DistanceFromTop = 1
					.DistanceFromLeft = 4
					.DistanceFromBottom = 1
					.DistanceFromRight = 4
					.Shadow = False
				End With
			End With


			' These are application-wide Word options. They set the default border for later
			' borders in this Word instance, not a border on the paragraph just shaded.
			With _appWord.Options
				.DefaultBorderLineStyle = WdLineStyle.wdLineStyleSingle
				.DefaultBorderLineWidth = WdLineWidth.wdLineWidth050pt
				.DefaultBorderColor = WdColor.wdColorAutomatic
			End With
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de la colorisation du fond d'un paragraphe : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	Public Sub InsererRetourLigne()
		Try
			_appWord.Selection.TypeParagraph()
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererRetourLigne : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try

	End Sub

	Public Sub SautDePage()
		_appWord.Selection.InsertBreak(WdBreakType.wdPageBreak)
	End Sub

	''' <summary>
	''' Writes texte as a section title at the cursor: a gold-shaded paragraph in bold 18-point
	''' Tahoma small caps with shadow, then a new paragraph set up for the body text that follows.
	''' </summary>
	Public Sub InsererTitreResumes(ByVal texte As String)
		Try
			'Mise en place de l'entrée
			With _appWord.Selection.ParagraphFormat
				' CentimetersToPoints converts at about 28.35 points per centimetre: 4.44 cm is
				' about 125.9 points, 1.27 cm is 36 points, and 0.64 cm is about 18.1 points.
				.LeftIndent = _appWord.CentimetersToPoints(4.44)
				.RightIndent = _appWord.CentimetersToPoints(1.27)
				.SpaceBefore = 0
				.SpaceBeforeAuto = False
				.SpaceAfter = _appWord.CentimetersToPoints(0.64)
				.SpaceAfterAuto = False
				.Alignment = WdParagraphAlignment.wdAlignParagraphLeft
				.FirstLineIndent = 0
			End With

			'Colorisation du fond du paragraphe
			With _appWord.Selection.ParagraphFormat
				With .Shading
					.Texture = WdTextureIndex.wdTextureNone
					.BackgroundPatternColor = WdColor.wdColorGold
				End With
				'THE BORDERS
				.Borders(WdBorderType.wdBorderLeft).LineStyle = WdLineStyle.wdLineStyleNone
				.Borders(WdBorderType.wdBorderRight).LineStyle = WdLineStyle.wdLineStyleNone
				.Borders(WdBorderType.wdBorderTop).LineStyle = WdLineStyle.wdLineStyleNone
				.Borders(WdBorderType.wdBorderBottom).LineStyle = WdLineStyle.wdLineStyleNone
				With .Borders
					.DistanceFromTop = 1
					.DistanceFromLeft = 4
					.DistanceFromBottom = 1
					.DistanceFromRight = 4
					.Shadow = False
				End With
			End With

			With _appWord.Options
				.DefaultBorderLineStyle = WdLineStyle.wdLineStyleSingle
				.DefaultBorderLineWidth = WdLineWidth.wdLineWidth050pt
				.DefaultBorderColor = WdColor.wdColorAutomatic
			End With

			'Insertion du titre
			With _appWord.Selection.Font
				.Name = "Tahoma"
				.Size = 18
				.Bold = True
				.Italic = False
				' Packs red 29, green 104 and blue 92 as red + green×256 + blue×65536 = 6 055 965,
				' which is how Word reads a colour integer.
				.Color = (29 + 104 * 256 + 92 * 65536)
				.Shadow = True
				.SmallCaps = True
				.Spacing = 2
			End With
			_appWord.Selection.MoveRight(WdUnits.wdCharacter, 1)
			_appWord.Selection.MoveLeft(WdUnits.wdCharacter, 1)
			_appWord.Selection.TypeText(texte)

			'Retour à la ligne et passage en Normal
			_appWord.Selection.TypeParagraph()
			_appWord.Selection.ParagraphFormat.Reset()

			'Remise en place de l'entrée
			With _appWord.Selection.ParagraphFormat
				.SpaceBeforeAuto = False
				.SpaceAfterAuto = False
				.LeftIndent = _appWord.CentimetersToPoints(4.44)
				.RightIndent = _appWord.CentimetersToPoints(1.27)
			End With
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererTitreResumes : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try

	End Sub

	''' <summary>
	''' Same layout as InsererTitreResumes, but the title is built from the counter and titre. For
	''' example, cpt 3 and titre "Epargne" give "FICHE ACTION 3" at 18 points followed by " =
	''' Epargne" at 12 points.
	''' </summary>
	Public Sub InsererTitreFicheAction(ByVal cpt As Integer, ByVal titre As String)
		Try
			'Mise en place de l'entrée
			With _appWord.Selection.ParagraphFormat
				.LeftIndent = _appWord.CentimetersToPoints(4.44)
				.RightIndent = _appWord.CentimetersToPoints(1.27)
				.SpaceBefore = 0
				.SpaceBeforeAuto = False
				.SpaceAfter = _appWord.CentimetersToPoints(0.64)
				.SpaceAfterAuto = False
				.Alignment = WdParagraphAlignment.wdAlignParagraphLeft
				.FirstLineIndent = 0
			End With

			'Colorisation du fond du paragraphe
			With _appWord.Selection.ParagraphFormat
				With .Shading
					.Texture = WdTextureIndex.wdTextureNone
					.BackgroundPatternColor = WdColor.wdColorGold
				End With
				'THE BORDERS
				.Borders(WdBorderType.wdBorderLeft).LineStyle = WdLineStyle.wdLineStyleNone
				.Borders(WdBorderType.wdBorderRight).LineStyle = WdLineStyle.wdLineStyleNone
				.Borders(WdBorderType.wdBorderTop).LineStyle = WdLineStyle.wdLineStyleNone
				.Borders(WdBorderType.wdBorderBottom).LineStyle = WdLineStyle.wdLineStyleNone
				With .Borders
					.DistanceFromTop = 1
					.DistanceFromLeft = 4
					.DistanceFromBottom = 1
					.DistanceFromRight = 4
					.Shadow = False
				End With
			End With


			With _appWord.Options
				.DefaultBorderLineStyle = WdLineStyle.wdLineStyleSingle
				.DefaultBorderLineWidth = WdLineWidth.wdLineWidth050pt
				.DefaultBorderColor = WdColor.wdColorAutomatic
			End With

			'Insertion du titre
			With _appWord.Selection.Font
				.Name = "Tahoma"
				.Size = 18
				.Bold = True
				.Italic = False
				.Color = (29 + 104 * 256 + 92 * 65536)
				.Shadow = True
				.SmallCaps = True
				.Spacing = 2
			End With
			_appWord.Selection.MoveRight(WdUnits.wdCharacter, 1)
			_appWord.Selection.MoveLeft(WdUnits.wdCharacter, 1)
			_appWord.Selection.TypeText("FICHE ACTION " & CStr(cpt))
			_appWord.Selection.Font.Size = 12
			_appWord.Selection.TypeText(" = " & titre)

			'Retour à la ligne et passage en Normal
			_appWord.Selection.TypeParagraph()
			_appWord.Selection.ParagraphFormat.Reset()

			'Remise en place de l'entrée
			With _appWord.Selection.ParagraphFormat
				.SpaceBeforeAuto = False
				.SpaceAfterAuto = False
				.LeftIndent = _appWord.CentimetersToPoints(4.44)
				.RightIndent = _appWord.CentimetersToPoints(1.27)
			End With
			' After the title, the following body text is set back to Tahoma in colour 6 055 965.
			With _appWord.Selection.Font
				.Name = "Tahoma"
				.Color = (29 + 104 * 256 + 92 * 65536)
			End With

		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererTitreFicheAction : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try

	End Sub

	Public Sub InsererTitreTableau(ByVal titre As String)
		Try
			_appWord.Selection.TypeText(titre)

			'Insertion du titre
			With _appWord.Selection.Font
				.Underline = WdUnderline.wdUnderlineDash
				.Name = "Tahoma"
				.Color = (29 + 104 * 256 + 92 * 65536)
			End With
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererTitreFicheAction : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try

	End Sub

	''' <summary>
	''' Same layout as InsererTitreResumes with the colours swapped. The shading is 0 + 102×256 +
	''' 77×65536 = 5 072 384 (red 0, green 102, blue 77), and the title text is gold.
	''' </summary>
	Public Sub InsererTitreFicheTechnique(ByVal titre As String)
		Try
			'Mise en place de l'entrée
			With _appWord.Selection.ParagraphFormat
				.LeftIndent = _appWord.CentimetersToPoints(4.44)
				.RightIndent = _appWord.CentimetersToPoints(1.27)
				.SpaceBefore = 0
				.SpaceBeforeAuto = False
				.SpaceAfter = _appWord.CentimetersToPoints(0.64)
				.SpaceAfterAuto = False
				.Alignment = WdParagraphAlignment.wdAlignParagraphLeft
				.FirstLineIndent = 0
			End With

			'Colorisation du fond du paragraphe
			With _appWord.Selection.ParagraphFormat
				With .Shading
					.Texture = WdTextureIndex.wdTextureNone
					.BackgroundPatternColor = (0 + 102 * 256 + 77 * 65536)
				End With
				'THE BORDERS
				.Borders(WdBorderType.wdBorderLeft).LineStyle = WdLineStyle.wdLineStyleNone
				.Borders(WdBorderType.wdBorderRight).LineStyle = WdLineStyle.wdLineStyleNone
				.Borders(WdBorderType.wdBorderTop).LineStyle = WdLineStyle.wdLineStyleNone
				.Borders(WdBorderType.wdBorderBottom).LineStyle = WdLineStyle.wdLineStyleNone
				With .Borders
					.DistanceFromTop = 1
					.DistanceFromLeft = 4
					.DistanceFromBottom = 1
					.DistanceFromRight = 4
					.Shadow = False
				End With
			End With


			With _appWord.Options
				.DefaultBorderLineStyle = WdLineStyle.wdLineStyleSingle
				.DefaultBorderLineWidth = WdLineWidth.wdLineWidth050pt
				.DefaultBorderColor = WdColor.wdColorAutomatic
			End With

			'Insertion du titre
			With _appWord.Selection.Font
				.Name = "Tahoma"
				.Size = 18
				.Bold = True
				.Italic = False
				.Color = WdColor.wdColorGold
				.Shadow = True
				.SmallCaps = True
				.Spacing = 2
			End With
			_appWord.Selection.MoveRight(WdUnits.wdCharacter, 1)
			_appWord.Selection.MoveLeft(WdUnits.wdCharacter, 1)
			_appWord.Selection.TypeText(titre)

			'Retour à la ligne et passage en Normal
			_appWord.Selection.TypeParagraph()
			_appWord.Selection.ParagraphFormat.Reset()

			'Remise en place de l'entrée
			With _appWord.Selection.ParagraphFormat
				.SpaceBeforeAuto = False
				.SpaceAfterAuto = False
				.LeftIndent = _appWord.CentimetersToPoints(4.44)
				.RightIndent = _appWord.CentimetersToPoints(1.27)
			End With
			With _appWord.Selection.Font
				.Name = "Tahoma"
				.Color = (29 + 104 * 256 + 92 * 65536)
			End With
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererTitreFicheTechnique : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try

	End Sub

	''' <summary>
	''' Moves the cursor to the bookmark signet, so the cursor-based insert and title methods write
	''' there next. Nothing is checked beforehand.
	''' </summary>
	Public Sub PlacerCurseur(ByVal signet As String)
		_appWord.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:=signet)
	End Sub

	Public Sub AjouterDeplacerSignet(ByVal signet As String)
		If _bookmarks Is Nothing Then
			_bookmarks = New Hashtable
		End If
		' Word's Bookmarks.Add replaces an existing bookmark of the same name, so this moves the
		' bookmark to the cursor. The name is not added to _bookmarks; the table is only created
		' if it is missing.
		_appWord.Selection.Bookmarks.Add(signet)
	End Sub

	Public Function cherchertexte(ByVal ceTexte As String) As Boolean

		Try
			_objDoc.Application.Selection.WholeStory()

			_objDoc.Application.Selection.Find.ClearFormatting()
			With _objDoc.Application.Selection.Find
				.Text = ceTexte
				.Replacement.Text = String.Empty
				.Forward = True
				.Wrap = WdFindWrap.wdFindStop
				.Format = False
				.MatchCase = False
				.MatchWholeWord = False
				.MatchKashida = False
				.MatchDiacritics = False
				.MatchAlefHamza = False
				.MatchControl = False
				.MatchWildcards = False
				.MatchSoundsLike = False
				.MatchAllWordForms = False
			End With
			Return _objDoc.Application.Selection.Find.Execute()

		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.cherchertexte", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Function

	Public Sub ProtegerDocument(Optional ByVal pwd As Object = Nothing)
		Try
			' Allows editing of form fields only. NoReset True keeps the values already typed into
			' the fields, and pwd is passed to Word unchanged.
			_objDoc.Protect(Word.WdProtectionType.wdAllowOnlyFormFields, True, pwd)
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de la protection du fichier Word : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	Public Sub DeProtegerDocument(Optional ByVal pwd As Object = Nothing)
		Try
			_objDoc.Unprotect(pwd)
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors du déverouillage du fichier Word : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	Public Sub ProtegerSection(ByVal pwd As Object, ByVal noSection As Integer)
		Try
			'On unprotege toutes les sections
			Dim iTotalSection As Integer = _objDoc.Sections.Count
			For iLcl As Integer = 1 To iTotalSection
				_objDoc.Sections.Item(iLcl).ProtectedForForms = False
			Next

			'On protège seulement la section en cours
			_objDoc.Sections.Item(noSection).ProtectedForForms = True
			_objDoc.Protect(Word.WdProtectionType.wdAllowOnlyFormFields, False, pwd)
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de la protection d'une section du fichier Word : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	Public Sub FermerWord(Optional ByVal NePasSauver As Boolean = False)

		Dim missing As Object = System.Reflection.Missing.Value
		Dim Save As Object
		If NePasSauver Then
			' Missing leaves it to Word to apply its own default save behaviour in Close and Quit.
			' wdDoNotSaveChanges discards the changes.
			Save = WdSaveOptions.wdDoNotSaveChanges
		Else
			Save = missing
		End If

		Try
			If Not (_objDoc Is Nothing) Then
				Try
					_objDoc.AttachedTemplate.Saved = True
					_objDoc.Close(Save, missing, missing)
				Catch exFermeture As Exception
					Welvovo.Core.LoggingManager.LogException(exFermeture, "GestionEditionsWord.FermerWord (Erreur lors de la fermeture du document)", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
				End Try
			End If
			If Not (_appWord Is Nothing) Then _appWord.Quit(Save, missing, missing)
			' The fields are cleared only when Quit succeeds. If it throws, they keep their old
			' references.
			_objDoc = Nothing
			_appWord = Nothing
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.FermerWord (Erreur lors de la fermeture de Word)", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	Public Sub VoirWord()
		Me._appWord.Visible = True
		Me._appWord.ShowMe()
	End Sub

	''' <summary>
	''' Tests whether the Word.Application class is registered under HKEY_CLASSES_ROOT, without
	''' starting Word. An exception is logged and the function returns the default False.
	''' </summary>
	Public Function VerifierWord() As Boolean
		Try
			Dim RKey As Microsoft.Win32.RegistryKey
			RKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Word.Application")
			If RKey IsNot Nothing Then RKey.Close()
			Return (Not (RKey Is Nothing))
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Erreur lors de la vérification de la présence de Word : ", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Function

	''' <summary>
	''' Sends the current document to the default printer with Word's default print settings, then
	''' waits two seconds before returning True. Returns False when no document is loaded or
	''' printing throws.
	''' </summary>
	Public Function ImpressionWordEnCours() As Boolean
		Dim missing As Object = System.Reflection.Missing.Value
		If _objDoc Is Nothing Then
			Return False
		End If
		Try
			_objDoc.PrintOut(missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing)
			Threading.Thread.Sleep(2000)

			Return True
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.ImpressionWordEnCours", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
			Return False
		End Try
	End Function

	''' <summary>
	''' Opens a .doc or .docx file in its own hidden Word instance, prints it and quits,
	''' independently of _appWord. For example, "C:\a\b.Docx" gives "DOCX", which is accepted. A
	''' path with no dot gives LastIndexOf -1, so the whole path is upper-cased, rejected, and the
	''' method returns False.
	''' </summary>
	Public Shared Function PrintWordFile(ByVal FilePath As String) As Boolean

		Dim extension As String = FilePath.Substring(FilePath.LastIndexOf(ChrW(46)) + 1).ToUpper
		If extension <> "DOCX" AndAlso extension <> "DOC" Then
			Return False
		End If

		'load word appilcation & template
		Dim missing As Object = System.Reflection.Missing.Value
		Dim appWord As Word.Application = Nothing
		Dim srcDoc As Word._Document = Nothing

		Try
			appWord = New Word.Application()
			appWord.Visible = False
			srcDoc = Nothing
			srcDoc = appWord.Documents.Open(FilePath, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing)
			srcDoc.PrintOut(missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing)

			Threading.Thread.Sleep(2000)

			'Fermer Word
			appWord.Quit(missing, missing, missing)

			Return True
		Catch ex As Exception
			'Essayer de fermer d'abord le document sans sauver
			If Not srcDoc Is Nothing Then
				Try
					srcDoc.Close(missing, missing, missing)
				Catch ex2 As Exception
				End Try
			End If
			' Word is made visible before the quit attempt, so if Quit fails the instance is left
			' visible rather than hidden.
			If appWord IsNot Nothing Then appWord.Visible = True

			'Essayer de fermer ensuite appword (Ce qui risque de renvoyer une erreur : appWord.close: appratement appWord a été fermé mais le programme n'en n'a pas conscience)
			If Not appWord Is Nothing Then
				Try
					appWord.Quit(missing, missing, missing)
				Catch ex2 As Exception
				End Try
			End If
			Return False
		End Try

	End Function

	''' <summary>
	''' Writes a copy of the document to cheminSortie &amp; fichiersortie, replacing any existing
	''' file. The two parts are joined directly, so cheminSortie must end with a path separator; for
	''' example, "C:\Sortie\" and "fiche.html". Only HTML and RTF (compared after ToUpper) choose an
	''' explicit format. Any other value leaves format as Nothing.
	''' </summary>
	Public Function genereFichierSortie(ByVal cheminSortie As String, ByVal fichiersortie As String, ByVal formatSortie As String) As Boolean

		Try
			If Not System.IO.Directory.Exists(cheminSortie) Then
				System.IO.Directory.CreateDirectory(cheminSortie)
			End If
			'on détruit le fichier existant
			If System.IO.File.Exists(cheminSortie & fichiersortie) Then
				System.IO.File.Delete(cheminSortie & fichiersortie)
			End If
			Dim format As Object = Nothing
			Select Case formatSortie.ToUpper
				Case "HTML"
					format = Word.WdSaveFormat.wdFormatHTML
				Case "RTF"
					format = Word.WdSaveFormat.wdFormatRTF
				Case Else

			End Select
			_objDoc.SaveAs(cheminSortie & fichiersortie, format)
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "FrmFiches->genereFichierSortie->ecriture fichier " & formatSortie, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
			Return False
		End Try

		Return True
	End Function

	''' <summary>
	''' Sets the displayed text of every hyperlink whose address contains "$" to the value behind
	''' the code after the "$". It looks first in the calculator's reference data, then in its
	''' calculation items. Returns True unless an exception occurs, in which case it shows the
	''' message and returns False.
	''' </summary>
	Public Function RemplacerLien(ByVal nomFichier As String) As Boolean
		Dim docTemporaire As Word.Document = Nothing
		Dim lien As Hyperlink
		Dim maDataRef As DonneesReferences
		Dim maDataRubriqueCalcul As DonneesRubriqueCalcul
		Dim codeLiens As String = String.Empty
		Dim iCptErreur As Integer = 0
		Dim colLiens As Hyperlinks
		Try
			colLiens = _objDoc.Hyperlinks
			For Each lien In colLiens
				If lien.Address IsNot Nothing AndAlso InStr(lien.Address, "$") <> 0 Then
					' Codes are extracted like this: "x$1234$" splits to "x", "1234", "" and gives
					' "1234". An address starting with "$" keeps everything after that first
					' character, so "$1234$" gives "1234$".
					If Not lien.Address.StartsWith(Chr(36)) Then
						Dim sTemp() As String = lien.Address.Split(Chr(36))
						If sTemp.Length > 1 AndAlso sTemp(1) IsNot Nothing Then
							codeLiens = sTemp(1)
						End If
					Else
						codeLiens = lien.Address.Substring(1, lien.Address.Length - 1)
					End If
					maDataRef = DorvoTor.leCalculateur.renvoiDonnee(codeLiens)
					If maDataRef IsNot Nothing Then
						' A numeric value of 0 counts as "no number" and falls through to the
						' text. A real 0 with no text is therefore shown as DONNEE SANS VALEUR and
						' counted as empty.
						If maDataRef.valeurNumerique <> 0 Then
							lien.TextToDisplay = maDataRef.valeurNumerique.ToString
						ElseIf maDataRef.valeurText <> Nothing Then
							lien.TextToDisplay = maDataRef.valeurText.ToString
						Else
							lien.TextToDisplay = "DONNEE SANS VALEUR"
							iCptErreur += 1
						End If
					Else
						maDataRubriqueCalcul = DorvoTor.leCalculateur.renvoiRubrique(codeLiens)
						If maDataRubriqueCalcul IsNot Nothing Then
							If maDataRubriqueCalcul.resultat Is Nothing Then
								' A calculation item with no result shows the name of its etat
								' enum value instead of a number.
								lien.TextToDisplay = [Enum].GetName(maDataRubriqueCalcul.etat.GetType, maDataRubriqueCalcul.etat)
							ElseIf String.IsNullOrEmpty(maDataRubriqueCalcul.resultat.ToString) Then
								lien.TextToDisplay = "RUBRIQUE SANS VALEUR"
								iCptErreur += 1
							Else
								lien.TextToDisplay = maDataRubriqueCalcul.resultat.ToString
							End If
						End If
					End If
					' Pending window messages are processed after each placeholder link so the
					' form stays responsive during long documents.
					System.Windows.Forms.Application.DoEvents()
				End If
			Next
			' Only empty values are counted. A code found in neither source leaves the link text
			' untouched and raises no warning.
			If iCptErreur > 0 Then
				MsgBox("Certaines valeures sont vides. Vérifier votre document", vbOKOnly, "Mise à jour des supports")
			End If
			Return True
		Catch ex As Exception
			MsgBox(ex.Message, vbOKOnly, "GestionEditionsWord.RemplacerLien")
			Return False
		End Try
	End Function

	''' <summary>
	''' Counts the document's hyperlinks by enumerating them. After an error, it shows the message
	''' and returns the default 0.
	''' </summary>
	Public Function CompterLiens(ByVal nomFichier As String) As Integer
		Dim colLiens As Hyperlinks
		Dim nbLiens As Integer
		nbLiens = 0
		Try
			colLiens = _objDoc.Hyperlinks
			For Each lien As Hyperlink In colLiens
				nbLiens = nbLiens + 1
			Next
			Return nbLiens
		Catch ex As Exception
			MsgBox(ex.Message, vbOKOnly, "GestionEditionPowerPoint.ListerSignets")
		End Try
	End Function

	''' <summary>
	''' Checks only the _bookmarks table, not the document, so a bookmark that exists in Word but
	''' was never added to the table reports False.
	''' </summary>
	Public Function SignetExiste(ByVal Signet As String) As Boolean
		Return _bookmarks.ContainsKey(Signet)
	End Function

	''' <summary>
	''' For each table bookmark named "µCA_&lt;code&gt;" or "µCA_&lt;code&gt;µ&lt;suffix&gt;", looks
	''' up the calculation item &lt;code&gt; and passes the bookmark to SupprimerSelection when its
	''' result is "0". For example, "µCA_1234µ2" gives resultaPartiel "1234µ2" and code "1234". The
	''' suffix lets several bookmarks share one code.
	''' </summary>
	Public Sub GererConditionsAffichagesParagraphes(ByRef CalculateurUtilise As Dordabex.Calculateur)
		Dim codeAuDel As String
		Dim resultaPartiel As String
		Try
			For Each Bookmark As String In _bookmarks.Keys
				If Bookmark.StartsWith("µCA_") Then
					resultaPartiel = Microsoft.VisualBasic.Right(Bookmark, Bookmark.Length - 4)
					If resultaPartiel.LastIndexOf("µ") <> -1 Then
						codeAuDel = Microsoft.VisualBasic.Left(resultaPartiel, resultaPartiel.LastIndexOf("µ"))
					Else
						codeAuDel = resultaPartiel
					End If

					If CalculateurUtilise.renvoiRubrique(codeAuDel) IsNot Nothing Then
						' Only the exact text "0" triggers the call; the comparison is
						' case-insensitive under Option Compare Text. An item that cannot be found
						' is logged and its bookmark is kept.
						If CalculateurUtilise.renvoiRubrique(codeAuDel).resultat = "0" Then
							SupprimerSelection(Bookmark, Bookmark)
						End If
					Else
						Welvovo.Core.LoggingManager.LogException(Nothing, "GestionEditionsWord.GererConditionsAffichagesParagraphes => Problème pour trouver le résultat de la rubrique : " & codeAuDel, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
					End If
				End If
			Next
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.GererConditionsAffichagesParagraphes", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' For each table bookmark "µPI_&lt;code&gt;[µ&lt;suffix&gt;]", decoded the same way as the
	''' µCA_ bookmarks, pastes TeteMecontent when the item's result is "0" and TeteContent
	''' otherwise. Codes that cannot be found are logged and get no picture.
	''' </summary>
	Public Sub InsérerPictosContentPasContent(ByRef CalculateurUtilise As Dordabex.Calculateur, ByVal TeteContent As Image, ByVal TeteMecontent As Image)
		Dim codeAuDel As String
		Dim resultaPartiel As String
		Try
			For Each Bookmark As String In _bookmarks.Keys
				If Bookmark.StartsWith("µPI_") Then
					resultaPartiel = Microsoft.VisualBasic.Right(Bookmark, Bookmark.Length - 4)
					If resultaPartiel.LastIndexOf("µ") <> -1 Then
						codeAuDel = Microsoft.VisualBasic.Left(resultaPartiel, resultaPartiel.LastIndexOf("µ"))
					Else
						codeAuDel = resultaPartiel
					End If

					If CalculateurUtilise.renvoiRubrique(codeAuDel) IsNot Nothing Then
						If CalculateurUtilise.renvoiRubrique(codeAuDel).resultat = "0" Then
							' This call resolves to the overload with optional sizes, so the
							' pictogram keeps its pasted size.
							InsererImage(TeteMecontent, Bookmark)
						Else
							InsererImage(TeteContent, Bookmark)
						End If
					Else
						Welvovo.Core.LoggingManager.LogException(Nothing, "GestionEditionsWord.InsérerPictosContentPasContent => Problème pour trouver le résultat de la rubrique : " & codeAuDel, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
					End If
				End If
			Next
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsérerPictosContentPasContent", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	Private Function NettoyerChaineDollars(ByVal sTemp As String) As String
		' Removes the first and last characters, so "$ABC$" gives "ABC". Strings shorter than two
		' characters throw.
		Return sTemp.Substring(1, sTemp.Length - 2)
	End Function

	''' <summary>
	''' Replaces every $...$ tag with its computed value, first in the main text from the top of the
	''' document and then inside each floating shape. The order matters because each pass starts
	''' from wherever the selection is.
	''' </summary>
	Public Sub InsererRubriquesRapport(ByRef CalculateurUtilise As Dordabex.Calculateur, ByVal NomEtude As String, ByVal ListesChampsARemplacer As Hashtable)
		'L'insertion des zones de textes se base sur un autre code (il faut faire attention de bien respecter cette règles ;  les autres seront dans le code traditionnel -Insérerrubriquesrapport Textes- )
		'La necessité d'intégrer les zones de textes dans le sytème traditionnel n'a pas été jugée pour l'instant important-> à refaire si besoin
		InsererRubriquesRapportTexte(CalculateurUtilise, NomEtude, ListesChampsARemplacer)
		InsererRubriquesRapportZonesDeTextes(CalculateurUtilise, NomEtude, ListesChampsARemplacer)
	End Sub

	''' <summary>
	''' Selects each shape of the document in turn and runs the same find-and-replace loop on that
	''' selection.
	''' </summary>
	Private Sub InsererRubriquesRapportZonesDeTextes(ByRef CalculateurUtilise As Dordabex.Calculateur, ByVal NomEtude As String, ByVal ListesChampsARemplacer As Hashtable)
		Dim myshape As Shape

		For Each myshape In _objDoc.Shapes
			myshape.Select()
			RechercherRemplacerBalises(CalculateurUtilise, NomEtude, ListesChampsARemplacer)
		Next
	End Sub

	Public Sub InsererRubriquesRapportTexte(ByRef CalculateurUtilise As Dordabex.Calculateur, ByVal NomEtude As String, ByVal ListesChampsARemplacer As Hashtable)
		' HomeKey moves the cursor to the start of the story, so the forward search covers the
		' whole main text.
		_appWord.Selection.HomeKey(Word.WdUnits.wdStory)
		RechercherRemplacerBalises(CalculateurUtilise, NomEtude, ListesChampsARemplacer)
	End Sub

	''' <summary>
	''' Repeats single replacements until a search finds nothing, or until RechercherRemplacerBalise
	''' fails and returns False. Collapsing to the start makes the next search begin where the last
	''' tag was.
	''' </summary>
	Private Sub RechercherRemplacerBalises(ByRef CalculateurUtilise As Dordabex.Calculateur, ByVal NomEtude As String, ByVal ListesChampsARemplacer As Hashtable)
		While RechercherRemplacerBalise(CalculateurUtilise, NomEtude, ListesChampsARemplacer)
			_appWord.Selection.Collapse(Word.WdCollapseDirection.wdCollapseStart)
		End While
	End Sub

	''' <summary>
	''' Finds the next $...$ tag forward from the selection, without wrapping, and replaces that one
	''' occurrence with the value from RemplacementValeurs. Returns whether a tag was found. After
	''' an exception it logs the error and returns the default False, which ends the calling loop.
	''' </summary>
	Private Function RechercherRemplacerBalise(ByRef CalculateurUtilise As Dordabex.Calculateur, ByVal NomEtude As String, ByVal ListesChampsARemplacer As Hashtable) As Boolean
		Try
			Dim sRemplacement As String = String.Empty
			With _appWord.Selection.Find
				.ClearFormatting()
				.Forward = True
				.MatchWholeWord = True
				.Wrap = Word.WdFindWrap.wdFindStop
				.MatchWildcards = True
				' With wildcards on, * matches the shortest run of text, so in "$A$ et $B$" the
				' first match is "$A$".
				.Text = "$*$"
				.Execute2007()
				If .Found Then
					sRemplacement = RemplacementValeurs(CalculateurUtilise, _appWord.Selection.Text, ListesChampsARemplacer, NomEtude)
					' Word's Replacement.Text holds at most 255 characters, so RTF values and
					' longer texts are put on the clipboard and inserted with "^c", the
					' clipboard-contents code. The RTF route also keeps the value's formatting.
					If sRemplacement.StartsWith("{\rtf") Then
						Clipboard.SetDataObject(New DataObject(DataFormats.Rtf, sRemplacement), False)
						.Replacement.Text = "^c"
					ElseIf sRemplacement.Length > 255 Then
						Clipboard.SetText(sRemplacement)
						.Replacement.Text = "^c"
					Else
						.Replacement.Text = sRemplacement
					End If
					.Execute2007(Replace:=WdReplace.wdReplaceOne)
				End If
				Return .Found
			End With
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.RechercherRemplacerBalise", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Function

	Private Function ObtenirValeur(ByVal code As String) As String
		Return String.Empty
	End Function

	''' <summary>
	''' Turns one whole tag such as "$NOM$" into its display text. It checks in order: an exact key
	''' in ListesChampsARemplacer, then a "$Q&lt;number&gt;$" question answer, then the calculator's
	''' reference data, and finally RenvoiValeur.
	''' </summary>
	Public Function RemplacementValeurs(ByVal CalculateurUtilise As Dordabex.Calculateur, ByVal ValeurBalise As String, ByVal ListesChampsARemplacer As Hashtable, ByVal NomEtude As String) As String
		Dim idQuestion As Integer
		Dim questionEvaluee As Object
		Dim questionEnTable As Question
		Dim valeurAAnalyser As String
		Dim laDonneeDeReference As DonneesReferences
		If ListesChampsARemplacer IsNot Nothing AndAlso ListesChampsARemplacer.ContainsKey(ValeurBalise) Then
			' The key must match the tag exactly, including both dollar signs, because the
			' Hashtable lookup is case-sensitive.
			Return ListesChampsARemplacer(ValeurBalise)
		ElseIf Left(ValeurBalise, 2).ToUpper = "$Q" AndAlso IsNumeric(ValeurBalise.Substring(2, ValeurBalise.Length - 3)) Then
			'Dans ce cas, c'est un renvoit d'une question spécifique
			Dim resultatQ As String = String.Empty
			questionEnTable = Nothing
			questionEvaluee = Nothing
			' For "$Q12$", Substring(2, 5 - 3) gives "12". The prefix test upper-cases the first
			' two characters, so "$q12$" is accepted too.
			idQuestion = CInt(ValeurBalise.Substring(2, ValeurBalise.Length - 3))
			If CalculateurUtilise.ReponsesAuxQuestions.ContainsKey(idQuestion) Then
				questionEvaluee = CalculateurUtilise.ReponsesAuxQuestions.Item(idQuestion)
			End If
			If CalculateurUtilise.HTQuestions.ContainsKey(idQuestion) Then
				questionEnTable = DirectCast(CalculateurUtilise.HTQuestions.Item(idQuestion), Question)
			End If
			If questionEvaluee IsNot Nothing Then
				resultatQ = DirectCast(questionEvaluee, Reponse).Libelle
			Else
				'Il peut arriver que l'on ait une question qui n'est pas passée par le calculateur (Liste / OuiNon)
				If questionEnTable IsNot Nothing Then
					' A question with no stored answer gives an empty string for the Oui_Non,
					' Jour, Texte and Liste types, and "0" for every other type. An unknown
					' question gives an empty string.
					Select Case questionEnTable.TypeReponse
						Case Question.eTypeReponse.Oui_Non
							resultatQ = String.Empty
						Case Question.eTypeReponse.Jour
							resultatQ = String.Empty
						Case Question.eTypeReponse.Texte
							resultatQ = String.Empty
						Case Question.eTypeReponse.Liste
							resultatQ = String.Empty
						Case Else
							resultatQ = "0"
					End Select

				Else
					resultatQ = String.Empty
				End If
			End If
			Return resultatQ
		Else
			' The dollar signs are stripped, so "$ABC$" becomes "ABC". Reference data is shown as
			' its number when it is non-zero, else as its text, else as DONNEE SANS VALEUR.
			valeurAAnalyser = ValeurBalise.Substring(1, ValeurBalise.Length - 2)

			laDonneeDeReference = CalculateurUtilise.renvoiDonnee(valeurAAnalyser)
			If laDonneeDeReference IsNot Nothing Then
				If laDonneeDeReference.valeurNumerique <> 0 Then
					Return laDonneeDeReference.valeurNumerique.ToString
				ElseIf laDonneeDeReference.valeurText <> Nothing Then
					Return laDonneeDeReference.valeurText.ToString
				Else
					Return "DONNEE SANS VALEUR"
				End If
			Else
				'On peut flasher sur une des données rubriques de type Numerique
				Return RenvoiValeur(valeurAAnalyser, CalculateurUtilise, NomEtude)
			End If
		End If
	End Function

	''' <summary>
	''' Turns a code into display text by trying a question answer first, then a calculation item,
	''' then reference data. Each source applies its own number formatting. Returns "" when nothing
	''' matches or any step throws.
	''' </summary>
	Public Shared Function RenvoiValeur(ByVal valeur As String, ByVal monCalculateurUtilise As Dordabex.Calculateur, ByVal NomEtude As String) As String
		Dim result As String = String.Empty
		Dim unite As String
		Try
			' A code written with "€", such as "1500€", is looked up as "1500", and the suffix "
			' &#128;" is appended to formatted calculation-item and reference values.
			If Split(valeur, "€").Length > 1 Then
				unite = " &#128;"
				valeur = Trim(valeur.Replace("€"c, " "c))
			Else
				unite = String.Empty
			End If

			'On regarde si c'est une réponse
			Dim laReponse As Reponse
			Dim laQuestion As Question
			' "Q12" and "$Q12" both look up question 12. Any other code, such as a name beginning
			' with Q, is passed as a string. A non-numeric rest after $Q throws, and the method
			' returns "".
			If valeur.StartsWith("Q") AndAlso IsNumeric(valeur.Substring(1)) Then
				valeur = valeur.Substring(1)
				laReponse = monCalculateurUtilise.RenvoiReponse(CInt(valeur))
				laQuestion = monCalculateurUtilise.renvoiQuestion(CInt(valeur))
			ElseIf valeur.StartsWith("$Q") Then
				valeur = valeur.Substring(2)
				laReponse = monCalculateurUtilise.RenvoiReponse(CInt(valeur))
				laQuestion = monCalculateurUtilise.renvoiQuestion(CInt(valeur))
			Else
				laReponse = monCalculateurUtilise.RenvoiReponse(valeur)
				laQuestion = monCalculateurUtilise.renvoiQuestion(valeur)
			End If

			If laReponse IsNot Nothing Then
				result = laReponse.Libelle
				If Not String.IsNullOrEmpty(result) Then
					' laQuestion is used without a null check, so an answer is expected to come
					' with its question. An empty answer falls through to the calculation-item
					' lookup.
					Select Case laQuestion.TypeReponse
						Case Question.eTypeReponse.Montant
							'Problème de type qui oblige à recheir à l'envers le formatage
							result = CDbl(result).ToString("### ### ##0.##") & " &#128;"
						Case Question.eTypeReponse.Pourcentage
							result = CDbl(result).ToString
							Dim sTemp() As String = result.Split(",")
							' The split on "," expects a comma decimal separator. For example,
							' "12,345" has the fraction "345", whose third digit is 5, so three
							' decimals are shown. "12,5" has the fraction "5", so it gets two
							' decimals, "12,50 %".
							If sTemp.Length > 1 AndAlso sTemp(1).Length > 2 AndAlso sTemp(1).Substring(2, 1) <> "0" Then
								result = CDbl(result).ToString("### ### ##0.000") & " %"
							Else
								result = CDbl(result).ToString("### ### ##0.00") & " %"
							End If
					End Select
					Return result
				End If
			ElseIf laQuestion IsNot Nothing Then
				' A known question without any answer yields "" and is not searched for as a
				' calculation item.
				Return ""
			End If

			'On renvoit une Rubrique ?
			Dim rubrique As DonneesRubriqueCalcul
			Dim valeurAffichee As String
			Dim valeurRecherchee As String
			' "1234$proj" looks up item "1234" and selects the stored value "PROJ". A code with no
			' "$" uses "ACTUEL".
			If valeur.Split(Chr(36)).Length > 1 Then
				valeurAffichee = valeur.Split(Chr(36))(1).ToUpper
				valeurRecherchee = valeur.Split(Chr(36))(0)
			Else
				valeurRecherchee = valeur
				valeurAffichee = "ACTUEL"
			End If

			rubrique = monCalculateurUtilise.renvoiRubrique(valeurRecherchee)
			If rubrique IsNot Nothing Then
				If valeurAffichee IsNot Nothing Then
					' For these study names (compared case-insensitively under Option Compare
					' Text), the value comes from the item's keyed resultats. For other studies it
					' is the commentaire for text items, or resultat otherwise.
					If NomEtude = "OPTIMUM" OrElse NomEtude = "OPTIMUM BONUS ENTREPRISE" OrElse NomEtude = "OPTIMUM BONUS DIRIGEANT" OrElse NomEtude = "CHOIX DU STATUT" OrElse NomEtude = "CHOIX DU STATUT - PHASE 2" OrElse NomEtude = "AUCUN" OrElse NomEtude = "DIAGNOSTIC RETRAITE" OrElse NomEtude = "RETRAITE EXPRESS" Then
						If rubrique.resultats IsNot Nothing Then result = rubrique.resultats(valeurAffichee)
					Else
						If rubrique.typeresultat = DonneesReferences.eNatureDonnee.Texte Then
							result = rubrique.commentaire
						Else
							If rubrique.resultat IsNot Nothing Then result = rubrique.resultat
						End If
					End If
				End If

				If Not String.IsNullOrEmpty(result) Then
					If NomEtude = "OPTIMUM" OrElse NomEtude = "OPTIMUM BONUS ENTREPRISE" OrElse NomEtude = "OPTIMUM BONUS DIRIGEANT" OrElse NomEtude = "CHOIX DU STATUT" OrElse NomEtude = "CHOIX DU STATUT - PHASE 2" OrElse NomEtude = "AUCUN" OrElse NomEtude = "DIAGNOSTIC RETRAITE" OrElse NomEtude = "RETRAITE EXPRESS" Then
						If rubrique.typeresultat <> DonneesReferences.eNatureDonnee.Entier AndAlso
								rubrique.typeresultat <> DonneesReferences.eNatureDonnee.Euros AndAlso
								rubrique.typeresultat <> DonneesReferences.eNatureDonnee.float AndAlso
								rubrique.typeresultat <> DonneesReferences.eNatureDonnee.Pourcentage Then
							' For the listed studies, a non-numeric item whose comment for that
							' key contains "$MSG_" shows the comment minus its first five
							' characters, so "$MSG_Texte" shows "Texte". Every other case jumps to
							' FinTest for the generic formatting.
							If rubrique.Commentaires(valeurAffichee) IsNot Nothing AndAlso CType(rubrique.Commentaires(valeurAffichee), String).Split(New String() {"$MSG_"}, StringSplitOptions.None).Length > 1 Then
								result = Microsoft.VisualBasic.Right(CStr(rubrique.Commentaires(valeurAffichee)), CStr(rubrique.Commentaires(valeurAffichee)).Length - 5)
							Else
								GoTo FinTest
							End If
						Else
							GoTo FinTest
						End If
					Else
FinTest:
						' The generic path is reached both by studies not in the list and by the
						' jumps above. It repeats the $MSG_ comment test, then formats the value
						' by its type.
						If rubrique.Commentaires IsNot Nothing AndAlso rubrique.typeresultat <> DonneesReferences.eNatureDonnee.Entier AndAlso
								rubrique.typeresultat <> DonneesReferences.eNatureDonnee.Euros AndAlso
								rubrique.typeresultat <> DonneesReferences.eNatureDonnee.float AndAlso
								rubrique.typeresultat <> DonneesReferences.eNatureDonnee.Pourcentage AndAlso
								rubrique.Commentaires(valeurAffichee) IsNot Nothing AndAlso CType(rubrique.Commentaires(valeurAffichee), String).Split(New String() {"$MSG_"}, StringSplitOptions.None).Length > 1 Then
							result = Microsoft.VisualBasic.Right(CStr(rubrique.Commentaires(valeurAffichee)), CStr(rubrique.Commentaires(valeurAffichee)).Length - 5)
						Else
							With rubrique
								Select Case rubrique.typeresultat
									Case DonneesReferences.eNatureDonnee.Pourcentage
										' Calculation-item percentages are stored as fractions and
										' multiplied by 100. "0,1234" becomes 12,34, whose
										' two-digit fraction gives "12,34 %". "0,12345" becomes
										' 12,345 and gives "12,345 %".
										Dim resCast As Double = CDbl(result)
										resCast = resCast * 100
										result = resCast.ToString
										Dim sTemp() As String = result.Split(",")
										If sTemp.Length > 1 AndAlso sTemp(1).Length > 2 AndAlso sTemp(1).Substring(2, 1) <> "0" Then
											result = resCast.ToString("### ### ##0.000") & " %"
										Else
											result = resCast.ToString("### ### ##0.00") & " %"
										End If
									Case DonneesReferences.eNatureDonnee.Entier
										If result.Split(","c).Length > 1 Then
											Try
												' Rounds half away from zero on the first decimal:
												' "12,7" gives 13, "12,3" gives 12 and "-12,7" gives
												' -13. If the parse fails, the raw text is kept.
												If CInt(result.Split(","c)(1).Substring(0, 1)) >= 5 Then
													result = (CInt(result.Split(","c)(0)) + If(result.StartsWith("-"), -1, 1)).ToString("### ### ##0.##")
												Else
													result = CInt(result.Split(","c)(0)).ToString("### ### ##0.##")
												End If
											Catch ex As Exception
											End Try
										Else
											If result = "0" Then
												'Pas de chiffre securisé
											Else
												result = CInt(result).ToString("### ### ##0.##")
											End If
										End If
									Case DonneesReferences.eNatureDonnee.Booleen
										' Only a value of 1 shows Oui; every other number shows
										' Non. A non-numeric value throws, and the method returns
										' "".
										If CInt(result) = 1 Then
											result = "Oui"
										Else
											result = "Non"
										End If
									Case DonneesReferences.eNatureDonnee.Tronc
										' Truncates instead of rounding: "12,9" gives "12". A
										' value with no comma is left as it is.
										If result.Split(","c).Length > 1 Then
											result = result.Split(","c)(0)
											result = CInt(result).ToString("### ### ##0.##")
										End If
									Case DonneesReferences.eNatureDonnee.Texte
										If result.StartsWith("$MSG") OrElse result.StartsWith("$IMP") Then
											' Drops a five-character "$MSG_"-style prefix, so
											' "$MSG_Bonjour" gives "Bonjour".
											result = result.Substring(5, result.Length - 5)
										End If
									Case Else
										result = CDbl(result).ToString("### ### ##0.##")
								End Select
							End With
						End If
					End If

					' A result of a single space is returned without the unit suffix.
					If result <> " " Then
						Return result & unite
					Else
						Return result
					End If
				Else
					Return ""
				End If
			End If

			'On recherche dans les données de référence
			Dim data As DonneesReferences = monCalculateurUtilise.renvoiDonnee(valeur)
			' Reached only when no calculation item matched. Text data is returned raw, with no
			' unit. Numbers are rounded to 4 decimals, and percentages here are not multiplied by
			' 100. Any formatting error is swallowed and ends in "".
			If data IsNot Nothing Then
				Try
					If data.nature = DonneesReferences.eNatureDonnee.Texte Then
						Return data.valeurText
					End If

					result = Math.Round(data.valeurNumerique, 4).ToString
					If Not String.IsNullOrEmpty(result) Then
						'Cast de la donnée
						Select Case data.nature
							Case DonneesReferences.eNatureDonnee.Pourcentage
								result = CDbl(result).ToString
								Dim sTemp() As String = result.Split(",")
								If sTemp.Length > 1 AndAlso sTemp(1).Length > 2 AndAlso sTemp(1).Substring(2, 1) <> "0" Then
									result = CType(result, Double).ToString("### ### ##0.000") & " %"
								Else
									result = CDbl(result).ToString("### ### ##0.00") & " %"
								End If
							Case DonneesReferences.eNatureDonnee.Entier
								result = CInt(result).ToString("### ### ##0.##")
							Case DonneesReferences.eNatureDonnee.Euros
								result = CDbl(result).ToString("### ### ##0.##")
							Case DonneesReferences.eNatureDonnee.Booleen
								If CBool(result) Then
									result = "Oui"
								Else
									result = "Non"
								End If
						End Select
						Return result & unite
					End If
				Catch ex As Exception
				End Try
			End If

			Return ""
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "Editions.RenvoiValeur", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
			Return ""
		End Try

	End Function

	''' <summary>
	''' Fills two cells of the Graphique_DR.xlsx workbook from two calculation items, rotates its
	''' pie chart according to their ratio, exports the chart as a PNG and pastes it at the bookmark
	''' Graph_DR_Camembert. Returns True when there is no such bookmark, and False when opening the
	''' workbook or any later step fails.
	''' </summary>
	Public Function GenerationGraphiqueXLSRetraite(ByRef CalculateurUtilise As Dordabex.Calculateur, ByVal CodeClientEnCours As String) As Boolean
		Dim monimage As Image
		Dim app As Microsoft.Office.Interop.Excel.Application = Nothing
		Dim classeur As Microsoft.Office.Interop.Excel.Workbook = Nothing
		Dim oFeuille As Microsoft.Office.Interop.Excel.Worksheet
		Dim maRange As Microsoft.Office.Interop.Excel.Range
		Dim Missing As Object = System.Reflection.Missing.Value
		Dim valeurCharge As Double
		Dim valeurPlafond As Double
		Dim monAngle As Integer
		Dim monGroup As Object
		Dim generationgraph As Boolean
		Try
			If SignetExiste("Graph_DR_Camembert") = True Then
				generationgraph = False
				Try
					app = New Microsoft.Office.Interop.Excel.Application
					classeur = app.Workbooks.Open(DorvoTor.PathApplicationData & "Dordabex\Donnees\Graphique_DR.xlsx", Missing, Missing, Missing, Missing, Missing, Missing, Missing, Missing, Missing, Missing, Missing, Missing, Missing, Missing)
					Dim NbSheet As Integer = classeur.Worksheets.Count
				Catch ex As Exception
					Welvovo.Core.LoggingManager.LogException(ex, "Editions.GenerationGraphiqueXLSRetraite : Impossible d'ouvrir le document", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
					If app IsNot Nothing Then
						Try
							app.Quit()
						Catch exQuit As Exception
						End Try
						app = Nothing
					End If
					Return False
				End Try

				' A2 and B2 on the Donnees sheet feed the chart. A missing item or result writes
				' "0" instead, and the Double used for the angle then stays 0.
				oFeuille = CType(classeur.Sheets("Donnees"), Microsoft.Office.Interop.Excel.Worksheet)
				maRange = oFeuille.Range("A2")
				If CalculateurUtilise.renvoiRubrique(275847) IsNot Nothing Then
					If CalculateurUtilise.renvoiRubrique(275847).resultat IsNot Nothing Then
						valeurCharge = CDbl(CalculateurUtilise.renvoiRubrique(275847).resultat)
						' Range.Replace swaps the cell's current displayed text for the new value,
						' which is written with the current culture's ToString.
						maRange.Replace(maRange.Text, valeurCharge.ToString)
					Else
						maRange.Replace(maRange.Text, "0")
					End If
				Else
					maRange.Replace(maRange.Text, "0")
				End If
				maRange = oFeuille.Range("B2")

				If CalculateurUtilise.renvoiRubrique(269876) IsNot Nothing Then
					If CalculateurUtilise.renvoiRubrique(269876).resultat IsNot Nothing Then
						valeurPlafond = CDbl(CalculateurUtilise.renvoiRubrique(269876).resultat)
						maRange.Replace(maRange.Text, valeurPlafond.ToString)
					Else
						maRange.Replace(maRange.Text, "0")
					End If
				Else
					maRange.Replace(maRange.Text, "0")
				End If
				'Récupération du graphique
				DirectCast(classeur.Sheets("Graphique"), Microsoft.Office.Interop.Excel.Worksheet).ChartObjects("Chart 1").Activate()
				'Ajout d'une gestion d'angle au camembert
				monAngle = 220
				' The ratio goes through CInt, which rounds to the nearest even integer on halves,
				' so 2.5 gives 2. For example, charge 3000 and ceiling 1000 give 3. A ceiling of 0
				' keeps 220.
				If valeurPlafond > 0 Then
					monAngle = CInt(valeurCharge / valeurPlafond)
				End If
				' Select Case takes the first matching case. A ratio of 0 or less gives 200, 1
				' gives 120, 2 gives 280, 3 gives 250, 4 gives 240, 5 to 10 give 220, 11 to 15
				' give 210, 16 to 20 give 200, and anything above gives 220.
				Select Case monAngle
					Case Is <= 0
						monAngle = 200
					Case Is <= 0
						monAngle = 170
					Case Is <= 0
						monAngle = 140
					Case Is <= 1
						monAngle = 120
					Case Is <= 1
						monAngle = 290
					Case Is <= 2
						monAngle = 280
					Case Is <= 2
						monAngle = 270
					Case Is <= 2
						monAngle = 260
					Case Is <= 3
						monAngle = 250
					Case Is <= 4
						monAngle = 240
					Case Is <= 5
						monAngle = 220
					Case Is <= 10
						monAngle = 220
					Case Is <= 15
						monAngle = 210
					Case Is <= 20
						monAngle = 200
					Case Else
						monAngle = 220
				End Select

				monGroup = classeur.ActiveChart.ChartGroups(1)
				monGroup.VaryByCategories = False
				' FirstSliceAngle rotates the pie by monAngle degrees.
				monGroup.FirstSliceAngle = monAngle
				monGroup = Nothing
				' The file name includes the client code, so "C01" gives Graphique_DR_C01.png in
				' the temporary folder. Close(False) discards the written cells, leaving the
				' workbook unchanged on disk.
				classeur.ActiveChart.Export(DorvoTor.PathRepertoireTemp & "Graphique_DR_" & CodeClientEnCours & ".png", "PNG")

				maRange = Nothing
				classeur.Close(False)
				classeur = Nothing
				app.Quit()
				app = Nothing
				' The PNG is inserted at its pasted size, and disposing the Bitmap releases its
				' hold on the file.
				monimage = New Bitmap(DorvoTor.PathRepertoireTemp & "Graphique_DR_" & CodeClientEnCours & ".png")
				InsererImage(monimage, "Graph_DR_Camembert")
				monimage.Dispose()
				generationgraph = True
			Else
				Return True
			End If


			Return generationgraph

		Catch ex As Exception
			' On error, the workbook and Excel are closed here. Paths that returned earlier have
			' already closed them or never opened them.
			Welvovo.Core.LoggingManager.LogException(ex, "Editions.GenerationGraphiqueXLSRetraite", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
			If classeur IsNot Nothing Then
				classeur.Close(False)
				classeur = Nothing
			End If
			If app IsNot Nothing Then
				app.Quit()
				app = Nothing
			End If
			Return False
		End Try

	End Function

	''' <summary>
	''' Walks every story of the document word by word and replaces each $...$ tag in place with its
	''' value from RemplacementValeurs. Word's word splitting can break a tag into several words, so
	''' the pieces are gathered into code and deleted as they are read.
	''' </summary>
	Public Function InsererRubriquesRapportOld(ByRef CalculateurUtilise As Dordabex.Calculateur, ByVal NomEtude As String, ByVal ListesChampsARemplacer As Hashtable) As Boolean
		Dim code As String = String.Empty
		Dim element As Integer = 1
		Dim elementTraite As Boolean = False
		Try
			' Switches to print view and the main-document pane before the scan.
			If _appWord.ActiveWindow.View.SplitSpecial = Word.WdSpecialPane.wdPaneNone Then
				_appWord.ActiveWindow.ActivePane.View.Type = Word.WdViewType.wdPrintView
			Else
				_appWord.ActiveWindow.View.Type = Word.WdViewType.wdPrintView
			End If

			If _appWord.ActiveWindow.ActivePane.View.SeekView <> Word.WdSeekView.wdSeekMainDocument Then
				_appWord.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekMainDocument
			End If

			For Each maStoryRange As Word.Range In _objDoc.StoryRanges
				Dim mot As IEnumerator = maStoryRange.Words.GetEnumerator()
				' When elementTraite is True, the loop reuses the current word without advancing.
				' After a replacement, that range holds the inserted value followed by the text
				' that came after the tag.
				While elementTraite OrElse mot.MoveNext()
					code = CType(mot.Current, Word.Range).Text
					Dim valeur As String
					If Not String.IsNullOrEmpty(code) Then
						code = code.Trim
						elementTraite = False
						If code.Contains("$") Then
							element += 1
							'Dans le texte
							If code.Trim.StartsWith("$") AndAlso code.Trim.EndsWith("$") Then
								' A lone "$" means the tag contains spaces. The following words
								' are appended to code and deleted until one of them contains the
								' closing "$".
								If code = "$" Then
									'Ccas d'espace dans la balise
									Dim startRange As Word.Range = CType(mot.Current, Word.Range)
									mot.MoveNext()
									maStoryRange = CType(mot.Current, Word.Range)
									startRange.Delete()

									While Not maStoryRange.Text.Contains("$")
										code &= maStoryRange.Text
										If maStoryRange IsNot Nothing Then
											Try
												maStoryRange.Delete()
											Catch ex As Exception
												Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererRubriquesRapport (maStoryRange.Delete()) : élément n°" & CStr(element) & " - ValeurBalise : " & code, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
											End Try
										End If
										mot.MoveNext()
										maStoryRange = CType(mot.Current, Word.Range)
									End While
									code &= Microsoft.VisualBasic.Left(maStoryRange.Text, maStoryRange.Text.IndexOf(Chr(36)) + 1).Trim
								End If
							Else
								'Nettoyage de l'avant balise
								Dim rangComplet As Integer = code.IndexOf(Chr(36))
								' A word with text before the "$" keeps the tag part from the
								' first "$". For example, "prix$12" gives code "$12", which is
								' removed from the range before the rest is collected.
								code = Microsoft.VisualBasic.Right(code, code.Length - rangComplet)
								maStoryRange = CType(mot.Current, Word.Range)
								maStoryRange.Text = maStoryRange.Text.Replace(code, "")
								mot.MoveNext()
								mot.MoveNext()
								maStoryRange = CType(mot.Current, Word.Range)
								While Not maStoryRange.Text.Contains("$")
									code &= maStoryRange.Text.Trim
									Dim startRange As Word.Range = CType(mot.Current, Word.Range)
									mot.MoveNext()
									maStoryRange = CType(mot.Current, Word.Range)
									startRange.Delete()
								End While
								code &= Microsoft.VisualBasic.Left(maStoryRange.Text, maStoryRange.Text.IndexOf(Chr(36)) + 1).Trim
							End If
							' Only the text after the closing "$" is kept in the range, and the
							' value plus a space is put in front of it.
							maStoryRange.Text = Microsoft.VisualBasic.Right(maStoryRange.Text, maStoryRange.Text.Length - (maStoryRange.Text.IndexOf(Chr(36)) + 1))
							valeur = RemplacementValeurs(CalculateurUtilise, code, ListesChampsARemplacer, NomEtude)
							' A "$MSG" or "$IMP" prefix is dropped from the value. RTF values are
							' pasted through the clipboard so their formatting is kept.
							If valeur.StartsWith("$MSG") OrElse valeur.StartsWith("$IMP") Then
								valeur = valeur.Substring(5, valeur.Length - 5)
							End If
							If valeur.StartsWith("{\rtf") Then ' cas des commentaires personnalisés
								Dim myData As New DataObject
								myData.SetData(DataFormats.Rtf, True, valeur)
								Clipboard.SetDataObject(myData, True)
								maStoryRange.Select()
								_appWord.Selection.PasteSpecial(, , , , Word.WdPasteDataType.wdPasteRTF)
							Else
								maStoryRange.Text = valeur & " " & maStoryRange.Text
							End If
							elementTraite = True
							System.Windows.Forms.Application.DoEvents()
						End If
					Else
						elementTraite = False
					End If

skip:
					' Stories linked through NextStoryRange are scanned the same way by jumping
					' back to skip. This copy of the logic neither strips $MSG/$IMP nor pastes
					' RTF.
					If maStoryRange.NextStoryRange IsNot Nothing Then
						maStoryRange = maStoryRange.NextStoryRange
						mot = maStoryRange.Words.GetEnumerator()
						While mot.MoveNext()
							code = CType(mot.Current, Word.Range).Text.Trim
							elementTraite = False
							If code.Contains("$") Then
								element += 1
								'Dans le texte
								If code.Trim.StartsWith("$") AndAlso code.Trim.EndsWith("$") Then
									If code = "$" Then
										'Ccas d'espace dans la balise
										Dim startRange As Word.Range = CType(mot.Current, Word.Range)
										mot.MoveNext()
										maStoryRange = CType(mot.Current, Word.Range)
										startRange.Delete()
										While Not maStoryRange.Text.Contains("$")
											code &= maStoryRange.Text
											Dim startRange2 As Word.Range = (maStoryRange)
											startRange2.Delete()
											mot.MoveNext()
											maStoryRange = CType(mot.Current, Word.Range)
										End While
										code &= Microsoft.VisualBasic.Left(maStoryRange.Text, maStoryRange.Text.IndexOf(Chr(36)) + 1).Trim
									End If
								Else
									'Nettoyage de l'avant balise
									Dim rangComplet As Integer = code.IndexOf(Chr(36))
									code = Microsoft.VisualBasic.Right(code, code.Length - rangComplet)
									maStoryRange = CType(mot.Current, Word.Range)
									maStoryRange.Text = maStoryRange.Text.Replace(code, "")
									mot.MoveNext()
									mot.MoveNext()
									maStoryRange = CType(mot.Current, Word.Range)
									While Not maStoryRange.Text.Contains("$")
										code &= maStoryRange.Text.Trim
										Dim startRange As Word.Range = CType(mot.Current, Word.Range)
										mot.MoveNext()
										maStoryRange = CType(mot.Current, Word.Range)
										startRange.Delete()
									End While
									code &= Microsoft.VisualBasic.Left(maStoryRange.Text, maStoryRange.Text.IndexOf(Chr(36)) + 1).Trim
								End If

								maStoryRange.Text = Microsoft.VisualBasic.Right(maStoryRange.Text, maStoryRange.Text.Length - (maStoryRange.Text.IndexOf(Chr(36)) + 1))
								valeur = RemplacementValeurs(CalculateurUtilise, code, ListesChampsARemplacer, NomEtude)
								maStoryRange.Text = valeur & " " & maStoryRange.Text
								elementTraite = True
								System.Windows.Forms.Application.DoEvents()
							End If
						End While
						GoTo skip
					End If
				End While
			Next

		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererRubriquesRapport (Erreur lors de l'insertion des rubriques dans le rapport) : élément n°" & CStr(element), Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		Finally
			' Processes pending window messages whether or not the scan failed.
			System.Windows.Forms.Application.DoEvents()
		End Try
	End Function

End Class
