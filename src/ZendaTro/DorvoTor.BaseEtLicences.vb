' Connects to and disconnects from the application database, reads and writes the stored schema
' version, resolves the database folder, checks how long remains before the update validity period
' lapses, and builds and checks the client licence string. The open connection object is kept in
' shared state, VariablesConstantesOnyx.ObjGestionBD, while version reads and writes go through
' ObjGestionBDClient. Both must be open before RetourneNumeroVersionBase or MiseAJourVersionBase
' are called. Licence data comes from the shared ObjParametresClient. RenvoiLicencesClient encodes
' it using the character mappings of the ConvertXxxONYX helpers, and its last four characters
' follow the layout that VerifClesControle checks. Most methods log exceptions through
' LoggingManager and return a fallback value instead of throwing.
Imports System.IO
Imports System.Windows.Forms
Imports ZendaTro.Welvovo.Core

Partial Public Class DorvoTor

    '----------------------------------------------------------------------------------------------------------
    '-------------------------------------------Connexion à la bd----------------------------------------------
    '----------------------------------------------------------------------------------------------------------
    Public Shared Function ConnexionBD4() As Boolean

        ' Server and database name come from the configuration object, and the ordinary password
        ' is always empty, so only the admin password reaches the connection classes.
        Dim bdServeurBase4 As String = ObjFichierConfig.BDServeur4
        Dim bdNomBase4 As String = ObjFichierConfig.BDNomBase4
        Dim bdMotPasseBase4 As String = String.Empty
        Dim bdAdminMotPasseBase4 As String = "<BD_ADMIN_MOT_DE_PASSE>"

        Dim resultat As Boolean
        ' The configured driver picks the connection class; any driver other than SQL Server or
        ' Access returns False without touching the shared connection.
        Select Case ObjFichierConfig.BDPilote
            Case VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER
                Dim objGestionBD As GestionBD = New GestionBDSqlServer(bdServeurBase4, bdNomBase4, bdMotPasseBase4, bdAdminMotPasseBase4)
                ' The shared VariablesConstantesOnyx.ObjGestionBD is replaced only when OuvreBDD
                ' succeeds, so a failed attempt leaves any earlier connection object in place.
                If (objGestionBD.OuvreBDD()) Then
                    VariablesConstantesOnyx.ObjGestionBD = objGestionBD
                    resultat = True
                Else
                    resultat = False
                End If

            Case VariablesConstantesOnyx.etypeBaseDonnees.ACCESS
                Try
                    ' For Access, BDServeur4 is a folder and BDNomBase4 a file name, so a trailing
                    ' separator is added before the two are concatenated, e.g. "C:\Data" plus
                    ' "base.mdb" becomes "C:\Data\base.mdb".
                    If Not bdServeurBase4.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                        bdServeurBase4 &= System.IO.Path.DirectorySeparatorChar
                    End If
                    ' Resetting the file attributes to Normal clears a read-only flag before the
                    ' file is opened; a failure here (such as a missing file) is only logged and
                    ' the open is still attempted.
                    System.IO.File.SetAttributes(bdServeurBase4 & bdNomBase4, FileAttributes.Normal)
                Catch lEx As Exception
                    LoggingManager.LogException(lEx, "DorvoTor.connexionBD4 (ACCESS)", LoggingManager.eTypeLogApplication.Log_Seul)
                End Try

                ' The Access connection gets the folder path that now ends with a separator, not
                ' the raw configuration value.
                Dim objGestionBD As GestionBD = New GestionBDAccess(bdServeurBase4, bdNomBase4, bdAdminMotPasseBase4)
                If (objGestionBD.OuvreBDD()) Then
                    VariablesConstantesOnyx.ObjGestionBD = objGestionBD
                    resultat = True
                Else
                    resultat = False
                End If

            Case Else
                Return False
        End Select

        If resultat Then
            Return True
        Else
            Return False
        End If

    End Function

    '-----------------------------------------------------------------------
    '----------------------DeConnexionBD------------------------------------
    '-----------------------------------------------------------------------
    Public Shared Function DeConnexionBD() As Boolean

        Try
            ' Each connection is closed only if it exists, so calling this twice, or before any
            ' connection was made, still returns True.
            If ObjGestionBDClient IsNot Nothing Then
                ObjGestionBDClient.FermeBDD()
            End If
            If VariablesConstantesOnyx.ObjGestionBD IsNot Nothing Then
                VariablesConstantesOnyx.ObjGestionBD.FermeBDD()
            End If
            ' References are cleared only after both FermeBDD calls succeed; if either throws, the
            ' Catch returns False and the objects stay assigned.
            ObjGestionBDClient = Nothing
            VariablesConstantesOnyx.ObjGestionBD = Nothing
            Return True
        Catch ex As Exception
            LoggingManager.LogException(ex, "DorvoTor.DeConnexionBD", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try

    End Function

    '-------------------------------------------------------------------------------------------------------------------
    '--------------------------------------------RetournerVersionBase---------------------------------------------------
    '-------------------------------------------------------------------------------------------------------------------
    Public Shared Function RetourneNumeroVersionBase() As String

        Dim resultat As String = String.Empty
        Dim lDs As DataSet = Nothing

        Try

            ' The query text is held in resultat, but this variable is never returned; every exit
            ' returns either the column value or "0.0".
            resultat = "SELECT pc_versionBase FROM parametresClient WHERE pc_code = 1"

            ' This reads through ObjGestionBDClient, not the connection opened by ConnexionBD4; if
            ' it is Nothing the exception is caught and "0.0" is returned.
            If ObjGestionBDClient.ExecuteSelect(resultat, lDs, "PARAMETRES", "", 30) Then
                ' Exactly one row is required; no row, several rows, or a NULL column all give the
                ' fallback "0.0", so a missing version and version "0.0" look the same to callers.
                If lDs.Tables("PARAMETRES").Rows.Count = 1 Then
                    If Not lDs.Tables("PARAMETRES").Rows(0).IsNull("pc_versionBase") Then
                        Return lDs.Tables("PARAMETRES").Rows(0).Item("pc_versionBase").ToString.Trim
                    Else
                        Return "0.0"
                    End If
                Else
                    Return "0.0"
                End If
            Else
                Return "0.0"
            End If

        Catch ex As Exception

            LoggingManager.LogException(ex, "DorvoTor.RetourneNumeroVersionBase", LoggingManager.eTypeLogApplication.Log_Seul)
            Return "0.0"

        End Try

    End Function

    Public Shared Function MiseAJourVersionBase(ByVal version As String) As Boolean
        Try

            ' The version text goes through Communs.DoubleLesQuotes before being spliced into the
            ' SQL, and the update always targets the single row with pc_code = 1.
            Dim requete As String = "UPDATE parametresClient SET pc_versionBase = " & Communs.DoubleLesQuotes(version) & " WHERE pc_code = 1"
            ' True only when ExecuteRequete returns 1; any other result, or an exception, gives
            ' False.
            Return (ObjGestionBDClient.ExecuteRequete(requete, "", 30, True) = 1)

        Catch ex As Exception

            LoggingManager.LogException(ex, "DorvoTor.MiseAJourVersionBase", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False

        End Try
    End Function

    '-------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------Renvoie chemin de la base-------------------------------------------------
    '-------------------------------------------------------------------------------------------------------------------
    Public Shared Function RenvoiCheminBase(bdServeur As String) As String
        Try
            ' A path starting with "//" or "\\" is a network share and is returned unchanged.
            If bdServeur.StartsWith("//") OrElse bdServeur.StartsWith("\\") Then
                ' chemin UNC ou réseau distant
                Return bdServeur

            ElseIf bdServeur.Length > 1 AndAlso bdServeur(1) = ":"c Then
                ' chemin absolu commençant par une lettre de lecteur
                Return bdServeur
            Else
                ' Anything else is treated as relative and prefixed with PathApplicationData
                ' without inserting a separator, e.g. "Bases\" becomes PathApplicationData &
                ' "Bases\". A Nothing argument throws inside the Try and Nothing is returned.
                Return PathApplicationData & bdServeur
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "DorvoTor.MiseAJourVersionBase", LoggingManager.eTypeLogApplication.Log_Seul)
            Return bdServeur
        End Try
    End Function

    ''' <summary>
    ''' Sets the two ByRef flags and the label text from the number of whole days since the last
    ''' successful connection, compared against ValiditeMAJ and DureeRappel. When neither case
    ''' applies, the label is left exactly as the caller set it.
    ''' </summary>
    Public Shared Sub VerifieValiditeMaj(ByVal lbl As Label, ByRef majExpiree As Boolean, ByRef rappel As Boolean)

        Try

            ' Both flags are reset first, so an exception later in the method leaves them False.
            majExpiree = False
            rappel = False
            ' DateDiff with DateInterval.Day counts calendar-day boundaries crossed between the
            ' last successful connection and now.
            Dim joursEcoules As Long = DateDiff(DateInterval.Day, ObjParametresClient.DateDerniereConnexionOK, Now)
            Dim timsp As New TimeSpan(CInt(joursEcoules), 0, 0, 0)
            ' The period is exceeded once the elapsed days are greater than ValiditeMAJ, e.g. with
            ' a validity of 30 days and 35 days elapsed, the label says the period was passed 5
            ' day(s) ago.
            If ObjParametresClient.ValiditeMAJ < joursEcoules Then
                ' An overshoot above 10000 days means the last-connection date is far in the past;
                ' this is reported as an unfinished installation rather than as a number of days.
                If joursEcoules - ObjParametresClient.ValiditeMAJ > 10000 Then
                    majExpiree = True
                    lbl.Text = "Votre installation n'est pas complètement terminée."
                    lbl.Visible = True
                Else
                    majExpiree = True
                    lbl.Text = "La date de validité de vos mises à jour est dépassée depuis " & CStr(joursEcoules - ObjParametresClient.ValiditeMAJ) & " jour(s). Veuillez vous connecter à internet pour mettre à jour les logiciels Welvovo."
                    lbl.Visible = True
                End If

            ElseIf ObjParametresClient.ValiditeMAJ - joursEcoules <= ObjParametresClient.DureeRappel Then
                ' The reminder shows once the remaining days fall to DureeRappel or fewer, e.g.
                ' with validity 30, 25 days elapsed and DureeRappel 7, there are 5 days left, so
                ' rappel is True.
                rappel = True
                lbl.Visible = True
                lbl.Text = "Il vous reste " & CStr(ObjParametresClient.ValiditeMAJ - joursEcoules) & " jour(s) pour vous connecter à internet et mettre à jour les logiciels Welvovo."
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "DorvoTor.VerifieValiditeMaj", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

    End Sub

    '--------------------------------------------------------------------------------------------------------------
    '-------------------------------------controle de clés fournies client-------------------------------------------
    '--------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' controle de clés fournies client
    ''' </summary>
    ''' <returns>
    ''' clé valide ou pas
    ''' </returns>
    Public Shared Function VerifClesControle(ByVal clef As String, codeClient As String, mdp As String) As Boolean

        Try

            ' The key must be exactly four characters: the first two are checked against the
            ' client code and the last two against the password.
            If clef.Length <> 4 Then
                Return False
            End If

            Dim clef1 As String = clef.Substring(0, 2)
            Dim clef2 As String = clef.Substring(2, 2)

            Dim valeur As Integer = 0
            ' Weighted sum of character codes by position, e.g. code "AB" gives 65×1 + 66×2 = 197,
            ' so the first pair must be "97". The same sum is written by RenvoiLicencesClient.
            For i = 0 To codeClient.Length - 1
                valeur += Asc(codeClient(i)) * (i + 1)
            Next

            'si les deux derniers chiffres du code client ne correspondent pas aux 2 premiers caractères de clef control
            If Not valeur.ToString.EndsWith(clef1) Then
                Return False
            End If

            'controle mot de passe
            valeur = 0
            ' The password uses the same position-weighted sum; a sum with a single digit can only
            ' match if the second pair ends the one-digit string.
            For i = 0 To mdp.Length - 1
                valeur += Asc(mdp(i)) * (i + 1)
            Next

            'si les deux derniers chiffres du mot de passe ne correspondent pas aux 2eme paire de caractères de clef control
            If Not valeur.ToString.EndsWith(clef2) Then
                Return False
            End If

            Return True

        Catch ex As Exception
            LoggingManager.LogException(ex, "DorvoTor.RenvoiNumeroLicence", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Maps one licence character back to a count: digits map to themselves, 'A'..'Z' map to
    ''' 10..35, 'a'..'y' map to 36..60, and 'z' maps to 999. This is the inverse of
    ''' ConvertNbreLicenceONYX.
    ''' </summary>
    Public Shared Function ConvertONYX(ByVal c As Char) As Integer
        Try

            If IsNumeric(c) Then
                Return Val(c)
            End If
            ' Uppercase range: 'A' (65) gives 65 − 64 + 9 = 10, and 'Z' (90) gives 35.
            If Asc(c) > 64 AndAlso Asc(c) < 91 Then
                Return Asc(c) - 64 + 9
            End If
            ' Lowercase range stops below 122: 'a' (97) gives 36, and 'y' (121) gives 60.
            If Asc(c) > 96 AndAlso Asc(c) < 122 Then
                Return Asc(c) - 96 + 35
            End If
            ' 'z' is kept apart because ConvertNbreLicenceONYX writes it for any count above 60;
            ' it reads back as 999, not the real count.
            If Asc(c) = 122 Then
                Return 999
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "DorvoTor.ConvertONYX", LoggingManager.eTypeLogApplication.Log_Seul)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Encodes a licence count as one character: 0..9 as digits, 10..35 as 'A'..'Z', 36..60 as
    ''' 'a'..'y', and anything above 60 as "z".
    ''' </summary>
    Public Shared Function ConvertNbreLicenceONYX(ByVal i As Integer) As String
        Try

            If i < 10 Then
                Return CStr(i)
            End If
            If i > 9 AndAlso i < 36 Then
                ' 10 + 55 = 65 gives 'A', and 35 gives 90, which is 'Z'.
                Return ChrW(i + 64 - 9)
            End If
            If i > 35 AndAlso i < 61 Then
                ' 36 + 61 = 97 gives 'a', and 60 gives 121, which is 'y'.
                Return ChrW(i + 96 - 35)
            End If
            If i > 60 Then
                Return "z"
            End If
            Return "0"
        Catch ex As Exception
            LoggingManager.LogException(ex, "DorvoTor.ConvertNbreLicenceONYX", LoggingManager.eTypeLogApplication.Log_Seul)
            Return "0"
        End Try
    End Function

    Public Shared Function ConvertMoisONYX(ByVal c As Char) As Integer
        Try

            ' Reads the month letter written by RenvoiLicencesClient: 'A' (65) gives 1, through
            ' 'L' (76), which gives 12.
            If Asc(c) > 64 AndAlso Asc(c) < 77 Then
                Return Asc(c) - 64
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "DorvoTor.ConvertMoisONYX", LoggingManager.eTypeLogApplication.Log_Seul)
            Return 1
        End Try
    End Function

    Public Shared Function ConvertAnneeONYX(ByVal c As Char) As Integer
        Try

            ' Reads the year letter as an offset from 2000: any character above 64 gives its code
            ' minus 64, e.g. 'X' gives 24.
            If Asc(c) > 64 Then
                Return Asc(c) - 64
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "DorvoTor.ConvertAnneeONYX", LoggingManager.eTypeLogApplication.Log_Seul)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Builds "FLAGS-MY-COUNTS-KEY": eight hex digits of product flags, the expiry month and year
    ''' letters, one character per licensed product, and four digits from the client code and
    ''' password. When objClientEnBase is True, ObjParametresClient is reloaded first.
    ''' </summary>
    Public Shared Function RenvoiLicencesClient(Optional objClientEnBase As Boolean = True) As String
        Try

            Dim retour As String = String.Empty

            ' Reloading replaces the shared ObjParametresClient; passing False encodes whatever
            ' values are already in memory.
            If objClientEnBase Then ObjParametresClient = ParametresClient.ListeParametresClient()

            ' With no client code there is nothing to encode, and an empty string is returned, the
            ' same value as on an exception.
            If String.IsNullOrEmpty(ObjParametresClient.CodeClient) Then Return String.Empty

            Dim tab1, tab2, tab3, tab4, tab5, tab6 As String
            Dim type, typeInstallXpeo, typeInstallDordabex, actif, tab7 As String

            If ObjParametresClient.Type = ParametresClient.eTypeClient.Expert Then
                type = "1"
            Else
                type = "0"
            End If
            If ObjParametresClient.TypeInstallXpeo = ParametresClient.eTypeInstallXpeo.Reseau Then
                typeInstallXpeo = "1"
            Else
                typeInstallXpeo = "0"
            End If
            If ObjParametresClient.TypeInstallDordabex = ParametresClient.eTypeInstallDordabex.Reseau Then
                typeInstallDordabex = "1"
            Else
                typeInstallDordabex = "0"
            End If
            If ObjParametresClient.Actif = True Then
                actif = "1"
            Else
                actif = "0"
            End If

            ' The first hex digit comes from four bits, most significant first: expert client,
            ' Xpeo network install, Dordabex network install, and active; e.g. "1011" gives "B".
            type &= typeInstallXpeo
            type &= typeInstallDordabex
            type &= actif

            ' Products are packed four per hex digit from Logiciel28 down to Logiciel01, so
            ' Logiciel01 ends up in the lowest bit of the last digit. A product counts as licensed
            ' when its value is above zero.
            tab1 = String.Empty
            If ObjParametresClient.Logiciel28 > 0 Then
                tab1 &= "1"
            Else
                tab1 &= "0"
            End If
            If ObjParametresClient.Logiciel27 > 0 Then
                tab1 &= "1"
            Else
                tab1 &= "0"
            End If
            If ObjParametresClient.Logiciel26 > 0 Then
                tab1 &= "1"
            Else
                tab1 &= "0"
            End If
            If ObjParametresClient.Logiciel25 > 0 Then
                tab1 &= "1"
            Else
                tab1 &= "0"
            End If

            tab2 = String.Empty
            If ObjParametresClient.Logiciel24 > 0 Then
                tab2 &= "1"
            Else
                tab2 &= "0"
            End If
            If ObjParametresClient.Logiciel23 > 0 Then
                tab2 &= "1"
            Else
                tab2 &= "0"
            End If
            If ObjParametresClient.Logiciel22 > 0 Then
                tab2 &= "1"
            Else
                tab2 &= "0"
            End If
            If ObjParametresClient.Logiciel21 > 0 Then
                tab2 &= "1"
            Else
                tab2 &= "0"
            End If

            tab3 = String.Empty
            If ObjParametresClient.Logiciel20 > 0 Then
                tab3 &= "1"
            Else
                tab3 &= "0"
            End If
            If ObjParametresClient.Logiciel19 > 0 Then
                tab3 &= "1"
            Else
                tab3 &= "0"
            End If
            If ObjParametresClient.Logiciel18 > 0 Then
                tab3 &= "1"
            Else
                tab3 &= "0"
            End If
            If ObjParametresClient.Logiciel17 > 0 Then
                tab3 &= "1"
            Else
                tab3 &= "0"
            End If

            tab4 = String.Empty
            If ObjParametresClient.Logiciel16 > 0 Then
                tab4 &= "1"
            Else
                tab4 &= "0"
            End If
            If ObjParametresClient.Logiciel15 > 0 Then
                tab4 &= "1"
            Else
                tab4 &= "0"
            End If
            If ObjParametresClient.Logiciel14 > 0 Then
                tab4 &= "1"
            Else
                tab4 &= "0"
            End If
            If ObjParametresClient.Logiciel13 > 0 Then
                tab4 &= "1"
            Else
                tab4 &= "0"
            End If

            tab5 = String.Empty
            If ObjParametresClient.Logiciel12 > 0 Then
                tab5 &= "1"
            Else
                tab5 &= "0"
            End If
            If ObjParametresClient.Logiciel11 > 0 Then
                tab5 &= "1"
            Else
                tab5 &= "0"
            End If
            If ObjParametresClient.Logiciel10 > 0 Then
                tab5 &= "1"
            Else
                tab5 &= "0"
            End If
            If ObjParametresClient.Logiciel09 > 0 Then
                tab5 &= "1"
            Else
                tab5 &= "0"
            End If

            tab6 = String.Empty
            If ObjParametresClient.Logiciel08 > 0 Then
                tab6 &= "1"
            Else
                tab6 &= "0"
            End If
            If ObjParametresClient.Logiciel07 > 0 Then
                tab6 &= "1"
            Else
                tab6 &= "0"
            End If
            If ObjParametresClient.Logiciel06 > 0 Then
                tab6 &= "1"
            Else
                tab6 &= "0"
            End If
            If ObjParametresClient.Logiciel05 > 0 Then
                tab6 &= "1"
            Else
                tab6 &= "0"
            End If

            tab7 = String.Empty
            If ObjParametresClient.Logiciel04 > 0 Then
                tab7 &= "1"
            Else
                tab7 &= "0"
            End If
            If ObjParametresClient.Logiciel03 > 0 Then
                tab7 &= "1"
            Else
                tab7 &= "0"
            End If
            If ObjParametresClient.Logiciel02 > 0 Then
                tab7 &= "1"
            Else
                tab7 &= "0"
            End If
            If ObjParametresClient.Logiciel01 > 0 Then
                tab7 &= "1"
            Else
                tab7 &= "0"
            End If

            ' Each four-character bit string is at most "1111" = 15, so Convert.ToByte(…, 2) never
            ' overflows and Hex always yields exactly one digit; the first segment is therefore
            ' always eight characters.
            retour = Hex(System.Convert.ToByte(type, 2)) & Hex(System.Convert.ToByte(tab1, 2)) & Hex(System.Convert.ToByte(tab2, 2)) & Hex(System.Convert.ToByte(tab3, 2)) & Hex(System.Convert.ToByte(tab4, 2)) & Hex(System.Convert.ToByte(tab5, 2)) & Hex(System.Convert.ToByte(tab6, 2)) & Hex(System.Convert.ToByte(tab7, 2))
            retour &= "-"
            Dim mois As Integer = ObjParametresClient.DateExpirationLicence.Month
            Dim annee As Integer = ObjParametresClient.DateExpirationLicence.Year - 2000
            ' Month and year are stored as letters offset from 64, e.g. month 3 gives 'C' and year
            ' offset 24 gives 'X'. These are read back by ConvertMoisONYX and ConvertAnneeONYX.
            retour &= ChrW(mois + 64) & ChrW(annee + 64)
            retour &= "-"

            ' Only nonzero counts are written, in ascending product order, so each character here
            ' lines up with the set bits of the first segment rather than with a fixed position.
            If ObjParametresClient.Logiciel01 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel01)
            If ObjParametresClient.Logiciel02 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel02)
            If ObjParametresClient.Logiciel03 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel03)
            If ObjParametresClient.Logiciel04 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel04)
            If ObjParametresClient.Logiciel05 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel05)
            If ObjParametresClient.Logiciel06 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel06)
            If ObjParametresClient.Logiciel07 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel07)
            If ObjParametresClient.Logiciel08 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel08)
            If ObjParametresClient.Logiciel09 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel09)
            If ObjParametresClient.Logiciel10 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel10)
            If ObjParametresClient.Logiciel11 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel11)
            If ObjParametresClient.Logiciel12 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel12)
            If ObjParametresClient.Logiciel13 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel13)
            If ObjParametresClient.Logiciel14 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel14)
            If ObjParametresClient.Logiciel15 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel15)
            If ObjParametresClient.Logiciel16 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel16)
            If ObjParametresClient.Logiciel17 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel17)
            If ObjParametresClient.Logiciel18 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel18)
            If ObjParametresClient.Logiciel19 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel19)
            If ObjParametresClient.Logiciel20 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel20)
            If ObjParametresClient.Logiciel21 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel21)
            If ObjParametresClient.Logiciel22 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel22)
            If ObjParametresClient.Logiciel23 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel23)
            If ObjParametresClient.Logiciel24 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel24)
            If ObjParametresClient.Logiciel25 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel25)
            If ObjParametresClient.Logiciel26 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel26)
            If ObjParametresClient.Logiciel27 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel27)
            If ObjParametresClient.Logiciel28 > 0 Then retour &= ConvertNbreLicenceONYX(ObjParametresClient.Logiciel28)
            retour &= "-"

            ' The same position-weighted sum that VerifClesControle checks; its last two digits
            ' become the first half of the final four-character key.
            Dim valeur As Integer = 0
            For i = 0 To ObjParametresClient.CodeClient.Length - 1
                valeur += Asc(ObjParametresClient.CodeClient.Chars(i)) * (i + 1)
            Next
            ' Substring needs at least two digits; an empty code or password gives a sum of 0,
            ' whose one-digit string makes Substring throw, so the method falls to the Catch and
            ' returns "".
            retour &= valeur.ToString.Substring(valeur.ToString.Length - 2, 2)

            valeur = 0
            ' The password sum supplies the last two characters, so the string ends with the four
            ' characters VerifClesControle expects for this client code and password.
            For i = 0 To ObjParametresClient.Mdp.Length - 1
                valeur += Asc(ObjParametresClient.Mdp.Chars(i)) * (i + 1)
            Next
            retour &= valeur.ToString.Substring(valeur.ToString.Length - 2, 2)
            Return retour

        Catch ex As Exception
            LoggingManager.LogException(ex, "DorvoTor.RenvoiLicencesClient", LoggingManager.eTypeLogApplication.Log_Seul)
            Return ""
        End Try
    End Function

End Class
