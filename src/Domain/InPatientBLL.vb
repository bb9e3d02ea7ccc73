Namespace Cylaza.Mediware.CAS.Domain

    Public Class InPatientBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The doctor's in-patients admitted up to ToDate, still admitted or discharged within the last
        ''' DischargeHours, in the nursing station NsCode (empty: any) whose number or name fits SFilter
        ''' (empty: any). ShowInfo "REF" adds the patients the doctor transferred (TR_SLNO) or was referred
        ''' (CV_SLNO). RoundsCnt counts the doctor's rounds on the day of ToDate.
        ''' </summary>
        Public Function GetEMRInPatientList(ByVal DoCode As String, ByVal ToDate As Date, ByVal NsCode As String, ByVal ShowInfo As String, ByVal DischargeHours As Integer, ByVal SFilter As String) As DataTable
            Return _db.GetDataTable("SELECT V.*, T.TR_SLNO, C.CV_SLNO, C.CVC_CLOSE, (SELECT COUNT(*) FROM IPCONSULT R WHERE R.IP_NO = V.IP_NO " &
                "AND R.DO_CODE = @docode AND CAST(R.VSD_DATE AS date) = CAST(@todate AS date)) AS ROUNDSCNT FROM VW_EMRINPATIENT V " &
                "LEFT JOIN IPTRANSFER T ON T.IP_NO = V.IP_NO AND T.DO_CODE = @docode LEFT JOIN CROSSCONSULT C ON C.IP_NO = V.IP_NO AND C.DO_CODE = @docode " &
                "WHERE (V.DOCODE = @docode OR (@showinfo = 'REF' AND (T.TR_SLNO IS NOT NULL OR C.CV_SLNO IS NOT NULL))) AND V.IPD_DATE <= @todate " &
                "AND (V.IPC_STATUS IS NULL OR V.IPD_DISDATE > now() - make_interval(hours => @hours)) AND (@nscode = '' OR V.NS_CODE = @nscode) " &
                "AND (@filter = '' OR V.PT_NO ILIKE @filter || '%' OR V.PTNAME ILIKE '%' || @filter || '%') ORDER BY V.IPD_DATE, V.IP_NO",
                "docode", DoCode, "todate", ToDate, "nscode", NsCode, "showinfo", ShowInfo, "hours", DischargeHours, "filter", SFilter)
        End Function

    End Class

End Namespace
