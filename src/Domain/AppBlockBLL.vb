Namespace Cylaza.Mediware.CAS.Domain

    Public Class AppBlockBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Slot blockings in hospital MhCode of the doctors sDoctors (codes separated by commas, -1
        ''' for all) from FromDate to ToDate, with their times as HHmm numbers and their date as dd/MM/yyyy.
        ''' </summary>
        Public Function GetAppSlotBlockingForDoctor(ByVal MhCode As String, ByVal sDoctors As String, ByVal FromDate As Date, ByVal ToDate As Date) As DataTable
            Return _db.GetDataTable("SELECT APBLK_NO, AB_DOCTORCODE, AB_SESSIONCODE, AB_APPFROM, AB_APPTO, CAST(to_char(AB_APPFROM, 'HH24MI') AS integer) AS AB_APPNFROM, " &
                "CAST(to_char(AB_APPTO, 'HH24MI') AS integer) AS AB_APPNTO, APN_FROMTOKEN, APN_TOTOKEN, AB_BLOCKREMARKS, to_char(AB_APPFROM, 'DD/MM/YYYY') AS DATESTRING " &
                "FROM APPBLOCK WHERE MH_CODE = @mhcode AND (@doctors = '-1' OR AB_DOCTORCODE = ANY(string_to_array(@doctors, ','))) " &
                "AND CAST(AB_APPFROM AS date) BETWEEN CAST(@fromdate AS date) AND CAST(@todate AS date) ORDER BY AB_APPFROM",
                "mhcode", MhCode, "doctors", sDoctors, "fromdate", FromDate, "todate", ToDate)
        End Function

    End Class

End Namespace
