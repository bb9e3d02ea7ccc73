Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class SettingsBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The doctor's settings; a doctor without a row gets the defaults.
        ''' </summary>
        Public Function GetDoctorSettings(ByVal DoCode As String) As DoctorSettingsDto
            Dim dto As New DoctorSettingsDto()
            Dim dt As DataTable = _db.GetDataTable("SELECT * FROM DOCTORSETTINGS WHERE DO_CODE = @docode", "docode", DoCode)
            If dt.Rows.Count > 0 Then
                dto.EnableTextSelection = (dt.Rows(0)("DSC_ENABLETEXTSELECTION") = "Y")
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
            Dim dt As DataTable = _db.GetDataTable("SELECT * FROM HOSPITALSETTINGS")
            If dt.Rows.Count > 0 Then
                dto.WebImagePath = Convert.ToString(dt.Rows(0)("HSC_WEBIMAGEPATH"))
                dto.AppointmentMode = CType(dt.Rows(0)("HSC_APPOINTMENTMODE"), HospitalSettingsDto.AppointmentModes)
                dto.Docwisepatremarks = dt.Rows(0)("HSC_DOCWISEPATREMARKS")
                dto.ShowPatientTypeInList = dt.Rows(0)("HSC_SHOWPATIENTTYPEINLIST")
            End If
            Return dto
        End Function

        Public Function GetBillCounter() As DataTable
            Return _db.GetDataTable("SELECT BC_CODE, BCC_DESC, OU_CODE FROM BILLCOUNTER ORDER BY BCC_DESC")
        End Function

    End Class

End Namespace
