Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPVerbalOrderBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Doctors whose name holds sWord, the doctor DoCode first.
        ''' </summary>
        Public Function GetDoctorList(ByVal DoCode As String, ByVal sWord As String) As DataTable
            Return _db.GetDataTable("SELECT DO_CODE, DOC_NAME FROM DOCTOR WHERE DOC_NAME ILIKE '%' || @word || '%' ORDER BY DO_CODE = @docode DESC, DOC_NAME",
                "docode", DoCode, "word", sWord)
        End Function

        ''' <summary>
        ''' Verbal orders of the admission IpNo called since IpdDate, the latest first; DoCode,
        ''' VonSlno (0) and CallType left empty take any.
        ''' </summary>
        Public Function Load_VerbalOrder(ByVal DoCode As String, ByVal VonSlno As Integer, ByVal IpNo As String, ByVal IpdDate As Date, ByVal CallType As String) As DataTable
            Return _db.GetDataTable("SELECT V.VON_SLNO AS Von_Slno, V.IP_NO, V.VOD_CALLDATE, C.DOC_NAME AS CALLEDDOCTOR, N.USC_NAME AS CALLEDNURSE, " &
                "V.VOC_DBLVERIFIED AS DblVerified, U.USC_NAME AS DblVerifUserName, V.VOC_INSTRCTIONS, V.VOC_APPROVED, A.DOC_NAME AS ApprDr, V.VOC_APPRREMARKS " &
                "FROM VERBALORDER V LEFT JOIN DOCTOR C ON C.DO_CODE = V.DO_CODE LEFT JOIN USERS N ON N.US_CODE = V.VOC_NURSE " &
                "LEFT JOIN USERS U ON U.US_CODE = V.VOC_DBLVERIFUSER LEFT JOIN DOCTOR A ON A.DO_CODE = V.VOC_APPRDOCODE " &
                "WHERE V.IP_NO = @ipno AND (@vonslno = 0 OR V.VON_SLNO = @vonslno) AND (@docode = '' OR V.DO_CODE = @docode) " &
                "AND V.VOD_CALLDATE >= CAST(@ipddate AS date) AND (@calltype = '' OR V.VOC_CALLTYPE = @calltype) ORDER BY V.VOD_CALLDATE DESC",
                "docode", DoCode, "vonslno", VonSlno, "ipno", IpNo, "ipddate", IpdDate, "calltype", CallType)
        End Function

        ''' <summary>
        ''' The outlet of the nursing station the patient is admitted in; empty when there is none.
        ''' </summary>
        Public Function GetPatientOutlet(ByVal IpNo As String) As String
            Dim dt As DataTable = _db.GetDataTable("SELECT N.OU_CODE FROM INPATIENT I JOIN NURSESTATION N ON N.NS_CODE = I.NS_CODE WHERE I.IP_NO = @ipno", "ipno", IpNo)
            Return If(dt.Rows.Count > 0, dt.Rows(0)("OU_CODE").ToString(), "")
        End Function

    End Class

End Namespace
