Namespace Cylaza.Mediware.CAS.Domain

    Public Class VitalsBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The nurses' entries for the patient on EntryDate, by the doctor DoCode in hospital MhCode, with the nurse's name, oldest first.
        ''' </summary>
        Public Function GetNursesEntry(ByVal PtNo As String, ByVal EntryDate As Date, ByVal DoCode As String, ByVal MhCode As String) As DataTable
            Return _db.GetDataTable("SELECT A.*, U.USC_NAME FROM NURSEASSESSMENT A LEFT JOIN USERS U ON U.US_CODE = A.US_CODE " &
                "WHERE A.PT_NO = @ptno AND CAST(A.ENT_DATE AS date) = CAST(@entdate AS date) AND A.DO_CODE = @docode AND A.MH_CODE = @mhcode ORDER BY A.ENT_DATE",
                "ptno", PtNo, "entdate", EntryDate, "docode", DoCode, "mhcode", MhCode)
        End Function

        ''' <summary>
        ''' The pain sites recorded in the entry NaSlno of form NaCode.
        ''' </summary>
        Public Function GetNursesPainAssessment(ByVal NaCode As String, ByVal NaSlno As Integer) As DataTable
            Return _db.GetDataTable("SELECT NP_LOCATION, NP_INTENSITY, NCH_CODE, NP_FREQ, NP_DURATION, NP_RADIATION FROM NURSEPAIN " &
                "WHERE NA_CODE = @nacode AND NA_SLNO = @naslno ORDER BY NP_SLNO", "nacode", NaCode, "naslno", NaSlno)
        End Function

        ''' <summary>
        ''' The names of the pain characters whose codes NchCodes lists (comma separated), joined by commas.
        ''' </summary>
        Public Function GetNursesCharacterAssessment(ByVal NchCodes As String) As String
            Dim dt As DataTable = _db.GetDataTable("SELECT string_agg(NCHC_DESC, ', ' ORDER BY NCHC_DESC) AS NCHC_DESC FROM PAINCHARACTER " &
                "WHERE NCH_CODE = ANY (string_to_array(@codes, ','))", "codes", NchCodes)
            Return Convert.ToString(dt.Rows(0)("NCHC_DESC"))
        End Function

        ''' <summary>
        ''' The functional assessment scores of the entry NaSlno of form NaCode, by category.
        ''' </summary>
        Public Function GetNursesFunctionalAssessment(ByVal NaCode As String, ByVal NaSlno As Integer) As DataTable
            Return _db.GetDataTable("SELECT F.SLNO, C.NC_DESC, F.NF_SCORE, F.NF_DESC FROM NURSEFUNCTIONAL F LEFT JOIN NURSECATEGORY C ON C.NC_CODE = F.NC_CODE " &
                "WHERE F.NA_CODE = @nacode AND F.NA_SLNO = @naslno ORDER BY F.SLNO", "nacode", NaCode, "naslno", NaSlno)
        End Function

        ''' <summary>
        ''' The nursing report notes of the entry NaSlno of form NaCode, with their writers' names, oldest first.
        ''' </summary>
        Public Function GetNursesReport(ByVal NaCode As String, ByVal NaSlno As Integer) As DataTable
            Return _db.GetDataTable("SELECT to_char(R.NRD_DATE, 'DD/MM/YYYY HH24:MI') AS NRD_DATE, R.NRC_DESC, U.USC_NAME FROM NURSEREPORT R LEFT JOIN USERS U ON U.US_CODE = R.US_CODE " &
                "WHERE R.NA_CODE = @nacode AND R.NA_SLNO = @naslno ORDER BY R.NRD_DATE", "nacode", NaCode, "naslno", NaSlno)
        End Function

    End Class

End Namespace
