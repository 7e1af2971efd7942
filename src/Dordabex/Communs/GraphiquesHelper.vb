Imports System.Drawing
Imports System.IO
Imports System.Windows
Namespace Communs
''' <summary>
''' Module members are shared, so these colour fields form one palette for every caller; as public
''' fields they can be reassigned, and the change is seen everywhere.
''' </summary>
Public Module GraphiquesHelper



	'************************************************************************************************
	' Déclaration des couleurs
	'************************************************************************************************
	Public VertFonce As Color = Color.FromArgb(66, 166, 42)
	Public Vertclair As Color = Color.FromArgb(199, 209, 0)
	Public Jaune As Color = Color.FromArgb(254, 203, 28)
	Public Orange As Color = Color.FromArgb(241, 142, 0)
	Public Bleu As Color = Color.FromArgb(0, 161, 154)
	Public Gris As Color = Color.FromArgb(135, 136, 138)


	' ******************************************************************************************
	' Créer une image représentant le graphique contenu dans le ChartControl passé en paramètre
	' ******************************************************************************************
	Public Function ObtenirImageGraphique(ByVal chartCtrl As DevExpress.XtraCharts.ChartControl) As Image
		' The name is the temp directory path plus the current tick count, e.g.
		' "...638000000000000000.bmp", so two exports collide only within one tick.
		Dim nomFichier As String = ZendaTro.DorvoTor.PathRepertoireTemp & Now.Ticks & ".bmp"
		chartCtrl.ExportToImage(nomFichier, System.Drawing.Imaging.ImageFormat.Bmp)

		' When the export left no file, Nothing is returned and the caller must check for it.
		If File.Exists(nomFichier) Then
			' Image.FromFile keeps the file open while the returned image lives, so the bitmap
			' cannot be deleted before that image is disposed.
			Return Image.FromFile(nomFichier)
		Else
			Return Nothing
		End If
	End Function

	' ******************************************************************************************
	' Créer une image représentant le graphique contenu dans le ChartControl passé en paramètre
	' ******************************************************************************************
	Public Function ObtenirImageGraphique(ByVal chartCtrl As DevExpress.Xpf.Charts.ChartControl) As Image
		Try
			' The chart is painted through a visual brush onto a rectangle at the origin, so its
			' position in its parent does not matter.
			Dim brushImage As New System.Windows.Media.VisualBrush(chartCtrl)
			Dim drawingVisual As New System.Windows.Media.DrawingVisual()
			Dim drawingContext As System.Windows.Media.DrawingContext = drawingVisual.RenderOpen()
			drawingContext.DrawRectangle(brushImage, Nothing, New Rect(0, 0, chartCtrl.ActualWidth, chartCtrl.ActualHeight))
			drawingContext.Close()
			' Sizes are truncated to whole pixels at 96 DPI: 300.7 by 200.2 gives 300 by 200, and
			' a zero size throws, which Catch turns into Nothing.
			Dim renderTarget As New System.Windows.Media.Imaging.RenderTargetBitmap(CInt(Fix(chartCtrl.ActualWidth)), CInt(Fix(chartCtrl.ActualHeight)), 96, 96, System.Windows.Media.PixelFormats.Pbgra32)
			renderTarget.Render(drawingVisual)
			Dim bitmapEncoder As New System.Windows.Media.Imaging.PngBitmapEncoder()
			Dim ms As New MemoryStream()
			bitmapEncoder.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(renderTarget))
			bitmapEncoder.Save(ms)
			' The stream stays open, which Image.FromStream needs while the image lives.
			Return Image.FromStream(ms)
		Catch ex As Exception
			Return Nothing
		End Try

	End Function

End Module
End Namespace
