Imports ZendaTro
Imports Welvovo.Shared.Utils.RIS
Imports ZendaTro.Welvovo.Core

''' <summary>
''' Runs the client-data import once, when the window is first activated, and reports the outcome in
''' the read-only progress box and in message boxes. The caller must set _objImportFichier before
''' showing the form. executer gives the importer the progress box, calls lancerLaMoulinette, and
''' maps the returned state to messages; for three outcomes it also records a state under the
''' current tool code. If the client file is missing, the user may pick a folder, which is stored on
''' the importer before executer runs again. The Close button stays disabled for the whole run.
''' </summary>
Public Class FrmImportDonneesClients
    ''' <summary>
    ''' Public so the opening code can supply the importer; if it is still Nothing when the window
    ''' activates, the run is abandoned with an error message.
    ''' </summary>
    Public _objImportFichier As importFichierClient
    ''' <summary>
    ''' Activated fires each time the window regains focus, so this flag keeps the import to a
    ''' single run per form instance.
    ''' </summary>
    Dim PremiereFois As Boolean = True
    Private Sub FrmImportDonneesClients_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Me.PremiereFois Then
            Me.PremiereFois = False
            Me.executer()

        End If
    End Sub

    Public Sub me_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Panel1 also starts hidden in the designer, so its file box and colour buttons are
        ' neither visible nor usable here.
        Me.Panel1.Enabled = False
    End Sub

    Private Function RechercheRepertoire() As String
        Dim rtn As String = String.Empty
        Dim folderDlg As New FolderBrowserDialog
        folderDlg.Description = "Sélection du répertoire des Outils Calculis Excel"

        ' The dialog result is ignored; a cancelled dialog leaves SelectedPath empty, so the
        ' function returns String.Empty.
        folderDlg.ShowDialog()
        If Not String.IsNullOrEmpty(folderDlg.SelectedPath) Then
            rtn = ZendaTro.Communs.NormalisePath(folderDlg.SelectedPath.ToString)
        End If
        Return rtn
    End Function

    Public Sub executer()
        ' Pumps pending messages so the window is fully painted before the long import begins.
        Application.DoEvents()
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.btnAnnuler.Enabled = False
            Application.DoEvents()

            ' ToLower makes the tool-code test case-insensitive; only this tool shows the notice
            ' about fields that cannot be migrated.
            If Communs.Communs.CodeOutilEnCours.ToLower = "dordabex2" Then
                MessageBoxONYX("Vous vous apprêtez à migrer vos études du logiciel « Diagnostic Retraite », développé sous Excel, au logiciel « Stratégie Retraite », conçu en langage de programmation .NET." & vbCrLf &
                                "Pour des raisons techniques, certains des champs de vos anciennes études ne pourront être repris automatiquement dans la nouvelle version de votre logiciel." & vbCrLf &
                                "Les données concernées sont les suivantes :" & vbCrLf &
                                "   - La date de naissance du client." & vbCrLf &
                                "   - La date de son départ en retraite présumée" & vbCrLf &
                                "   - Les régimes de retraite carrière passée et carrière future." & vbCrLf &
                                "   - Les revenus annuels (rémunération de gérance) de la carrière future." & vbCrLf &
                                "   - Le nombre de points de retraite des tranches B et C d’un client relevant du régime général des salariés n’ayant pas cotisé auprès d’un régime unique." & vbCrLf &
                                "Sachez cependant que vous avez la possibilité de récupérer à tout moment ces informations." & vbCrLf &
                                "En effet, vous conservez sur votre système l’ancienne version de votre outil; si vous avez opté pour une installation par défaut de votre Espace Calculis, vous devriez pouvoir y accéder en ouvrant le fichier :  C:\Calculis\bretraite\Lanceret.xls" & vbCrLf &
                                "Nous vous invitons alors à renseigner manuellement les informations qui feraient défaut à la reprise de vos anciens dossiers." & vbCrLf &
                                "Nous vous remercions de votre compréhension et vous souhaitons une excellente utilisation du logiciel « Stratégie Retraite »." & vbCrLf & vbCrLf &
                                "                                                                                                                                             L’équipe CALCULIS" & vbCrLf,
                                "", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If


            If Not _objImportFichier Is Nothing Then
                ' Set before lancerLaMoulinette so the importer holds the same text box that the
                ' outcome lines below are appended to.
                _objImportFichier.info = Me.txtDéroulement
                Dim resultat As importFichierClient.eEtatImport
                resultat = _objImportFichier.lancerLaMoulinette()

                Select Case resultat
                    Case importFichierClient.eEtatImport.fichierClientNonTrouve
                        ' The message box result decides the path: OK asks for the folder, while
                        ' Cancel only logs that nothing was imported and records no state.
                        If MessageBoxONYX("Le fichier client n'a pas été trouvé à l'emplacement prévu." & Chr(13) & "Vous devez définir le repertoire d'installation des outils Calculis", "", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.OK Then

                            Dim monrepertoire As String
                            monrepertoire = RechercheRepertoire()
                            ' Exit Sub still runs the Finally block, so the Close button is
                            ' re-enabled when the folder choice is abandoned.
                            If String.IsNullOrEmpty(monrepertoire) Then Exit Sub

                            ' The chosen folder replaces the importer's client-file location
                            ' before the retry.
                            _objImportFichier.fichierClientAutiliser = monrepertoire
                            ' The nested call repeats the whole sequence, including the tool
                            ' notice, and its own Finally restores the cursor; Exit Sub then stops
                            ' this call from reaching any other outcome.
                            Me.executer()
                            Exit Sub
                        Else
                            Me.txtDéroulement.Text &= Chr(13) & Chr(10) & "Aucune donnée n'a été importée"
                        End If
                    Case importFichierClient.eEtatImport.fichierEnteteNonTrouve
                        Me.txtDéroulement.Text &= Chr(13) & Chr(10) & "Le Traitement n'a pas pu commencer"
                        MessageBoxONYX("Le fichier paramètre n'a pas été trouvé.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' Records the missing-parameter-file state under the current tool code.
                        _objImportFichier.setEtatByName(Communs.Communs.CodeOutilEnCours, Communs.Communs.EtatImport.FichierNonTrouve)
                    Case importFichierClient.eEtatImport.reussi
                        ' Both success and partial success report the importer's nbClient and
                        ' nbReponses counts, for example "3 client(s) et 12 réponse(s)".
                        Me.txtDéroulement.Text &= Chr(13) & Chr(10) & "Dordabex a pu importer " & _objImportFichier.nbClient & " client(s) et " & _objImportFichier.nbReponses & " réponse(s)."
                        Me.txtDéroulement.Text &= Chr(13) & Chr(10) & "Traitement terminé avec succès"
                        MessageBoxONYX("Traitement terminé", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' Records the import as done, so the stored state reflects a completed
                        ' migration.
                        _objImportFichier.setEtatByName(Communs.Communs.CodeOutilEnCours, Communs.Communs.EtatImport.Fait)
                    Case importFichierClient.eEtatImport.ilYaEudesErreurs
                        Me.txtDéroulement.Text &= Chr(13) & Chr(10) & "Dordabex a pu importer " & _objImportFichier.nbClient & " client(s) et " & _objImportFichier.nbReponses & " réponse(s)."
                        Me.txtDéroulement.Text &= Chr(13) & Chr(10) & "Problèmes pendant le traitement"
                        MessageBoxONYX("Problèmes pendant le traitement", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' Records the import as done with errors, separate from a clean success.
                        _objImportFichier.setEtatByName(Communs.Communs.CodeOutilEnCours, Communs.Communs.EtatImport.faitAvecDesErreurs)

                End Select
            Else
                ' Nothing is recorded here, and the message tells the user the operation will be
                ' attempted again at the next start.
                MessageBoxONYX("Erreur lors de l'initialisation, l'opération est annulée et sera reprise au prochain démarrage", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            ' Exceptions are logged and reported to the user, and Finally still restores the
            ' window.
            LoggingManager.LogException(ex, "frmImportDonneesClients.executer")
            Me.txtDéroulement.Text &= Chr(13) & Chr(10) & "Erreur pendant le traitement"
            MessageBoxONYX("Erreur pendant le traitement, l'opération est annulée", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Application.DoEvents()
            Me.Cursor = Cursors.Default
            Me.btnAnnuler.Enabled = True
            ' Focus moves to Close because it is the only action left once the run has finished.
            Me.btnAnnuler.Focus()
        End Try


    End Sub

    Private Sub btnAnnuler_Click(sender As Object, e As EventArgs) Handles btnAnnuler.Click
        ' Closing here matches the button's Cancel DialogResult, which also ends a modal display.
        Me.Close()
    End Sub

End Class
