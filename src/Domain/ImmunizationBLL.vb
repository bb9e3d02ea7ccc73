Namespace Cylaza.Mediware.CAS.Domain

    Public Class ImmunizationBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The remarks kept for the immunization ImmnSlno that hold sWord.
        ''' </summary>
        Public Function GetImmnRemarks(ByVal ImmnSlno As String, ByVal sWord As String) As DataTable
            Return _db.GetDataTable("SELECT DISTINCT IMM_REMARKS FROM IMMNREMARKS WHERE IMM_SLNO = @slno AND IMM_REMARKS ILIKE '%' || @word || '%' ORDER BY IMM_REMARKS",
                "slno", ImmnSlno, "word", sWord)
        End Function

        ''' <summary>
        ''' The patient's immunizations of vaccine VcCode (empty: any), only the due (not given) or only the given ones when
        ''' asked, matching sCondition (a condition starting with AND, or empty), recorded by DoCode (empty: anyone).
        ''' </summary>
        Public Function LoadImmunization(ByVal PtNo As String, ByVal VcCode As String, ByVal DueOnly As Boolean, ByVal GivenOnly As Boolean, ByVal sCondition As String, ByVal DoCode As String) As DataTable
            Return _db.GetDataTable("SELECT to_char(I.PID_GIVENDATE, 'DD/MM/YYYY') AS given_date, V.VCC_DESC AS VACCINATION, to_char(I.PID_DUEDATE, 'DD/MM/YYYY') AS Due_DATE, " &
                "to_char(I.PID_ENDDUEDATE, 'DD/MM/YYYY') AS END_DueDATE, I.PIC_REMARKS AS given_remarks FROM PATIMMUNIZATION I LEFT JOIN VACCINE V ON V.VC_CODE = I.VC_CODE " &
                "WHERE I.PT_NO = @ptno AND (@vccode = '' OR I.VC_CODE = @vccode) AND (NOT @dueonly OR I.PID_GIVENDATE IS NULL) " &
                "AND (NOT @givenonly OR I.PID_GIVENDATE IS NOT NULL) AND (@docode = '' OR I.DO_CODE = @docode) " & sCondition & " ORDER BY I.PID_DUEDATE",
                "ptno", PtNo, "vccode", VcCode, "dueonly", DueOnly, "givenonly", GivenOnly, "docode", DoCode)
        End Function

    End Class

End Namespace
