' Answers AJAX page requests for CSSD, dialysis and physio appointments and writes each result
' straight to the response. The copy/move handler reloads a CSSD booking, gives it new equipment
' and times, and saves it. In move mode it then cancels the source booking. It writes "1" on
' success or an error message on failure. The two info handlers load a dialysis or physio
' appointment with its doctor, patient and user rows, work out an age text, and build an HTML
' tooltip fragment that passes database values through HtmlText.
Option Explicit On
Option Strict Off

Imports System.Data.SqlClient
Imports System.Data
Imports System.IO.StringReader
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Web.Script.Serialization
Imports System.Web.Script

Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "CSSD Appointment"

    ''' <summary>
    ''' Copies, or with sMode "X" moves, a CSSD booking to a new equipment code and time window. The
    ''' booking is reloaded from nAppBlockSlno, so only equipment, start and end change; every other
    ''' field keeps its loaded value. The reply is "1" on success, otherwise text starting "Cannot
    ''' Copy" or "Cannot Move".
    ''' </summary>
    Private Sub CopyAppointmentRadio(ByVal nAppBlockSlno As Long, ByVal AppBKLhcode As String, ByVal EquipmentCode As String, ByVal sNewAppDate As String, ByVal sNewAppTime As String, ByVal nNewToken As Integer, ByVal sNewScheduleSerial As String, ByVal sMode As String)
        Dim EmpBLL As New Cylaza.Mediware.CAS.Domain.CssdBLL
        Dim AppDetailsDTO As New CSSDbookingSaveDto
        Dim OldApp As New CSSDbookingSaveDto
        Dim objGenFunc As New GenFunction
        Dim dNewAppDate As Date
        Dim dNewAppTime As Date
        Dim sStartTimeStr As String
        Dim sEndTimeStr As String
        Dim dResultDateStartDate As Date
        Dim dResultDateEndDate As Date
        Dim sNewToTime As String
        Dim sNewTime As String
        Try
            objGenFunc.ConvertToDate(sNewAppDate, dNewAppDate, "dd/MM/yyyy")
            ' sNewAppTime is read as "start-minutes": text before the first dash is an HH:mm
            ' start, text after it a duration in minutes. Without a dash, Split(...)(1) throws and
            ' control goes to the Catch.
            objGenFunc.ConvertToTime(sNewAppTime.Split("-")(0).Trim(), dNewAppTime, "HH:mm")

            objGenFunc.ConvertToTime(sNewAppTime.Split("-")(0).Trim(), dResultDateEndDate, "HH:mm")
            ' Option Strict Off lets the duration text convert to a number for AddMinutes, and
            ' non-numeric text throws into the Catch. Example: "09:30 - 45" gives a start of 09:30
            ' and an end of 10:15.
            dResultDateEndDate = dResultDateEndDate.AddMinutes(sNewAppTime.Split("-")(1).Trim())

            ' Both times become 12-hour text with AM/PM under the invariant culture, so the
            ' example gives "09:30 AM" and "10:15 AM".
            sNewTime = dNewAppTime.ToString("hh:mm tt", CultureInfo.InvariantCulture)
            sNewToTime = dResultDateEndDate.ToString("hh:mm tt", CultureInfo.InvariantCulture)

            ' The Date is concatenated directly, so its text comes from implicit conversion in the
            ' current culture, not from a fixed pattern; the time text follows after one space.
            sStartTimeStr = dNewAppDate & " " & sNewTime
            sEndTimeStr = dNewAppDate & " " & sNewToTime
            sNewAppDate = dNewAppTime.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)

            If sNewAppDate = "" Then
                dResultDateStartDate = DateTime.Today.Date
            Else
                If objGenFunc.ConvertToDate(sNewAppDate, dResultDateStartDate, "dd/MM/yyyy") = False Then
                    dResultDateStartDate = DateTime.Today.Date
                End If
            End If

            AppDetailsDTO = EmpBLL.GetAppointmentDetailsDto(nAppBlockSlno)

            If sMode = "X" Then
                ' OldApp is fetched by its own call for the cancel step, and only its Slno and
                ' Remarks are set before use.
                OldApp = EmpBLL.GetAppointmentDetailsDto(nAppBlockSlno)
            End If

            AppDetailsDTO.Equipment = EquipmentCode
            AppDetailsDTO.startTime = sStartTimeStr
            AppDetailsDTO.endTime = sEndTimeStr

            ' The new booking is saved before the old one is cancelled. If the save throws, the
            ' old booking stays as it was and the client gets the "Cannot Move" message.
            If sMode = "X" Then
                ' Slno is set to the source booking number so the cancel is aimed at the original
                ' block.
                OldApp.Slno = nAppBlockSlno
                OldApp.Remarks = "Cancelled Against Move"
                EmpBLL.SaveCSSDbooking(AppDetailsDTO, "")

                EmpBLL.CancelCSSDAppoinment(OldApp)
            Else
                EmpBLL.SaveCSSDbooking(AppDetailsDTO, "")
            End If

            ' This is reached only when every call above returned without throwing.
            Response.Write("1")
        Catch ex As Exception
            ' The same sMode flag picks the message, and the exception text is appended unchanged.
            If sMode = "X" Then
                Response.Write("Cannot Move Appoinment. " & ex.Message)
            Else
                Response.Write("Cannot Copy Appoinment. " & ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Turns a database value into HTML-encoded text for the tooltip markup. It returns an empty
    ''' string for both Nothing and DBNull, so callers need no null checks of their own.
    ''' </summary>
    Private Shared Function HtmlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return HttpUtility.HtmlEncode(CStr(value))
    End Function

    ''' <summary>
    ''' Builds and writes an HTML tooltip for dialysis booking Bkslno. It shows doctor and
    ''' speciality, confirmed and arrived icons, patient name and number, date of birth and age,
    ''' booked times, contact details and created/edited lines.
    ''' </summary>
    Private Sub GetAppointmentInfoDialysis(ByVal Bkslno As Long, ByVal lhcode As String, ByVal SlotSerial As String)
        Dim EmpBLL As New Cylaza.Mediware.CAS.Domain.DialysisBLL
        Dim AppDTO As New DialAppoinment
        Dim bTable As New DataTable
        Dim DocTable As DataTable
        Dim VisitsTable As DataTable
        Dim PatientDateBirth As Date
        Dim dob As String
        Dim doc As String
        Dim spec As String
        Dim PatTable As DataTable
        Dim UserTable As DataTable
        Dim PatAge As Integer
        Dim PatAgeMonth As Integer
        Dim PatAgeDays As Integer
        Dim objDoc As New DoctorBLL
        Dim age As String = ""
        Dim ObjPat As New PatientBLL
        Dim objUser As New UserProfileBLL

        PatAge = 0
        PatAgeMonth = 0
        PatAgeDays = 0
        doc = ""
        spec = ""
        AppDTO = EmpBLL.GetAppoinmentDTO(Bkslno)
        VisitsTable = EmpBLL.GetDialysisVisits(AppDTO.DV_SLNO, "")
        DocTable = objDoc.GetDatatable("", "", "", "")
        If VisitsTable.Rows.Count > 0 Then
            ' The doctor comes from the first visit row's DO_CODE, matched against the full doctor
            ' list. Select(...)(0) expects a match and throws if the code is absent. With no visit
            ' rows, doctor and speciality stay empty and the heading reads just "Dr.".
            doc = DocTable.Select("[DoCode]='" & VisitsTable.Rows(0)("DO_CODE") & "'")(0)("DOCNAME")
            spec = DocTable.Select("[DoCode]='" & VisitsTable.Rows(0)("DO_CODE") & "'")(0)("DocSpeciality")
        End If
        PatTable = New DataTable
        ' The patient record is looked up only for a non-empty patient number. Otherwise PatTable
        ' stays an empty table and the appointment's own DOB is used below.
        If Not AppDTO.PT_NO = "" Then
            PatTable = ObjPat.GetPatientById(AppDTO.PT_NO, "", "", "", "")
        End If
        UserTable = objUser.GetDatatable("")
        ' The editor name shown later is the current session user, not one stored on the
        ' appointment. Select(...)(0) expects that UserCode to be in the user list.
        Dim User As Object = UserTable.Select("[UserCode]='" & Session.Item("UserCode") & "'")(0)("UserName")

        If Not PatTable Is Nothing AndAlso PatTable.Rows.Count > 0 Then
            ' A null DOB falls back to today, and the day check below then leaves the age line out
            ' entirely.
            PatientDateBirth = If(IsDBNull(PatTable.Rows(0)("PTD_DOB")), DateTime.Today, PatTable.Rows(0)("PTD_DOB"))
        Else
            PatientDateBirth = If(IsDBNull(AppDTO.DBD_PTDOB), DateTime.Today, AppDTO.DBD_PTDOB)
        End If
        ' Zero days between DOB and today skips the whole age block, so age stays empty and no age
        ' heading is written.
        If Not DateDiff(DateInterval.Day, PatientDateBirth, DateTime.Today) = 0 Then
            ' DateDiff by year counts calendar-year boundaries, so before the birthday it is one
            ' too high; the month steps correct it. Example: born 20 Aug, today 25 Mar fourteen
            ' years later. Years is 14, and months from 20 Aug of this year to today is -5. Since
            ' 20 Mar is not after today there is no decrement. The negative branch then gives 13
            ' years 7 months, and 20 Mar to 25 Mar adds 5 days.
            PatAge = DateDiff(DateInterval.Year, PatientDateBirth, DateTime.Today)
            PatAgeMonth = DateDiff(DateInterval.Month, PatientDateBirth.AddYears(PatAge), DateTime.Today)
            ' A month whose day of the month has not come yet is not full, so it is not counted.
            If PatientDateBirth.AddYears(PatAge).AddMonths(PatAgeMonth) > DateTime.Today Then
                PatAgeMonth = PatAgeMonth - 1
            End If
            ' A negative month count means this year's birthday is still ahead, so one year is
            ' borrowed as 12 months.
            If PatAgeMonth < 0 Then
                PatAge = PatAge - 1
                PatAgeMonth = 12 + PatAgeMonth
            End If
            PatAgeDays = DateDiff(DateInterval.Day, PatientDateBirth.AddYears(PatAge).AddMonths(PatAgeMonth), DateTime.Today)
            dob = ""
            ' With a patient row, the date prefix is shown only when the row holds a real DOB, not
            ' the today fallback. Without a row, it is always shown from the appointment value.
            If Not PatTable Is Nothing AndAlso PatTable.Rows.Count > 0 Then
                If Not IsDBNull(PatTable.Rows(0)("PTD_DOB")) Then
                    dob = PatientDateBirth.ToString("dd MMM yyyy") & " - "
                End If
            Else
                dob = PatientDateBirth.ToString("dd MMM yyyy") & " - "
            End If
            age = ""
            ' Zero parts are left out, so a patient under one year shows only months and days.
            If PatAge > 0 Then
                age = PatAge & " Years "
            End If
            If PatAgeMonth > 0 Then
                age += PatAgeMonth & " Months "
            End If
            If PatAgeDays > 0 Then
                age += PatAgeDays & " Days "
            End If
        End If
        Dim Content As String = ""
        Content = "        <div style='padding:5px; background-color:white;'>         "
        Content += "        <div id='" & Bkslno & "' class='ToolTipDiv' style='background-color:white'> "

        Content += "        <div style='line-height:22px;'> "

        Content += "        <h1 class='tDoctor'>Dr." & HtmlText(doc) & "</h1><br/> "
        Content += "        <h2 class='tSpeciality'>" & HtmlText(spec) & "</h2>  "
        ' An icon appears only when its flag, trimmed, is exactly "Y". Both icons can appear
        ' together, floated right beside the heading.
        If AppDTO.DBC_CONFIRM.ToString().Trim() = "Y" Then
            Content += " <img src='img/confirm.png' border='0' class='Confirmed' title='Appointment Confirmed' style='float:right;margin-top: -29px;'>"
        End If
        If AppDTO.DBC_MARK.ToString().Trim() = "Y" Then
            Content += "<img src='img/Arrived.png' border='0' class='Arrived' title='Patient Arrived' style='float:right;margin-top: -29px;'>"
        End If

        Content += "</div>       <div id='tSlotDiv'> "

        Content += "                <h1 class='tPatientName'>" & HtmlText(Trim(AppDTO.DBC_PTNAME))
        If AppDTO.PT_NO.ToString().Trim().Length > 0 Then
            Content += "<br/>" & HtmlText(AppDTO.PT_NO)
        End If
        Content += "</h1> "
        If age.Length > 0 Then
            Content += "                <h1 class='tAge'>" & dob & age & ", " & HtmlText(AppDTO.DBC_PTSEX) & "</h1> "
        End If
        ' Booked times use 24-hour HH:mm, unlike the 12-hour created and edited lines below.
        Content += "                <h1 class='tTime'>" & AppDTO.DBD_BOOKFRMTIME.ToString("HH:mm", CultureInfo.InvariantCulture) & " To " & AppDTO.DBD_BOOKTOTIME.ToString("HH:mm", CultureInfo.InvariantCulture) & "</h1> "
        Content += "                <h2 class='tDate'>" & HtmlText(AppDTO.DBD_BOOKDATE) & "</h2> "
        ' The contact block opens if address or email has non-blank text or the mobile has any
        ' length. Under Option Strict Off, Len of the mobile is read as a Boolean, true when
        ' non-zero. So a mobile of only spaces opens the block but adds no mobile line.
        If Len(Trim(AppDTO.DBC_PTADD1)) > 0 Or Len(Trim(AppDTO.DBC_PTEMAIL)) > 0 Or Len(AppDTO.DBC_PTMOBILE) Then

            Content += "                <hr/><br/> "
            If Len(Trim(AppDTO.DBC_PTADD1)) > 0 Then
                Content += "                <h3 class='tAddress'>" & HtmlText(Trim(AppDTO.DBC_PTADD1 & "")) & "</h3><br/> "
            End If
            If Len(Trim(AppDTO.DBC_PTEMAIL)) > 0 Then
                Content += "                <h3 class='tAddress'>" & HtmlText(AppDTO.DBC_PTEMAIL.ToString().ToLower()) & "</h3><br/>    "
            End If
            If Len(Trim(AppDTO.DBC_PTMOBILE)) > 0 Then
                Content += "                <h3 class='tAddress'>" & HtmlText(AppDTO.DBC_PTMOBILE) & "</h3><br/>    "
            End If
        End If
        Content += "                <hr/><br/> "
        ' Each audit line is skipped when its date is DBNull. The edited line names the session
        ' user found above.
        If Not IsDBNull(AppDTO.DBD_ENTDATE) Then
            Content += "                <h3 class='tAddress'>Created On:" & AppDTO.DBD_ENTDATE.ToString("dd/MM/yyyy hh:mm tt", CultureInfo.InvariantCulture) & "</h3><br/> "
        End If

        If Not IsDBNull(AppDTO.DBD_EDITDATE) Then
            Content += "                <h3 class='tAddress'>Last Edited On:" & AppDTO.DBD_EDITDATE.ToString("dd/MM/yyyy hh:mm tt", CultureInfo.InvariantCulture) & "  By " & HtmlText(User) & "</h3><br/> "
        End If
        Content += "            </div> "
        Content += "        </div> "
        Content += "        </div> "
        ' The fragment is sent in one write, and this method writes nothing else.
        Response.Write(Content)
    End Sub

    ''' <summary>
    ''' Builds the same tooltip for a physio booking. The doctor comes from the appointment's
    ''' DoCode, the editor from the appointment's UserCode, and the booked date is formatted with a
    ''' fixed dd/MM/yyyy pattern.
    ''' </summary>
    Private Sub GetAppointmentInfoPhysio(ByVal Bkslno As Long, ByVal lhcode As String, ByVal SlotSerial As String)
        Dim EmpBLL As New Cylaza.Mediware.CAS.Domain.PhysioBLL
        Dim AppDTO As New PhysioDTO
        Dim bTable As New DataTable
        Dim PatientDateBirth As Date
        Dim dob As String
        Dim doc As String
        Dim spec As String
        Dim DocTable As DataTable
        Dim PatTable As DataTable
        Dim UserTable As DataTable
        Dim PatAge As Integer
        Dim PatAgeMonth As Integer
        Dim PatAgeDays As Integer
        Dim objDoc As New DoctorBLL
        Dim age As String = ""
        Dim ObjPat As New PatientBLL
        Dim ObjUser As New UserProfileBLL
        PatAge = 0
        PatAgeMonth = 0
        PatAgeDays = 0
        doc = ""
        spec = ""
        AppDTO = EmpBLL.GetAppoinmentDTO(Bkslno)
        DocTable = objDoc.GetDatatable("", "", "", "")
        If Not AppDTO.DoCode = "" Then
            ' An empty DoCode leaves doctor and speciality blank. A non-empty code must match a
            ' row, or Select(...)(0) throws.
            doc = DocTable.Select("[DoCode]='" & AppDTO.DoCode & "'")(0)("DOCNAME")
            spec = DocTable.Select("[DoCode]='" & AppDTO.DoCode & "'")(0)("DocSpeciality")
        End If
        PatTable = New DataTable
        If Not AppDTO.PatientNo = "" Then
            PatTable = ObjPat.GetPatientById(AppDTO.PatientNo, "", "", "", "")
        End If

        UserTable = ObjUser.GetDatatable("")
        ' Unlike the dialysis tooltip, the editor is the user stored on the appointment, and that
        ' code must exist in the user list.
        Dim User As Object = UserTable.Select("[UserCode]='" & AppDTO.UserCode & "'")(0)("UserName")
        If Not PatTable Is Nothing AndAlso PatTable.Rows.Count > 0 Then
            PatientDateBirth = If(IsDBNull(PatTable.Rows(0)("PTD_DOB")), DateTime.Today, PatTable.Rows(0)("PTD_DOB"))
        Else
            PatientDateBirth = If(IsDBNull(AppDTO.DOB), DateTime.Today, AppDTO.DOB)
        End If
        ' The age steps match the dialysis method, including the year borrow when the month count
        ' goes negative.
        If Not DateDiff(DateInterval.Day, PatientDateBirth, DateTime.Today) = 0 Then
            PatAge = DateDiff(DateInterval.Year, PatientDateBirth, DateTime.Today)
            PatAgeMonth = DateDiff(DateInterval.Month, PatientDateBirth.AddYears(PatAge), DateTime.Today)
            If PatientDateBirth.AddYears(PatAge).AddMonths(PatAgeMonth) > DateTime.Today Then
                PatAgeMonth = PatAgeMonth - 1
            End If
            If PatAgeMonth < 0 Then
                PatAge = PatAge - 1
                PatAgeMonth = 12 + PatAgeMonth
            End If
            PatAgeDays = DateDiff(DateInterval.Day, PatientDateBirth.AddYears(PatAge).AddMonths(PatAgeMonth), DateTime.Today)
            dob = ""
            If Not PatTable Is Nothing AndAlso PatTable.Rows.Count > 0 Then
                If Not IsDBNull(PatTable.Rows(0)("PTD_DOB")) Then
                    dob = PatientDateBirth.ToString("dd MMM yyyy") & " - "
                End If
            Else
                dob = PatientDateBirth.ToString("dd MMM yyyy") & " - "
            End If
            age = ""
            If PatAge > 0 Then
                age = PatAge & " Years "
            End If
            If PatAgeMonth > 0 Then
                age += PatAgeMonth & " Months "
            End If
            If PatAgeDays > 0 Then
                age += PatAgeDays & " Days "
            End If
        End If
        Dim Content As String = ""
        Content = "        <div style='padding:5px; background-color:white;'>         "
        Content += "        <div id='" & Bkslno & "' class='ToolTipDiv' style='background-color:white'> "

        Content += "        <div style='line-height:22px;'> "

        Content += "        <h1 class='tDoctor'>Dr." & HtmlText(doc) & "</h1><br/> "
        Content += "        <h2 class='tSpeciality'>" & HtmlText(spec) & "</h2>  "
        If AppDTO.PTC_CONFIRM.ToString().Trim() = "Y" Then

            Content += " <img src='img/confirm.png' border='0' class='Confirmed' title='Appointment Confirmed' style='float:right;margin-top: -29px;'>"
        End If
        If AppDTO.PTC_MARK.ToString().Trim() = "Y" Then

            Content += "<img src='img/Arrived.png' border='0' class='Arrived' title='Patient Arrived' style='float:right;margin-top: -29px;'>"
        End If

        Content += "</div>       <div id='tSlotDiv'> "

        Content += "                <h1 class='tPatientName'>" & HtmlText(Trim(AppDTO.PatientName))
        If AppDTO.PatientNo.ToString().Trim().Length > 0 Then
            Content += "<br/>" & HtmlText(AppDTO.PatientNo)
        End If
        Content += "</h1> "
        If age.Length > 0 Then
            Content += "                <h1 class='tAge'>" & dob & age & ", " & HtmlText(AppDTO.Gender) & "</h1> "
        End If
        Content += "                <h1 class='tTime'>" & AppDTO.FromTime.ToString("HH:mm", CultureInfo.InvariantCulture) & " To " & AppDTO.ToTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "</h1> "
        Content += "                <h2 class='tDate'>" & AppDTO.BookDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</h2> "
        If Len(Trim(AppDTO.Address1)) > 0 Or Len(Trim(AppDTO.Email)) > 0 Or Len(AppDTO.Mobile) Then

            Content += "                <hr/><br/> "
            If Len(Trim(AppDTO.Address1)) > 0 Then
                Content += "                <h3 class='tAddress'>" & HtmlText(Trim(AppDTO.Address1 & "")) & "</h3><br/> "
            End If
            If Len(Trim(AppDTO.Email)) > 0 Then
                Content += "                <h3 class='tAddress'>" & HtmlText(AppDTO.Email.ToString().ToLower()) & "</h3><br/>    "
            End If
            If Len(Trim(AppDTO.Mobile)) > 0 Then
                Content += "                <h3 class='tAddress'>" & HtmlText(AppDTO.Mobile) & "</h3><br/>    "
            End If
        End If
        Content += "                <hr/><br/> "
        If Not IsDBNull(AppDTO.EntryDate) Then
            Content += "                <h3 class='tAddress'>Created On:" & AppDTO.EntryDate.ToString("dd/MM/yyyy hh:mm tt", CultureInfo.InvariantCulture) & "</h3><br/> "
        End If

        If Not IsDBNull(AppDTO.EditDate) Then
            ' An EditDate equal to the Date default is shown without a time, naming only the
            ' editor.
            If AppDTO.EditDate = Nothing Then
                Content += "                <h3 class='tAddress'>Last Edited By " & HtmlText(User) & "</h3><br/> "
            Else
                Content += "                <h3 class='tAddress'>Last Edited On:" & AppDTO.EditDate.ToString("dd/MM/yyyy hh:mm tt", CultureInfo.InvariantCulture) & "  By " & HtmlText(User) & "</h3><br/> "
            End If
        End If
        Content += "            </div> "
        Content += "        </div> "
        Content += "        </div> "
        Response.Write(Content)
    End Sub

#End Region

End Class
