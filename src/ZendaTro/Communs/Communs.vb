Imports System.Text

Namespace Communs

    ''' <summary>
    ''' Helpers shared by the entities and by the programs. The SQL literal helpers hand on to the
    ''' current connection, whose dialect they follow: the reference base (ObjGestionBD), or the
    ''' client base when only that one is open.
    ''' </summary>
    Public Module Communs

        ''' <summary>Number of queries run (counted by GestionBDAccess).</summary>
        Public nbRequetes As Integer

        ''' <summary>Offset added to each character code by EncodeChaine (three digits per character).</summary>
        Private Const CLE_ENCODAGE As Integer = 500

        Private Function BDCourante() As GestionBD
            Return If(ObjGestionBD, DorvoTor.ObjGestionBDClient)
        End Function

        Public Function DoubleLesQuotes(ByVal chaine As String) As String
            Return BDCourante().DoubleLesQuotes(chaine)
        End Function

        Public Function FormatDate(ByVal dateAFormater As DateTime, Optional ByVal formatage As GestionBD.eFormatageDate = GestionBD.eFormatageDate.LES_DEUX) As String
            Return BDCourante().FormatDate(dateAFormater, formatage)
        End Function

        Public Function RenvoiBoolean(ByVal bool As Boolean) As String
            Return BDCourante().RenvoiBoolean(bool)
        End Function

        Public Function MessageBoxONYX(ByVal texte As String, Optional ByVal titre As String = "", Optional ByVal boutons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icone As MessageBoxIcon = MessageBoxIcon.None) As DialogResult
            If String.IsNullOrEmpty(titre) Then titre = NomApplication
            Return MessageBox.Show(texte, titre, boutons, icone)
        End Function

        ''' <summary>Stored form of the passwords of Parametres.xml: each character code plus 500.</summary>
        Public Function EncodeChaine(ByVal chaineAEncoder As String) As String
            If String.IsNullOrEmpty(chaineAEncoder) OrElse chaineAEncoder.Trim().Length = 0 Then Return String.Empty
            Dim resultat As New StringBuilder()
            For Each c As Char In chaineAEncoder
                resultat.Append(Encoding.ASCII.GetBytes(c.ToString())(0) + CLE_ENCODAGE)
            Next
            Return resultat.ToString()
        End Function

        Public Function DecodeChaine(ByVal chaineADecoder As String) As String
            If String.IsNullOrEmpty(chaineADecoder) OrElse chaineADecoder.Trim().Length = 0 Then Return String.Empty
            If chaineADecoder.Length Mod 3 <> 0 Then Return String.Empty
            Dim resultat As New StringBuilder()
            For i As Integer = 0 To chaineADecoder.Length - 1 Step 3
                Dim code As Integer = CInt(Val(chaineADecoder.Substring(i, 3)))
                If code < CLE_ENCODAGE Then Return String.Empty
                resultat.Append(ChrW(code - CLE_ENCODAGE))
            Next
            Return resultat.ToString()
        End Function

        ''' <summary>Folder path ending with a backslash.</summary>
        Public Function NormalisePath(ByVal chemin As String) As String
            If Not chemin.EndsWith("\") Then chemin &= "\"
            Return chemin
        End Function

        ''' <summary>Label of a combo item made of the label, 1000-column padding, then the code.</summary>
        Public Function RenvoiLibelleCombo(ByVal item As String) As String
            If item Is Nothing Then Return String.Empty
            Return item.Split(New String() {Space(500)}, StringSplitOptions.None)(0).TrimEnd()
        End Function

        ''' <summary>Index of the item whose label is libelle, or -1.</summary>
        Public Function RenvoiIndexLibelleCombo(ByVal combo As ComboBox, ByVal libelle As String) As Integer
            For i As Integer = 0 To combo.Items.Count - 1
                If RenvoiLibelleCombo(combo.Items(i).ToString()) = libelle Then Return i
            Next
            Return -1
        End Function

    End Module

End Namespace
