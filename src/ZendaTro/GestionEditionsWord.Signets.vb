Option Compare Text
Imports Microsoft.Office
Imports Microsoft.Office.Interop

''' <summary>
''' Bookmark helpers of GestionEditionsWord: reading the bookmark names, writing text at a bookmark,
''' copying or removing the text between two bookmarks.
''' </summary>
Partial Public Class GestionEditionsWord

	''' <summary>
	''' Fills Bookmarks with the names of the document's bookmarks (key and value are the name).
	''' </summary>
	Public Sub LireSignets()
		_bookmarks = New Hashtable
		Try
			For Each signet As Word.Bookmark In _objDoc.Bookmarks
				_bookmarks(signet.Name) = signet.Name
			Next
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.LireSignets", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Writes texte at the bookmark signet, or at the cursor when no bookmark is named. The text
	''' replaces the bookmark's content, or with ajouter goes after it; the bookmark is then set
	''' around the whole text, so later calls with ajouter add one after the other. A bookmark
	''' absent from the document is skipped.
	''' </summary>
	Public Sub InsererTexte(ByVal texte As String, Optional ByVal signet As String = Nothing, Optional ByVal ajouter As Boolean = False)
		Try
			If String.IsNullOrEmpty(signet) Then
				_appWord.Selection.TypeText(If(texte, String.Empty))
				Return
			End If
			If Not _objDoc.Bookmarks.Exists(signet) Then Return
			Dim plage As Word.Range = _objDoc.Bookmarks(signet).Range
			If ajouter Then
				plage.InsertAfter(If(texte, String.Empty))
			Else
				plage.Text = If(texte, String.Empty)
			End If
			_objDoc.Bookmarks.Add(signet, plage)
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.InsererTexte : " & signet, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Removes the bookmark nom from the document, leaving its text. Bookmarks keeps the name, so
	''' callers may delete while walking Bookmarks.Keys.
	''' </summary>
	Public Sub DeleteSignets(ByVal nom As String)
		Try
			If _objDoc.Bookmarks.Exists(nom) Then _objDoc.Bookmarks(nom).Delete()
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.DeleteSignets : " & nom, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Selects the text between the bookmarks signetDebut and signetFin (the bookmarks' own text
	''' too with avecSignets) and copies it to the clipboard. DorvoTor.WordSelection holds the
	''' selection, or Nothing when a bookmark is missing.
	''' </summary>
	Public Sub CopierRTF(ByVal signetDebut As String, ByVal signetFin As String, ByVal avecSignets As Boolean)
		DorvoTor.WordSelection = Nothing
		Try
			If Not (_objDoc.Bookmarks.Exists(signetDebut) AndAlso _objDoc.Bookmarks.Exists(signetFin)) Then Return
			Dim debut As Word.Range = _objDoc.Bookmarks(signetDebut).Range
			Dim fin As Word.Range = _objDoc.Bookmarks(signetFin).Range
			If avecSignets Then
				_objDoc.Range(debut.Start, fin.End).Select()
			Else
				_objDoc.Range(debut.End, fin.Start).Select()
			End If
			_appWord.Selection.Copy()
			DorvoTor.WordSelection = _appWord.Selection
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.CopierRTF", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	''' <summary>
	''' Deletes the document text from the start of the bookmark signetDebut to the end of the
	''' bookmark signetFin; with the same bookmark twice, that bookmark's text. Nothing is done
	''' when either bookmark is missing.
	''' </summary>
	Public Sub SupprimerSelection(ByVal signetDebut As String, ByVal signetFin As String)
		Try
			Dim plage As Word.Range = PlageEntreSignets(signetDebut, signetFin)
			If plage IsNot Nothing Then plage.Delete()
		Catch ex As Exception
			Welvovo.Core.LoggingManager.LogException(ex, "GestionEditionsWord.SupprimerSelection : " & signetDebut, Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Sub

End Class
