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

        ''' <summary>
        ''' The nurses' entries of form NaCode for the patient's visit, oldest first.
        ''' </summary>
        Public Function GetNurseNotes(ByVal PtNo As String, ByVal VisitNo As String, ByVal NaCode As String) As DataTable
            Return _db.GetDataTable("SELECT NA_SLNO, ENT_DATE FROM NURSEASSESSMENT WHERE PT_NO = @ptno AND VSC_SLNO = @visitno AND NA_CODE = @nacode ORDER BY ENT_DATE",
                "ptno", PtNo, "visitno", VisitNo, "nacode", NaCode)
        End Function

        ''' <summary>
        ''' The arrival time kept in the nurse's entry NaSlno of form NaCode entered at EntryTime (to the second), for the
        ''' patient's visit to the doctor; Location narrows it to entries made there (empty: anywhere).
        ''' </summary>
        Public Function LoadArrivalDate(ByVal EntryTime As Date, ByVal NaSlno As Integer, ByVal Location As String, ByVal PtNo As String, ByVal DoCode As String, ByVal VisitNo As String, ByVal NaCode As String) As DataTable
            Return _db.GetDataTable("SELECT NAD_ARRIVALTIME FROM NURSEASSESSMENT WHERE NA_SLNO = @naslno AND date_trunc('second', ENT_DATE) = @enttime " &
                "AND (@location = '' OR NAC_LOCATION = @location) AND PT_NO = @ptno AND DO_CODE = @docode AND VSC_SLNO = @visitno AND NA_CODE = @nacode",
                "naslno", NaSlno, "enttime", EntryTime, "location", Location, "ptno", PtNo, "docode", DoCode, "visitno", VisitNo, "nacode", NaCode)
        End Function

        ''' <summary>
        ''' The ER discharge of the patient's visit to the doctor in hospital MhCode.
        ''' </summary>
        Public Function loadERDischargeSummary(ByVal DoCode As String, ByVal PtNo As String, ByVal VisitNo As String, ByVal MhCode As String) As DataTable
            Return _db.GetDataTable("SELECT * FROM OPDISCHARGE WHERE DO_CODE = @docode AND PT_NO = @ptno AND VSC_SLNO = @visitno AND MH_CODE = @mhcode",
                "docode", DoCode, "ptno", PtNo, "visitno", VisitNo, "mhcode", MhCode)
        End Function

    End Class

End Namespace
