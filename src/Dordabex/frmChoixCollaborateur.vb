Imports ZendaTro.Welvovo.Core.LoggingManager
Imports ZendaTro

Public Class frmChoixCollaborateur

    ''' <summary>
    ''' Set only by the selection handler from a fresh lookup by login, and cleared when nothing is
    ''' selected, so callers should read it only after the dialog returns OK.
    ''' </summary>
    Private _userSelected As Utilisateur
    ''' <summary>
    ''' Starts from the default chosen in Load and then follows whichever radio button becomes
    ''' checked.
    ''' </summary>
    Private _roleChoisi As DorvoTor.eRole
    Private _roleUtilisateurCourant As DorvoTor.eRole

    ''' <summary>
    ''' The role passed in is that of the operator opening the dialog; Load uses it to decide which
    ''' roles may be granted.
    ''' </summary>
    Public Sub New(role As DorvoTor.eRole)
        MyBase.New()

        'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
        InitializeComponent()
        _roleUtilisateurCourant = role
    End Sub

    Public ReadOnly Property UtilisateurSelectionne As Utilisateur
        Get
            Return _userSelected
        End Get
    End Property

    Public ReadOnly Property RoleSelectionne As DorvoTor.eRole
        Get
            Return _roleChoisi
        End Get
    End Property

    Private Sub frmChoixCollaborateur_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        lvUtilisateur.ForeColor = Communs.Communs.CouleurOutil

        btnAnnuler.FlatAppearance.BorderColor = Communs.Communs.CouleurOutil
        btnOK.FlatAppearance.BorderColor = Communs.Communs.CouleurOutil

        Call InitListViewUtilisateur()
        Call ChargeLvUtilisateur()

        ' The designer leaves rdbAdmin checked, so setting it checked again raises no
        ' CheckedChanged; the role is therefore assigned explicitly here, and the non-admin branch
        ' sets it directly as well.
        If _roleUtilisateurCourant = DorvoTor.eRole.Administrateur Then
            _roleChoisi = DorvoTor.eRole.Administrateur
            rdbAdmin.Checked = True
        Else
            ' Non-admin operators keep only the collaborator choice; checking rdbCollabo unchecks
            ' the designer's default admin choice.
            rdbAdmin.Enabled = False
            rdbValideur.Enabled = False

            _roleChoisi = DorvoTor.eRole.Collaborateur
            rdbCollabo.Checked = True
        End If

        ' Forces a fresh start: OK stays disabled (as set in the designer) until a row is picked.
        _userSelected = Nothing

    End Sub

