Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The patient PtNo with the age in years, months and days; the name (part), sex, nationality
        ''' and salutation narrow it where given.
        ''' </summary>
        Public Function GetPatientById(ByVal PtNo As String, ByVal PtName As String, ByVal Sex As String, ByVal NtCode As String, ByVal SaCode As String) As DataTable
            Return _db.GetDataTable("SELECT PT_NO, PTC_PTNAME, PTC_SEX, PTD_DOB, EXTRACT(YEAR FROM AGE(CURRENT_DATE, PTD_DOB)) AS PTN_YEARAGE, " &
                "EXTRACT(MONTH FROM AGE(CURRENT_DATE, PTD_DOB)) AS PTN_MONTHAGE, EXTRACT(DAY FROM AGE(CURRENT_DATE, PTD_DOB)) AS PTN_DAYAGE FROM PATIENT " &
                "WHERE PT_NO = @ptno AND PTC_PTNAME ILIKE '%' || @name || '%' AND (@sex = '' OR PTC_SEX = @sex) AND (@ntcode = '' OR NT_CODE = @ntcode) " &
                "AND (@sacode = '' OR SA_CODE = @sacode)", "ptno", PtNo, "name", PtName, "sex", Sex, "ntcode", NtCode, "sacode", SaCode)
        End Function

    End Class

End Namespace
