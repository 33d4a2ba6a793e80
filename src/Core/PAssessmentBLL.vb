Namespace Cylaza.Mediware.CAS.Core

    Public Class PAssessmentBLL

        ''' <summary>The hospital's base URL of its bill-history application ("" when it has none).</summary>
        Public Function GetBillHistoryUrl(ByVal hoCode As String) As String
            Dim _dt As DataTable = Database.Fill("SELECT BillHistoryUrl FROM Hospital WHERE HoCode = @p0", hoCode)
            Return If(_dt.Rows.Count > 0, _dt.Rows(0)("BillHistoryUrl").ToString(), "")
        End Function

    End Class

End Namespace
