Public Module FileHelper

    ''' <summary>
    ''' Returns the highest integer found between the last underscore and the last dot of the files
    ''' matching patternFile at the top level of DorvoTor.PathRepertoireTemp, or 0 when
    ''' none match or none end in a number.
    ''' </summary>
    Public Function ObtenirDernierNumeroOrdre(repertoire As String, patternFile As String) As Integer

        Dim derniereValeur As Integer = 0
        Dim iTemp As Integer = 0

        Dim files() As String = IO.Directory.GetFiles(DorvoTor.PathRepertoireTemp, patternFile, IO.SearchOption.TopDirectoryOnly)
        For Each file As String In files
            ' The underscore index is taken on the full path but applied to the dot-trimmed text,
            ' which works because the underscore comes first: "graphe7_1_3.png" yields "3", while
            ' a name without an underscore fails to parse and is skipped.
            If Integer.TryParse(file.Substring(0, file.LastIndexOf("."c)).Substring(file.LastIndexOf("_"c) + 1), iTemp) AndAlso iTemp > derniereValeur Then
                derniereValeur = iTemp
            End If
        Next

        Return derniereValeur

    End Function

    ''' <summary>
    ''' An access refusal is only logged, and other errors propagate. Because the parameter is
    ''' ByRef, the caller's variable gains a trailing separator, so a file name can be appended to
    ''' it directly.
    ''' </summary>
    Public Sub TesterCreerChemin(ByRef pathDirectory As String)
        If Not IO.Directory.Exists(pathDirectory) Then
            Try
                IO.Directory.CreateDirectory(pathDirectory)
            Catch ex As UnauthorizedAccessException
                Welvovo.Core.LoggingManager.LogException(ex, "Création de répertoire impossible", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            End Try
        End If
        ' Ajout du caractère de fin de chemin au chemin du répertoire
        If Not pathDirectory.EndsWith(IO.Path.DirectorySeparatorChar) Then
            pathDirectory = pathDirectory & IO.Path.DirectorySeparatorChar
        End If
    End Sub

    Public Sub DeepCopy(source As IO.DirectoryInfo, target As IO.DirectoryInfo, onEcrase As Boolean)

        ' This is a substring test on full paths ending with a separator. A target such as C:\a\b inside the source
        ' C:\a is refused, because the recursion would otherwise copy into itself.
        If (target.FullName.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar).Contains(source.FullName.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar) Then
            Throw New Exception("La copie du répertoire n'est pas possible, car un conflit d'arborescence a été détecté.")
        End If
        ' copie récursive de l'arborescence
        For Each dir As IO.DirectoryInfo In source.EnumerateDirectories()
            DeepCopy(dir, target.CreateSubdirectory(dir.Name), onEcrase)
        Next

        ' copie des fichiers contenus dans l'arborescence
        For Each file In source.EnumerateFiles()
            ' When onEcrase is False, an existing file makes CopyTo throw, which leaves a partial
            ' copy behind.
            file.CopyTo(IO.Path.Combine(target.FullName, file.Name), onEcrase)
        Next
    End Sub

    Public Sub MoveDirectory(source As IO.DirectoryInfo, target As IO.DirectoryInfo, onEcrase As Boolean)

        DeepCopy(source, target, onEcrase)
        ' This line is reached only if DeepCopy returns normally, so a failed copy leaves the
        ' source in place.
        IO.Directory.Delete(source.FullName, True)

    End Sub

    Public Sub ExporterListeTuplesEnCsv(headers As String(), liste As IEnumerable(Of Tuple(Of Integer, Integer, Double)), ordonnerSelonColonne1 As Boolean, nomFichierResultats As String)

        Dim datas As IEnumerable(Of String())
        If ordonnerSelonColonne1 Then
            ' The query is deferred, so rows are built only while the writer loops. Numbers use
            ' the current culture's format, and no field is quoted.
            datas = From row In liste
                    Order By row.Item1 Ascending
                    Select {row.Item1.ToString, row.Item2.ToString, row.Item3.ToString}
        Else
            datas = From row In liste
                    Select {row.Item1.ToString, row.Item2.ToString, row.Item3.ToString}
        End If

        If string.IsNullOrEmpty(nomFichierResultats) Then
            nomFichierResultats = "exportBonus"
        End If
        Dim pathRep As String = "C:\Bombarde_Test\Export données\"
        Dim pathFichierResultats As String = $"{pathRep}{nomFichierResultats}.csv"

        If Not IO.Directory.Exists(pathRep) Then
            IO.Directory.CreateDirectory(pathRep)
        End If

        Using writer As New System.IO.StreamWriter(pathFichierResultats)

            writer.WriteLine(String.Join(";", headers))
            For Each row In datas
                writer.WriteLine(String.Join(";", row))
            Next

        End Using

        ' Opens the CSV through the shell with its associated application.
        Process.Start(pathFichierResultats)

    End Sub
End Module
