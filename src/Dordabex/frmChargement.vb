''' <summary>
''' Loading window shown while the program starts: a message telling which step is running.
''' </summary>
Public Class frmChargement

    ''' <summary>
    ''' Text of the current step; the window repaints at once, since the start runs on the UI thread.
    ''' </summary>
    Public Property Texte As String
        Get
            Return lblTexte.Text
        End Get
        Set(ByVal value As String)
            lblTexte.Text = value
            Me.Refresh()
        End Set
    End Property

End Class
