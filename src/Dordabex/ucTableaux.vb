' Fills the grid from a table fiche. Editions.GenereTableau renders the fiche as an HTML string,
' limited to a copy of ColonnesAAfficher, and the fiche's stored HTML is used when that string is
' empty. Each tr row then becomes a grid row made of its cell texts, with inner tags removed and
' entities decoded.
Imports System.Text.RegularExpressions
Imports ZendaTro

''' <summary>
''' Shows a table fiche: Editions builds its HTML (values filled, columns filtered by
''' ColonnesAAfficher) and each row and cell of it goes into the grid.
''' </summary>
Public Class ucTableaux

    Public Property ColonnesAAfficher As List(Of Integer)

    Public Sub chargefiche(ByVal f As Fiche)
        dgvTableau.Rows.Clear()
        dgvTableau.Columns.Clear()
        If f Is Nothing Then Exit Sub
        lblTitre.Text = f.Nom
        Dim html As String = String.Empty
        ' A copy is passed, so any change GenereTableau makes to the list does not reach
        ' ColonnesAAfficher. Nothing is passed when the property is unset.
        Dim colonnes As List(Of Integer) = If(ColonnesAAfficher Is Nothing, Nothing, New List(Of Integer)(ColonnesAAfficher))
        Editions.GenereTableau(f, Editions.EModeSortiteFichier.StringHTML, html, , colonnes)
        If String.IsNullOrEmpty(html) Then html = f.contenuHTML
        If String.IsNullOrEmpty(html) Then Exit Sub
        For Each ligne As Match In Regex.Matches(html, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim cellules As New List(Of String)
            For Each cellule As Match In Regex.Matches(ligne.Groups(1).Value, "<t[dh][^>]*>(.*?)</t[dh]>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                cellules.Add(System.Net.WebUtility.HtmlDecode(Regex.Replace(cellule.Groups(1).Value, "<[^>]+>", String.Empty)).Trim)
            Next
            ' Columns grow to fit the widest row seen so far. For example, a row of 2 cells
            ' followed by one of 4 gives 4 columns, and the first row fills only 2 of them.
            While dgvTableau.Columns.Count < cellules.Count
                dgvTableau.Columns.Add("c" & dgvTableau.Columns.Count, String.Empty)
            End While
            If cellules.Count > 0 Then dgvTableau.Rows.Add(cellules.ToArray)
        Next
    End Sub

    Public Sub AfficherCacherTableauSynthesePrestation(ByVal visible As Boolean)
        Me.Visible = visible
    End Sub

End Class
