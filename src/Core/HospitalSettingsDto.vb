Namespace Cylaza.Mediware.CAS.Core

    Public Class HospitalSettingsDto
        Public Property WebImagePath As String = ""
        ''' <summary>Hours a discharged in-patient stays on the in-patient lists.</summary>
        Public Property DichargeHours As Integer
        Public Property HideDrHomePageData As String = "N"
        Public Property ShowAdmitDateInList As String = "N"
        Public Property ShowNSIplist As String = "N"
        Public Property DefaultUnitOfTemp As String = ""
        Public Property AppointmentMode As AppointmentModes = AppointmentModes.Slot
        Public Property Docwisepatremarks As String = "N"
        Public Property ShowPatientTypeInList As String = "N"

        ''' <summary>How appointments are given: by slot time or by token.</summary>
        Public Enum AppointmentModes
            Slot = 0
            Token = 1
        End Enum
    End Class

End Namespace
