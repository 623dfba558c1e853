Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Search conditions: a field, an operator ("=" or "LIKE", contains), a value and the conjunction that joins it.
    ''' </summary>
    Public Class Criteria
        Public Class Criterion
            Public Field As String
            Public [Operator] As String
            Public Value As Object
            Public Conjunction As String
        End Class

        Public ReadOnly Items As New List(Of Criterion)

        Public Sub Clear()
            Items.Clear()
        End Sub

        Public Sub Add(ByVal sField As String, ByVal sOperator As String, ByVal oValue As Object, ByVal sConjunction As String)
            Items.Add(New Criterion With {.Field = sField, .Operator = sOperator, .Value = oValue, .Conjunction = sConjunction})
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
    End Class
End Namespace
