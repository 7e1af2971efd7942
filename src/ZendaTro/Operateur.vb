Public Class Operateur
    Inherits Fleche
    ''' <summary>
    ''' The arrow's operator kind; it keeps the enum's default value until the property is set.
    ''' </summary>
    Private _myoperateur As DonneesRubriques.eTypeOperateur

    Public Sub New()
        MyBase.New
    End Sub

#Region "Accesseurs"
    Public Property myoperateur() As DonneesRubriques.eTypeOperateur
        Get
            Return _myoperateur
        End Get
        Set(ByVal Value As DonneesRubriques.eTypeOperateur)
            _myoperateur = Value
        End Set
    End Property


#End Region

End Class
