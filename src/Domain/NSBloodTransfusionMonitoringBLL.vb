Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSBloodTransfusionMonitoringBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Bags of hospital MhCode issued to the patient PtNo for the admission IpNo whose bag number
        ''' holds every space-separated word of sFilter, with their collection's dates and blood group.
        ''' </summary>
        Public Function GetBagDetails(ByVal sFilter As String, ByVal PtNo As String, ByVal IpNo As String, ByVal MhCode As String) As DataTable
            Return _db.GetDataTable("SELECT D.BCSD_FINALBAGNO, TO_CHAR(H.BCSH_PROCESSDATE, 'DD/MM/YYYY') AS BCSH_PROCESSDATE, TO_CHAR(H.BCSH_EXPIRYDATE, 'DD/MM/YYYY') AS BCSH_EXPIRYDATE, H.BLDGRP " &
                "FROM BCSTOCKDETAIL D JOIN BCSTOCKHEADER H ON H.BCSH_SLNO = D.BCSH_SLNO " &
                "WHERE " & String.Format(BloodBankBLL.AllWordsIn, "D.BCSD_FINALBAGNO") & " AND D.BCSD_ISSUEPTNO = @ptno AND D.BCSD_ISSUEIPNO = @ipno AND H.MH_CODE = @mhcode ORDER BY D.BCSD_FINALBAGNO",
                "filter", sFilter, "ptno", PtNo, "ipno", IpNo, "mhcode", MhCode)
        End Function

    End Class

End Namespace
