Imports System.IO
Imports Xunit
Imports ZendaTro.Tests.Database
Imports Programme = Dordabex
Imports Commun = Dordabex.Communs.Communs

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Namespace DordabexTests

    ''' <summary>
    ''' Registers the Office stand-in as installed, starts the SQL Server stand-in on new copies of the client and reference databases (the scripts
    ''' of src/ZendaTro/sql), writes Dordabex's shipped Parametres.xml with the test server's port in a new folder, points Dordabex's
    ''' PathParametres setting at its folder and runs the README's start from the repository root: Start.Main for tool Dordabex5 and user "conseil".
    ''' </summary>
    Public Class DordabexFixture
        Implements IDisposable

        Public Const Port As Integer = 14338
        Public Const Outil As String = "Dordabex5"
        Public Const Login As String = "conseil"
        Private ReadOnly _serveur As Process

        Public Sub New()
            ' The Office install step of the README's start: Word, Excel and PowerPoint registered as installed.
            Microsoft.Office.Interop.Installation.Main()
            Dim dossier As String = ServeurSql.NouveauDossier("dordabex-")
            ServeurSql.EcrireParametres(Path.Combine(ServeurSql.Racine, "src", "Dordabex", "config", "Parametres.xml"), dossier, Port, {"BDServeur", "BDServeur2"}, {})
            _serveur = ServeurSql.Demarrer(Port, dossier)

            ' PathParametres is an application setting of Dordabex (read-only for its code): the test
            ' puts the folder in the settings object, as the program's .config file does.
            Dim reglages As Object = GetType(Programme.Start).Assembly.GetType("Dordabex.My.MySettings").GetProperty("Default").GetValue(Nothing)
            CType(reglages, System.Configuration.ApplicationSettingsBase)("PathParametres") = dossier & Path.DirectorySeparatorChar

            ' "1 Dordabex5 conseil secret" from the repository root, whose paths the shipped Parametres.xml names: the start ends
            ' on its message that the main window cannot be built (WPF), which the timer closes.
            Directory.SetCurrentDirectory(ServeurSql.Racine())
            Using fermeture As System.Windows.Forms.Timer = RepondreAuxDialogues()
                Programme.Start.Main({"1", Outil, Login, "secret"})
            End Using
            ' The start ends with Application.Exit, whose quit message stays in the thread's queue under Mono and would close
            ' the next dialog a test opens at once (the RIS import's file dialog when its test runs alone): it is taken here.
            Application.DoEvents()
            ' The main window's Load then loads the calculator's reference data (questions, rubriques).
            Commun.monCalculateur.ChargeDonnees()
        End Sub

        ''' <summary>
        ''' Answers the dialogs that a screen opens, as a user would, until the timer is stopped: a message box is
        ''' closed; with a file name, the file dialog gets it and is confirmed.
        ''' </summary>
        Public Shared Function RepondreAuxDialogues(Optional ByVal fichier As String = Nothing) As System.Windows.Forms.Timer
            Dim minuterie As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler minuterie.Tick, Sub()
                                           For Each fenetre As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                               If fenetre.GetType().Name.Contains("MessageBox") Then
                                                   fenetre.Close()
                                               ElseIf fichier IsNot Nothing AndAlso fenetre.GetType().Name = "DialogForm" Then
                                                   Dim controles As New List(Of Control)
                                                   Dim aVoir As New Queue(Of Control)({fenetre})
                                                   While aVoir.Count > 0
                                                       Dim c As Control = aVoir.Dequeue()
                                                       controles.Add(c)
                                                       For Each enfant As Control In c.Controls
                                                           aVoir.Enqueue(enfant)
                                                       Next
                                                   End While
                                                   controles.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.Text = "").Text = fichier
                                                   controles.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                                               End If
                                           Next
                                       End Sub
            minuterie.Start()
            Return minuterie
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ServeurSql.Arreter(_serveur)
        End Sub
    End Class

    ' Dordabex and ZendaTro keep their state in shared fields (DorvoTor, Communs): the test classes run one after the other.
    <CollectionDefinition("Dordabex")>
    Public Class DordabexCollection
        Implements ICollectionFixture(Of DordabexFixture)
    End Class

End Namespace
