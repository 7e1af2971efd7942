''' <summary>
''' Builds fonts from a typeface embedded in the resources. The first GetInstance call copies the
''' resource bytes into unmanaged memory and registers them in a private font collection. Every call
''' then returns a new Font, owned by the caller, of the requested size and style from the
''' collection's first family.
''' </summary>
Public Module CustomFont
    Private _pfc As System.Drawing.Text.PrivateFontCollection = Nothing
    Public ReadOnly Property GetInstance(ByVal Size As Single, ByVal style As System.Drawing.FontStyle) As System.Drawing.Font
        Get
            If _pfc Is Nothing Then LoadFont()
            Return New System.Drawing.Font(_pfc.Families(0), Size, style)
        End Get
    End Property
    Private Sub LoadFont()
        ' Exceptions are swallowed. Because _pfc is assigned first, GetInstance does not call
        ' LoadFont again after a failure.
        Try
            _pfc = New System.Drawing.Text.PrivateFontCollection()
            Dim pFMem As System.IntPtr = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(My.Resources.Bauhaus_Md_BT_Medium.Length)
            System.Runtime.InteropServices.Marshal.Copy(My.Resources.Bauhaus_Md_BT_Medium, 0, pFMem, My.Resources.Bauhaus_Md_BT_Medium.Length)
            _pfc.AddMemoryFont(pFMem, My.Resources.Bauhaus_Md_BT_Medium.Length)
            AddHandler System.AppDomain.CurrentDomain.ProcessExit, Sub(sender As Object, e As System.EventArgs)
                                                                       _pfc.Dispose()
                                                                       System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pFMem)
                                                                   End Sub
        Catch ex As Exception
            'Do nothing...
        End Try
    End Sub
End Module
