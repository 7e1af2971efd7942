Option Compare Text
Imports System.IO
Imports System.Windows.Forms
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports System
Imports system.text
Imports ZendaTro.Welvovo.Core

Public Class ZipUnzip
	''' <summary>
	''' Créer un fichier ZIP, si le fichier ZIP existe il sera écrasé par la nouvelle archive créée
	''' </summary>
	''' <param name="strFileToZip">Chemin du fichier à ajouter à l'archive</param>
	''' <param name="strZippedFile">Le chemin de l'archive à créer</param>
	''' <param name="nCompressionLevel">Compression level from 1 to 9</param>
	''' <param name="nBlockSize">Taille des blocs de lecture du fichier</param>
	''' <param name="mdp">Mot de passe du fichier zippé. Soit vide, soit compris entre 4 et 16 caractères.</param>
	''' <returns>True si l'opération s'est bien déroulée, False sinon</returns>
	''' <remarks></remarks>
	Public Shared Function ZipFile(ByVal strFileToZip As String,
							ByVal strZippedFile As String,
							Optional ByVal nCompressionLevel As Integer = 9,
							Optional ByVal nBlockSize As Integer = 4096,
							Optional ByVal mdp As String = "",
							Optional garderLeCheminDestinationDansZip As Boolean = True) As Boolean
		' Vérifier que le fichier à zipper existe
		If Not File.Exists(strFileToZip) Then
			' A missing source is logged and reported as False rather than thrown, and no archive
			' file is created.
			LoggingManager.LogException(Nothing, "ZendaTro.ZipFile : Fichier Introuvable : " & strFileToZip, LoggingManager.eTypeLogApplication.Log_Seul)
			Return False
		End If

		Dim oFileStream As FileStream = Nothing
		Dim oFileOut As FileStream = Nothing
		Dim oZipOut As ZipOutputStream = Nothing

		' Ouvrir le fichier à zipper
		oFileStream = New FileStream(strFileToZip, FileMode.Open, FileAccess.Read)
		' Créer le fichier de sortie
		Try
			oFileOut = File.Create(strZippedFile)
			oZipOut = New ZipOutputStream(oFileOut)
		Catch
			oFileStream.Close()
			Throw
		End Try
		'Gestion du mot de passe
		If (Not String.IsNullOrEmpty(mdp)) Then oZipOut.Password = mdp

		' créer le fichier zip
		Dim oZipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry
		' When False, only the text after the last directory separator is kept, e.g.
		' "C:\Data\a.txt" gives the entry "a.txt". Otherwise the path string exactly as passed
		' becomes the entry name.
		If Not garderLeCheminDestinationDansZip Then
			oZipEntry = New ZipEntry(strFileToZip.Substring(strFileToZip.LastIndexOf(System.IO.Path.DirectorySeparatorChar) + 1))
		Else
			oZipEntry = New ZipEntry(strFileToZip)
		End If

		oZipOut.PutNextEntry(oZipEntry)
		oZipOut.SetLevel(nCompressionLevel)   ' compression level 0-9, 9 étant maxi

		' Lecture du fichier à zipper par bloc
		Dim buffer As Byte() = New Byte(nBlockSize) {}
		' New Byte(nBlockSize) sets the upper bound, so the buffer holds nBlockSize + 1 bytes
		' (4097 with the default). The first block is copied before the loop, so an empty file
		' writes nothing and the loop is skipped because 0 < 0 is false.
		Dim nRead As Integer = oFileStream.Read(buffer, 0, buffer.Length)
		oZipOut.Write(buffer, 0, nRead)
		Try
			' Reading repeats until the running total reaches the file length, e.g. a 10000-byte
			' file with a 4097-byte buffer gives totals of 4097, 8194, then 10000.
			While nRead < oFileStream.Length
				Dim nReadInc As Integer = oFileStream.Read(buffer, 0, buffer.Length)
				oZipOut.Write(buffer, 0, nReadInc)
				nRead += nReadInc
			End While
		Catch ex As Exception
			' Only errors in the remaining reads and writes are caught here; errors from opening
			' the files or copying the first block go to the caller.
			LoggingManager.LogException(ex, "ZendaTro.ZipFile : ", LoggingManager.eTypeLogApplication.Log_Seul)
			oFileOut.Close()
			oFileStream.Close()
			Return False
		End Try
		' Finish completes the archive before the output is closed; the source stream is closed
		' last.
		oZipOut.Finish()
		oZipOut.Close()
		oFileStream.Close()

		Return True
	End Function
	''' <summary>
	''' Dézippe un fichier zip
	''' </summary>
	''' <param name="fichier">Chemin du fichier à dézipper (chemin complet et extension ".zip")</param>
	''' <param name="destination">Chemin du répertoire de destination du contenu du zip. Peut-être vide</param>
	''' <param name="mdp">Mot de passe du fichier zippé. Soit vide, soit compris entre 4 et 16 caractères.</param>
	''' <returns>True si dézippage OK, False sinon</returns>
	''' <remarks></remarks>
	Public Shared Function UnzipFile(ByVal fichier As String, ByVal destination As String, Optional ByVal mdp As String = "") As Boolean
		Dim inputStream As ZipInputStream = Nothing
		Dim StrPathTempo As String
		Dim OstreamC As Stream = Nothing

		Try
			' All of the work is inside Try, so a failure of any kind is logged and returns False.
			' Files already written by earlier entries stay on disk.
			inputStream = New ZipInputStream(File.OpenRead(fichier))
			'Gestion du mot de passe
			If (Not String.IsNullOrEmpty(mdp)) Then inputStream.Password = mdp

			' Répertoire de base dans lequel doit rester le contenu extrait : la destination, ou le répertoire courant sans destination
			' The base is normalized to a full path with a trailing separator, so the prefix test
			' below cannot accept a sibling such as "C:\Out2" for the base "C:\Out".
			Dim repertoireBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(destination), ".", destination))
			If Not repertoireBase.EndsWith(Path.DirectorySeparatorChar) Then repertoireBase += Path.DirectorySeparatorChar

			' loop through files
			Dim entry = inputStream.GetNextEntry()
			' Entries are handled in archive order. The data of each entry is read to its end
			' before GetNextEntry moves on.
			While Not entry Is Nothing
				' find and/or create destination directory structure
				StrPathTempo = destination
				Dim folder As String = Path.GetDirectoryName(entry.Name)
				Dim nomFichier As String = Path.GetFileName(entry.Name)

				' Without a destination, the entry's own folder is used relative to the current
				' directory, and an entry at the archive's root goes into the current directory. With
				' "C:\Out", the entry "docs/a.txt" resolves to "C:\Out\docs\a.txt".
				If String.IsNullOrEmpty(StrPathTempo) Then
					StrPathTempo = Path.Combine(".", folder)
				Else
					If Not StrPathTempo.EndsWith(Path.DirectorySeparatorChar) Then StrPathTempo += Path.DirectorySeparatorChar
					StrPathTempo += folder
				End If
				If Not StrPathTempo.EndsWith(Path.DirectorySeparatorChar) Then StrPathTempo += Path.DirectorySeparatorChar
				' GetFullPath resolves ".." segments, so "..\x.txt" under "C:\Out" becomes
				' "C:\x.txt", fails the case-insensitive prefix test, and throws; the Catch then
				' returns False.
				Dim cheminComplet As String = Path.GetFullPath(StrPathTempo & nomFichier)
				If Not cheminComplet.StartsWith(repertoireBase, StringComparison.OrdinalIgnoreCase) Then
					Throw New IOException("Entrée hors du répertoire de destination : " & entry.Name)
				End If
				' CreateDirectory creates every missing level of the path in one call.
				If Not Directory.Exists(StrPathTempo) Then
					'Création des répertoires si nécessaire 
					Directory.CreateDirectory(StrPathTempo)
				End If

				' Directory entries such as "docs/" have an empty file name, so only their folder
				' is created.
				If nomFichier <> String.Empty Then
					OstreamC = File.Create(StrPathTempo & nomFichier)

					Dim bl As Integer = 4096
					' The buffer holds 4097 bytes; bl is then reused as the count of bytes read.
					Dim ba() As Byte = New Byte(bl) {}

					Do
						' Read returns only bytes of the current entry and returns 0 at the end of
						' that entry, which ends the copy.
						bl = inputStream.Read(ba, 0, ba.Length)
						If bl <= 0 Then Exit Do
						OstreamC.Write(ba, 0, bl)
					Loop

					OstreamC.Close()
				End If

				' go to next file in archive
				entry = inputStream.GetNextEntry()
			End While
			inputStream.Close()

		Catch ex As Exception
			LoggingManager.LogException(ex, "ZendaTro.UnzipFile : ", LoggingManager.eTypeLogApplication.Log_Seul)
			If OstreamC IsNot Nothing Then OstreamC.Close()
			If inputStream IsNot Nothing Then inputStream.Close()
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Zippe un répertoire avec le contenu inclus
	''' </summary>
	''' <param name="folderSource">Chemin du répertoire à zipper</param>
	''' <param name="zipFile">Chemin du fichier ZIP à créer</param>
	''' <param name="pbar">Progress bar pour informer de l'avancement du traitement</param>
	''' <param name="password">Mot de passe du fichier zippé. Optionnel.</param>
	''' <param name="pdHandler">Event a traiter. Optionnel.</param>
	''' <param name="pfHandler">Event a traiter. Optionnel.</param>
	''' <returns>True si le zip s'est bien déroulé, False sinon</returns>
	''' <remarks></remarks>
	Public Shared Function ZipDirectory(ByVal folderSource As String, ByVal zipFile As String,
										ByVal pbar As System.Windows.Forms.ProgressBar, ByVal password As String,
										ByVal pdHandler As EventHandler(Of ICSharpCode.SharpZipLib.Core.DirectoryEventArgs),
										ByVal pfHandler As ICSharpCode.SharpZipLib.Core.ProcessFileHandler) As Boolean
		Try
			Dim fileCounts As Integer = 0
			' The total counts files in all subfolders, but not the folders themselves, and
			' becomes the progress bar maximum.
			fileCounts = FolderContentsCount(folderSource, fileCounts)
			' The bar is only reset here; no code in this method advances it, so any progress
			' depends on the handlers passed in.
			InitialiserProgressBar(pbar, fileCounts)
			Dim fastZipEvents As New ICSharpCode.SharpZipLib.Zip.FastZipEvents

			' The handlers are assigned as given and may be Nothing.
			AddHandler fastZipEvents.ProcessDirectory, pdHandler
			fastZipEvents.ProcessFile = pfHandler

			Dim fz As New ICSharpCode.SharpZipLib.Zip.FastZip(fastZipEvents)
			' Folders that contain no files are still written to the archive.
			fz.CreateEmptyDirectories = True

			If (Not String.IsNullOrEmpty(password)) Then fz.Password = password
			' True requests recursion into subfolders; the two empty strings are the file and
			' directory filters.
			fz.CreateZip(zipFile, folderSource, True, "", "")
		Catch ex As Exception
			' Unlike ZipFile and UnzipFile, this method shows the exception message to the user
			' instead of logging it.
			Communs.MessageBoxONYX(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Dézippe un répertoire avec le contenu inclus
	''' </summary>
	''' <param name="folderDestination">Chemin du répertoire de source et destination du zip. Ne doit pas être null ou vide</param>
	''' <param name="zipFile">Chemin du fichier ZIP à extraire</param>
	''' <param name="pbar">Progress bar pour informer de l'avancement du traitement</param>
	''' <param name="password">Mot de passe du fichier zippé. Optionnel.</param>
	''' <param name="pdHandler">Event a traiter. Optionnel. Nothing sinon</param>
	''' <param name="pfHandler">Event a traiter. Optionnel. Nothing sinon</param>
	''' <returns>True si le dézippage s'est bien déroulé, False sinon</returns>
	''' <remarks></remarks>
	Public Shared Function UnZipDirectory(ByVal folderDestination As String, ByVal zipFile As String, ByVal pbar As System.Windows.Forms.ProgressBar, ByVal password As String, ByVal pdHandler As EventHandler(Of ICSharpCode.SharpZipLib.Core.DirectoryEventArgs), ByVal pfHandler As ICSharpCode.SharpZipLib.Core.ProcessFileHandler) As Boolean
		Try

			' The archive is read once just to count its entries, directory entries included. If
			' this fails, for example on a missing file, control jumps to Catch before the bar is
			' touched.
			Dim cntInside As Integer = ZipContentsCount(zipFile, password)
			InitialiserProgressBar(pbar, cntInside)

			Dim fastZipEvents As New ICSharpCode.SharpZipLib.Zip.FastZipEvents
			AddHandler fastZipEvents.ProcessDirectory, pdHandler
			fastZipEvents.ProcessFile = pfHandler

			' Specify the callback
			Dim callback As New ICSharpCode.SharpZipLib.Zip.FastZip.ConfirmOverwriteDelegate(AddressOf NotifierClient)
			Dim fz As New FastZip(fastZipEvents)
			fz.CreateEmptyDirectories = True

			If (Not String.IsNullOrEmpty(password)) Then fz.Password = password
			' Overwrite.Always replaces existing files. The final True asks FastZip to restore the
			' file dates stored in the entries.
			fz.ExtractZip(zipFile, folderDestination, FastZip.Overwrite.Always, callback, "", "", True)
		Catch ex As Exception
			' String.Contains compares ordinally and case-sensitively, and Option Compare Text
			' does not change that, so only the lowercase "password" in the message selects the
			' password error text.
			If ex.Message.Contains("password") Then
				'https://github.com/icsharpcode/SharpZipLib/issues/677
				MsgBox("Erreur de mot de passe")
			Else
				' All other errors show the raw exception message.
				MsgBox(ex.Message)
			End If
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Initialise la ProgressBar
	''' </summary>
	''' <param name="progressbar">ProgressBar</param>
	''' <param name="cnt">Valeur max de la ProgressBar</param>
	''' <remarks></remarks>
	Friend Shared Sub InitialiserProgressBar(ByVal progressbar As System.Windows.Forms.ProgressBar, ByVal cnt As Integer)
		' A Nothing bar is allowed and simply skipped.
		If (progressbar IsNot Nothing) Then
			progressbar.Minimum = 0
			' With a count of 0, Minimum and Maximum are both 0 and the bar stays empty.
			progressbar.Maximum = cnt
			progressbar.Value = 0
		End If
	End Sub

	''' <summary>
	''' Demander à l'user s'il veut écraser le fichier ou pas
	''' </summary>
	''' <param name="filename">Nom du fichier à ecraser</param>
	''' <returns>True si écrasé OK, False si non</returns>
	''' <remarks></remarks>
	Friend Shared Function NotifierClient(filename As String) As Boolean
		' Only a Yes answer returns True; No or closing the box returns False.
		If (MsgBox("Voulez-vous remplacez le fichier " & filename, MsgBoxStyle.YesNo, "Remplacement de fichier") = MsgBoxResult.Yes) Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Récupérer le nombre d'éléments dans le fichier zip
	''' </summary>
	''' <param name="zipfile">Chemin du fichier ZIP</param>
	''' <param name="password">Mot de passe du fichier zip, optionnel</param>
	''' <returns>Nombre d'éléments dans le fichier zip</returns>
	''' <remarks></remarks>
	Friend Shared Function ZipContentsCount(ByVal zipfile As String, ByVal password As String) As Integer
		' The stream is opened outside any Try, so an exception here reaches the caller, which is
		' UnZipDirectory's Catch.
		Using ZInputStream As New ZipInputStream(File.OpenRead(zipfile))
		'Gestion du mot de passe
		If (Not String.IsNullOrEmpty(password)) Then ZInputStream.Password = password
		Dim zipEntry As ZipEntry = ZInputStream.GetNextEntry()

		Dim count As Integer = 0
		' Every entry counts, folders included, e.g. "docs/" and "docs/a.txt" give 2.
		While (Not IsNothing(zipEntry))
			count = count + 1
			zipEntry = ZInputStream.GetNextEntry()
		End While

		Return count
		End Using
	End Function

	''' <summary>
	''' Récupérer le nombre d'éléments dans le répertoire
	''' </summary>
	''' <param name="targetdir">Chemin du répertoire</param>
	''' <param name="fileCounts">Nombre d'éléments dans le répertoire. Attention : cette fonction est récursive. A mettre à 0 lors de l'appel initial.</param>
	''' <returns>Nombre d'éléments dans le répertoire</returns>
	''' <remarks></remarks>
	Friend Shared Function FolderContentsCount(ByVal targetdir As String, ByRef fileCounts As Integer) As Integer
		' fileCounts is ByRef and accumulates across the recursion. For example, 2 files in the
		' root and 3 in a subfolder end at 5.
		Dim fileEntries As String() = Directory.GetFiles(targetdir)
		fileCounts += fileEntries.Length
		Dim subdirectoryEntries As String() = Directory.GetDirectories(targetdir)
		For Each subdirectory As String In subdirectoryEntries
			' The return value is discarded because the ByRef argument already carries the running
			' total.
			Call FolderContentsCount(subdirectory.ToString(), fileCounts)
		Next
		Return fileCounts
	End Function

End Class
