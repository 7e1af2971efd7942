Namespace Dordabex
Public NotInheritable Class BetterEnumerable
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Yields fromInclusive, then adds step each time while below toExclusive, so (0, 10, 3) gives
    ''' 0, 3, 6, 9; when fromInclusive &gt;= toExclusive it yields nothing.
    ''' </summary>
    Public Shared Iterator Function SteppedRange(ByVal fromInclusive As Integer, ByVal toExclusive As Integer, ByVal [step] As Integer) As IEnumerable(Of Integer)
        Dim i As Integer = fromInclusive
        While i < toExclusive
            Yield i
            i += [step]
        End While
    End Function

End Class
End Namespace
