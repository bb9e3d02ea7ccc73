Namespace Cylaza.Mediware.CAS.Domain

    Public Class ScheduleBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' One row a day from FromDate to ToDate and schedule session of the doctors sDoctors (codes
        ''' separated by commas, -1 for all) in hospital MhCode, with the session's times on that
        ''' day; a schedule without a break gets an empty one at the session start.
        ''' </summary>
        Public Function GetScheduleForDoctor(ByVal sDoctors As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal MhCode As String) As DataTable
            Return _db.GetDataTable("SELECT S.SCH_CODE AS ScheduleCode, S.DO_CODE AS DocCode, D.DOC_NAME AS DocName, COALESCE(P.DPC_DESC, '') AS Speciality, " &
                "S.SCC_TITLE AS ScheduleTitle, S.SCN_SLOTDURATION AS SlotDuation, G.d + CAST(C.CSN_STIME AS time) AS fromTime, G.d + CAST(C.CSN_ETIME AS time) AS ToTime, " &
                "G.d + COALESCE(S.SCT_BREAKSTART, CAST(C.CSN_STIME AS time)) AS BreakStartTime, G.d + COALESCE(S.SCT_BREAKEND, CAST(C.CSN_STIME AS time)) AS BreakEndTime, " &
                "to_char(G.d, 'DD/MM/YYYY') AS datestring, S.OPDC_CODE, O.OPDC_SHORT AS OPShort, O.OPDC_DESC AS OPDescription " &
                "FROM (SELECT CAST(g AS date) AS d FROM generate_series(CAST(@fromdate AS date), CAST(@todate AS date), interval '1 day') g) G " &
                "JOIN DOCSCHEDULE S ON G.d BETWEEN S.SCD_FROMDATE AND S.SCD_TODATE JOIN CONSULTSESSION C ON C.CS_CODE = S.CS_CODE " &
                "JOIN DOCTOR D ON D.DO_CODE = S.DO_CODE LEFT JOIN DEPARTMENT P ON P.DP_CODE = D.DP_CODE LEFT JOIN OPDCONSULTTYPE O ON O.OPDC_CODE = S.OPDC_CODE " &
                "WHERE S.MH_CODE = @mhcode AND (@doctors = '-1' OR S.DO_CODE = ANY(string_to_array(@doctors, ','))) ORDER BY G.d, D.DOC_NAME, C.CSN_STIME",
                "fromdate", FromDate, "todate", ToDate, "mhcode", MhCode, "doctors", sDoctors)
        End Function

    End Class

End Namespace
