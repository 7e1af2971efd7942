''' <summary>
''' Side menu user control whose title and entry labels InitializeComponent lays out.
''' </summary>
Public Class ucMenu

End Class
