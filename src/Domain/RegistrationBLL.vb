Namespace Cylaza.Mediware.CAS.Domain

    Public Class RegistrationBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Pending requisitions of type ReqType (V: visit) to module ModuleCode in hospital HoCode,
        ''' of the patient PtNo (empty: any).
        ''' </summary>
        Public Function GetPendingVisitRequisitionDetails(ByVal PtNo As String, ByVal HoCode As String, ByVal ReqType As String, ByVal ModuleCode As String) As DataTable
            Return _db.GetDataTable("SELECT VR_SLNO, PT_NO, VRD_DATE FROM VISITREQUISITION WHERE (@ptno = '' OR PT_NO = @ptno) AND MH_CODE = @hocode " &
                "AND VRC_TYPE = @type AND VRC_MODULE = @module AND VRC_STATUS = 'P' ORDER BY VRD_DATE",
                "ptno", PtNo, "hocode", HoCode, "type", ReqType, "module", ModuleCode)
        End Function

    End Class

End Namespace
