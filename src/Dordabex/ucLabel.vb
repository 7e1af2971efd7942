Public Class ucLabel

    ''' <summary>
    ''' Optional object whose display condition decides whether this label is enabled.
    ''' </summary>
    Public sonobjet As ZendaTro.ObjetGraphique
    Property forecolor As Color
        Get
            Return Label1.ForeColor
        End Get
        Set(value As Color)
            Label1.ForeColor = value
        End Set
    End Property
    ''' <summary>
    ''' Write-only: the alignment is pushed to the inner label and cannot be read back here.
    ''' </summary>
    WriteOnly Property textalign As Drawing.ContentAlignment
        Set(value As Drawing.ContentAlignment)
            Label1.TextAlign = value
        End Set
    End Property

    ''' <summary>
    ''' With no object, or an object without a display condition, the label is enabled; otherwise
    ''' the shared reader evaluates the condition and its result sets Enabled.
    ''' </summary>
    Public Function controleAffichage() As Boolean
        If Not sonobjet Is Nothing Then

            If Not sonobjet.conditionAffichage Is Nothing Then
                Me.Enabled = Communs.Communs.Lecteur.calculer(sonobjet.conditionAffichage, True, False, False)
            Else
                Me.Enabled = True
            End If
        Else
            Me.Enabled = True
        End If
    End Function

    Public Sub New()
        ' cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
    End Sub

End Class
