Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Care desk settings: the triage categories, each with its code (TSC_DEFAULT) and colour.
    ''' An empty code gives all of them.
    ''' </summary>
    Public Class CASettingsBLL

        Private ReadOnly _db As New ClassDbFunctions()

        Public Function LoadColor(ByVal TriageCode As String) As DataTable
            Return _db.GetDataTable("SELECT TSC_COLOR, TSC_DEFAULT FROM TRIAGEMASTER WHERE (@code = '' OR TSC_DEFAULT = @code) ORDER BY TSC_DEFAULT", "code", TriageCode)
        End Function

        Public Function LoadTriageMaster(ByVal TriageCode As String) As DataTable
            Return _db.GetDataTable("SELECT TSC_DEFAULT AS TriageDefault, TSC_DESC AS TriageName FROM TRIAGEMASTER WHERE (@code = '' OR TSC_DEFAULT = @code) ORDER BY TSC_DEFAULT", "code", TriageCode)
        End Function

    End Class

End Namespace
