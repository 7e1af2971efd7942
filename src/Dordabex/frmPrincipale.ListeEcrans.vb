Option Strict Off
Option Explicit On
Imports ZendaTro
Imports ZendaTro.Dordabex
Imports ZendaTro.Welvovo.Core
Imports Dordabex.Communs
Imports Dordabex.Communs.Communs

Partial Public Class frmPrincipale
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enabling always removes the handler before adding it, so repeated calls leave exactly one
    ''' Menu_Click subscription on the label. Removing a handler that was never attached does
    ''' nothing. The hand cursor shows that the label can be clicked.
    ''' </summary>
    Private Sub ActiverMenu(ByVal lbl As System.Windows.Forms.Label, ByVal activer As Boolean)
        If activer Then
            RemoveHandler lbl.Click, AddressOf Menu_Click
            AddHandler lbl.Click, AddressOf Menu_Click
            lbl.Cursor = System.Windows.Forms.Cursors.Hand
        Else
            ' Disabling detaches the click handler and restores the default cursor, so the label
            ' stays visible but does nothing when clicked.
            RemoveHandler lbl.Click, AddressOf Menu_Click
            lbl.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Walks the chained objects of the study from its root. It adds a menu label for each screen
    ''' or tab that matches the study and scenario type and whose display condition holds. y moves
    ''' down 20 for each label, so the caller can place the next block below. The function returns
    ''' True if at least one label was added.
    ''' </summary>
    Private Function CreerListeEcran(ByRef y As Integer, ByVal monetude As String, ByVal montype As Scenario.eTypeScenario, ByVal aVisiter As Hashtable, ByVal ecransVus As Boolean) As Boolean

        Try
            ' iEcran numbers the added labels in the order they appear and is passed to AjoutMenu
            ' as their position.
            Dim iEcran = 0
            Dim bTerminer As Boolean = False

            Dim objMenu As ObjetGraphique = Nothing

            Dim EcranDuChapitreChef As Boolean = False

            ' An "Editions" object or the end of the chain ends the walk. The first pass loads the study root, and
            ' each later pass handles the current object and then moves to its ObjetSuivant.
            While Not bTerminer
                If objMenu Is Nothing Then
                    objMenu = Communs.Lecteur.RetourneEtude(0, 0, monetude)
                    If objMenu Is Nothing Then bTerminer = True
                Else
                    Select Case objMenu.Type

                        ' Les écrans sont stockés avec leur référence dans un système Arborescence
                        '       il faut faire le lien avec le nouveau système de navigation dans Dordabex
                        '       avec le tableau MENUS_DESCRIPTIF
                        Case "Ecran"
                            ' Screens whose sub-scenario code equals either the study code or the
                            ' code of the tool in use are kept.
                            If objMenu.CodeSousScenario = monetude _
                                OrElse objMenu.CodeSousScenario = Communs.Communs.CodeOutilEnCours Then
                                ' pour filtrer sur les ecrans du bon type et 
                                If CType(objMenu, Scenario).TypeScenario = montype Then
                                    ' The display condition is evaluated with True as the last
                                    ' argument, whereas tabs use False.
                                    If Communs.Lecteur.calculer(CType(objMenu, EcranDordabexClient).conditionAffichage, False, False, True) Then

                                        ' cette opération n'avait pas le même comportement que la ligen 771 lors de la création de l'arbre
                                        Dim menu As System.Windows.Forms.Label = Nothing
                                        Select Case montype
                                            Case Scenario.eTypeScenario.SolEcranPermanent
                                                ' The tag joins prefix, code, chapter and title. For
                                                ' example, code X1 and text Charges give "ECR_X1-
                                                ' Données Permanentes > Charges".
                                                menu = AjoutMenu(y, CType(objMenu, EcranDordabexClient).LibelleCourt, "ECR_" & CType(objMenu, EcranDordabexClient).CodeScenario & "- Données Permanentes > " & CType(objMenu, EcranDordabexClient).Texte, iEcran, 3, True)
                                                EcranDuChapitreChef = True
                                            Case Scenario.eTypeScenario.SolEcranAnnuel
                                                menu = AjoutMenu(y, CType(objMenu, EcranDordabexClient).LibelleCourt, "ECR_" & CType(objMenu, EcranDordabexClient).CodeScenario & "- Données Annuelles > " & CType(objMenu, EcranDordabexClient).Texte, iEcran, 3, True)
                                                EcranDuChapitreChef = True
                                            ' No label is built for other types. menu stays
                                            ' Nothing, so nothing is recorded for it, but iEcran
                                            ' and y still advance.
                                            Case Else
                                                LoggingManager.LogException(Nothing, "frmPrincipale.creeListeEcran (type non prévu dans le Select case eTypeScenario)")
                                        End Select

                                        iEcran += 1
                                        AjouterEcranAVisiter(menu, aVisiter, ecransVus)
                                        y += 20
                                    End If
                                End If
                            End If

                            ' Les chapitres principaux sont stockés avec leur référence dans un système
                            '       Arborescence
                        Case "Editions"
                            ' Reaching the editions chapter ends the list, so objects chained
                            ' after it are never read.
                            bTerminer = True

                            ' Les onglets
                        Case "Onglet"
                            If Communs.Lecteur.calculer(CType(objMenu, EcranDordabexClient).conditionAffichage, False, False, False) Then
                                ' Tabs are listed only for permanent scenarios. Annual lists skip
                                ' them.
                                If montype = Scenario.eTypeScenario.SolEcranPermanent Then
                                    Dim menuOnglet As System.Windows.Forms.Label = Nothing
                                    menuOnglet = AjoutMenu(y, CType(objMenu, Onglets).Texte, "ONG_" & CType(objMenu, Onglets).Code & "- Données Permanentes > ", iEcran, 3, True)
                                    EcranDuChapitreChef = True
                                    iEcran += 1
                                    AjouterEcranAVisiter(menuOnglet, aVisiter, ecransVus)
                                    y += 20
                                End If
                            End If
                    End Select

                    If Not objMenu.ObjetSuivant Is Nothing Then
                        objMenu = Communs.Lecteur.retourneObjet(objMenu.ObjetSuivant.Code)
                        If objMenu Is Nothing Then bTerminer = True
                    Else
                        bTerminer = True
                    End If
                End If
            End While
            ' True once any screen or tab label has been added during the walk.
            Return EcranDuChapitreChef
        Catch ex As Exception
            ' After logging, the function falls through and returns the default value False.
            LoggingManager.LogException(ex, "frmPrincipale.creeListeEcran")

        End Try
    End Function

    ''' <summary>
    ''' Stores the label's Tag in the visit table of the selected study. A tag already marked "Vu"
    ''' in aVisiter keeps that status. Otherwise ecransVus decides between "Vu" and "aVoir".
    ''' </summary>
    Private Sub AjouterEcranAVisiter(ecran As Windows.Forms.Label, ByVal aVisiter As Hashtable, ByVal ecransVus As Boolean)
        Dim visite As String = "aVoir"
        If ecransVus Then
            visite = "Vu"
        End If
        ' The per-study table is created on first use, so the Add calls below always have a
        ' target.
        If Communs.Lecteur.ecranAvisiter(Communs.EtudeSelectionnee) Is Nothing Then
            Communs.Lecteur.ecranAvisiter.Item(Communs.EtudeSelectionnee) = New Hashtable
        End If
        ' A Nothing label, which comes from an unexpected scenario type, leaves the table
        ' unchanged.
        If ecran IsNot Nothing Then
            If aVisiter IsNot Nothing Then
                If aVisiter.ContainsKey(ecran.Tag) AndAlso aVisiter.Item(ecran.Tag) Is "Vu" Then
                    ' Hashtable.Add throws if this tag is already stored for the study, and the
                    ' caller's Catch then logs it.
                    Communs.Lecteur.ecranAvisiter.Item(Communs.EtudeSelectionnee).Add(ecran.Tag, "Vu")
                Else
                    Communs.Lecteur.ecranAvisiter.Item(Communs.EtudeSelectionnee).Add(ecran.Tag, visite)
                End If
            Else
                Communs.Lecteur.ecranAvisiter.Item(Communs.EtudeSelectionnee).Add(ecran.Tag, visite)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The summary window opens only when the check for menu entry numeroDansLeMenu reports that
    ''' the calculations succeeded. Otherwise no window is loaded.
    ''' </summary>
    Private Sub ChargerSynthese(ByVal fenetre As eFenetre, ByVal numeroDansLeMenu As Integer)
        If NavigationHelper.VerifierEtAvertirCalculOk(numeroDansLeMenu) = True Then
            ChargeFenetre(fenetre)
        End If
    End Sub
End Class
