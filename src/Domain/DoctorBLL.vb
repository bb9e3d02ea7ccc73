Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Doctor look-ups. The conditions the pages pass start with AND and name the tables DOCTOR
    ''' and department, so the queries keep those names.
    ''' </summary>
    Public Class DoctorBLL

        Private ReadOnly _db As New ClassDbFunctions()

        Private Const DoctorColumns As String = "SELECT DOCTOR.DO_CODE AS DoCode, DOCTOR.DOC_NAME AS DocName, department.DP_CODE AS DepartmentCode, department.DPC_DESC AS DepartmentName"
        Private Const DoctorTables As String = " FROM DOCTOR LEFT JOIN DEPARTMENT department ON department.DP_CODE = DOCTOR.DP_CODE WHERE 1 = 1 "

        Public Function GetDeptWiseAvailDoctors(ByVal sCondition As String) As DataTable
            Return _db.GetDataTable(DoctorColumns & DoctorTables & sCondition & " ORDER BY DOCTOR.DOC_NAME")
        End Function

        ''' <summary>
        ''' As GetDeptWiseAvailDoctors, with LeaveDay and NonConsultDay (Y or N) telling whether the
        ''' doctor is on leave on ReqDate, or does not consult on its weekday in hospital MhCode.
        ''' </summary>
        Public Function GetDeptWiseAvailDoctorsRefReq(ByVal sCondition As String, ByVal MhCode As String, ByVal ReqDate As Date) As DataTable
            Return _db.GetDataTable(DoctorColumns &
                ", CASE WHEN EXISTS (SELECT 1 FROM DOCLEAVE L WHERE L.DO_CODE = DOCTOR.DO_CODE AND L.DO_DATE = CAST(@reqdate AS date)) THEN 'Y' ELSE 'N' END AS LeaveDay" &
                ", CASE WHEN EXISTS (SELECT 1 FROM VW_DOCTOR V WHERE V.DO_CODE = DOCTOR.DO_CODE AND V.MH_CODE = @mhcode " &
                "AND UPPER(V.DOC_NONCON) LIKE '%' || to_char(CAST(@reqdate AS date), 'DY') || '%') THEN 'Y' ELSE 'N' END AS NonConsultDay" &
                DoctorTables & sCondition & " ORDER BY DOCTOR.DOC_NAME",
                "reqdate", ReqDate, "mhcode", MhCode)
        End Function

        ''' <summary>
        ''' Doctors matching sCondition (a condition without a leading AND, or empty) and the codes
        ''' given; an empty code leaves out its condition.
        ''' </summary>
        Public Function GetDatatable(ByVal sCondition As String, ByVal DoCode As String, ByVal DpCode As String, ByVal MhCode As String) As DataTable
            Return _db.GetDataTable("SELECT D.DO_CODE AS DoCode, D.DOC_NAME AS DocName, D.DP_CODE AS DepartmentCode, P.DPC_DESC, P.DPC_DESC AS DocSpeciality " &
                "FROM DOCTOR D LEFT JOIN DEPARTMENT P ON P.DP_CODE = D.DP_CODE " &
                "WHERE (@docode = '' OR D.DO_CODE = @docode) AND (@dpcode = '' OR D.DP_CODE = @dpcode) AND (@mhcode = '' OR D.MH_CODE = @mhcode)" &
                If(sCondition = "", "", " AND (" & sCondition & ")") & " ORDER BY D.DOC_NAME",
                "docode", DoCode, "dpcode", DpCode, "mhcode", MhCode)
        End Function

        ''' <summary>
        ''' Heads of the department SpCode (empty: any) whose name holds each word of sFilter.
        ''' </summary>
        Public Function EMR_GetDepartmentHead(ByVal SpCode As String, ByVal sFilter As String) As DataTable
            Return _db.GetDataTable("SELECT D.DO_CODE, D.DOC_NAME, D.DOC_MOBILE, D.DOC_EMAIL, D.DOC_QUAL, D.DOC_REGNO FROM DOCTOR D " &
                "WHERE D.DOC_HOD = 'Y' AND (@spcode = '' OR D.DP_CODE = @spcode) " &
                "AND NOT EXISTS (SELECT 1 FROM unnest(string_to_array(@filter, ' ')) W(w) WHERE W.w <> '' AND D.DOC_NAME NOT ILIKE '%' || W.w || '%') ORDER BY D.DOC_NAME",
                "spcode", SpCode, "filter", sFilter)
        End Function

        Private Const DoctorDtoQuery As String = "SELECT * FROM (SELECT D.DO_CODE AS DoCode, D.DOC_NAME AS DocName, COALESCE(P.DPC_DESC, '') AS Speciality " &
            "FROM DOCTOR D LEFT JOIN DEPARTMENT P ON P.DP_CODE = D.DP_CODE) X WHERE "

        ''' <summary>
        ''' The doctors meeting the criteria, on the fields DoCode, DocName and Speciality.
        ''' </summary>
        Public Function Retrieve(ByVal objCriteria As Criteria) As List(Of DoctorDto)
            Return ToDoctorList(_db.GetDataTable(DoctorDtoQuery & objCriteria.ToString() & " ORDER BY DocName"))
        End Function

        ''' <summary>
        ''' The doctors sDoctors (codes separated by commas, -1 for all) that have token sessions, by name.
        ''' </summary>
        Public Function GetDoctorHaveAppCession(ByVal sDoctors As String) As List(Of DoctorDto)
            Return ToDoctorList(_db.GetDataTable(DoctorDtoQuery & "DoCode IN (SELECT DO_CODE FROM DOCTOKENSETTINGS) " &
                "AND (@doctors = '-1' OR DoCode = ANY(string_to_array(@doctors, ','))) ORDER BY DocName", "doctors", sDoctors))
        End Function

        Private Function ToDoctorList(ByVal dt As DataTable) As List(Of DoctorDto)
            Dim lst As New List(Of DoctorDto)
            For Each dr As DataRow In dt.Rows
                lst.Add(New DoctorDto With {.DoCode = dr("DoCode"), .DocName = dr("DocName"), .Speciality = dr("Speciality")})
            Next
            Return lst
        End Function

        ''' <summary>
        ''' The consultation key of the patient's visit to the doctor in hospital MhCode.
        ''' </summary>
        Public Function GetOpnKey(ByVal DoCode As String, ByVal PtNo As String, ByVal VisitNo As String, ByVal MhCode As String) As DataTable
            Return _db.GetDataTable("SELECT OPN_KEY FROM OPCONSULT WHERE DO_CODE = @docode AND PT_NO = @ptno AND VSC_SLNO = @visitno AND MH_CODE = @mhcode",
                "docode", DoCode, "ptno", PtNo, "visitno", VisitNo, "mhcode", MhCode)
        End Function

        ''' <summary>The type of the doctor's department (P: physiotherapy); empty when unknown.</summary>
        Public Function GetDoctorSpeciality(ByVal DoCode As String) As String
            Dim dt As DataTable = _db.GetDataTable("SELECT COALESCE(P.DPC_DPTYPE, '') FROM DOCTOR D LEFT JOIN DEPARTMENT P ON P.DP_CODE = D.DP_CODE WHERE D.DO_CODE = @docode", "docode", DoCode)
            Return If(dt.Rows.Count > 0, dt.Rows(0)(0), "")
        End Function

        ''' <summary>
        ''' Whether DoCode is a casualty (emergency) doctor.
        ''' </summary>
        Public Function CheckCasualtyDoctor(ByVal DoCode As String) As Boolean
            Return _db.GetDataTable("SELECT 1 FROM DOCTOR WHERE DO_CODE = @docode AND DOC_CASUALTY = 'Y'", "docode", DoCode).Rows.Count > 0
        End Function

        ''' <summary>
        ''' The user's row with DO_CODE, the user's default doctor (null when none is set).
        ''' </summary>
        Public Function GetUserDefaultDoctor(ByVal UserCode As String) As DataTable
            Return _db.GetDataTable("SELECT US_CODE, DO_CODE FROM USERS WHERE US_CODE = @uscode", "uscode", UserCode)
        End Function

    End Class

End Namespace
