' Binds to the directory with the user's own credentials, prefixed with the domain when
' DomaineLDAP is set. It then searches for the account by sAMAccountName and builds an
' LDAPUtilisateur from the surname, given name and group names. A refused password or any other
' error is logged and gives Nothing, and so does an account the search does not find.
Imports System.DirectoryServices
Imports ZendaTro.Welvovo.Core

Namespace LDAP

    ''' <summary>A directory user: names and the groups (common names) it belongs to.</summary>
    Public Class LDAPUtilisateur
        Public Property Nom As String
        Public Property Prenom As String
        Public Property Groupes As New List(Of String)
    End Class

    ''' <summary>
    ''' Signs a user in against the directory named by ParametresClient.ServeurLDAP and DomaineLDAP.
    ''' </summary>
    Public Class LDAPAuthentification

        ''' <summary>The directory's record of login, or Nothing when the directory refuses the password.</summary>
        Public Function Authentifier(ByVal login As String, ByVal motDePasse As String) As LDAPUtilisateur
            Try
                Dim domaine As String = DorvoTor.ObjParametresClient.DomaineLDAP
                Dim compte As String = If(String.IsNullOrEmpty(domaine), login, domaine & "\" & login)
                Using racine As New DirectoryEntry("LDAP://" & DorvoTor.ObjParametresClient.ServeurLDAP, compte, motDePasse)
                    Using recherche As New DirectorySearcher(racine)
                        recherche.Filter = "(sAMAccountName=" & Echapper(login) & ")"
                        recherche.PropertiesToLoad.AddRange({"sn", "givenName", "memberOf"})
                        ' DirectoryEntry binds only when it is first used, so a wrong password
                        ' surfaces here as an exception, which the Catch below logs.
                        Dim resultat As SearchResult = recherche.FindOne()
                        If resultat Is Nothing Then Return Nothing
                        Dim utilisateur As New LDAPUtilisateur With {.Nom = Valeur(resultat, "sn"), .Prenom = Valeur(resultat, "givenName")}
                        For Each groupe As Object In resultat.Properties("memberOf")
                            ' Keeps the first RDN of the group's distinguished name:
                            ' CN=Compta,OU=Groupes,DC=corp gives Compta, and a first part without
                            ' CN= is kept whole.
                            Dim cn As String = groupe.ToString().Split(","c)(0)
                            utilisateur.Groupes.Add(If(cn.StartsWith("CN=", StringComparison.OrdinalIgnoreCase), cn.Substring(3), cn))
                        Next
                        Return utilisateur
                    End Using
                End Using
            Catch ex As Exception
                LoggingManager.LogException(ex, "LDAPAuthentification.Authentifier : " & login, LoggingManager.eTypeLogApplication.Log_Seul)
                Return Nothing
            End Try
        End Function

        Private Shared Function Valeur(resultat As SearchResult, propriete As String) As String
            ' An attribute the record lacks gives an empty string, not Nothing.
            If resultat.Properties(propriete).Count = 0 Then Return String.Empty
            Return resultat.Properties(propriete)(0).ToString()
        End Function

        ''' <summary>Escapes the characters that have a meaning in an LDAP filter.</summary>
        Private Shared Function Echapper(texte As String) As String
            ' The backslash is replaced first so that the backslashes added by the later
            ' replacements are not escaped a second time.
            Return texte.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
        End Function

    End Class

End Namespace
