Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Runs the job named by the request value Method, each parameter taken from the request
    ''' value of the same name; a missing optional one keeps its default.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Request("Method") searches the query string, form, cookies and server variables in turn.
        ' A missing or unknown name matches no case, so no handler runs and no method output is
        ' written.
        Select Case Request("Method")
            Case "NS_GetDietGroupCombList"
                ' Values read through RequestValue arrive as an empty string when absent, whereas
                ' plain Request values arrive as Nothing, so each called method sees whichever of
                ' the two its parameter is read with.
                NS_GetDietGroupCombList(RequestValue("Searchval", ""), RequestValue("Dg_Code", ""), RequestValue("CsCode", ""))
            Case "NS_NursingstationList"
                ' Here sWord and ou_code may be Nothing, while rtCode falls back to an empty
                ' string.
                NS_NursingstationList(Request("sWord"), Request("ou_code"), RequestValue("rtCode", ""))
            Case "PhysioTherapyProcedures"
                PhysioTherapyProcedures()
            Case "PhysioTherapyDoctors"
                PhysioTherapyDoctors()
            Case "NS_GetAnesthesiaType"
                NS_GetAnesthesiaType()
            Case "NS_GetDeliveryType"
                NS_GetDeliveryType()
            Case "NS_GetUnits"
                NS_GetUnits()
            Case "PhysioTherapyEquipments"
                PhysioTherapyEquipments()
            Case "EMR_DeptWiseDoctorList"
                EMR_DeptWiseDoctorList(Request("sWord"))
            Case "EMR_DeptWiseDoctorListRefReq"
                EMR_DeptWiseDoctorListRefReq(Request("sWord"), Request("MhCode"), RequestValue("ReqType", ""))
            Case "EMR_ExternalDoctorList"
                EMR_ExternalDoctorList(Request("sWord"))
            Case "EMR_Physession"
                EMR_Physession(Request("sWord"))
            Case "NS_GetCallStatus"
                NS_GetCallStatus(Request("sWord"))
            Case "EMR_GetDoctorAndDepartmentList"
                EMR_GetDoctorAndDepartmentList(Request("sWord"))
            Case "EMR_PhysioTherapyDet"
                EMR_PhysioTherapyDet()
            Case "EMR_IPAdmissionList"
                EMR_IPAdmissionList(Request("IP_NO"))
            Case "EMR_GetImmnRemarks"
                EMR_GetImmnRemarks(Request("ImmnSlno"), Request("sWord"), Request("sControlId"), Request("CurPos"))
            Case "LoadPhysioresultofPatient"
                ' This case passes no arguments; LoadPhysioresultofPatient reads VisitDate, PT_NO
                ' and DoCode from the request itself.
                LoadPhysioresultofPatient()
            Case "LoadMedication"
                LoadMedication(Request("ptno"), Request("sWord"))
            Case "NS_LoadBloodComponents"
                NS_LoadBloodComponents(Request("sFilter"))
            Case "NS_LoadBagDetails"
                ' Pt_No and IpNo are passed unchecked; NS_LoadBagDetails trims both, so a request
                ' without either one produces an empty response.
                NS_LoadBagDetails(Request("sFilter"), Request("Pt_No"), Request("IpNo"))
            Case "NS_LoadBagNo"
                ' NS_LoadBagNo trims Pt_No, so the value must be present; a blank value is sent on
                ' to the lookup as an empty string.
                NS_LoadBagNo(Request("sFilter"), Request("Pt_No"), Request("IpNo"))
            Case "EMR_GetImplants"
                EMR_GetImplants(Request("sWord"))
            Case "EMR_GetPreviousOpNotes"
                EMR_GetPreviousOpNotes(Request("Pt_no"), Request("DoCode"), Request("opip"))
            Case "EMR_GetPendingInvestigation"
                EMR_GetPendingInvestigation(Request("Pt_no"), Request("DoCode"), Request("opip"), Request("status"))
            Case "EMR_MedCategoryList"
                EMR_MedCategoryList(Request("sWord"))
            Case "EMR_GetFavouriteProcResult"
                EMR_GetFavouriteProcResult(Request("Pt_no"), Request("DoCode"))
            Case "GetNurseProcedureList"
                GetNurseProcedureList(Request("sWord"), RequestValue("Type", ""))
            Case "LoadDosageDesc"
                LoadDosageDesc(Request("FMCode"), Request("Filter"))
            Case "CheckPatientForInfectiousDisease"
                ' Unlike most cases, the called function returns its result and Page_Load writes
                ' it; the same pattern holds for LoadVerbalOrder and LD_SetMHCode below.
                Response.Write(CheckPatientForInfectiousDisease(Request("PtNo")))
            Case "GetPatientInfecDesceaseList"
                GetPatientInfecDesceaseList(Request("ptno"), RequestValue("sAlert", ""))
            Case "GetReferenceDetails"
                GetReferenceDetails(Request("ptno"), Request("VisitNo"))
            Case "GetPatientCancelledAppointment"
                GetPatientCancelledAppointment(Request("ApBkSlNo"))
            Case "GetPatientAppointNotes"
                GetPatientAppointNotes(Request("ptno"), Request("bkslno"))
            Case "EMR_DiagFav"
                EMR_DiagFav(Request("ICD_CODE"), Request("DoCode"), Request("Version"), Request("Mode"))
            Case "EMR_GetEmpanelledAdmitList"
                ' Only ToDate is optional; DoCode, Screen and FromDate reach the method as Nothing
                ' when omitted, and the same holds for EMR_GetEmpanelledRequestList.
                EMR_GetEmpanelledAdmitList(Request("DoCode"), Request("Screen"), Request("FromDate"), RequestValue("ToDate", ""))
            Case "EMR_Dictionary"
                EMR_Dictionary(Request("sWord"), Request("sControlId"), Request("CurPos"))
            Case "EMR_Templates"
                EMR_Templates(Request("TemplateType"), Request("sWord"), Request("sControlId"), Request("CurPos"))
            Case "NS_GetDoctorListVerbal"
                ' sWord is optional here, although most word-search cases read it with plain
                ' Request.
                NS_GetDoctorListVerbal(Request("DoCode"), RequestValue("sWord", ""))
            Case "RAD_SetBillCounterAndOutLet"
                RAD_SetBillCounterAndOutLet(Request("BillCounter"))
            Case "LoadVerbalOrder"
                ' CallType defaults to empty and AutoDrugSChedule to "N" when the request omits
                ' them.
                Response.Write(LoadVerbalOrder(Request("ptno"), Request("IP_No"), Request("docode"), Request("IPdDate"), RequestValue("CallType", ""), RequestValue("AutoDrugSChedule", "N")))
            Case "RAD_GetRemarks"
                RAD_GetRemarks(Request("sWord"))
            Case "EMR_GetHeadofDepartment"
                EMR_GetHeadofDepartment(Request("Spcode"), Request("sFilter"))
            Case "GetDiscardReason"
                GetDiscardReason(Request("sWord"))
            Case "SetLaundryOutlets"
                SetLaundryOutlets(Request("mhcode"))
            Case "LD_SetMHCode"
                Response.Write(LD_SetMHCode(Request("MHCode"), Request("CNRCode"), Request("countername")))
            Case "DT_LoadDietSummary"
                DT_LoadDietSummary(Request("sPatientNo"), Request("VisitIpNo"), Request("OPIP"))
            Case "EMR_GetIp_List"
                EMR_GetIp_List(Request("DoCode"), RequestValue("SFilter", ""))
            Case "MRD_GetIp_List"
                MRD_GetIp_List(Request("DoCode"), RequestValue("SFilter", ""))
            Case "EMR_GetEmpanelledRequestList"
                EMR_GetEmpanelledRequestList(Request("DoCode"), Request("Screen"), Request("FromDate"), RequestValue("ToDate", ""))
            Case "LoadAntenatalSummary"
                LoadAntenatalSummary(Request("PatientNo"), Request("OPNKey"), RequestValue("DoCode", ""))
            Case "EMR_InfertilitySummary"
                EMR_InfertilitySummary(Request("ptno"), Request("VisitNo"), Request("opnkey"), Request("docode"))
            Case "EMR_GynecSummary"
                EMR_GynecSummary(Request("ptno"), Request("VisitNo"), Request("opnkey"), Request("docode"))
            Case "AppDayView"
                ' Paging and display defaults are passed as text ("0", "7", "True") because
                ' RequestValue returns strings. A request with only Hospital, sDate and sDoctors
                ' gets nCurrentPage "0", nDisplayCount "7" and bShowScheduledDoctors "True".
                AppDayView(Request("Hospital"), Request("sDate"), Request("sDoctors"), RequestValue("nCurrentPage", "0"), RequestValue("nDisplayCount", "7"), RequestValue("bShowScheduledDoctors", "True"), RequestValue("TimeFormatCAS", ""))
            Case "AppWeekView"
                ' The week views take the page number but no display count or scheduled-doctor
                ' flag; only the two non-token views also receive TimeFormatCAS.
                AppWeekView(Request("Hospital"), Request("sDate"), Request("sDoctors"), RequestValue("nCurrentPage", "0"), RequestValue("TimeFormatCAS", ""))
            Case "AppToken_DayView"
                AppToken_DayView(Request("Hospital"), Request("sDate"), Request("sDoctors"), RequestValue("nCurrentPage", "0"), RequestValue("nDisplayCount", "7"), RequestValue("bShowScheduledDoctors", "True"))
            Case "AppToken_WeekView"
                AppToken_WeekView(Request("Hospital"), Request("sDate"), Request("sDoctors"), RequestValue("nCurrentPage", "0"))
            Case "LoadLabResult"
                LoadLabResult(Request("hidFdte"), Request("hidTdte"))
            Case "EMR_NursesAssessment"
                EMR_NursesAssessment(Request("sPatientNo"), Request("sDoctor"), Request("sOpnKey"), Request("Mhcode"))
            Case "EMR_ERDischargeSummary"
                EMR_ERDischargeSummary(Request("sPatientNo"), Request("sDoctor"), Request("visitno"))
            Case "CopyAppointmentRadio"
                ' None of the eight appointment-copy values has a default, so any omitted one
                ' reaches CopyAppointmentRadio as Nothing.
                CopyAppointmentRadio(Request("nAppBlockSlno"), Request("AppBKLhcode"), Request("EquipmentCode"), Request("sNewAppDate"), Request("sNewAppTime"), Request("nNewToken"), Request("sNewScheduleSerial"), Request("sMode"))
            Case "GetAppointmentInfoDialysis"
                GetAppointmentInfoDialysis(Request("Bkslno"), Request("lhcode"), Request("SlotSerial"))
            Case "GetAppointmentInfoPhysio"
                GetAppointmentInfoPhysio(Request("Bkslno"), Request("lhcode"), Request("SlotSerial"))
            Case "NS_GetNotifications"
                ' NSCode is optional here; the other notification cases read every parameter with
                ' plain Request, so an omitted one reaches its method as Nothing.
                NS_GetNotifications(Request("From"), RequestValue("NSCode", ""))
            Case "OP_GetNotifications"
                OP_GetNotifications(Request("DoCode"), Request("VsdDate"))
            Case "CD_GetNotifications"
                CD_GetNotifications(Request("DoCode"), Request("VsdDate"), Request("From"))
            Case "CAS_GetNotifications"
                CAS_GetNotifications(Request("AppDate"))
            Case "PA_GetNotifications"
                PA_GetNotifications(Request("DoCode"), Request("VsdDate"), Request("From"))
            Case "LD_GetNotifications"
                LD_GetNotifications(Request("DoCode"), Request("VsdDate"), Request("From"))
            Case "DL_GetNotifications"
                DL_GetNotifications(Request("DoCode"), Request("VsdDate"), Request("From"))
            Case "Quality_IncidentCategory"
                Quality_IncidentCategory(Request("sWord"))
            Case "Quality_IncidentType"
                Quality_IncidentType(Request("Code"), Request("sWord"))
            Case "Quality_GetNotifications"
                Quality_GetNotifications()
            Case "LoadLocation"
                LoadLocation(Request("sWord"))
            Case "CD_GetCareDeskpatients"
                ' Of the seven values, only DoCode, Screen and FromDate are read without a
                ' default; the four after them fall back to empty strings.
                CD_GetCareDeskpatients(Request("DoCode"), Request("Screen"), Request("FromDate"), RequestValue("ToDate", ""), RequestValue("UserCode", ""), RequestValue("PageCode", ""), RequestValue("TriageCat", ""))
            Case "EMR_GetOp_App_List"
                ' The same pattern applies here, with CallFrom as the optional trailing value.
                EMR_GetOp_App_List(Request("DoCode"), Request("Screen"), Request("FromDate"), RequestValue("ToDate", ""), RequestValue("CallFrom", ""))
        End Select
    End Sub

    ''' <summary>
    ''' If returns Request(sName) unless it is Nothing, in which case it returns sDefault. A value
    ''' sent empty, such as Type= in the query string, stays an empty string and does not take the
    ''' default.
    ''' </summary>
    Private Function RequestValue(ByVal sName As String, ByVal sDefault As String) As String
        Return If(Request(sName), sDefault)
    End Function

End Class
