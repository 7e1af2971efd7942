Imports ZendaTro

''' <summary>
''' Identity sheet of the client: shows ClientEnCours when it becomes visible (empty for a
''' creation), creates the client from the sheet or writes the sheet back to it.
''' </summary>
Public Class ucFicheClient

    Private Sub ucFicheClient_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Exit Sub
        Dim c As Client = Communs.ClientEnCours
        txtCivilite.Text = If(c Is Nothing, String.Empty, c.Civilite)
        txtNom.Text = If(c Is Nothing, String.Empty, c.Nom)
        txtPrenom.Text = If(c Is Nothing, String.Empty, c.Prenom)
        txtSociete.Text = If(c Is Nothing, String.Empty, c.Societe)
        txtDateNaissance.Text = If(c Is Nothing OrElse c.DateNaissance = Date.MinValue, String.Empty, c.DateNaissance.ToString("dd/MM/yyyy"))
        txtAdresse.Text = If(c Is Nothing, String.Empty, c.Adresse)
        txtCodePostal.Text = If(c Is Nothing, String.Empty, c.CodePostal)
        txtVille.Text = If(c Is Nothing, String.Empty, c.Ville)
        txtTelephone.Text = If(c Is Nothing, String.Empty, c.Telephone)
        txtEmail.Text = If(c Is Nothing, String.Empty, c.Email)
    End Sub

    ''' <summary>
    ''' Copies the sheet into the client; a birth date that is no date is refused.
    ''' </summary>
    Private Function RemplirClient(ByVal c As Client) As Boolean
        If String.IsNullOrEmpty(txtNom.Text.Trim) Then
            MessageBoxONYX("Le nom du client est obligatoire.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If txtDateNaissance.Text.Trim <> String.Empty AndAlso Not IsDate(txtDateNaissance.Text) Then
            MessageBoxONYX("La date de naissance n'est pas valide.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        c.Civilite = txtCivilite.Text.Trim
        c.Nom = txtNom.Text.Trim
        c.Prenom = txtPrenom.Text.Trim
        c.Societe = txtSociete.Text.Trim
        c.DateNaissance = If(txtDateNaissance.Text.Trim = String.Empty, Date.MinValue, CDate(txtDateNaissance.Text))
        c.Adresse = txtAdresse.Text.Trim
        c.CodePostal = txtCodePostal.Text.Trim
        c.Ville = txtVille.Text.Trim
        c.Telephone = txtTelephone.Text.Trim
        c.Email = txtEmail.Text.Trim
        c.DateModification = Now
        c.UtilisateurModification = Communs.UtilisateurEnCours
        Return True
    End Function

    ''' <summary>
    ''' Inserts a new client made from the sheet and makes it the current client.
    ''' </summary>
    Public Function CreerNouveauClient(ByVal numeroEcran As Integer) As Boolean
        Dim c As New Client()
        If Not RemplirClient(c) Then Return False
        c.DateCreation = Now
        c.UtilisateurCreation = Communs.UtilisateurEnCours
        If c.Insert() < 0 Then Return False
        Communs.ClientEnCours = c
        Return True
    End Function

    ''' <summary>
    ''' Writes the sheet back to the current client.
    ''' </summary>
    Public Function MettreAJourClient() As Boolean
        If Communs.ClientEnCours Is Nothing Then Return False
        If Not RemplirClient(Communs.ClientEnCours) Then Return False
        Return Communs.ClientEnCours.Update() >= 0
    End Function

End Class
