Option Compare Text

Imports System.Data.SqlClient
Imports ZendaTro.Welvovo.Core.LoggingManager
Imports System.IO


''' <summary>
''' Holds the settings read from one XML parameters file and writes chosen changes back to that same
''' file. The constructor reads each entry from the first row of the first table of objParametres
''' and copies it into a private field, using a default when the entry is null. It also sets shared
''' state in VariablesConstantesOnyx and DorvoTor. The Maj methods change that same row
''' and rewrite the whole file with WriteXml, but they never refresh the fields, so the properties
''' keep the values loaded at construction. Option Compare Text makes every string = and Select Case
''' comparison here case-insensitive.
''' </summary>
Public Class FichierConfigWelvovo
    Implements System.ICloneable

    ''' <summary>
    ''' Kept after loading so every Maj method edits the same in-memory row and saves it. Only the
    ''' first row of the first table is read or changed, and any other rows are written back as
    ''' loaded. If ReadXml fails, this stays an empty dataset, so later Rows(0) accesses throw, and
    ''' each Maj method catches and logs that.
    ''' </summary>
    Private objParametres As XMLSchemaParametres

    ''' <summary>
    ''' Keeps the enum's default value when BDPilote matches neither SQLSERVER nor ACCESS.
    ''' </summary>
    Private _pilote As VariablesConstantesOnyx.etypeBaseDonnees
    Private _nomBase As String
    Private _nomBase2 As String
    Private _serveur As String
    Private _serveur2 As String
    Private _serveur3 As String
    Private _nomBase3 As String

    Private _serveur4 As String
    Private _nomBase4 As String


    Private _loginBD As String
    ''' <summary>
    ''' Holds the password text exactly as read from BDMotDePasse; it is passed through
    ''' Communs.DecodeChaine only when the BDMotDePasse property is read.
    ''' </summary>
    Private _passwordBD As String
    Private _developpement As Boolean

    ''' <summary>
    ''' Set to "NON" when the TestProduction entry is null.
    ''' </summary>
    Private _testProduction As String
    Private _typeGestionDoc As String

    ''' <summary>
    ''' Each Dordabex field holds its entry's text, or "NON" when the entry is null; a failure while
    ''' reading them leaves the fields not yet read as Nothing.
    ''' </summary>
    Private _dordabex1 As String
    Private _dordabex2 As String
    Private _dordabex3 As String
    Private _dordabex4 As String
    Private _dordabex5 As String
    Private _dordabex6 As String
    Private _dordabex7 As String
    Private _dordabex8 As String
    Private _dordabex11 As String
    Private _dordabex15 As String
    Private _dordabex16 As String

    Private _nomUtilisateur As String

    Private _adresseProxy As String
    ''' <summary>
    ''' Set to 0 when the PortProxy entry is null.
    ''' </summary>
    Private _portProxy As Integer
    Private _loginProxy As String
    ''' <summary>
    ''' Like _passwordBD, holds the stored text. The MdpProxy getter decodes it, and
    ''' MajParametresProxy writes it back unchanged when no new password is given.
    ''' </summary>
    Private _mdpProxy As String
    Private _domaineProxy As String
    Private _posteReferent As Boolean
    Private _nomPoste As String
    Private _debug As Boolean

    Private _VODlocale As Boolean
    ''' <summary>
    ''' Raw value from the file or the setter; the property getter turns values of 0 or less into 1.
    ''' </summary>
    Private _frequenceRechercheMAJ As Integer

    Private _instanceUnique As Boolean

    Private _blocageTelechargement As Boolean

    Public Property TraceSwitch As System.Diagnostics.TraceSwitch
    ''' <summary>
    ''' Flag value built by OR-ing every TypeSortie row; in a new instance it starts from the enum's
    ''' zero value.
    ''' </summary>
    Public Property SortiesLogs As eTypeSortieLogs
    ''' <summary>
    ''' Assigned before the constructor's Try block, so the Maj methods know the target file even
    ''' when reading it failed.
    ''' </summary>
    Private Property CheminCompletFichierParametres As String

    Public Property BDUtilisateur() As String
        Get
            Return _loginBD
        End Get
        Set(ByVal Value As String)
            _loginBD = Value
        End Set
    End Property
    Public Property BDMotDePasse() As String
        Get
            ' The setter stores Value unchanged, so anything assigned here is read back through
            ' DecodeChaine.
            Return Communs.DecodeChaine(_passwordBD)
        End Get
        Set(ByVal Value As String)
            _passwordBD = Value
        End Set
    End Property
    Public Property BDServeur() As String
        Get
            Return _serveur
        End Get
        Set(ByVal Value As String)
            _serveur = Value
        End Set
    End Property
    Public Property BDServeur2() As String
        Get
            Return _serveur2
        End Get
        Set(ByVal Value As String)
            _serveur2 = Value
        End Set
    End Property
    Public Property BDPilote() As VariablesConstantesOnyx.etypeBaseDonnees
        Get
            Return _pilote
        End Get
        Set(ByVal Value As VariablesConstantesOnyx.etypeBaseDonnees)
            _pilote = Value
        End Set
    End Property
    Public Property BDNomBase() As String
        Get
            Return _nomBase
        End Get
        Set(ByVal Value As String)
            _nomBase = Value
        End Set
    End Property
    Public Property BDNomBase2() As String
        Get
            Return _nomBase2
        End Get
        Set(ByVal Value As String)
            _nomBase2 = Value
        End Set
    End Property
    Public Property BDServeur3() As String
        Get
            Return _serveur3
        End Get
        Set(ByVal Value As String)
            _serveur3 = Value
        End Set
    End Property
    Public Property BDNomBase3() As String
        Get
            Return _nomBase3
        End Get
        Set(ByVal Value As String)
            _nomBase3 = Value
        End Set
    End Property


    Public Property BDServeur4() As String
        Get
            Return _serveur4
        End Get
        Set(ByVal Value As String)
            _serveur4 = Value
        End Set
    End Property
    Public Property BDNomBase4() As String
        Get
            Return _nomBase4
        End Get
        Set(ByVal Value As String)
            _nomBase4 = Value
        End Set
    End Property


    Public Property Developpement As Boolean
        Get
            Return _developpement
        End Get
        Set(value As Boolean)
            _developpement = value
        End Set
    End Property

    Public Property PosteReferent() As Boolean
        Get
            Return _posteReferent
        End Get
        Set(value As Boolean)
            _posteReferent = value
        End Set
    End Property
    Public Property TestProduction() As String
        Get
            Return _testProduction
        End Get
        Set(ByVal Value As String)
            _testProduction = Value
        End Set
    End Property

    Public Property TypeGestionDoc() As String
        Get
            Return _typeGestionDoc
        End Get
        Set(value As String)
            _typeGestionDoc = value
        End Set
    End Property
    Public Property Dordabex1() As String
        Get
            Return _dordabex1
        End Get
        Set(ByVal Value As String)
            _dordabex1 = Value
        End Set
    End Property
    Public Property Dordabex2() As String
        Get
            Return _dordabex2
        End Get
        Set(ByVal Value As String)
            _dordabex2 = Value
        End Set
    End Property
    Public Property Dordabex3() As String
        Get
            Return _dordabex3
        End Get
        Set(ByVal Value As String)
            _dordabex3 = Value
        End Set
    End Property
    Public Property Dordabex4() As String
        Get
            Return _dordabex4
        End Get
        Set(ByVal Value As String)
            _dordabex4 = Value
        End Set
    End Property
    Public Property Dordabex5() As String
        Get
            Return _dordabex5
        End Get
        Set(ByVal Value As String)
            _dordabex5 = Value
        End Set
    End Property
    Public Property Dordabex6() As String
        Get
            Return _dordabex6
        End Get
        Set(ByVal Value As String)
            _dordabex6 = Value
        End Set
    End Property
    Public Property Dordabex7() As String
        Get
            Return _dordabex7
        End Get
        Set(ByVal Value As String)
            _dordabex7 = Value
        End Set
    End Property
    Public Property Dordabex8() As String
        Get
            Return _dordabex8
        End Get
        Set(ByVal Value As String)
            _dordabex8 = Value
        End Set
    End Property

    Public Property Dordabex11 As String
        Get
            Return _dordabex11
        End Get
        Set(value As String)
            _dordabex11 = value
        End Set
    End Property

    Public Property Dordabex15 As String
        Get
            Return _dordabex15
        End Get
        Set(value As String)
            _dordabex15 = value
        End Set
    End Property

    Public Property Dordabex16 As String
        Get
            Return _dordabex16
        End Get
        Set(value As String)
            _dordabex16 = value
        End Set
    End Property

    Public Property NomUtilisateur() As String
        Get
            Return _nomUtilisateur
        End Get
        Set(ByVal Value As String)
            _nomUtilisateur = Value
        End Set
    End Property
    Public Property AdresseProxy() As String
        Get
            Return _adresseProxy
        End Get
        Set(ByVal Value As String)
            _adresseProxy = Value
        End Set
    End Property

    Public Property PortProxy() As Integer
        Get
            Return _portProxy
        End Get
        Set(ByVal Value As Integer)
            _portProxy = Value
        End Set
    End Property

    Public Property LoginProxy() As String
        Get
            Return _loginProxy
        End Get
        Set(ByVal Value As String)
            _loginProxy = Value
        End Set
    End Property

    Public Property MdpProxy() As String
        Get
            ' Same scheme as BDMotDePasse: the value is decoded on read and stored as given on
            ' write.
            Return Communs.DecodeChaine(_mdpProxy)
        End Get
        Set(ByVal Value As String)
            _mdpProxy = Value
        End Set
    End Property
    Public Property DomaineProxy() As String
        Get
            Return _domaineProxy
        End Get
        Set(ByVal Value As String)
            _domaineProxy = Value
        End Set
    End Property
    Public Property debug() As Boolean
        Get
            Return _debug
        End Get
        Set(ByVal Value As Boolean)
            _debug = Value
        End Set
    End Property
    Public Property NomPoste() As String
        Get
            Return _nomPoste
        End Get
        Set(ByVal Value As String)
            _nomPoste = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; only the constructor sets it, from the VODlocale entry.
    ''' </summary>
    Public ReadOnly Property VODlocale As Boolean
        Get
            Return _VODlocale
        End Get
    End Property

    Public Property FrequenceRechercheMAJ As Integer
        Get
            ' Any value of 0 or less reads as 1. For example, an entry of "0" or "-3" gives 1 here
            ' while the field keeps the raw number, and a value assigned through the setter is
            ' treated the same way.
            If _frequenceRechercheMAJ > 0 Then
                Return _frequenceRechercheMAJ
            Else
                Return 1
            End If
        End Get
        Set(ByVal Value As Integer)
            _frequenceRechercheMAJ = Value
        End Set
    End Property

    Public ReadOnly Property InstanceUnique As Boolean
        Get
            Return _instanceUnique
        End Get
    End Property

    Public ReadOnly Property BlocageTelechargement As Boolean
        Get
            Return _blocageTelechargement
        End Get
    End Property

    ''' <summary>Permet d'initialiser les connections fpour l'accès aux bases de données.</summary>
    Public Sub New(ByVal cheminFichierParametres As String)
        ' The whole body runs inside one Try. The first exception (unreadable file, unknown
        ' column, or a value that will not parse) is logged, and every field not yet read keeps
        ' its default of Nothing, False or 0, so construction itself does not fail.
        CheminCompletFichierParametres = cheminFichierParametres
        Try
            ' ReadXml fills this typed dataset. The reads below index columns by name on the first
            ' row, and a name absent from the table makes the DataRow indexer throw
            ' ArgumentException, which ends the reads.
            Me.objParametres = New XMLSchemaParametres

            'Lecture du fichier XML "parametres.xml"
            Me.objParametres.ReadXml(cheminFichierParametres)
            ''===============> lecture des paramètres <========================================
            _nomBase = objParametres.Tables(0).Rows(0)("BDNomBase").ToString()
            _nomBase2 = objParametres.Tables(0).Rows(0)("BDNomBase2").ToString()

            _loginBD = objParametres.Tables(0).Rows(0)("BDUtilisateur").ToString
            _passwordBD = objParametres.Tables(0).Rows(0)("BDMotDePasse").ToString()
            _serveur = objParametres.Tables(0).Rows(0)("BDServeur").ToString
            _serveur2 = objParametres.Tables(0).Rows(0)("BDServeur2").ToString
            ' Rewrites two values in the fields only. A BDServeur2 of "XPeo\Donnees" (in any
            ' letter case, under Option Compare Text) becomes "Dordabex\Donnees", and a BDNomBase2
            ' of "dbTorveren.bdo" becomes "dbDordabex.bdo". The row keeps the file's text, so any
            ' later WriteXml saves the original value.
            If _serveur2 = "XPeo\Donnees" Then
                _serveur2 = "Dordabex\Donnees"
            End If
            If _nomBase2 = "dbTorveren.bdo" Then
                _nomBase2 = "dbDordabex.bdo"
            End If

            ' BDServeur3 is read only when BDNomBase3 is present; with a null BDNomBase3 both
            ' fields stay Nothing even if BDServeur3 holds a value.
            If Not IsDBNull(objParametres.Tables(0).Rows(0)("BDNomBase3")) Then
                _nomBase3 = objParametres.Tables(0).Rows(0)("BDNomBase3").ToString()
                _serveur3 = objParametres.Tables(0).Rows(0)("BDServeur3").ToString
            End If

            ' Compares the entry to the enum member names, and under Option Compare Text
            ' "sqlserver" matches SQLSERVER. Any other text leaves _pilote unchanged.
            Select Case objParametres.Tables(0).Rows(0)("BDPilote").ToString
                Case VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER.ToString
                    _pilote = VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER
                Case VariablesConstantesOnyx.etypeBaseDonnees.ACCESS.ToString
                    _pilote = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS
            End Select

            ' Boolean.Parse accepts only "True" or "False" in any case. Text such as "1" or "OUI"
            ' throws FormatException, which the outer Catch logs, skipping every later entry. The
            ' shared ModeDeveloppementOnyx flag is set on every construction, so the last instance
            ' built decides its value.
            If Not IsDBNull(objParametres.Tables(0).Rows(0)("dev")) Then
                _developpement = Boolean.Parse(objParametres.Tables(0).Rows(0)("dev").ToString())
                VariablesConstantesOnyx.ModeDeveloppementOnyx = _developpement
            Else
                VariablesConstantesOnyx.ModeDeveloppementOnyx = False
            End If

            If Not IsDBNull(objParametres.Tables(0).Rows(0)("TestProduction")) Then
                _testProduction = objParametres.Tables(0).Rows(0)("TestProduction").ToString()
            Else
                _testProduction = "NON"
            End If

            If Not IsDBNull(objParametres.Tables(0).Rows(0)("Debug")) Then
                ' CBool accepts "True" or "False" in any case and numeric text such as "1". Other
                ' text such as "OUI" is logged and gives False, and the later entries are still
                ' read. A null entry leaves _debug False.
                Try
                    _debug = CBool(objParametres.Tables(0).Rows(0)("Debug"))
                Catch ex As InvalidCastException
                    LogException(ex, "FichierConfigWelvovo : la valeur de Debug du fichier parametres.xml n'est pas correcte.", eTypeLogApplication.Log_Seul)
                End Try
            End If

            If Not IsDBNull(objParametres.Tables(0).Rows(0)("TypeGestionDoc")) Then
                ' Assigned through the property rather than the field; the setter only stores the
                ' value.
                TypeGestionDoc = objParametres.Tables(0).Rows(0)("TypeGestionDoc").ToString()
            Else
                TypeGestionDoc = "ANCIENNE"
            End If

            ' This inner Try isolates the Dordabex entries. If one read throws, the rest of this
            ' block is skipped and the error is logged, but the constructor goes on with
            ' NomUtilisateur.
            Try
                If Not IsDBNull(objParametres.Tables(0).Rows(0)("Dordabex1")) Then
                    _dordabex1 = objParametres.Tables(0).Rows(0)("Dordabex1").ToString()
                Else
                    _dordabex1 = "NON"
                End If

                If Not IsDBNull(objParametres.Tables(0).Rows(0)("Dordabex2")) Then
                    _dordabex2 = objParametres.Tables(0).Rows(0)("Dordabex2").ToString()
                Else
                    _dordabex2 = "NON"
                End If

                If Not IsDBNull(objParametres.Tables(0).Rows(0)("Dordabex3")) Then
                    _dordabex3 = objParametres.Tables(0).Rows(0)("Dordabex3").ToString()
                Else
                    _dordabex3 = "NON"
                End If

                If Not IsDBNull(objParametres.Tables(0).Rows(0)("Dordabex4")) Then
                    _dordabex4 = objParametres.Tables(0).Rows(0)("Dordabex4").ToString()
                Else
                    _dordabex4 = "NON"
                End If

                If Not IsDBNull(objParametres.Tables(0).Rows(0)("Dordabex5")) Then
                    _dordabex5 = objParametres.Tables(0).Rows(0)("Dordabex5").ToString()
                Else
                    _dordabex5 = "NON"
                End If

                If Not IsDBNull(objParametres.Tables(0).Rows(0)("Dordabex6")) Then
                    _dordabex6 = objParametres.Tables(0).Rows(0)("Dordabex6").ToString()
                Else
                    _dordabex6 = "NON"
                End If

                If Not IsDBNull(objParametres.Tables(0).Rows(0)("Dordabex7")) Then
                    _dordabex7 = objParametres.Tables(0).Rows(0)("Dordabex7").ToString()
                Else
                    _dordabex7 = "NON"
                End If

                If Not IsDBNull(objParametres.Tables(0).Rows(0)("Dordabex8")) Then
                    _dordabex8 = objParametres.Tables(0).Rows(0)("Dordabex8").ToString()
                Else
                    _dordabex8 = "NON"
                End If

                If Not IsDBNull(objParametres.Tables(0).Rows(0)("Dordabex11")) Then
                    _dordabex11 = objParametres.Tables(0).Rows(0)("Dordabex11").ToString()
                Else
                    _dordabex11 = "NON"
                End If

                If Not IsDBNull(objParametres.Tables(0).Rows(0)("Dordabex15")) Then
                    _dordabex15 = objParametres.Tables(0).Rows(0)("Dordabex15").ToString()
                Else
                    _dordabex15 = "NON"
                End If

                If Not IsDBNull(objParametres.Tables(0).Rows(0)("Dordabex16")) Then
                    _dordabex16 = objParametres.Tables(0).Rows(0)("Dordabex16").ToString()
                Else
                    _dordabex16 = "NON"
                End If
            Catch ex As Exception
                LogException(ex, "New FichierConfigWelvovo", eTypeLogApplication.Log_Seul)
            End Try

            ' Null text entries from here on become String.Empty rather than Nothing, so callers
            ' can compare them with "" without a null check.
            If Not IsDBNull(objParametres.Tables(0).Rows(0)("NomUtilisateur")) Then
                _nomUtilisateur = objParametres.Tables(0).Rows(0)("NomUtilisateur").ToString()
            Else
                _nomUtilisateur = String.Empty
            End If

            If Not IsDBNull(objParametres.Tables(0).Rows(0)("AdresseProxy")) Then
                _adresseProxy = objParametres.Tables(0).Rows(0)("AdresseProxy").ToString()
            Else
                _adresseProxy = String.Empty
            End If

            If Not IsDBNull(objParametres.Tables(0).Rows(0)("PortProxy")) Then
                ' CInt converts the entry; a non-numeric text throws InvalidCastException and ends
                ' the outer reads.
                _portProxy = CInt(objParametres.Tables(0).Rows(0)("PortProxy"))
            Else
                _portProxy = 0
            End If

            If Not IsDBNull(objParametres.Tables(0).Rows(0)("LoginProxy")) Then
                _loginProxy = objParametres.Tables(0).Rows(0)("LoginProxy").ToString()
            Else
                _loginProxy = String.Empty
            End If

            If Not IsDBNull(objParametres.Tables(0).Rows(0)("MdpProxy")) Then
                _mdpProxy = objParametres.Tables(0).Rows(0)("MdpProxy").ToString()
            Else
                _mdpProxy = String.Empty
            End If

            If Not IsDBNull(objParametres.Tables(0).Rows(0)("DomaineProxy")) Then
                _domaineProxy = objParametres.Tables(0).Rows(0)("DomaineProxy").ToString()
            Else
                _domaineProxy = String.Empty
            End If

            If Not IsDBNull(objParametres.Tables(0).Rows(0)("PosteReferent")) Then
                ' Follows the same Boolean.Parse rule as dev; a null entry gives False.
                _posteReferent = Boolean.Parse(objParametres.Tables(0).Rows(0)("PosteReferent").ToString())
            Else
                _posteReferent = False
            End If

            If Not IsDBNull(objParametres.Tables(0).Rows(0)("NomPoste")) Then
                _nomPoste = objParametres.Tables(0).Rows(0)("NomPoste").ToString()
            Else
                _nomPoste = String.Empty
            End If

            If Not IsDBNull(objParametres.Tables(0).Rows(0)("VODlocale")) Then
                ' CBool uses VB conversion, so both "True" and numeric text such as "1" convert.
                ' Other text throws and ends the outer reads.
                _VODlocale = CBool(objParametres.Tables(0).Rows(0)("VODlocale"))
            Else
                _VODlocale = False
            End If

            ' IsNumeric guards the conversion, so a non-numeric entry such as "abc" falls back to
            ' 1 instead of throwing. An entry of "2.6" passes IsNumeric, and CInt rounds it to 3.
            If Not IsDBNull(objParametres.Tables(0).Rows(0)("frequenceRechercheMAJ")) AndAlso
               IsNumeric(objParametres.Tables(0).Rows(0)("frequenceRechercheMAJ")) Then
                _frequenceRechercheMAJ = CInt(objParametres.Tables(0).Rows(0)("frequenceRechercheMAJ"))
            Else
                _frequenceRechercheMAJ = 1
            End If

            ' Requires a numeric entry: "1" gives True and "0" gives False. Text such as "True"
            ' fails IsNumeric and also gives False.
            If Not IsDBNull(objParametres.Tables(0).Rows(0)("InstanceUnique")) AndAlso
               IsNumeric(objParametres.Tables(0).Rows(0)("InstanceUnique")) Then
                _instanceUnique = CBool(objParametres.Tables(0).Rows(0)("InstanceUnique"))
            Else
                _instanceUnique = False
            End If

            ' Checks Columns.Contains first, so a file without this column gives False instead of
            ' an exception. Only "OUI" (any case, under Option Compare Text) or "1" turns blocking
            ' on; "true" or "2" leaves it False.
            If Me.objParametres.Tables(0).Columns.Contains("BlocageTelechargement") _
                AndAlso Not IsDBNull(objParametres.Tables(0).Rows(0)("BlocageTelechargement")) Then

                If Me.objParametres.Tables(0).Rows(0)("BlocageTelechargement").ToString = "OUI" _
                OrElse Me.objParametres.Tables(0).Rows(0)("BlocageTelechargement").ToString = "1" Then
                    _blocageTelechargement = True
                Else
                    _blocageTelechargement = False
                End If
            Else
                _blocageTelechargement = False
            End If

            ' A new switch is created for each instance, and the code below overwrites the level
            ' it started with, using the file's value or Error.
            Me.TraceSwitch = New System.Diagnostics.TraceSwitch("Log de l'application", "Log général de l'application")

            If Not IsDBNull(objParametres.Tables(0).Rows(0)("TraceSwitch")) Then
                ' Enum.Parse ignores case, so "verbose" and "Verbose" both work. An unrecognised
                ' name falls back to Error and is logged, and a null entry also gives Error.
                Try
                    Me.TraceSwitch.Level = CType([Enum].Parse(GetType(TraceLevel),
                                                              objParametres.Tables(0).Rows(0)("TraceSwitch").ToString(),
                                                              True), TraceLevel)
                Catch ex As ArgumentException
                    Me.TraceSwitch.Level = TraceLevel.[Error]
                    LogException(ex, "FichierConfigWelvovo : la valeur de TraceSwitch du fichier parametres.xml n'est pas correcte.", eTypeLogApplication.Log_Seul)
                End Try
            Else
                Me.TraceSwitch.Level = TraceLevel.[Error]
            End If

            ' Each TypeSortie row is OR-ed into SortiesLogs, so several rows combine into one flag
            ' value. A row whose text is not a member name adds File instead and is logged; for
            ' example, one valid row plus one invalid row yields that member Or File. With no
            ' rows, SortiesLogs is File alone.
            If Not IsDBNull(objParametres.Tables("TypeSortie")) AndAlso objParametres.Tables("TypeSortie").Rows.Count > 0 Then
                For Each unRow As XMLSchemaParametres.TypeSortieRow In Me.objParametres.Tables("TypeSortie").Rows
                    Try
                        Me.SortiesLogs = (Me.SortiesLogs Or DirectCast([Enum].Parse(GetType(eTypeSortieLogs), unRow(0).ToString, True), eTypeSortieLogs))
                    Catch ex As ArgumentException
                        Me.SortiesLogs = (Me.SortiesLogs Or eTypeSortieLogs.File)
                        LogException(ex, "FichierConfigWelvovo : une valeur de 'TypeSortie' du fichier parametres.xml est incorrecte.", eTypeLogApplication.Log_Seul)
                    End Try
                Next
            Else
                Me.SortiesLogs = eTypeSortieLogs.File
            End If

            ' Set when any of the four path entries is missing, so the defaults chosen below are
            ' saved to the file once and read from it on later starts.
            Dim bAjoutChemins As Boolean = False

            If Me.objParametres.Tables(0).Columns.Contains("PathApplicationExe") _
                AndAlso Not IsDBNull(objParametres.Tables(0).Rows(0)("PathApplicationExe")) Then
                DorvoTor.PathApplicationExe = objParametres.Tables(0).Rows(0)("PathApplicationExe").ToString
            Else
                bAjoutChemins = True
                ' Like the other defaults, this path ends with a directory separator. The
                ' _serveur4 default at the end appends text directly to PathApplicationData and
                ' depends on that trailing separator.
                DorvoTor.PathApplicationExe = String.Format("{0}{1}", Application.StartupPath, Path.DirectorySeparatorChar)
            End If
            FileHelper.TesterCreerChemin(DorvoTor.PathApplicationExe)

            If Me.objParametres.Tables(0).Columns.Contains("PathApplicationData") _
                AndAlso Not IsDBNull(objParametres.Tables(0).Rows(0)("PathApplicationData")) Then
                DorvoTor.PathApplicationData = objParametres.Tables(0).Rows(0)("PathApplicationData").ToString
            Else
                bAjoutChemins = True
                ' For example, with CommonApplicationData at C:\ProgramData this gives
                ' C:\ProgramData\Welvovo\, and the _serveur4 default later becomes
                ' C:\ProgramData\Welvovo\Dordabex\Donnees. A path read from the file is used
                ' as written, so it needs its own trailing separator for that concatenation.
                DorvoTor.PathApplicationData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Welvovo\"
            End If
            FileHelper.TesterCreerChemin(DorvoTor.PathApplicationData)

            If Me.objParametres.Tables(0).Columns.Contains("PathApplicationMaj") _
                AndAlso Not IsDBNull(objParametres.Tables(0).Rows(0)("PathApplicationMaj")) Then
                DorvoTor.PathApplicationMaj = objParametres.Tables(0).Rows(0)("PathApplicationMaj").ToString
            Else
                bAjoutChemins = True
                ' The update folder has no default location: it stays empty and is passed to
                ' FileHelper.TesterCreerChemin only when it is non-empty.
                DorvoTor.PathApplicationMaj = String.Empty
            End If

            Dim SerializerDirectory As String
            If Not String.IsNullOrEmpty(DorvoTor.PathApplicationMaj) Then
                SerializerDirectory = DorvoTor.PathApplicationMaj
                FileHelper.TesterCreerChemin(SerializerDirectory)
                DorvoTor.PathApplicationMaj = SerializerDirectory
            End If


            If Me.objParametres.Tables(0).Columns.Contains("PathUserData") _
                AndAlso Not IsDBNull(objParametres.Tables(0).Rows(0)("PathUserData")) Then
                DorvoTor.PathUserData = objParametres.Tables(0).Rows(0)("PathUserData").ToString
            Else
                bAjoutChemins = True
                ' SpecialFolder.Personal is the current user's documents folder, so this default
                ' differs per Windows user, while PathApplicationData is shared by all users.
                DorvoTor.PathUserData = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\Welvovo\"
            End If
            SerializerDirectory = DorvoTor.PathUserData
            FileHelper.TesterCreerChemin(SerializerDirectory)
            DorvoTor.PathUserData = SerializerDirectory

            ' MajCheminsAppli writes all four paths, along with every other value of the row as
            ' loaded, back to the file. It runs before BDNomBase4 is read, so the paths are saved
            ' even if that read then throws.
            If bAjoutChemins = True Then
                MajCheminsAppli()
            End If

            ' BDServeur4 is read only when BDNomBase4 has a value. Otherwise the fourth base
            ' defaults to "dbDordabex.bdo" under PathApplicationData, which is why this block comes
            ' after the paths are settled.
            If Me.objParametres.Tables(0).Rows(0)("BDNomBase4") IsNot Nothing AndAlso
               Not IsDBNull(objParametres.Tables(0).Rows(0)("BDNomBase4")) Then
                _nomBase4 = objParametres.Tables(0).Rows(0)("BDNomBase4").ToString()
                _serveur4 = objParametres.Tables(0).Rows(0)("BDServeur4").ToString
            Else
                _nomBase4 = "dbDordabex.bdo"
                _serveur4 = DorvoTor.PathApplicationData & "Dordabex\Donnees"
            End If

        Catch ex As Exception
            ' Errors are only logged, so callers cannot tell a fully read file from a partly read
            ' one except by checking the properties.
            LogException(ex, "FichierConfigWelvovo.New", eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Public so that callers who change the shared DorvoTor paths can save them. It
    ''' rewrites the whole file, including any earlier unsaved row changes. Any exception, such as a
    ''' read-only file or an empty dataset after a failed load, is logged and not rethrown.
    ''' </summary>
    Public Sub MajCheminsAppli()
        Try
            objParametres.Tables(0).Rows(0)("PathApplicationExe") = DorvoTor.PathApplicationExe
            objParametres.Tables(0).Rows(0)("PathApplicationData") = DorvoTor.PathApplicationData
            objParametres.Tables(0).Rows(0)("PathUserData") = DorvoTor.PathUserData
            objParametres.Tables(0).Rows(0)("PathApplicationMaj") = DorvoTor.PathApplicationMaj

            objParametres.WriteXml(CheminCompletFichierParametres)

        Catch ex As Exception
            LogException(ex, "FichierConfigWelvovo.MajCheminsAppli", eTypeLogApplication.Log_Seul)
        End Try

    End Sub

    ''' <summary>
    ''' Each empty or omitted argument leaves its entry untouched; for example,
    ''' MajCheminsBases(bdServeur2:="X") changes only BDServeur2. Only the row and the file change,
    ''' and BDServeur and the other properties keep the values read at construction until a new
    ''' instance is built.
    ''' </summary>
    Public Sub MajCheminsBases(Optional ByVal bdServeur As String = "", Optional ByVal bdServeur2 As String = "", Optional ByVal bdServeur3 As String = "")
        Try
            If Not String.IsNullOrEmpty(bdServeur) Then
                objParametres.Tables(0).Rows(0)("BDServeur") = bdServeur
            End If

            If Not String.IsNullOrEmpty(bdServeur2) Then
                objParametres.Tables(0).Rows(0)("BDServeur2") = bdServeur2
            End If

            If Not String.IsNullOrEmpty(bdServeur3) Then
                objParametres.Tables(0).Rows(0)("BDServeur3") = bdServeur3
            End If

            objParametres.WriteXml(CheminCompletFichierParametres)
        Catch ex As Exception
            LogException(ex, "FichierConfigWelvovo.MajCheminBase", eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Trim is used only for the test: a blank or whitespace-only name writes nothing, and a
    ''' non-blank name is stored untrimmed. A Nothing argument makes Trim throw, which is caught and
    ''' logged. NomUtilisateur still returns the value read at construction.
    ''' </summary>
    Public Sub majNomUtilisateur(Optional ByVal nomUtilisateur As String = "")
        Try
            If Not String.IsNullOrEmpty(nomUtilisateur.Trim()) Then
                objParametres.Tables(0).Rows(0)("NomUtilisateur") = nomUtilisateur
                objParametres.WriteXml(CheminCompletFichierParametres)
            End If
        Catch ex As Exception
            LogException(ex, "FichierConfigWelvovo.majNomUtilisateur", eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the Boolean and saves the file every time it is called; the PosteReferent property
    ''' keeps its loaded value.
    ''' </summary>
    Public Sub majPosteReferent(ByVal valeur As Boolean)
        Try
            objParametres.Tables(0).Rows(0)("PosteReferent") = valeur
            objParametres.WriteXml(CheminCompletFichierParametres)
        Catch ex As Exception
            LogException(ex, "FichierConfigWelvovo.majNomUtilisateur", eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Address, port, login and domain are always overwritten, so omitting the optional login or
    ''' domain clears them in the file. An empty mdpProxy keeps the existing password: _mdpProxy
    ''' holds the stored text as loaded, or as last assigned through MdpProxy, and is written back
    ''' without EncodeChaine. A new password is encoded before saving.
    ''' </summary>
    Public Sub MajParametresProxy(ByVal adresse As String, ByVal port As Integer, Optional ByVal loginProxy As String = "", Optional ByVal mdpProxy As String = "", Optional ByVal domaineProxy As String = "")
        Try
            objParametres.Tables(0).Rows(0)("AdresseProxy") = adresse
            objParametres.Tables(0).Rows(0)("PortProxy") = port
            objParametres.Tables(0).Rows(0)("LoginProxy") = loginProxy

            If String.IsNullOrEmpty(mdpProxy) Then
                objParametres.Tables(0).Rows(0)("MdpProxy") = _mdpProxy
            Else
                objParametres.Tables(0).Rows(0)("MdpProxy") = Communs.EncodeChaine(mdpProxy)
            End If

            objParametres.Tables(0).Rows(0)("DomaineProxy") = domaineProxy


            objParametres.WriteXml(CheminCompletFichierParametres)
        Catch ex As Exception
            LogException(ex, "FichierConfigWelvovo.MajParametresProxy", eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Cle must name an existing column of the first table; otherwise the DataRow indexer throws
    ''' ArgumentException, which is logged, and nothing is written. Valeur is stored as text, so the
    ''' column's type must accept that conversion.
    ''' </summary>
    Public Sub MAJCleValeur(ByVal Cle As String, ByVal Valeur As String)
        Try
            objParametres.Tables(0).Rows(0)(Cle) = Valeur
            objParametres.WriteXml(CheminCompletFichierParametres)
        Catch ex As Exception
            LogException(ex, "FichierConfigWelvovo.MajParametresProxy", eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy. The clone shares objParametres and TraceSwitch with
    ''' the original, so a Maj call on either changes the same row and file, while later changes to
    ''' the copied fields stay separate.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class
