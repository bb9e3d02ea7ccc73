Namespace Cylaza.Mediware.CAS.Domain

    Public Class ReferenceBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The in-patients referred to the doctor whose reference is closed or not as Close says (Y/N), in
        ''' the nursing station NsCode (empty: any), still admitted or discharged within the last
        ''' DischargeHours; in the columns of InPatientBLL.GetEMRInPatientList.
        ''' </summary>
        Public Function GetReferencePatient(ByVal DoCode As String, ByVal NsCode As String, ByVal DischargeHours As Integer, ByVal Close As String) As DataTable
            Return _db.GetDataTable("SELECT V.*, CAST(NULL AS varchar) AS TR_SLNO, C.CV_SLNO, C.CVC_CLOSE, (SELECT COUNT(*) FROM IPCONSULT R " &
                "WHERE R.IP_NO = V.IP_NO AND R.DO_CODE = @docode AND CAST(R.VSD_DATE AS date) = current_date) AS ROUNDSCNT " &
                "FROM CROSSCONSULT C JOIN VW_EMRINPATIENT V ON V.IP_NO = C.IP_NO WHERE C.DO_CODE = @docode AND C.CVC_CLOSE = @close " &
                "AND (@nscode = '' OR V.NS_CODE = @nscode) AND (V.IPC_STATUS IS NULL OR V.IPD_DISDATE > now() - make_interval(hours => @hours)) " &
                "ORDER BY V.IPD_DATE, V.IP_NO", "docode", DoCode, "nscode", NsCode, "hours", DischargeHours, "close", Close)
        End Function

        ''' <summary>The number of medicines waiting for the doctor's approval.</summary>
        Public Function CheckMedicineApprovalPendingCount(ByVal DoCode As String) As Integer
            Return CInt(_db.GetDataTable("SELECT COUNT(*) FROM MEDAPPROVAL WHERE DO_CODE = @docode AND MAC_STATUS = 'P'", "docode", DoCode).Rows(0)(0))
        End Function

    End Class

End Namespace
