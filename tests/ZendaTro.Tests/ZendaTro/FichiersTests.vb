' ZipUnzip is tested by zipping one text file with a password and extracting it into a folder,
' into the current folder when no destination is given, and with a wrong password. FileHelper is
' tested by exporting three tuples to CSV. EtatPartage supplies the folder and restores the
' current directory, which two of the tests change.
Imports System.IO
Imports Xunit
Imports ZendaTro

Namespace Bibliotheque

    ''' <summary>Zip archives with a password and the CSV export of FileHelper.</summary>
    <Collection("DorvoTor")>
    Public Class FichiersTests

        <Fact>
        Public Sub ZipUnzip_AllerRetourAvecMotDePasse()
            Using etat As New EtatPartage()
                Dim source As String = Path.Combine(etat.Dossier, "releve.txt")
                File.WriteAllText(source, "Trimestres 2019 : 4" & Environment.NewLine & "Trimestres 2020 : 3")
                Dim archive As String = Path.Combine(etat.Dossier, "releve.zip")
                Dim sortie As String = Path.Combine(etat.Dossier, "sortie")

                ' With garderLeCheminDestinationDansZip set to False, the entry is stored under
                ' its bare file name, so it is extracted as sortie/releve.txt.
                Assert.True(ZipUnzip.ZipFile(source, archive, mdp:="Pa55!", garderLeCheminDestinationDansZip:=False))
                ' The sortie folder is not created first, so UnzipFile is expected to create it.
                Assert.True(ZipUnzip.UnzipFile(archive, sortie, "Pa55!"))

                Assert.Equal(File.ReadAllText(source), File.ReadAllText(Path.Combine(sortie, "releve.txt")))
            End Using
        End Sub

        <Fact>
        Public Sub ZipUnzip_SansDestinationExtraitDansLeRepertoireCourant()
            Using etat As New EtatPartage()
                Dim source As String = Path.Combine(etat.Dossier, "releve.txt")
                File.WriteAllText(source, "Trimestres 2019 : 4")
                Dim archive As String = Path.Combine(etat.Dossier, "releve.zip")
                Assert.True(ZipUnzip.ZipFile(source, archive, mdp:="Pa55!", garderLeCheminDestinationDansZip:=False))
                Dim sortie As String = Directory.CreateDirectory(Path.Combine(etat.Dossier, "sortie")).FullName
                ' An empty destination extracts into the current directory, so the current
                ' directory is pointed at the folder to be checked.
                Environment.CurrentDirectory = sortie

                Assert.True(ZipUnzip.UnzipFile(archive, "", "Pa55!"))

                Assert.Equal(File.ReadAllText(source), File.ReadAllText(Path.Combine(sortie, "releve.txt")))
            End Using
        End Sub

        <Fact>
        Public Sub ZipUnzip_MauvaisMotDePasseRefuse()
            Using etat As New EtatPartage()
                Dim source As String = Path.Combine(etat.Dossier, "releve.txt")
                File.WriteAllText(source, "confidentiel")
                Dim archive As String = Path.Combine(etat.Dossier, "releve.zip")
                ZipUnzip.ZipFile(source, archive, mdp:="Pa55!", garderLeCheminDestinationDansZip:=False)

                ' A wrong password must produce False rather than an exception.
                Assert.False(ZipUnzip.UnzipFile(archive, Path.Combine(etat.Dossier, "sortie"), "autre"))
            End Using
        End Sub

        <Fact>
        Public Sub ExporterListeTuplesEnCsv_EcritLesLignesTriees()
            Using etat As New EtatPartage()
                ' The export writes under the fixed folder C:\Bombarde_Test\Export données\, a name that
                ' Mono takes as relative to the current folder (with MONO_IOMAP, as C:/Bombarde_Test/...).
                Environment.CurrentDirectory = etat.Dossier
                ' "C:" is passed as a plain path segment, which builds under the test folder the
                ' relative tree that the export writes into.
                Directory.CreateDirectory(Path.Combine(etat.Dossier, "C:", "Bombarde_Test", "Export données"))
                Dim lignes As New List(Of Tuple(Of Integer, Integer, Double)) From {
                    Tuple.Create(3, 30, 1.5), Tuple.Create(1, 10, 2.0), Tuple.Create(2, 20, 0.0)}

                ' The export ends by opening the file with the program associated with .csv; there is
                ' none here, which Process.Start reports with a Win32Exception.
                Dim ex As Exception = Record.Exception(Sub() FileHelper.ExporterListeTuplesEnCsv({"Annee", "Age", "Bonus"}, lignes, True, "bonus"))
                Assert.True(ex Is Nothing OrElse TypeOf ex Is ComponentModel.Win32Exception, If(ex?.ToString(), ""))

                ' The rows are expected sorted on the first item, 1, 2, 3, with fields separated
                ' by semicolons. Each double is formatted by ToString, so the expected text
                ' follows the machine's decimal separator; for example 1.5 may appear as 1,5.
                Dim attendu As String() = {"Annee;Age;Bonus", "1;10;" & 2.0.ToString(), "2;20;" & 0.0.ToString(), "3;30;" & 1.5.ToString()}
                ' The file is read through the same Windows-style path the export uses, resolved
                ' against the current directory set above.
                Assert.Equal(attendu, File.ReadAllLines("C:\Bombarde_Test\Export données\bonus.csv"))
            End Using
        End Sub

    End Class

End Namespace
