Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Runs the job named by the request value Method, each parameter taken from the request
    ''' value of the same name; a missing optional one keeps its default.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case Request("Method")
            Case "NS_GetDietGroupCombList"
                NS_GetDietGroupCombList(RequestValue("Searchval", ""), RequestValue("Dg_Code", ""), RequestValue("CsCode", ""))
            Case "NS_NursingstationList"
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
                LoadPhysioresultofPatient()
            Case "LoadMedication"
                LoadMedication(Request("ptno"), Request("sWord"))
            Case "NS_LoadBloodComponents"
                NS_LoadBloodComponents(Request("sFilter"))
            Case "NS_LoadBagDetails"
                NS_LoadBagDetails(Request("sFilter"), Request("Pt_No"), Request("IpNo"))
            Case "NS_LoadBagNo"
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
                EMR_GetEmpanelledAdmitList(Request("DoCode"), Request("Screen"), Request("FromDate"), RequestValue("ToDate", ""))
            Case "EMR_Dictionary"
                EMR_Dictionary(Request("sWord"), Request("sControlId"), Request("CurPos"))
            Case "EMR_Templates"
                EMR_Templates(Request("TemplateType"), Request("sWord"), Request("sControlId"), Request("CurPos"))
            Case "NS_GetDoctorListVerbal"
                NS_GetDoctorListVerbal(Request("DoCode"), RequestValue("sWord", ""))
            Case "RAD_SetBillCounterAndOutLet"
                RAD_SetBillCounterAndOutLet(Request("BillCounter"))
            Case "LoadVerbalOrder"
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
            Case "CD_GetCareDeskpatients"
                CD_GetCareDeskpatients(Request("DoCode"), Request("Screen"), Request("FromDate"), RequestValue("ToDate", ""), RequestValue("UserCode", ""), RequestValue("PageCode", ""), RequestValue("TriageCat", ""))
            Case "EMR_GetOp_App_List"
                EMR_GetOp_App_List(Request("DoCode"), Request("Screen"), Request("FromDate"), RequestValue("ToDate", ""), RequestValue("CallFrom", ""))
        End Select
    End Sub

    Private Function RequestValue(ByVal sName As String, ByVal sDefault As String) As String
        Return If(Request(sName), sDefault)
    End Function

End Class
