' Writes timestamped error lines to System.Diagnostics.Trace through listeners picked from the
' output flags of the loaded configuration. InitialiserListeners must run, and run again once the
' configuration is loaded, for those outputs to be attached; before that, Trace writes only to the
' listeners it already had. The error level counts as on while no configuration or switch is
' loaded.
Imports System.IO

Namespace Welvovo.Core

    ''' <summary>
    ''' Application log written through System.Diagnostics.Trace. The level comes from
    ''' FichierConfigWelvovo.TraceSwitch and the outputs from FichierConfigWelvovo.SortiesLogs.
    ''' </summary>
    Public NotInheritable Class LoggingManager

        ''' <summary>Where a message comes from, or what to do with it besides logging.</summary>
        Public Enum eTypeLogApplication
            ''' <summary>
            ''' The member name, not its number, goes into the log line, for example
            ''' [Log_Et_MsgBox].
            ''' </summary>
            Log_Seul = 0
            Log_Et_MsgBox = 1
            PasDeLog = 2
            Standard = 3
            Defaut = 4
            Erreur = 5
            All = 6
            Dordabex = 7
            [MODULE] = 8
            Applicatif_OuvertureEcran = 9
            Desktop = 10
            WPF = 11
        End Enum

        ''' <summary>Outputs named by the TypeSortie rows of Parametres.xml.</summary>
        <Flags()>
        Public Enum eTypeSortieLogs
            ''' <summary>
            ''' The flags combine: File Or Debug is 9, and InitialiserListeners tests each bit on
            ''' its own.
            ''' </summary>
            Aucune = 0
            File = 1
            Console = 2
            EventLog = 4
            Debug = 8
        End Enum

        ''' <summary>
        ''' Holds only the listeners this class added, so a new initialisation removes them without
        ''' touching the other entries of Trace.Listeners.
        ''' </summary>
        Private Shared _listeners As New List(Of TraceListener)

        ''' <summary>File written by the File output: Logs\ZendaTro.log under PathApplicationData.</summary>
        Public Shared ReadOnly Property CheminFichierLog As String
            Get
                Dim dossier As String = DorvoTor.PathApplicationData
                ' Without an application data path, the log goes under the temporary folder, in
                ' Welvovo\Logs.
                If String.IsNullOrEmpty(dossier) Then dossier = Path.Combine(Path.GetTempPath(), "Welvovo")
                Return Path.Combine(dossier, "Logs", "ZendaTro.log")
            End Get
        End Property

        ''' <summary>Replaces the listeners added earlier by those named in the loaded configuration.</summary>
        Public Shared Sub InitialiserListeners()
            For Each l As TraceListener In _listeners
                Trace.Listeners.Remove(l)
                l.Close()
            Next
            _listeners.Clear()

            ' While no configuration is loaded, only the file output is used.
            Dim sorties As eTypeSortieLogs = eTypeSortieLogs.File
            If DorvoTor.ObjFichierConfig IsNot Nothing Then sorties = DorvoTor.ObjFichierConfig.SortiesLogs

            If (sorties And eTypeSortieLogs.File) = eTypeSortieLogs.File Then
                ' A log folder that cannot be created or opened leaves the file output off without
                ' any message; the other outputs are still added.
                Try
                    Directory.CreateDirectory(Path.GetDirectoryName(CheminFichierLog))
                    _listeners.Add(New TextWriterTraceListener(CheminFichierLog, "Fichier"))
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                End Try
            End If
            If (sorties And eTypeSortieLogs.Console) = eTypeSortieLogs.Console Then _listeners.Add(New ConsoleTraceListener())
            If (sorties And eTypeSortieLogs.EventLog) = eTypeSortieLogs.EventLog Then _listeners.Add(New EventLogTraceListener(VariablesConstantesOnyx.NomApplication))
            If (sorties And eTypeSortieLogs.Debug) = eTypeSortieLogs.Debug Then _listeners.Add(New DefaultTraceListener())

            For Each l As TraceListener In _listeners
                Trace.Listeners.Add(l)
            Next
            ' AutoFlush pushes each line to the file at once, so the log holds every line written
            ' even if the process ends abruptly.
            Trace.AutoFlush = True
        End Sub

        Private Shared Function NiveauErreurActif() As Boolean
            If DorvoTor.ObjFichierConfig Is Nothing OrElse DorvoTor.ObjFichierConfig.TraceSwitch Is Nothing Then Return True
            Return DorvoTor.ObjFichierConfig.TraceSwitch.TraceError
        End Function

        ''' <summary>Logs an error (ex may be Nothing); Log_Et_MsgBox also shows it, PasDeLog drops it.</summary>
        Public Shared Sub LogException(ex As Exception, message As String, Optional type As eTypeLogApplication = eTypeLogApplication.Log_Seul)
            ' PasDeLog drops the message before any output, the message box included.
            If type = eTypeLogApplication.PasDeLog Then Return
            If NiveauErreurActif() Then
                Dim ligne As String = String.Format("{0:yyyy-MM-dd HH:mm:ss} [{1}] {2}", Now, type, message)
                If ex IsNot Nothing Then ligne &= Environment.NewLine & ex.ToString()
                Trace.WriteLine(ligne)
            End If
            ' The message box does not depend on the trace level: it shows even when error tracing
            ' is off.
            If type = eTypeLogApplication.Log_Et_MsgBox Then
                MessageBox.Show(If(ex Is Nothing, message, message & Environment.NewLine & ex.Message), VariablesConstantesOnyx.NomApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Sub

        ''' <summary>Logs a message with the object it concerns.</summary>
        Public Shared Sub LogException(message As String, objet As Object)
            ' This overload takes no type and never shows a box; a Nothing object is written as
            ' the word Nothing.
            If NiveauErreurActif() Then
                Trace.WriteLine(String.Format("{0:yyyy-MM-dd HH:mm:ss} {1} ({2})", Now, message, If(objet Is Nothing, "Nothing", objet.ToString())))
            End If
        End Sub

    End Class

End Namespace
