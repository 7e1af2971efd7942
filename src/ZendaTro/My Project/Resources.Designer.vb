Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the entries of My Project/Resources.resx.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ZendaTro.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Bauhaus_Md_BT_Medium() As Byte()
            Get
                Return CType(ResourceManager.GetObject("Bauhaus_Md_BT_Medium", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property telechargement01() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement01", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement02() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement02", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement03() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement03", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement04() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement04", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement05() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement05", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement06() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement06", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement07() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement07", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement08() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement08", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement09() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement09", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement10() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement10", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement11() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement11", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement12() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement12", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement13() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement13", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement14() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement14", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement15() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement15", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telechargement17() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("telechargement17", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
