Namespace Cylaza.Mediware.CAS.Domain

    Public Class AppointmentBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The cancelled appointment ApBkSlNo, with the names of the users who booked, edited and cancelled it.
        ''' </summary>
        Public Function GetCancelledAppointment(ByVal ApBkSlNo As String) As DataTable
            Return _db.GetDataTable("SELECT B.APBK_PTNO, B.APBK_PTNAME, C.USC_NAME AS CreatedUser, E.USC_NAME AS EditedUser, B.APBK_APPCREATEDON, " &
                "X.USC_NAME AS CancelledUser, B.APBK_CANCELLEDDATE, B.APBK_APPCANCELREMARK FROM APPBOOKING B " &
                "LEFT JOIN USERS C ON C.US_CODE = B.APBK_CREATEDBY LEFT JOIN USERS E ON E.US_CODE = B.APBK_EDITEDBY " &
                "LEFT JOIN USERS X ON X.US_CODE = B.APBK_CANCELLEDBY WHERE CAST(B.APBK_SLNO AS varchar) = @slno AND B.APBK_APPCANCEL = 'Y'",
                "slno", ApBkSlNo)
        End Function

        ''' <summary>Pending procedure requisitions of hospital HoCode for the day AppDate.</summary>
        Public Function GetPendingProcedures(ByVal AppDate As Date, ByVal HoCode As String) As DataTable
            Return _db.GetDataTable("SELECT PR_SLNO, PT_NO, PD_CODE FROM PROCREQUISITION WHERE CAST(PRD_DATE AS date) = CAST(@date AS date) AND MH_CODE = @hocode AND PRC_STATUS = 'P'",
                "date", AppDate, "hocode", HoCode)
        End Function

    End Class

End Namespace
