Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class SettingsBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The doctor's settings; a doctor without a row gets the defaults.
        ''' </summary>
        Public Function GetDoctorSettings(ByVal DoCode As String) As DoctorSettingsDto
            ' This DTO is returned untouched when no row matches, so its own initial values act as
            ' the defaults.
            Dim dto As New DoctorSettingsDto()
            Dim dt As DataTable = _db.GetDataTable("SELECT * FROM DOCTORSETTINGS WHERE DO_CODE = @docode", "docode", DoCode)
            If dt.Rows.Count > 0 Then
                ' Only a stored Y turns text selection on, and any other value leaves it off.
                dto.EnableTextSelection = (dt.Rows(0)("DSC_ENABLETEXTSELECTION") = "Y")
                ' The remaining columns are assigned straight from the row's Object values, so
                ' each is converted implicitly to the type of its DTO property.
                dto.ConsultType = dt.Rows(0)("DSC_CONSULTTYPE")
                dto.DispToken = dt.Rows(0)("DSC_DISPTOKEN")
                dto.ExternalReferrence = dt.Rows(0)("DSC_EXTERNALREFERRENCE")
                dto.OrderByToken = dt.Rows(0)("DSC_ORDERBYTOKEN")
                dto.ShowAppointmentTimeinPatList = dt.Rows(0)("DSC_SHOWAPPTIMEINPATLIST")
                dto.TokenDispTV = dt.Rows(0)("DSC_TOKENDISPTV")
                dto.WithPtName = dt.Rows(0)("DSC_WITHPTNAME")
                dto.WithPtno = dt.Rows(0)("DSC_WITHPTNO")
                dto.chkBeingSeenOpt = dt.Rows(0)("DSC_BEINGSEENOPT")
            End If
            Return dto
        End Function

        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim dto As New HospitalSettingsDto()
            ' The query has no filter, and only the first row returned is read.
            Dim dt As DataTable = _db.GetDataTable("SELECT * FROM HOSPITALSETTINGS")
            ' An empty table gives the DTO with its initial values.
            If dt.Rows.Count = 0 Then Return dto
            Dim row As DataRow = dt.Rows(0)
            ' The text columns go through Convert.ToString, so a DBNull in them becomes an empty
            ' string.
            dto.WebImagePath = Convert.ToString(row("HSC_WEBIMAGEPATH"))
            dto.DichargeHours = row("HSN_DISCHARGEHOURS")
            dto.HideDrHomePageData = row("HSC_HIDEDRHOMEPAGEDATA")
            dto.ShowAdmitDateInList = row("HSC_SHOWADMITDATEINLIST")
            dto.ShowNSIplist = row("HSC_SHOWNSIPLIST")
            dto.DefaultUnitOfTemp = Convert.ToString(row("HSC_DEFAULTUNITOFTEMP"))
            ' The stored number is converted to the AppointmentModes enum. A number with no named
            ' member still converts, to an unnamed enum value.
            dto.AppointmentMode = CType(row("HSC_APPOINTMENTMODE"), HospitalSettingsDto.AppointmentModes)
            dto.Docwisepatremarks = row("HSC_DOCWISEPATREMARKS")
            dto.ShowPatientTypeInList = row("HSC_SHOWPATIENTTYPEINLIST")
            Return dto
        End Function

        ''' <summary>The string the site gives the BLLs that check who builds them (appSetting BLLAuthString).</summary>
        Public ReadOnly Property BLLAuthString As String
            Get
                ' The value is read from the appSettings configuration on every access, and a
                ' missing key gives Nothing.
                Return System.Configuration.ConfigurationManager.AppSettings("BLLAuthString")
            End Get
        End Property

        Public Function GetBillCounter() As DataTable
            ' It lists every bill counter with its outlet code, sorted by description.
            Return _db.GetDataTable("SELECT BC_CODE, BCC_DESC, OU_CODE FROM BILLCOUNTER ORDER BY BCC_DESC")
        End Function


        ''' <summary>
        ''' The last nCount chat messages of the hospital that the user sent or got, or that went to the
        ''' group, older than the message nLastChatId (0: the latest), newest first.
        ''' </summary>
        Public Function LoadChatHistory(ByVal UserCode As String, ByVal MhCode As String, ByVal nLastChatId As Double, ByVal nCount As Integer) As DataTable
            ' Paging runs by message id: passing the smallest UCC_ID of one page as nLastChatId
            ' fetches the next older page, so after ids 120 down to 101 the next call returns ids
            ' below 101. Group messages of the hospital reach every user, whoever sent them.
            Return _db.GetDataTable("SELECT C.UCC_ID, C.US_CODE, C.MH_CODE, C.UCC_TOUSCODE, C.UCC_MESSAGE, C.UCC_GROUPCHAT, C.UCC_VIEWED, C.UCD_DATE, U.USC_NAME " &
                "FROM USERCHAT C LEFT JOIN USERS U ON U.US_CODE = C.US_CODE WHERE C.MH_CODE = @mhcode " &
                "AND (C.US_CODE = @uscode OR C.UCC_TOUSCODE = @uscode OR C.UCC_GROUPCHAT = 'Y') AND (@lastid = 0 OR C.UCC_ID < @lastid) " &
                "ORDER BY C.UCC_ID DESC LIMIT @count", "mhcode", MhCode, "uscode", UserCode, "lastid", nLastChatId, "count", nCount)
        End Function

    End Class

End Namespace
