Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class OpConsultBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Who referred the patient's visit, the latest reference first.
        ''' </summary>
        Public Function GetReferenceDetails(ByVal PtNo As String, ByVal VisitNo As String) As DataTable
            Return _db.GetDataTable("SELECT D.DOC_NAME AS Doctor, P.DPC_DESC AS SpecialityName, H.MHC_DESC, R.RFD_DATE AS CDate FROM OPREFERENCE R " &
                "LEFT JOIN DOCTOR D ON D.DO_CODE = R.DO_CODE LEFT JOIN DEPARTMENT P ON P.DP_CODE = D.DP_CODE LEFT JOIN HOSPITAL H ON H.MH_CODE = R.MH_CODE " &
                "WHERE R.PT_NO = @ptno AND R.VSC_SLNO = @visitno ORDER BY R.RFD_DATE DESC", "ptno", PtNo, "visitno", VisitNo)
        End Function

        ''' <summary>
        ''' The notes of the patient's appointment BkSlno, on AppDate unless that is left unset.
        ''' </summary>
        Public Function GetPatientAppointmentNotes(ByVal PtNo As String, ByVal AppDate As Date, ByVal BkSlno As Double) As DataTable
            Return _db.GetDataTable("SELECT APBK_PTNO AS PT_NO, APBK_NOTES AS PTC_REMARKS FROM APPBOOKING WHERE APBK_PTNO = @ptno AND APBK_SLNO = @bkslno " &
                "AND (CAST(@appdate AS date) = DATE '0001-01-01' OR CAST(APBK_APPDATE AS date) = CAST(@appdate AS date))",
                "ptno", PtNo, "appdate", AppDate, "bkslno", BkSlno)
        End Function

        ''' <summary>
        ''' The consultation of the patient's visit to the doctor, cancelled (Y) or not (N); an empty one when there is none.
        ''' </summary>
        Public Function GetOpConsultation(ByVal VisitNo As String, ByVal PtNo As String, ByVal DoCode As String, ByVal Cancelled As String) As OpConsultDto
            Dim dto As New OpConsultDto()
            Dim dt As DataTable = _db.GetDataTable("SELECT OPN_KEY FROM OPCONSULT WHERE VSC_SLNO = @visitno AND PT_NO = @ptno AND DO_CODE = @docode AND OPC_CANCEL = @cancel",
                "visitno", VisitNo, "ptno", PtNo, "docode", DoCode, "cancel", Cancelled)
            If dt.Rows.Count > 0 Then dto.OpnKey = dt.Rows(0)("OPN_KEY")
            Return dto
        End Function

    End Class

End Namespace
