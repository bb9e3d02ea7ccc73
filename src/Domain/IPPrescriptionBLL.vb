Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPPrescriptionBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Medicines prescribed in the admission IpNo, prescribed from FromDate to ToDate
        ''' (dd/MM/yyyy) under the verbal order VonSlno; ActiveOnly Y keeps those continuing, and
        ''' Discharge tells discharge medicines (Y) from the others (N). IppSlno and VonSlno 0 and
        ''' empty dates take any.
        ''' </summary>
        Public Function LoadPrescription(ByVal IppSlno As Integer, ByVal IpNo As String, ByVal FromDate As String, ByVal ToDate As String, ByVal VonSlno As Integer, ByVal ActiveOnly As String, ByVal Discharge As String) As DataTable
            Return _db.GetDataTable("SELECT P.IPP_SLNO, M.ITC_GENERICNAME AS GenericName, M.ITC_DESC AS MedicineName, P.IPPC_DOSAGE AS Dosage, P.IPPC_FREQUENCY AS Frequency, " &
                "P.IPPC_ROUTE AS Route, P.IPPN_PERIOD AS Period, P.IPPC_REMARKS AS Remarks, P.IPPN_STATUS AS Status FROM IPPRESCRIPTION P JOIN ITEMMASTER M ON M.IT_CODE = P.IT_CODE " &
                "WHERE P.IP_NO = @ipno AND (@ippslno = 0 OR P.IPP_SLNO = @ippslno) AND (@fromdate = '' OR CAST(P.IPPD_DATE AS date) >= TO_DATE(@fromdate, 'dd/MM/yyyy')) " &
                "AND (@todate = '' OR CAST(P.IPPD_DATE AS date) <= TO_DATE(@todate, 'dd/MM/yyyy')) AND (@vonslno = 0 OR P.VON_SLNO = @vonslno) " &
                "AND (@activeonly <> 'Y' OR P.IPPN_STATUS = 2) AND P.IPPC_DISCHARGE = @discharge ORDER BY P.IPP_SLNO",
                "ippslno", IppSlno, "ipno", IpNo, "fromdate", FromDate, "todate", ToDate, "vonslno", VonSlno, "activeonly", ActiveOnly, "discharge", Discharge)
        End Function

    End Class

End Namespace
