Imports System.Management
Imports System.DirectoryServices
Imports Microsoft.Win32

Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Security.AccessControl
Imports System.Security.Principal

Imports System.Drawing.Printing
Imports System.Drawing.Imaging

Imports System.Windows.Forms

Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Checksum


Partial Public Class DorvoTor
    ''' <summary>
    ''' Declares the shared numeric codes of the suite: application identifiers, a record describing
    ''' one application, destination and file-type codes, user roles, career phase,
    ''' supplementary-pension point types, Office versions, data kinds and connection states. Most
    ''' members carry explicit values, so reordering them keeps their numbers, while changing a
    ''' number changes the code it stands for. Several sets reserve 0 for an unknown state (Inconnu,
    ''' vInconnue, DECONNECTE), so a variable of those types that is never assigned starts at that
    ''' member.
    ''' </summary>
    Public Enum eApplicationTorveren
        GPS_Donnees = 2 'GPS_COMPETENCES
        Quiz = 3
        TortaTix = 4
        ''' <summary>
        ''' Dordabex1 to Dordabex10 run from 10 to 19, so DordabexN equals N + 9.
        ''' </summary>
        Dordabex1 = 10
        Dordabex2 = 11
        Dordabex3 = 12
        Dordabex4 = 13
        Dordabex5 = 14
        Dordabex6 = 15
        Dordabex7 = 16
        Dordabex8 = 17
        Dordabex9 = 18
        Dordabex10 = 19
        GPS_Application = 21 'GPS_PROG_ART
        Dordabex = 22
        Dordabex_Application = 23     'programme DORDABEX

        Sim1 = 110
        Sim2 = 111
        Sim3 = 112
        Sim4 = 113
        Sim5 = 114
        Sim6 = 115
        Sim7 = 116
        Sim8 = 117
        Sim9 = 118
        Sim10 = 119

        ''' <summary>
        ''' Numbering skips 120: Sim1 to Sim10 are 110 to 119, but Sim11 is 121 and Sim30 is 140, so
        ''' SimN is N + 109 up to Sim10 and N + 110 after it.
        ''' </summary>
        Sim11 = 121
        Sim12 = 122
        Sim13 = 123
        Sim14 = 124
        Sim15 = 125
        Sim16 = 126
        Sim17 = 127
        Sim18 = 128
        Sim19 = 129
        Sim20 = 130

        Sim21 = 131
        Sim22 = 132
        Sim23 = 133
        Sim24 = 134
        Sim25 = 135
        Sim26 = 136
        Sim27 = 137
        Sim28 = 138
        Sim29 = 139
        Sim30 = 140

        Kits = 97 'État des programmes de TOUS les clients
        RuntimeACCESS = 98   'Application ACCESS 2010 Runtime
        Prerequis = 99

        Telechargement = 999 'Item LISTE déroulante d'aide à la config de l'appli
    End Enum

    ''' <summary>
    ''' In a new ApplicationsTorveren, Code starts at 0, which matches no eApplicationTorveren member.
    ''' </summary>
    Public Structure ApplicationsTorveren
        Public Code As eApplicationTorveren
        Public Nom As String
        Public Chemin As String
        Public NomExe As String
        Public Priorite As Integer
        Public BaseClient As String
        Public InfosCabinet As String
    End Structure

    Public Enum eDestination
        LOCAL_XPEO_DONNEES = 1
        LOCAL_DOCS_DONNEES = 2
        LOCAL_DORDABEX_DONNEES = 4
    End Enum

    ' Enumération du type de fichier à traiter
    Public Enum eTypeFichier
        ZIP = 1      'Programme d'installation provenant d'un fichier .zip
        DOC = 2      'Document .doc
        BDD = 3      'Base de données .mdb sans aucun mot de passe
        SIMU = 4     ' Ajout le 19/02/2021 : Simulation de carrière, .zip avec une extension spécifique
    End Enum

    Public Enum eRole
        IdemPrecedent = -1
        Administrateur = 1
        Collaborateur = 2
        Superviseur = 3
        Observateur = 4
        Inconnu = 0
    End Enum

    Enum etypeCarriere
        Passée
        Future
    End Enum

    ' Arrco/Agirc
    Public Enum eTypePointArrcoAgirc
        ''' <summary>
        ''' Each point type is a distinct bit, so several fit in one value: ArrcoTA Or AgircTB gives
        ''' 5, And with a member tests for it, and Aucun (0) means none.
        ''' </summary>
        Aucun = &H0
        ArrcoTA = &H1
        ArrcoT2 = &H2
        AgircTB = &H4
        AgircTC = &H8
    End Enum

    ' Rajout de la version des logiciels Microsoft Office
    Public Enum eVersionMsOffice
        ''' <summary>
        ''' v1995 is -1, below vInconnue (0), so a test such as version &lt; v1997 is true for both;
        ''' v1997 to vSup rise from 1 to 7.
        ''' </summary>
        v1995 = -1
        v1997 = 1
        v2000 = 2
        v2002 = 3
        v2003 = 4
        v2007 = 5
        v2010 = 6
        vSup = 7
        vInconnue = 0
    End Enum

    Public Enum eType
        DonneesReferences = 1
        Rubriques = 2
    End Enum

    Public Enum eETAT_CONNEXION
        CONNECTE = 1
        DECONNECTE = 0
        INCONNU = -1
    End Enum
End Class
