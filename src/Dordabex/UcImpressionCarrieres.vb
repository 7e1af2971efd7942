Imports System.Drawing

''' <summary>
''' Each setter writes its text straight into a label; nothing is stored, parsed or formatted here,
''' so callers pass ready-made text, and CaptureImage draws whatever was set last.
''' </summary>
Public Class UcImpressionCarrieres

    Public WriteOnly Property AnneeDebut As String
        Set(value As String)
            lblAnneeDebut.Text = value
        End Set
    End Property

    Public WriteOnly Property AnneeFin As String
        Set(value As String)
            lblAnneeFin.Text = value
        End Set
    End Property

    Public WriteOnly Property TrimestresCotises As String
        Set(value As String)
            lblTrimCotises.Text = value
        End Set
    End Property

    Public WriteOnly Property TrimestresAssimiles As String
        Set(value As String)
            lblTrimAssimiles.Text = value
        End Set
    End Property

    Public WriteOnly Property TrimestresEquivalents As String
        Set(value As String)
            lblTrimEquivalents.Text = value
        End Set
    End Property

    Public WriteOnly Property TrimestresTotaux As String
        Set(value As String)
            lblTrimTotaux.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new bitmap that the caller owns and should dispose. On any exception it logs and
    ''' returns Nothing, so callers must check the result.
    ''' </summary>
    Public Function CaptureImage() As Bitmap
        Try
            Dim bmp As Bitmap = New Bitmap(pnlGeneral.Width, pnlGeneral.Height)
            ' Only pnlGeneral is drawn, at its own size (603x150), so the 4-pixel margin around it
            ' in the control stays out of the image.
            pnlGeneral.DrawToBitmap(bmp, New Rectangle(0, 0, pnlGeneral.Width, pnlGeneral.Height))

            Return bmp
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ImpressionCarrieres.CaptureImage", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Erreur)
            Return Nothing
        End Try
    End Function


End Class
