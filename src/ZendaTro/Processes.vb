''' <summary>
''' Finds running processes by walking the whole process list, for when
''' Process.GetProcessesByName cannot be used.
''' </summary>
Public NotInheritable Class Processes

    Public Shared Function GetProcessByName(ByVal nom As String) As ArrayList
        Dim liste As New ArrayList()
        For Each p As Process In Process.GetProcesses()
            Try
                If String.Equals(p.ProcessName, nom, StringComparison.OrdinalIgnoreCase) Then liste.Add(p)
            Catch ex As InvalidOperationException
            End Try
        Next
        Return liste
    End Function

End Class
