Namespace Cylaza.Mediware.CAS.Domain

    Public Class CareDeskBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' At most nCount nursing procedures of type PdType (empty: any) matching sCondition, a
        ''' condition starting with AND.
        ''' </summary>
        Public Function LoadNurseProcedure(ByVal sCondition As String, ByVal PdType As String, ByVal nCount As Integer) As DataTable
            Return _db.GetDataTable("SELECT PD_CODE, PDC_DESC FROM PROCEDUREMASTER WHERE PDC_NURSEPROC = 'Y' AND (@pdtype = '' OR PD_TYPE = @pdtype) " &
                sCondition & " ORDER BY PDC_DESC LIMIT @count", "pdtype", PdType, "count", nCount)
        End Function

        ''' <summary>
        ''' The nursing procedures done in the nurse's entry NaSlno.
        ''' </summary>
        Public Function GetNurseProc(ByVal NaSlno As Integer) As DataTable
            Return _db.GetDataTable("SELECT N.PD_CODE, P.PDC_DESC FROM NURSEPROC N LEFT JOIN PROCEDUREMASTER P ON P.PD_CODE = N.PD_CODE WHERE N.NA_SLNO = @naslno ORDER BY P.PDC_DESC",
                "naslno", NaSlno)
        End Function

        ''' <summary>
        ''' The next of kin recorded for the patient's visit.
        ''' </summary>
        Public Function GetPatientKinDetails(ByVal PtNo As String, ByVal VisitNo As String) As DataTable
            Return _db.GetDataTable("SELECT PKC_CONTACTPERSON AS ContactPerson, PKC_CONTACTNO AS ContactNo FROM PATIENTKIN WHERE PT_NO = @ptno AND VSC_SLNO = @visitno",
                "ptno", PtNo, "visitno", VisitNo)
        End Function

    End Class

End Namespace
