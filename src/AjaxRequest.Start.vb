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
        End Select
    End Sub

    Private Function RequestValue(ByVal sName As String, ByVal sDefault As String) As String
        Return If(Request(sName), sDefault)
    End Function

End Class
