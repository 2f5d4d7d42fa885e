Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' Conditions for a data class's WHERE clause, in order. Each is {field, operator, value,
    ''' conjunction}: the field is a column, the operator "=" or "LIKE", and the conjunction joins
    ''' the condition to the one before. The values become parameters, never text in the SQL.
    ''' </summary>
    Public Class Criteria
        Inherits List(Of Object())

        Public Overloads Sub Add(ByVal sField As String, ByVal sOperator As String, ByVal oValue As Object, ByVal sConjunction As String)
            MyBase.Add(New Object() {sField, sOperator, oValue, sConjunction})
        End Sub
    End Class
End Namespace
