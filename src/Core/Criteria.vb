Namespace Datamate.Mediware.CAS.Core
    'Conditions on a BLL's query: field, operator and value, joined by AND unless another logical operator is given.
    Public Class Criteria
        Private ReadOnly _Conditions As New List(Of Object())

        Public Sub Add(ByVal FieldName As String, ByVal CompareOperator As String, ByVal Value As Object, ByVal LogicalOperator As String)
            _Conditions.Add(New Object() {FieldName, CompareOperator, Value, LogicalOperator})
        End Sub

        'The conditions as SQL to follow a WHERE clause; their values are added to Values as the parameters @p<n>.
        Public Function ToSql(ByVal Values As List(Of Object)) As String
            Dim sSql As New System.Text.StringBuilder("")
            For Each oCondition As Object() In _Conditions
                sSql.Append(" " & IIf(oCondition(3) = "", "AND", oCondition(3)) & " " & oCondition(0) & " " & oCondition(1) & " @p" & Values.Count)
                Values.Add(oCondition(2))
            Next
            Return sSql.ToString()
        End Function
    End Class
End Namespace
