Namespace Cylaza.Mediware.CAS.Domain

    Public Class ReferenceBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>The number of medicines waiting for the doctor's approval.</summary>
        Public Function CheckMedicineApprovalPendingCount(ByVal DoCode As String) As Integer
            Return CInt(_db.GetDataTable("SELECT COUNT(*) FROM MEDAPPROVAL WHERE DO_CODE = @docode AND MAC_STATUS = 'P'", "docode", DoCode).Rows(0)(0))
        End Function

    End Class

End Namespace
