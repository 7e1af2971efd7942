' Decodes a client licence number into the shared ObjParametresClient settings and hands out seats
' to users, alongside helpers that probe the machine: the highest .NET Framework version, the
' Excel version, whether another copy of the program is running, whether a folder can be written,
' and whether a test download succeeds. InterpreteNumLicenceClient is the centre: it reads a hex
' bit field, then walks the remaining characters in step with the set bits. It calls
' AffecterLicencesPacPerformance2015 before it overwrites Logiciel19, because that method compares
' against the stored value. VersionFmwkEstaumoins4 builds on VersionMaxFrameworkDotNet. Methods
' that catch exceptions log them through LoggingManager and return False, a default enum value or
' a message instead of throwing. Option Compare Text makes the file's VB string comparisons and
' Select Case tests ignore case.
Option Compare Text

Imports System.IO
Imports System.Windows.Forms
Imports System.Threading
Imports System.Security.Cryptography
Imports Microsoft.Office.Interop
Imports ZendaTro.Communs.Fichiers
Imports ZendaTro.Communs.Services
Imports Microsoft.Win32
Imports ZendaTro.Entites
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Text
Imports System.Collections.Specialized
Imports System.Management
Imports ZendaTro.Welvovo.Core

Partial Public Class DorvoTor

#Region "CalculsWelvovo"

    ''' <summary>
    ''' Interprète le numéro de licence passé (client chiffré en décimal puis convertit en ONYX)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function InterpreteNumLicenceClient(numeroClient As String, Optional newObjParametresClient As Boolean = False) As Boolean

        Try

            ' When newObjParametresClient is True, a blank ParametresClient replaces the shared
            ' object and nothing is saved at the end. Otherwise the stored settings are loaded,
            ' overwritten field by field, then written back.
            If newObjParametresClient = True Then
                ObjParametresClient = New ParametresClient()
            Else
                ObjParametresClient = ParametresClient.ListeParametresClient()
            End If

            '10 offsets pour 40 caractères (4 par offset)
            Const offset1 = 0
            Const offset2 = 4
            Const offset3 = 8
            Const offset4 = 12
            Const offset5 = 16
            Const offset6 = 20
            Const offset7 = 24
            Const offset8 = 28
            Const offset9 = 32
            Const offset10 = 36

            'Masques de bits encodés sur 32 bits
            Dim Mask0 As Integer = BitVector32.CreateMask()
            ' CreateMask() gives 1 and each CreateMask(previous) doubles the previous mask, so
            ' maskN is the single bit 2^N: mask1 is 2, mask18 is 262144, and mask31 is the sign
            ' bit.
            Dim mask1 As Integer = BitVector32.CreateMask(Mask0)
            Dim mask2 As Integer = BitVector32.CreateMask(mask1)
            Dim mask3 As Integer = BitVector32.CreateMask(mask2)
            Dim mask4 As Integer = BitVector32.CreateMask(mask3)
            Dim mask5 As Integer = BitVector32.CreateMask(mask4)
            Dim mask6 As Integer = BitVector32.CreateMask(mask5)
            Dim mask7 As Integer = BitVector32.CreateMask(mask6)
            Dim mask8 As Integer = BitVector32.CreateMask(mask7)
            Dim mask9 As Integer = BitVector32.CreateMask(mask8)
            Dim mask10 As Integer = BitVector32.CreateMask(mask9)
            Dim mask11 As Integer = BitVector32.CreateMask(mask10)
            Dim mask12 As Integer = BitVector32.CreateMask(mask11)
            Dim mask13 As Integer = BitVector32.CreateMask(mask12)
            Dim mask14 As Integer = BitVector32.CreateMask(mask13)
            Dim mask15 As Integer = BitVector32.CreateMask(mask14)
            Dim mask16 As Integer = BitVector32.CreateMask(mask15)
            Dim mask17 As Integer = BitVector32.CreateMask(mask16)
            Dim mask18 As Integer = BitVector32.CreateMask(mask17)
            Dim mask19 As Integer = BitVector32.CreateMask(mask18)
            Dim mask20 As Integer = BitVector32.CreateMask(mask19)
            Dim mask21 As Integer = BitVector32.CreateMask(mask20)
            Dim mask22 As Integer = BitVector32.CreateMask(mask21)
            Dim mask23 As Integer = BitVector32.CreateMask(mask22)
            Dim mask24 As Integer = BitVector32.CreateMask(mask23)
            Dim mask25 As Integer = BitVector32.CreateMask(mask24)
            Dim mask26 As Integer = BitVector32.CreateMask(mask25)
            Dim mask27 As Integer = BitVector32.CreateMask(mask26)
            Dim mask28 As Integer = BitVector32.CreateMask(mask27)
            Dim mask29 As Integer = BitVector32.CreateMask(mask28)
            Dim mask30 As Integer = BitVector32.CreateMask(mask29)
            Dim mask31 As Integer = BitVector32.CreateMask(mask30)

            ' The number is laid out as eight hex digits of flags, then two characters for the
            ' month and year of expiry, then one count character for each set flag among bits 0 to
            ' 27. The last four characters are not read here.
            Dim sKeyLicences As String = numeroClient.Substring(0, 8) 'Les bits de paramétrage
            ' Convert.ToInt32 with base 16 accepts the 0x prefix. Eight digits fill all 32 bits,
            ' so a first digit of 8 or more gives a negative number, which BitVector32 still reads
            ' bit by bit. Example: 00000005 sets bits 0 and 2.
            Dim bvLicences As New BitVector32(Convert.ToInt32("0x" & sKeyLicences, 16)) 'Conversion du nombre Hexadecimal en nombre décimal.
            ' A number shorter than 14 characters makes this Substring throw, and the Catch turns
            ' that into False.
            Dim nbLicences As String = numeroClient.Substring(10, numeroClient.Length - 14)
            Dim sDateExpiration As String = numeroClient.Substring(8, 2)

            'Récupère le nombre de licences par logiciel
            Dim nbLice1, nbLice2, nbLice3, nbLice4, nbLice5, nbLice6, nbLice7, nbLice8, nbLice9, nbLice10, nbLice11, nbLice12, nbLice13, nbLice14, nbLice15, nbLice16, nbLice17, nbLice18, nbLice19, nbLice20, nbLice21, nbLice22, nbLice23, nbLice24, nbLice25, nbLice26, nbLice27, nbLice28, nbLice29 As Integer
            Dim isTypeInstXpeoReseau, isTypeInstDordabexReseau, isActif As Boolean

            ' compteurLice is the read position in nbLicences and advances only when a flag is
            ' set, so counts are packed with no gaps. With key 00000005, Logiciel01 takes
            ' ConvertONYX of character 0, Logiciel02 stays 0 and Logiciel03 takes character 1.
            Dim compteurLice As Integer = 0

            ' Each block first zeroes its field, so a cleared flag removes a count left over from
            ' the loaded settings. If nbLicences has fewer characters than set flags, indexing
            ' throws, and the fields already written stay in ObjParametresClient.
            ObjParametresClient.Logiciel01 = 0
            If bvLicences.Item(Mask0) = True Then
                nbLice1 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel01 = nbLice1
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel02 = 0
            If bvLicences.Item(mask1) = True Then
                nbLice2 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel02 = nbLice2
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel03 = 0
            If bvLicences.Item(mask2) = True Then
                nbLice3 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel03 = nbLice3
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel04 = 0
            If bvLicences.Item(mask3) = True Then
                nbLice4 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel04 = nbLice4
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel05 = 0
            If bvLicences.Item(mask4) = True Then
                nbLice5 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel05 = nbLice5
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel06 = 0
            If bvLicences.Item(mask5) = True Then
                nbLice6 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel06 = nbLice6
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel07 = 0
            If bvLicences.Item(mask6) = True Then
                nbLice7 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel07 = nbLice7
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel08 = 0
            If bvLicences.Item(mask7) = True Then
                nbLice8 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel08 = nbLice8
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel09 = 0
            If bvLicences.Item(mask8) = True Then
                nbLice9 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel09 = nbLice9
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel10 = 0
            If bvLicences.Item(mask9) = True Then
                nbLice10 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel10 = nbLice10
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel11 = 0
            If bvLicences.Item(mask10) = True Then
                nbLice11 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel11 = nbLice11
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel12 = 0
            If bvLicences.Item(mask11) = True Then
                nbLice12 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel12 = nbLice12
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel13 = 0
            If bvLicences.Item(mask12) = True Then
                nbLice13 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel13 = nbLice13
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel14 = 0
            If bvLicences.Item(mask13) = True Then
                nbLice14 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel14 = nbLice14
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel15 = 0
            If bvLicences.Item(mask14) = True Then
                nbLice15 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel15 = nbLice15
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel16 = 0
            If bvLicences.Item(mask15) = True Then
                nbLice16 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel16 = nbLice16
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel17 = 0
            If bvLicences.Item(mask16) = True Then
                nbLice17 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel17 = nbLice17
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel18 = 0
            If bvLicences.Item(mask17) = True Then
                nbLice18 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel18 = nbLice18
                compteurLice += 1
            End If

            ' Logiciel19 is handled in a different order. AffecterLicencesPacPerformance2015 runs
            ' while ObjParametresClient.Logiciel19 still holds the previous count, so users are
            ' granted seats only when the count changes. Assigning the field first would make that
            ' comparison always equal.
            If bvLicences.Item(mask18) = True Then
                nbLice19 = ConvertONYX(nbLicences(compteurLice))
                AffecterLicencesPacPerformance2015(nbLice19)
                ObjParametresClient.Logiciel19 = nbLice19
                compteurLice += 1
            Else
                ObjParametresClient.Logiciel19 = 0
            End If

            ObjParametresClient.Logiciel20 = 0
            If bvLicences.Item(mask19) = True Then
                nbLice20 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel20 = nbLice20
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel21 = 0
            If bvLicences.Item(mask20) = True Then
                nbLice21 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel21 = nbLice21
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel22 = 0
            If bvLicences.Item(mask21) = True Then
                nbLice22 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel22 = nbLice22
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel23 = 0
            If bvLicences.Item(mask22) = True Then
                nbLice23 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel23 = nbLice23
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel24 = 0
            If bvLicences.Item(mask23) = True Then
                nbLice24 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel24 = nbLice24
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel25 = 0
            If bvLicences.Item(mask24) = True Then
                nbLice25 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel25 = nbLice25
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel26 = 0
            If bvLicences.Item(mask25) = True Then
                nbLice26 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel26 = nbLice26
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel27 = 0
            If bvLicences.Item(mask26) = True Then
                nbLice27 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel27 = nbLice27
                compteurLice += 1
            End If

            ObjParametresClient.Logiciel28 = 0
            If bvLicences.Item(mask27) = True Then
                nbLice28 = ConvertONYX(nbLicences(compteurLice))
                ObjParametresClient.Logiciel28 = nbLice28
                compteurLice += 1
            End If

            ' Bits 28 to 30 are options rather than counts, so Logiciel29 and Logiciel30 are
            ' always 0 and use no count character.
            ObjParametresClient.Logiciel29 = 0
            ObjParametresClient.Logiciel30 = 0

            'Choix du type de client, package etc ... 
            ObjParametresClient.Licences = nbLice1 & ";" & nbLice2 & ";" & nbLice3 & ";" & nbLice4 & ";" & nbLice5 & ";" & nbLice6 & ";" & nbLice7 & ";" & nbLice8 & ";" & nbLice9 & ";" & nbLice10 & ";"
            ObjParametresClient.Licences = ObjParametresClient.Licences & nbLice11 & ";" & nbLice12 & ";" & nbLice13 & ";" & nbLice14 & ";" & nbLice15 & ";" & nbLice16 & ";" & nbLice17 & ";" & nbLice18 & ";" & nbLice19 & ";" & nbLice20 & ";"
            ObjParametresClient.Licences = ObjParametresClient.Licences & nbLice21 & ";" & nbLice22 & ";" & nbLice23 & ";" & nbLice24 & ";" & nbLice25 & ";" & nbLice26 & ";" & nbLice27 & ";" & nbLice28 & ";0;0;"

            'on affecte la date de fin de licence
            Dim j As Integer

            'On fixe le mois et l'annee courante en lecture dans le fichier
            Dim nmois As Integer = ConvertMoisONYX(sDateExpiration(0))
            Dim nannee As Integer = ConvertAnneeONYX(sDateExpiration(1))

            'On cherche le dernier jour disponible dans le mois
            j = DateTime.DaysInMonth(nannee, nmois)
            ObjParametresClient.DateExpirationLicence = CDate(j & "/" & nmois & "/20" & nannee.ToString("00"))

            'Pareil pour le mode de déclaration reseau (0 monoposte, 1 réseau)
            Dim instXpeoReseau As Boolean = bvLicences.Item(mask29) 'Option reseau
            Dim instDordabexReseau As Boolean = bvLicences.Item(mask30) 'Option reseau
            Dim estActif As Boolean = bvLicences.Item(mask28) 'Option client actif

            'On vérifie si on grise ou on active le mode reseau.
            Dim lbModeReseau As Int32 = 1

            If instXpeoReseau = True Then
                ObjParametresClient.TypeInstallXpeo = ParametresClient.eTypeInstallXpeo.Reseau
            Else
                ObjParametresClient.TypeInstallXpeo = ParametresClient.eTypeInstallXpeo.Monoposte
            End If

            If instDordabexReseau = True Then
                ObjParametresClient.TypeInstallDordabex = ParametresClient.eTypeInstallDordabex.Reseau
            Else
                ObjParametresClient.TypeInstallDordabex = ParametresClient.eTypeInstallDordabex.Monoposte
            End If

            'On vérifie si on cherche l'état du type client, à savoir Expert ou Assureur
            If lbModeReseau <> 0 Then
                ObjParametresClient.Type = ParametresClient.eTypeClient.Expert
            Else
                ObjParametresClient.Type = ParametresClient.eTypeClient.Assureur
            End If

            'Test de validité client
            ObjParametresClient.Actif = estActif

            ' Only loaded settings are saved, and an UpdateParametresClient result of -1 is
            ' reported as False. A fresh object reaches the caller through ObjParametresClient
            ' without being saved.
            If newObjParametresClient = False Then
                Return (ObjParametresClient.UpdateParametresClient(False) <> -1)
            Else
                Return True
            End If

        Catch ex As Exception
            ' Any failure in parsing, building the date or saving ends here and gives False. The
            ' shared object keeps whatever was assigned before the failure.
            LoggingManager.LogException(ex, "DorvoTor.InterpreteNumLicenceClient", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Grants Logiciel19, together with Logiciel12, 13 and 15, to the first nbLicencesAAffecter
    ''' users returned by ListeUtilisateur, saving each one with Update. Users past that count are
    ''' left untouched and no right is removed from anyone. Example: 2 seats and five users update
    ''' only the first two users in list order.
    ''' </summary>
    Public Shared Sub AffecterLicencesPacPerformance2015(nbLicencesAAffecter As Integer)
        Try

            ' A count of zero or less, or one equal to the count already stored, skips the whole
            ' assignment, so decoding the same licence number again does not touch users.
            If nbLicencesAAffecter > 0 AndAlso ObjParametresClient.Logiciel19 <> nbLicencesAAffecter Then
                For Each Utilisateur As Utilisateur In ZendaTro.Utilisateur.ListeUtilisateur(Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing)
                    If nbLicencesAAffecter <= 0 Then
                        Exit For
                    End If
                    Utilisateur.Logiciel19 = True
                    Utilisateur.Logiciel12 = True
                    Utilisateur.Logiciel13 = True
                    Utilisateur.Logiciel15 = True
                    Utilisateur.Update()
                    nbLicencesAAffecter = nbLicencesAAffecter - 1
                Next
            End If

        Catch ex As Exception
            ' An exception stops the loop midway. Users already updated keep their new rights, and
            ' the caller gets no signal of the failure.
            LoggingManager.LogException(ex, "DorvoTor.AffecterLicencesPacPerformance2015 : tentative d'affectation des licences PAC 2015 échouée : ", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the highest Version value found under the NDP registry key of the local machine, or
    ''' 0.0.0 when none is found.
    ''' </summary>
    Public Shared Function VersionMaxFrameworkDotNet() As System.Version
        Dim output As New Version("0.0.0")
        Dim test As System.Version

        'Read a sub key's property... if found, done. Else look in subkeys
        Using subkey As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, String.Empty).
                      OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\")
            For Each skname In subkey.GetSubKeyNames
                If skname.StartsWith("v") Then
                    Using sk As RegistryKey = subkey.OpenSubKey(skname)
                    Dim tmp As String = CType(sk.GetValue("Version", ""), String)
                    If Not String.IsNullOrEmpty(tmp) Then
                        test = New Version(tmp)
                        ' Version compares numerically component by component, so 4.8 ranks above
                        ' 4.0.30319 and 10.0 above 9.9, unlike a plain string comparison.
                        If test > output Then output = test
                    Else
                        ' Inside this loop, tmp holds the value of the child just read. Example:
                        ' v3.5 holding 3.5.30729 and v4\Full holding 4.8.x leave output at 4.8.x.
                        For Each n In sk.GetSubKeyNames
                            Using ck As RegistryKey = sk.OpenSubKey(n)
                                tmp = CType(ck.GetValue("Version", ""), String)
                            End Using
                            If Not String.IsNullOrEmpty(tmp) Then
                                test = New Version(tmp)
                                If test > output Then output = test
                            End If
                        Next
                    End If
                    End Using
                End If
            Next
        End Using

        Return output
    End Function

    Public Shared Function VersionFmwkEstaumoins4() As Boolean

        Dim VersionFmwkInstallee As Version
        VersionFmwkInstallee = VersionMaxFrameworkDotNet()
        ' True when the highest framework found has major version 4 or more. A result of 0.0.0
        ' gives False.
        Return VersionFmwkInstallee.Major >= 4

    End Function

    ''' <summary>
    ''' Reports whether another copy of the running program exists. Only the single-instance setting
    ''' can give True; when InstanceUnique is False, every path returns False.
    ''' </summary>
    Public Shared Function AppliDejaLancee() As Boolean

        Dim NomExe As String = String.Empty
        Dim UserName As [String] = String.Empty

        ' - En mode Debug, on autorise les instances multiples
        ' - Sinon, on autorise une seule instance

        If ObjFichierConfig.InstanceUnique = False Then
            'mode multiple instances (mode debug)
            If ObjFichierConfig.debug Then
                Try
                    NomExe = Process.GetCurrentProcess.ProcessName()
                    UserName = Environment.UserName
                    If UBound(Process.GetProcessesByName(NomExe)) > 0 Then
                        Dim proprietaires As System.String = String.Empty
                        Dim selectQuery As New SelectQuery("Win32_Process")
                        Dim search As New ManagementObjectSearcher(selectQuery)

                        For Each item As ManagementBaseObject In search.[Get]()
                            Dim process As ManagementObject = CType(item, ManagementObject)

                            If process("Name").ToString().IndexOf(NomExe) > -1 Then
                                Dim retVal As String() = New String(1) {}
                                ' WMI's GetOwner fills the two-element array as out parameters,
                                ' with the user name at index 0 and the domain at index 1.
                                process.InvokeMethod("GetOwner", DirectCast(retVal, Object()))
                                proprietaires = proprietaires & retVal(1) & "\\" & retVal(0) & ", "
                            End If
                        Next
                    End If
                Catch ex As Exception
                    LoggingManager.LogException(ex, "DorvoTor.AppliDejaLancee [Instances Multiples] (Process.GetCurrentProcess.ProcessName) : " & NomExe, LoggingManager.eTypeLogApplication.Log_Seul)
                    Return False
                End Try
            End If
            'Pour test en mode debug, on retourne faux pour autoriser la lecture d'autres instances
            Return False
        Else
            'mode instance unique
            Try
                ' If the name cannot be read, NomExe stays empty and the checks below run with it.
                NomExe = Process.GetCurrentProcess.ProcessName()
            Catch ex As Exception
                LoggingManager.LogException(ex, "DorvoTor.AppliDejaLancee (Process.GetCurrentProcess.ProcessName) : " & NomExe, LoggingManager.eTypeLogApplication.Log_Seul)
            End Try

            'Test avec la méthode des processus
            Try
                ' GetProcessesByName includes the current process, so UBound > 0 means at least
                ' two processes share the name. A single copy gives an array of length 1, UBound
                ' 0, and False.
                If UBound(Process.GetProcessesByName(NomExe)) > 0 Then Return True

            Catch ex As Exception
                LoggingManager.LogException(ex, "DorvoTor.AppliDejaLancee (Process.GetProcessesByName) : " & NomExe, LoggingManager.eTypeLogApplication.Log_Seul)

                'Test avec la méthode des mutex
                Try
                    ' This fallback runs only when GetProcessesByName throws. Here any entry in
                    ' the list from Processes.GetProcessByName counts as a copy already running.
                    Dim procList As ArrayList = Processes.GetProcessByName(NomExe)
                    If procList IsNot Nothing AndAlso procList.Count > 0 Then Return True
                Catch ExMutex As Exception
                    LoggingManager.LogException(ex, "DorvoTor.AppliDejaLancee (Processes.GetProcessesByName) : " & NomExe, LoggingManager.eTypeLogApplication.Log_Seul)
                    Return False
                End Try

            End Try

            'Si tous les tests ci dessus sont ok, l'application n'a pas déjà été lancée. rtourne false
            Return False
        End If

    End Function

    ''' <summary>
    ''' Checks that a folder can be written to and cleared. It creates the folder if needed, copies
    ''' TortaTix.exe from the startup folder into it, then deletes that copy. Returns OK, a French
    ''' message naming the failing step, or the exception text.
    ''' </summary>
    Public Shared Function TestRepertoire(ByRef txtCheminReseau As String) As String
        Try
            ' The path is passed ByRef, so the caller gets back the trimmed form ending in one
            ' separator: D:\Donnees becomes D:\Donnees\.
            If Not txtCheminReseau.Trim.EndsWith(Path.DirectorySeparatorChar) Then
                txtCheminReseau = txtCheminReseau.Trim & Path.DirectorySeparatorChar
            Else
                txtCheminReseau = txtCheminReseau.Trim
            End If

            Try
                If Not IO.Directory.Exists(txtCheminReseau) Then
                    IO.Directory.CreateDirectory(txtCheminReseau)
                End If
                ' Overwrite is True, so a TortaTix.exe already in the folder is replaced here and
                ' then removed by the delete below.
                System.IO.File.Copy(Application.StartupPath & "\TortaTix.exe", txtCheminReseau & "TortaTix.exe", True)
            Catch ex As Exception
                LoggingManager.LogException(ex, "DorvoTor.TestRepertoire : Impossible d'accéder au répertoire " & txtCheminReseau & " (COPY)", LoggingManager.eTypeLogApplication.Log_Seul)
                Return "Problème de droits (Copie vers " & txtCheminReseau & " impossible)"
            End Try

            Try
                System.IO.File.Delete(txtCheminReseau & "TortaTix.exe")
            Catch ex As Exception
                LoggingManager.LogException(ex, "DorvoTor.TestRepertoire : Impossible d'accéder au répertoire " & txtCheminReseau & " (DELETE)", LoggingManager.eTypeLogApplication.Log_Seul)
                Return "Problème de droits (Delete dans " & txtCheminReseau & " impossible)"
            End Try

            Return "OK"
        Catch ex As Exception
            ' A Nothing path fails at Trim and lands here, returning the exception message instead
            ' of a rights message.
            LoggingManager.LogException(ex, "DorvoTor.TestRepertoire", LoggingManager.eTypeLogApplication.Log_Seul)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' True when hasInternet reports a connection and a test download from either of two addresses
    ''' completes without an exception and without AbortMAJ being set.
    ''' </summary>
    Public Shared Function TestConnexionInternetRapide() As Boolean
        Try
            ' The progress bar and label are new controls placed on no form, so the test download
            ' shows no progress.
            Dim objTransfertHTTP As New TransfertsHTTP(New ProgressBar(), New Label())

            If TransfertsHTTP.hasInternet(False, Nothing) Then
                Try
                    objTransfertHTTP.BeginDownloadHTTP("http://www.editeur-logiciel.example/telechargements/test.zip", PathRepertoireTemp & "test.zip")
                    ' AbortMAJ is a shared flag read after each download. If it is set, the test
                    ' fails even when no exception occurred.
                    If AbortMAJ = True Then Return False
                Catch ex As Exception
                    Try
                        ' The second address is tried only when the first download throws. If both
                        ' throw, the result is False without logging.
                        objTransfertHTTP.BeginDownloadHTTP("http://telechargements.editeur-logiciel.example/telechargements/test.zip", PathRepertoireTemp & "test.zip")
                        If AbortMAJ = True Then Return False
                    Catch ex2 As Exception
                        Return False
                    End Try


                End Try
            Else
                Return False
            End If

            Return True

        Catch ex As Exception
            LoggingManager.LogException(ex, "DorvoTor.TestConnexionInternetRapide", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts Excel through COM, maps its Version string to eVersionMsOffice, then closes it. Only
    ''' the listed strings from 7.0 to 15.0 are recognised; any other text, including higher
    ''' numbers, gives vInconnue.
    ''' </summary>
    Public Shared Function VersionMsExcel() As eVersionMsOffice

        Try
            ' CreateObject raises an error when Excel is not registered, and the Catch turns that
            ' into vInconnue.
            Dim app As Excel.Application = CreateObject("Excel.Application")
            Dim versionOffice As eVersionMsOffice
            Dim strVersion As String = app.Version
            Select Case strVersion
                Case "7.0"
                    versionOffice = eVersionMsOffice.v1995
                Case "8.0"
                    versionOffice = eVersionMsOffice.v1997
                Case "9.0"
                    versionOffice = eVersionMsOffice.v2000
                Case "10.0"
                    versionOffice = eVersionMsOffice.v2002
                Case "11.0"
                    versionOffice = eVersionMsOffice.v2003
                Case "12.0"
                    versionOffice = eVersionMsOffice.v2007
                Case "14.0"
                    versionOffice = eVersionMsOffice.v2010
                Case "15.0"
                    versionOffice = eVersionMsOffice.vSup
                Case Else
                    versionOffice = eVersionMsOffice.vInconnue
            End Select

            ' Quit closes the Excel instance started above, and clearing the variable drops this
            ' method's reference to it.
            app.Quit()
            app = Nothing
            Return versionOffice

        Catch ex As Exception
            LoggingManager.LogException(ex, "Communs.VersionMsExcel", LoggingManager.eTypeLogApplication.Log_Seul)
            Return DorvoTor.eVersionMsOffice.vInconnue
        End Try
    End Function

    ''' <summary>
    ''' Encodes the text with Windows code page 1251, then reads the bytes back as ASCII. Plain
    ''' ASCII characters pass through unchanged. Every byte above 127 reads back as '?'. Characters
    ''' missing from code page 1251 first become whatever substitute that encoder produces for them.
    ''' </summary>
    Public Shared Function SansAccent(Chaine As String) As String
        Dim bytes As Byte() = System.Text.Encoding.GetEncoding(1251).GetBytes(Chaine)
        Return System.Text.Encoding.ASCII.GetString(bytes)
    End Function

#End Region

End Class
