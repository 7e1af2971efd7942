Imports ZendaTro

Public Class ucDate

    ''' <summary>
    ''' Raw value of the masked editor; it is DBNull when no date is entered.
    ''' </summary>
    Public Property Value() As Object
        Get
            Return Me.txtdatenaissance.Value
        End Get
        Set(ByVal value As Object)
            Me.txtdatenaissance.Value = value
        End Set
    End Property

    ''' <summary>
    ''' An empty field returns Nothing, which is Date's default value, so callers cannot tell it
    ''' from a real date.
    ''' </summary>
    Public ReadOnly Property LaDate As Date
        Get
            If IsDBNull(Me.txtdatenaissance.Value) = False Then
                Return CDate(Me.txtdatenaissance.Value)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Sub New()


        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Replaces the designer's transparent background with the shared tool colour.
        Me.BackColor = Communs.CouleurOutil
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
    End Sub


End Class
