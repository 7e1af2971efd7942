Public Class Operation
    Inherits ObjetGraphique
    ''' <summary>
    ''' Operands keyed by position: ajouteOperation uses the current count as the key, so keys run
    ''' 0, 1, 2 in insertion order.
    ''' </summary>
    Private _operation As Hashtable
    Private _operateur As DonneesRubriques.eTypeOperateur

    Public Sub New()
        MyBase.New()
        _operation = New Hashtable
    End Sub

#Region "Accesseurs"
    Public Property operation() As Hashtable
        Get
            Return _operation
        End Get
        Set(ByVal Value As Hashtable)
            _operation = Value
        End Set
    End Property
    Public Property operateur() As DonneesRubriques.eTypeOperateur
        Get
            Return _operateur
        End Get
        Set(ByVal Value As DonneesRubriques.eTypeOperateur)
            _operateur = Value
        End Set
    End Property
#End Region

    Public Overloads Sub ajouteOperation(ByVal op As ObjetGraphique)
        ' The key is the count before adding: with two entries present, the new operand gets key
        ' 2.
        _operation.Add(_operation.Count, op)
    End Sub
End Class
