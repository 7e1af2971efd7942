' Stand-in for the Office installer: registers the ProgIds of the Word, Excel and PowerPoint stand-ins under
' HKEY_CLASSES_ROOT (Mono's registry), each with its class and CLSID, as an Office install does, so that the
' programs' "is Word installed" checks find them. Run once: mono Office.exe
Namespace Microsoft.Office.Interop

    Public Class Installation

        Public Shared Sub Main()
            For Each classe As Type In GetType(Installation).Assembly.GetTypes()
                Dim progId As System.Runtime.InteropServices.ProgIdAttribute = CType(Attribute.GetCustomAttribute(classe, GetType(System.Runtime.InteropServices.ProgIdAttribute)), System.Runtime.InteropServices.ProgIdAttribute)
                If progId Is Nothing Then Continue For
                Using cle As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(progId.Value)
                    cle.SetValue("", classe.FullName)
                    Using clsid As Microsoft.Win32.RegistryKey = cle.CreateSubKey("CLSID")
                        clsid.SetValue("", classe.GUID.ToString("B").ToUpperInvariant())
                    End Using
                End Using
                Console.WriteLine(progId.Value & " : " & classe.FullName)
            Next
        End Sub

    End Class

End Namespace
