Namespace Cylaza.Mediware.CAS.Core

    Public Class HospitalSettingsDto
        Public Property WebImagePath As String = ""
        ''' <summary>Hours a discharged in-patient stays on the in-patient lists.</summary>
        Public Property DichargeHours As Integer
        Public Property HideDrHomePageData As String = "N"
        Public Property ShowAdmitDateInList As String = "N"
        Public Property ShowNSIplist As String = "N"
        Public Property DefaultUnitOfTemp As String = ""
    End Class

End Namespace
