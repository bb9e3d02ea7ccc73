Imports System.Reflection
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Web.Services
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Get Drug Interaction
    ''' </summary>
    <WebMethod()> _
    Public Shared Function GetDrugInteraction(ByVal druginteractionRequest As DrugDatabase.DrugInteractionRequest) As DrugDatabase.DrugInteractionResponseHtml
        ' Every path ends by returning a DrugInteractionResponseHtml. Problems are reported as a
        ' short HTML message in data.html rather than as a thrown error, so the client always has
        ' markup to show.
        Dim obj As New GenFunction
        Dim drugInteractionResponseHtml As New DrugDatabase.DrugInteractionResponseHtml
        Dim drugInteractionHtml As New DrugDatabase.DrugInteractionHtml
        Try
            ' A missing UserCode in the session throws into the catch, which logs it and returns
            ' the generic fetch-error message.
            If IsNothing(HttpContext.Current.Session("UserCode")) Then
                Throw New Exception("Session expired")
            End If
            Dim serviceUrl = obj.GetConfiguration("DrugDatabase.Service")
            Dim authorisationId = obj.GetConfiguration("DrugDatabase.AuthID")
            ' An empty AuthID setting is treated as "not configured"; the service URL itself is
            ' not checked.
            If Not String.IsNullOrEmpty(authorisationId) Then
                Dim medicineBLL As New MedicineBLL
                Dim responseString As String
                druginteractionRequest.authorisationId = authorisationId
                Dim reqHeaderValues = New Dictionary(Of String, String)()
                ' This header goes with the JSON body posted through SendRequest.
                reqHeaderValues.Add("Content-Type", "application/json")
                ' A request with no generic codes returns the "no drugs" message without calling
                ' the service.
                If Not IsNothing(druginteractionRequest.genericCodes) AndAlso druginteractionRequest.genericCodes.Count > 0 Then
                    ' The local generic codes are joined with commas, e.g. ["G1","G2"] becomes
                    ' "G1,G2", and mapped to DDB_TSIC codes. If no mapping rows come back, the
                    ' original codes are sent unchanged.
                    Dim dtGenericMappingCode = medicineBLL.GetDrugDbCode("generic", String.Join(",", druginteractionRequest.genericCodes), False)
                    If Not IsNothing(dtGenericMappingCode) AndAlso dtGenericMappingCode.Rows.Count > 0 Then
                        druginteractionRequest.genericCodes = dtGenericMappingCode.Rows.OfType(Of DataRow).[Select](Function(data) data("DDB_TSIC").ToString().Trim()).ToList()
                    End If

                    ' Allergy codes are looked up only for a non-empty patientId, and they replace
                    ' the request's list only when rows are found.
                    If Not IsNothing(druginteractionRequest.patientProfile) AndAlso Not String.IsNullOrEmpty(druginteractionRequest.patientProfile.patientId) Then
                        Dim allergiesBLL As New AllergiesBLL
                        Dim dtGenericAllergy = allergiesBLL.GetDrugAllergy(druginteractionRequest.patientProfile.patientId)
                        If Not IsNothing(dtGenericAllergy) AndAlso dtGenericAllergy.Rows.Count > 0 Then
                            druginteractionRequest.allergyCodes = dtGenericAllergy.Rows.OfType(Of DataRow).[Select](Function(data) data("DDA_CODE").ToString().Trim()).ToList()
                        End If
                    End If

                    ' This check tests only that patientId is not Nothing, so an empty id still
                    ' reaches the diagnosis and demographics lookups.
                    If Not IsNothing(druginteractionRequest.patientProfile) AndAlso Not IsNothing(druginteractionRequest.patientProfile.patientId) Then
                        Dim objPatient = druginteractionRequest.patientProfile
                        Dim dtDiagnosis As Data.DataTable = Nothing
                        Dim diagnosisBLL As New DiagnosisBLL
                        ' Diagnoses are loaded only for "OP" encounters; for any other encounter
                        ' type no icdCodes are set.
                        If objPatient.encounterType = "OP" Then
                            dtDiagnosis = diagnosisBLL.LoadDiagnosis(objPatient.patientId, objPatient.encounterID, objPatient.doctorCode, "")
                        End If
                        If Not IsNothing(dtDiagnosis) AndAlso dtDiagnosis.Rows.Count > 0 Then
                            druginteractionRequest.icdCodes = New List(Of DrugDatabase.IcdCode)()
                            Dim dr As DataRow
                            For Each dr In dtDiagnosis.[Select]()
                                ' Each diagnosis row becomes one IcdCode, with the trimmed
                                ' ICD_CODE and the ICD_VERSION value as its type.
                                druginteractionRequest.icdCodes.Add(New DrugDatabase.IcdCode() With { _
                                      .icdCode = dr("ICD_CODE").ToString().Trim(), _
                                      .icdCodeType = dr("ICD_VERSION") _
                                })
                            Next
                        End If
                        ''Get patient demographics
                        Dim patientBLL As New PatientBLL
                        Dim dtPatient As DataTable = patientBLL.GetPatientById(objPatient.patientId, "", "", "", "")
                        If Not IsNothing(dtPatient) AndAlso dtPatient.Rows.Count > 0 Then
                            ' Appending "" turns a DBNull sex value into an empty string; the age
                            ' columns are assigned as they are.
                            objPatient.gender = dtPatient.Rows(0)("PTC_SEX") & ""
                            objPatient.monthAge = dtPatient.Rows(0)("PTN_MONTHAGE")
                            objPatient.yearAge = dtPatient.Rows(0)("PTN_YEARAGE")
                            objPatient.dayAge = dtPatient.Rows(0)("PTN_DAYAGE")
                            ''No lactation status on record: patient is not sent as lactating
                            objPatient.lactating = False
                        End If
                        objPatient = Nothing
                    End If

                    ''Serialize request object
                    Dim js As New JavaScriptSerializer()
                    ' The whole request is serialized to JSON, including any mapped generic codes,
                    ' allergies, diagnoses and demographics set above.
                    Dim druginteractionRequestString = js.Serialize(druginteractionRequest)
                    ' Posts to the configured URL plus "/v1/html/drug_interactions". On success
                    ' responseString is deserialized into the returned object; otherwise the
                    ' fetch-error message is returned.
                    Dim responseStatus = obj.SendRequest(serviceUrl & "/v1/html/drug_interactions", druginteractionRequestString, "POST", responseString, reqHeaderValues)
                    If responseStatus Then
                        Dim serializer As New JavaScriptSerializer()
                        drugInteractionResponseHtml = serializer.Deserialize(Of DrugDatabase.DrugInteractionResponseHtml)(responseString)
                    Else
                        drugInteractionHtml.html = "<b>Error occured while fetching drug interaction from drug database</b>"
                        drugInteractionResponseHtml.data = drugInteractionHtml
                        Return drugInteractionResponseHtml
                    End If
                Else
                    drugInteractionHtml.html = "<b>There is no drugs provided to check interaction.</b>"
                    drugInteractionResponseHtml.data = drugInteractionHtml
                    Return drugInteractionResponseHtml
                End If

            Else
                drugInteractionHtml.html = "<b>Drug database not configured</b>"
                drugInteractionResponseHtml.data = drugInteractionHtml
                Return drugInteractionResponseHtml
            End If
        Catch ex As Exception
            ' Any exception is logged and answered with the same generic message used for a failed
            ' request, including a response that cannot be deserialized.
            obj.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , " & _
                             "Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            drugInteractionHtml.html = "<b>Error occured while fetching drug interaction from drug database</b>"
            drugInteractionResponseHtml.data = drugInteractionHtml
            Return drugInteractionResponseHtml
        End Try
        ' Reached only after a successful post, returning the deserialized service response.
        Return drugInteractionResponseHtml
    End Function

End Class
