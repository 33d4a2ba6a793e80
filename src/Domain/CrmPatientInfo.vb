Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>The selected patient as the CRM page shows it (serialized to JSON by its page method).</summary>
    Public Class CrmPatientInfo
        Public Property PtId As String = ""
        Public Property PtName As String = ""
        Public Property PtGender As String = ""
        Public Property PtDob As String = ""
        Public Property PtAge As String = ""
        Public Property PtAddress As String = ""
        Public Property PtMobile As String = ""
    End Class

End Namespace
