Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The patient PtNo, if the name holds PtName and the sex, salutation and nationality
        ''' codes match (an empty value leaves out its condition).
        ''' </summary>
        Public Function GetPatientById(ByVal PtNo As String, ByVal PtName As String, ByVal Sex As String, ByVal SaCode As String, ByVal NtCode As String) As DataTable
            Return _db.GetDataTable("SELECT P.* FROM PATIENT P WHERE P.PT_NO = @ptno AND P.PTC_PTNAME ILIKE '%' || @name || '%' " &
                "AND (@sex = '' OR P.PTC_SEX = @sex) AND (@sacode = '' OR P.SA_CODE = @sacode) AND (@ntcode = '' OR P.NT_CODE = @ntcode)",
                "ptno", PtNo, "name", PtName, "sex", Sex, "sacode", SaCode, "ntcode", NtCode)
        End Function

    End Class

End Namespace
