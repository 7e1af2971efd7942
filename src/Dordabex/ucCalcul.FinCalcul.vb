Imports ZendaTro.TableTorveren
Imports ZendaTro.Welvovo.Core
Imports ZendaTro.Welvovo.Shared
Imports ZendaTro.DorvoTor
Imports ZendaTro.VariablesConstantesOnyx
Imports Dordabex.Communs

Partial Public Class ucCalcul
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Its signature (Object, EventArgs) matches ThrCalculFin, so that handler can be wrapped in
    ''' this delegate.
    ''' </summary>
    Public Delegate Sub SyncDelegate(ByVal sender As System.Object, ByVal e As EventArgs)

    Public Delegate Sub affDelegate(ByVal lbl As Label, ByVal pb As PictureBox)

    ''' <summary>
    ''' Runs when the calculation ends. The sender carries the success flag as a Boolean rather than
    ''' an object. Every path, including exceptions, reaches the cleanup at the end, which stops the
    ''' animation and re-enables the controls.
    ''' </summary>
    Private Sub ThrCalculFin(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' If sender can't be converted to Boolean, the exception goes to the outer Catch. The
            ' error text is shown and the cleanup still runs.
            Dim Ok As Boolean = CType(sender, Boolean)
            FenetrePrincipale.pnlMenu.Enabled = True

            If Ok = True OrElse ObjFichierConfig.debug Then
                FenetrePrincipale.bsuivant.Enabled = True
                ' Processes pending window messages so the re-enabled button repaints before the
                ' study is updated.
                Application.DoEvents()
                Label1.Location = New Point(150, 446)
                ' A failure while saving the study is logged here. It doesn't stop the completion
                ' message or the move to the next screen.
                Try
                    ' Marks the selected study as calculated and clears its modified, in-progress
                    ' and started flags. It then stamps the current date, and Update is called
                    ' last so it saves all of these together.
                    calculok(EtudeSelectionnee) = True
                    Communs.ecranModifie = False
                    EtudeCourante.EnCours = False
                    EtudeCourante.Demarree = False
                    EtudeDemarree = False
                    EtudeCourante.DateEtude = Date.Now
                    EtudeCourante.Update()
                Catch ex As Exception
                    Label1.Text = "Erreur lors de la mise à jour de l'étude"
                    LoggingManager.LogException(ex, "Dordabex -> Calculs -> mise à jour de l'étude", LoggingManager.eTypeLogApplication.Standard)
                End Try
                ' The note is upper-cased before comparing, so differences in letter case still
                ' select the diagnostic wording.
                If Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC PRELIMINAIRE" Then
                    Label1.Text = "Diagnostic Terminé"
                Else
                    Label1.Text = "Calculs Terminés"
                End If

                If Ok = False Then Label1.Text += " [ AVEC DES ERREURS ]"
                Application.DoEvents()
                ' Outside developer mode, the next screen opens automatically by calling the Next
                ' button's click handler directly.
                If Not ModeDeveloppementOnyx Then
                    FenetrePrincipale.bsuivant_Click(Nothing, Nothing)
                End If

            Else
                Label1.Text = "Erreur lors des calculs"
                Application.DoEvents()

                ' Picks the input screen by study type and finds its menu label by a substring of
                ' the label text. Only the first matching label is clicked. If no label matches,
                ' the screen stays where it is.
                Select Case Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper
                    Case "OPTIMUM BONUS ENTREPRISE", "OPTIMUM BONUS DIRIGEANT"
                        For Each lab As Label In FenetrePrincipale.ListeEcrans
                            If lab.Text.IndexOf("Optimisation du bonus") <> -1 Then
                                FenetrePrincipale.Menu_Click(lab, System.EventArgs.Empty)
                                Exit For
                            End If
                        Next
                    Case "CHOIX DU STATUT", "OPTIMUM", "CHOIX DU STATUT - PHASE 2"
                        For Each lab As Label In FenetrePrincipale.ListeEcrans
                            If lab.Text.IndexOf("Reconstitution du RAP") <> -1 Then
                                FenetrePrincipale.Menu_Click(lab, System.EventArgs.Empty)
                                Exit For
                            End If
                        Next
                    Case Else
                        For Each lab As Label In FenetrePrincipale.ListeEcrans
                            If lab.Text.IndexOf("Données financières") <> -1 Then
                                FenetrePrincipale.Menu_Click(lab, System.EventArgs.Empty)
                                Exit For
                            End If
                        Next
                End Select

            End If

        Catch ex As Exception
            Label1.Text = "Erreur lors des calculs"
            LoggingManager.LogException(ex, "Dordabex -> Calculs -> lancement d'optimum", LoggingManager.eTypeLogApplication.Standard)
        End Try
        pbarTorveren.Enabled = False
        Me.CycleBandeau.Enabled = False
        Cursor = Cursors.Default
        FenetrePrincipale.DebloquerBtnBas(True)
    End Sub

    Private Sub CycleBandeau_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CycleBandeau.Tick

        ' The index wraps after 4, giving 0→1, 1→2, …, 4→1.
        If indexImageBandeauCourante >= 04 Then indexImageBandeauCourante = 01 Else indexImageBandeauCourante += 1
        ' The resource name uses two digits, so index 3 loads "bandeauCalculs03".
        pbBandeauCalculs.Image = My.Resources.ResourceManager.GetObject("bandeauCalculs" & indexImageBandeauCourante.ToString("00"))
    End Sub

    Private Sub bLancerCalcul_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bLancerCalcul.DoubleClick
    End Sub
End Class
