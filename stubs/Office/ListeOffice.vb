' Stand-in for the Office host programs: the base of their collections (Word, PowerPoint), counted and indexed from 1.
Namespace Microsoft.Office.Interop

    Public MustInherit Class ListeOffice(Of T)
        Implements IEnumerable
        Friend ReadOnly Liste As List(Of T)

        Protected Sub New(Optional liste As List(Of T) = Nothing)
            Me.Liste = If(liste, New List(Of T))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Liste.Count
            End Get
        End Property

        Default Public Overridable ReadOnly Property Item(Index As Object) As T
            Get
                Return Liste(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Liste.ToList().GetEnumerator()
        End Function
    End Class

End Namespace
