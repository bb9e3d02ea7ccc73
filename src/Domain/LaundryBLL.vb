Namespace Cylaza.Mediware.CAS.Domain

    Public Class LaundryBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>Washing lists of hospital HoCode sent and waiting to be accepted or rejected.</summary>
        Public Function GetWahingListforAcceptReject(ByVal HoCode As String) As DataTable
            Return _db.GetDataTable("SELECT WL_SLNO, WLD_DATE FROM WASHINGLIST WHERE MH_CODE = @hocode AND WLC_STATUS = 'S' ORDER BY WLD_DATE", "hocode", HoCode)
        End Function

    End Class

End Namespace
