Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core

    Public Class PatientBLL

        ''' <summary>A typed patient number in the form the Patient table stores it: trimmed and upper-cased.</summary>
        Public Function PatientNumberConvert(ByVal ptno As String) As String
            Return ptno.Trim().ToUpperInvariant()
        End Function

        ''' <summary>
        ''' The patients that match <paramref name="criteria"/>: the columns listed in <paramref name="fields"/>
        ''' (all when empty), sorted by <paramref name="orderBy"/> (unsorted when empty).
        ''' </summary>
        Public Function RetrieveAsDt(ByVal criteria As Criteria, ByVal fields As String, ByVal orderBy As String) As DataTable
            Dim _values As New List(Of Object)
            Dim _sql As String = "SELECT " & If(fields = "", "*", fields) & " FROM Patient" & criteria.ToWhereClause(_values) &
                                 If(orderBy = "", "", " ORDER BY " & orderBy)
            Return Database.Fill(_sql, _values.ToArray())
        End Function

    End Class

End Namespace
