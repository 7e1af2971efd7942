' When an instance is constructed, its field initialisers capture DorvoTor's shared settings and
' the current directory, and the constructor creates a unique temporary folder. Dispose writes
' each captured value back and deletes the folder. Tests wrap their bodies in Using, so what one
' test changes does not carry over to the next test in the collection.
Imports System.IO
Imports DT = ZendaTro.DorvoTor

Namespace Bibliotheque

    ''' <summary>
    ''' Keeps the shared settings of DorvoTor that a test changes and puts them back, and gives the
    ''' test its own temporary folder.
    ''' </summary>
    Public Class EtatPartage
        Implements IDisposable

        Private ReadOnly _parametresClient As ZendaTro.ParametresClient = DT.ObjParametresClient
        Private ReadOnly _fichierConfig As ZendaTro.FichierConfigWelvovo = DT.ObjFichierConfig
        Private ReadOnly _cheminParametres As String = DT.PathParametres
        ''' <summary>
        ''' The four paths share one array, and Dispose restores them by index, so the order here
        ''' must match the order there.
        ''' </summary>
        Private ReadOnly _chemins As String() = {DT.PathApplicationExe, DT.PathApplicationData, DT.PathApplicationMaj, CheminUtilisateur()}
        Private ReadOnly _repertoireCourant As String = Environment.CurrentDirectory

        ''' <summary>
        ''' The Guid in "N" form has no hyphens and is new for each instance, so no two instances
        ''' share a folder.
        ''' </summary>
        Public ReadOnly Property Dossier As String = Path.Combine(Path.GetTempPath(), "zendatro-tests-" & Guid.NewGuid().ToString("N"))

        ''' <summary>PathUserData, which throws until it has been set once.</summary>
        Private Shared Function CheminUtilisateur() As String
            Try
                Return DT.PathUserData
            Catch ex As NullReferenceException
                ' Nothing is captured instead, and Dispose writes it back.
                Return Nothing
            End Try
        End Function

        Public Sub New()
            Directory.CreateDirectory(Dossier)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            DT.ObjParametresClient = _parametresClient
            DT.ObjFichierConfig = _fichierConfig
            DT.PathParametres = _cheminParametres
            DT.PathApplicationExe = _chemins(0)
            DT.PathApplicationData = _chemins(1)
            DT.PathApplicationMaj = _chemins(2)
            DT.PathUserData = _chemins(3)
            Environment.CurrentDirectory = _repertoireCourant
            ' An IOException while deleting, such as a file still held open, is ignored so that
            ' cleanup does not fail a test whose assertions passed.
            Try
                Directory.Delete(Dossier, True)
            Catch ex As IOException
            End Try
        End Sub
    End Class

End Namespace
