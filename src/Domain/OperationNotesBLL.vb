Namespace Cylaza.Mediware.CAS.Domain

    Public Class OperationNotesBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Implants matching sCondition, a condition starting with AND.
        ''' </summary>
        Public Function GetImplants(ByVal sCondition As String) As DataTable
            Return _db.GetDataTable("SELECT IMPLANT_CODE, IMPLANT_DESC FROM IMPLANT WHERE 1 = 1 " & sCondition & " ORDER BY IMPLANT_DESC")
        End Function

        ''' <summary>
        ''' The patient's operation notes by the doctor, for OP or IP, on sDate (dd/MM/yyyy);
        ''' an empty DoCode, OPIP or sDate leaves out its condition. The latest first.
        ''' </summary>
        Public Function GetOperationDate(ByVal PtNo As String, ByVal DoCode As String, ByVal OPIP As String, ByVal sDate As String) As DataTable
            Return _db.GetDataTable("SELECT O.OTNOTE_CODE, O.OTD_DATE, O.DO_CODE, D.DOC_NAME FROM OTNOTES O LEFT JOIN DOCTOR D ON D.DO_CODE = O.DO_CODE " &
                "WHERE O.PT_NO = @ptno AND (@docode = '' OR O.DO_CODE = @docode) AND (@opip = '' OR O.OPIP = @opip) " &
                "AND (@date = '' OR to_char(O.OTD_DATE, 'DD/MM/YYYY') = @date) ORDER BY O.OTD_DATE DESC",
                "ptno", PtNo, "docode", DoCode, "opip", OPIP, "date", sDate)
        End Function

    End Class

End Namespace