#Region "ListView"

    ''' <summary>
    ''' Runs after Load applied CouleurOutil, so the fixed colours set here are the ones the list
    ''' ends up with.
    ''' </summary>
    Private Sub InitListViewUtilisateur()
        lvUtilisateur.Items.Clear()
        ' Clear removes columns as well as items, leaving an empty Details view for
        ' ChargeLvUtilisateur to rebuild.
        lvUtilisateur.Clear()
        lvUtilisateur.ForeColor = Color.FromArgb(0, 113, 86)
        lvUtilisateur.GridLines = True
        lvUtilisateur.BackColor = Color.FromArgb(176, 209, 199)
        lvUtilisateur.Sort()
        lvUtilisateur.HeaderStyle = ColumnHeaderStyle.Nonclickable
        lvUtilisateur.FullRowSelect = True
        lvUtilisateur.MultiSelect = False
        lvUtilisateur.View = View.Details
        lvUtilisateur.AllowColumnReorder = False
    End Sub

    ''' <summary>
    ''' Rebuilds the three columns and fills one row per user. Rows alternate by position: index 0
    ''' gets (244,215,145), index 1 gets (232,182,23), index 2 the first again. On any exception the
    ''' error is logged and the rows already added stay in place.
    ''' </summary>
    Private Sub ChargeLvUtilisateur()
        Dim mesUsers As ArrayList
        Dim unUser As New Utilisateur
        Dim ligneUtilisateur As ListViewItem

        lvUtilisateur.Clear()
        lvUtilisateur.Columns.Add("Login", 100, HorizontalAlignment.Left)
        lvUtilisateur.Columns.Add("Nom", 148, HorizontalAlignment.Left)
        lvUtilisateur.Columns.Add("Prénom", 100, HorizontalAlignment.Left)

        Try
            mesUsers = Utilisateur.ListeUtilisateur()
            Dim nb As Integer = mesUsers.Count
            If nb > 0 Then
                For i As Integer = 0 To nb - 1
                    unUser = DirectCast(mesUsers(i), Utilisateur)
                    ligneUtilisateur = New ListViewItem
                    ' The login must stay in the first column, because the selection handler reads
                    ' it back to look the user up again.
                    ligneUtilisateur.SubItems(0).Text = unUser.Login.ToString
                    ligneUtilisateur.SubItems.Add(unUser.Nom.ToString)
                    ligneUtilisateur.SubItems.Add(unUser.Prenom.ToString)
                    lvUtilisateur.Items.AddRange(New ListViewItem() {ligneUtilisateur})
                    If i Mod 2 = 0 Then
                        ligneUtilisateur.BackColor = Color.FromArgb(244, 215, 145)
                    Else
                        ligneUtilisateur.BackColor = Color.FromArgb(232, 182, 23)
                    End If
                Next
            End If

        Catch ex As Exception
            LogException(ex, "frmChoixCollaborateur.ChargeLvUtilisateur")
        End Try
    End Sub

    ''' <summary>
    ''' Reapplies the stripe colour of the selected row using the same even/odd rule as loading, so
    ''' the colour matches its position.
    ''' </summary>
    Private Sub lvUtilisateur_Click(sender As Object, e As EventArgs) Handles lvUtilisateur.Click

        Try
            If lvUtilisateur.Items.Count > 0 Then
                If lvUtilisateur.SelectedItems.Count > 0 Then
                    If lvUtilisateur.SelectedItems().Item(0).Index Mod 2 = 0 Then
                        lvUtilisateur.SelectedItems().Item(0).BackColor = Color.FromArgb(244, 215, 145)
                    Else
                        lvUtilisateur.SelectedItems().Item(0).BackColor = Color.FromArgb(232, 182, 23)
                    End If
                End If
            End If
        Catch ex As Exception
            LogException(ex, "frmChoixCollaborateur.lvUtilisateur_Click")
        End Try

    End Sub

    ''' <summary>
    ''' OK closes the dialog with whatever the selection handler last stored.
    ''' </summary>
    Private Sub lvUtilisateur_DoubleClick(sender As Object, e As EventArgs) Handles lvUtilisateur.DoubleClick
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub lvUtilisateur_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles lvUtilisateur.ItemSelectionChanged

        Dim listUtilisateurs As ArrayList

        If lvUtilisateur.SelectedItems.Count > 0 Then

            ' The user is fetched again by its trimmed login rather than taken from the row; if
            ' the lookup returns nothing, the previous user and the button state are left as they
            ' were.
            listUtilisateurs = Utilisateur.ListeUtilisateur(lvUtilisateur.SelectedItems().Item(0).SubItems(0).Text.Trim)

            If listUtilisateurs.Count > 0 Then
                _userSelected = DirectCast(listUtilisateurs.Item(0), Utilisateur)
                btnOK.Enabled = True
            End If

        Else
            _userSelected = Nothing
            btnOK.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Return and Space accept like a double-click once a user is selected; arrow keys reapply the
    ''' stripe colour through the click handler, which ignores its arguments.
    ''' </summary>
    Private Sub lvUtilisateur_KeyUp(sender As Object, e As KeyEventArgs) Handles lvUtilisateur.KeyUp

        Select Case e.KeyCode
            Case Keys.Return, Keys.Space
                If _userSelected IsNot Nothing Then
                    Call lvUtilisateur_DoubleClick(Nothing, Nothing)
                End If
                Exit Sub
            Case Keys.Up, Keys.Down
                Call lvUtilisateur_Click(Nothing, Nothing)
                Exit Sub
        End Select

    End Sub

#End Region

#Region "Radio Button"

    ''' <summary>
    ''' CheckedChanged also fires on the button being unchecked, so each handler acts only when its
    ''' own button becomes checked.
    ''' </summary>
    Private Sub rdbAdmin_CheckedChanged(sender As Object, e As EventArgs) Handles rdbAdmin.CheckedChanged

        If DirectCast(sender, RadioButton).Checked = True Then
            _roleChoisi = DorvoTor.eRole.Administrateur
        End If

    End Sub

    Private Sub rdbValideur_CheckedChanged(sender As Object, e As EventArgs) Handles rdbValideur.CheckedChanged

        If DirectCast(sender, RadioButton).Checked = True Then
            _roleChoisi = DorvoTor.eRole.Superviseur
        End If

    End Sub

    Private Sub rdbCollabo_CheckedChanged(sender As Object, e As EventArgs) Handles rdbCollabo.CheckedChanged

        If DirectCast(sender, RadioButton).Checked = True Then
            _roleChoisi = DorvoTor.eRole.Collaborateur
        End If

    End Sub

#End Region

End Class
