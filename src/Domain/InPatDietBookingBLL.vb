Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class InPatDietBookingBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Diet types of the diet group and supply time (empty: any) whose description or alias holds Searchval.
        ''' </summary>
        Public Function GetDietGroupCombList(ByVal Searchval As String, ByVal Dg_Code As String, ByVal CsCode As String) As DataTable
            Return _db.GetDataTable("SELECT DISTINCT T.DT_CODE AS DietCode, T.DTC_DESC AS DietDesc, T.DTC_ALIAS AS DietAlias " &
                "FROM DIETTYPE T JOIN DIETGROUPCOMB C ON C.DT_CODE = T.DT_CODE " &
                "WHERE (@dgcode = '' OR C.DG_CODE = @dgcode) AND (@cscode = '' OR C.CS_CODE = @cscode) " &
                "AND (T.DTC_DESC ILIKE '%' || @word || '%' OR T.DTC_ALIAS ILIKE '%' || @word || '%') ORDER BY T.DTC_DESC",
                "word", Searchval, "dgcode", Dg_Code, "cscode", CsCode)
        End Function

        ''' <summary>
        ''' The patient's diet bookings for the visit or admission InPatNo (empty: any).
        ''' </summary>
        Public Function LoadDietmasterDetails(ByVal oBooking As InPatDietBookingDto) As DataTable
            Return _db.GetDataTable("SELECT CAST(DBN_SLNO AS varchar) AS DIETSLNO, DBD_FROMDATE AS BOOKEDFROMDATE, DBC_CANCEL FROM DIETBOOKING " &
                "WHERE PT_NO = @ptno AND (@ipno = '' OR IP_NO = @ipno) ORDER BY DBD_FROMDATE, DBN_SLNO",
                "ptno", oBooking.PatientNo, "ipno", oBooking.InPatNo)
        End Function

        ''' <summary>
        ''' The days of a booking, by date, diet group and supply time.
        ''' </summary>
        Public Function LoadDietDetails(ByVal DietSlno As String) As DataTable
            Return _db.GetDataTable("SELECT to_char(D.DBD_DATE, 'DD/MM/YYYY') AS DBDDATE, D.DG_CODE, G.DGC_DESC, D.CS_CODE, S.CSC_DESC, T.DTC_DESC, F.FIC_DESC, " &
                "D.DBC_STOP, D.DBC_CANCEL, D.DBC_APPROVED AS Approved FROM DIETBOOKINGDTL D LEFT JOIN DIETGROUP G ON G.DG_CODE = D.DG_CODE " &
                "LEFT JOIN DIETSUPPLYTIME S ON S.CS_CODE = D.CS_CODE LEFT JOIN DIETTYPE T ON T.DT_CODE = D.DT_CODE LEFT JOIN FOODITEM F ON F.FI_CODE = D.FI_CODE " &
                "WHERE CAST(D.DBN_SLNO AS varchar) = @slno ORDER BY D.DBD_DATE, D.DG_CODE, S.CSN_ORDER", "slno", DietSlno)
        End Function

        ''' <summary>
        ''' The patient's NPO, no-food and restart events for the visit or admission and OP/IP (empty: any).
        ''' </summary>
        Public Function LoadNpoDetails(ByVal PtNo As String, ByVal VisitIpNo As String, ByVal OPIP As String) As DataTable
            Return _db.GetDataTable("SELECT SDD_DATE, SDC_NPO, SDC_RESTART FROM STOPDIET WHERE PT_NO = @ptno AND (@ipno = '' OR IP_NO = @ipno) " &
                "AND (@opip = '' OR SDC_OPIP = @opip) ORDER BY SDD_DATE", "ptno", PtNo, "ipno", VisitIpNo, "opip", OPIP)
        End Function

        ''' <summary>
        ''' The stopped days of the patient's diet bookings for the visit or admission and OP/IP (empty: any).
        ''' </summary>
        Public Function LoadDietStopDetails(ByVal PtNo As String, ByVal VisitIpNo As String, ByVal OPIP As String) As DataTable
            Return _db.GetDataTable("SELECT to_char(D.DBD_DATE, 'DD/MM/YYYY') AS DBD_DATE, B.DBC_TYPE, T.DTC_DESC, S.CSC_DESC FROM DIETBOOKINGDTL D " &
                "JOIN DIETBOOKING B ON B.DBN_SLNO = D.DBN_SLNO LEFT JOIN DIETTYPE T ON T.DT_CODE = D.DT_CODE LEFT JOIN DIETSUPPLYTIME S ON S.CS_CODE = D.CS_CODE " &
                "WHERE D.DBC_STOP = 'Y' AND B.PT_NO = @ptno AND (@ipno = '' OR B.IP_NO = @ipno) AND (@opip = '' OR B.DBC_OPIP = @opip) ORDER BY D.DBD_DATE, S.CSN_ORDER",
                "ptno", PtNo, "ipno", VisitIpNo, "opip", OPIP)
        End Function

    End Class

End Namespace
