Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPConsultBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Doctor visits of the admission IpNo, the latest first; PtNo and DoCode narrow them
        ''' (empty: any) and nRows limits their number (0: all).
        ''' </summary>
        Public Function EMR_IPAdmitList(ByVal IpNo As String, ByVal PtNo As String, ByVal DoCode As String, ByVal nRows As Integer) As DataTable
            Return _db.GetDataTable("SELECT C.OPN_KEY, C.IP_NO AS VSC_SLNO, I.PT_NO, C.DO_CODE, C.VSD_DATE, D.DOC_NAME, I.IPD_DATE AS AdmitDate, H.MHC_DESC " &
                "FROM IPCONSULT C JOIN INPATIENT I ON I.IP_NO = C.IP_NO LEFT JOIN DOCTOR D ON D.DO_CODE = C.DO_CODE " &
                "LEFT JOIN HOSPITAL H ON H.MH_CODE = I.MH_CODE " &
                "WHERE C.IP_NO = @ipno AND (@ptno = '' OR I.PT_NO = @ptno) AND (@docode = '' OR C.DO_CODE = @docode) " &
                "ORDER BY C.VSD_DATE DESC, C.OPN_KEY DESC LIMIT CASE WHEN @rows > 0 THEN @rows END",
                "ipno", IpNo, "ptno", PtNo, "docode", DoCode, "rows", nRows)
        End Function

    End Class

End Namespace
