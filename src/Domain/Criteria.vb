Imports System.Text

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The conditions of a retrieve: each one a field, an operator and a value, joined to the one before it by
    ''' its conjunction ("AND" when none is given). No condition means every row.
    ''' </summary>
    Public Class Criteria
        Private ReadOnly _conditions As New List(Of String())
        Private ReadOnly _values As New List(Of Object)

        Public Sub Add(ByVal field As String, ByVal op As String, ByVal value As Object, ByVal conjunction As String)
            _conditions.Add(New String() {field, op, If(conjunction = "", "AND", conjunction)})
            _values.Add(value)
        End Sub

        ''' <summary>
        ''' The WHERE clause of the conditions (empty when there are none); their values are appended to
        ''' <paramref name="parameters"/> and named in the clause as @p0, @p1, … by their place in that list.
        ''' </summary>
        Public Function ToWhereClause(ByVal parameters As List(Of Object)) As String
            Dim _sb As New StringBuilder()
            For i As Integer = 0 To _conditions.Count - 1
                _sb.Append(If(i = 0, " WHERE ", " " & _conditions(i)(2) & " "))
                _sb.Append(_conditions(i)(0) & " " & _conditions(i)(1) & " @p" & parameters.Count)
                parameters.Add(_values(i))
            Next
            Return _sb.ToString()
        End Function
    End Class

End Namespace
