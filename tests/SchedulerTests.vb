Imports NUnit.Framework

''' <summary>The appointment scheduler's day and week views of AjaxRequest.AppDayView.vb and AjaxRequest.AppWeekView.vb.</summary>
<TestFixture>
Public Class SchedulerTests

    ''' <summary>
    ''' Runs once before the fixture's tests and rebuilds every table the scheduler views read.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Seed()
        ' Day offset 0 carries the schedules and bookings, offset 1 the hospital holiday, and
        ' offset 2 D1's leave. SC1 gives D1 15-minute slots in session S1 with a 09:30 to 09:45
        ' break. SC2 gives D2 20-minute slots, remarks containing markup, and consult type GEN.
        ' Booking 3 is cancelled. Bookings 4 to 6 share 09:00 and vary the standby, follow-up,
        ' teleconsult and fee flags. Block 7 covers D2 from 09:20 to 09:40. U1 holds booking and
        ' blocking rights only in H1.
        Sql("TRUNCATE HOSPITALSETTINGS, PATIENT, CONSULTSESSION, OPDCONSULTTYPE, DOCSCHEDULE, APPBOOKING, APPBLOCK, USERRIGHTS, USERSPECIALRIGHTS, HOSPHOLIDAY, DOCLEAVE, DOCTOR, DEPARTMENT;" &
            "INSERT INTO DEPARTMENT VALUES ('CAR','Cardiology','C'),('ORT','Orthopaedics','C');" &
            "INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DP_CODE, MH_CODE, DOC_SHOWSTANDBYAPP) VALUES ('D1','ANNA KING','CAR','H1','Y'),('D2','BEN LEE','ORT','H1',NULL),('D3','CARL DOE','ORT','H1',NULL);" &
            "INSERT INTO HOSPITALSETTINGS (HSC_TIMEFORMAT, HSC_TIMEFORMATTYPE, HSC_STANDBYCAS) VALUES ('12','H','Y');" &
            "INSERT INTO CONSULTSESSION VALUES ('S1','Morning','2000-01-01 09:00','2000-01-01 10:00');" &
            "INSERT INTO OPDCONSULTTYPE VALUES ('GEN','G','General');" &
            "INSERT INTO DOCSCHEDULE VALUES ('SC1','D1','H1','S1','" & BookingDay(0, "yyyy-MM-dd") & "','" & BookingDay(30, "yyyy-MM-dd") & "',15,'OPD','09:30','09:45',NULL),('SC2','D2','H1','S1','" & BookingDay(0, "yyyy-MM-dd") & "','" & BookingDay(30, "yyyy-MM-dd") & "',20,'Fracture <b>clinic</b>',NULL,NULL,'GEN');" &
            "INSERT INTO APPBOOKING (APBK_SLNO, APBK_PTNO, APBK_PTNAME, APBK_APPDATE, APBK_DOCTORCODE, MH_CODE, APBK_APPFROM, APBK_APPTO, APBK_APPARRIVALMARK, APBK_APPREMARKS, APBK_PTADDRESS, APBK_APPFROMMODULE, APBK_APPCANCEL) VALUES " &
            "(1,'PT1','JOHN SMITH','" & BookingDay(0, "yyyy-MM-dd") & "','D1','H1','" & BookingDay(0, "yyyy-MM-dd") & " 09:15','" & BookingDay(0, "yyyy-MM-dd") & " 09:15','N','Review','Kochi','PP','N'),(2,'PT2','MARY JONES','" & BookingDay(0, "yyyy-MM-dd") & "','D2','H1','" & BookingDay(0, "yyyy-MM-dd") & " 09:00','" & BookingDay(0, "yyyy-MM-dd") & " 09:00','Y',NULL,'Delhi','WP','N')," &
            "(3,'PT3','OLD CANCEL','" & BookingDay(0, "yyyy-MM-dd") & "','D1','H1','" & BookingDay(0, "yyyy-MM-dd") & " 09:45','" & BookingDay(0, "yyyy-MM-dd") & " 09:45','N',NULL,NULL,NULL,'Y');" &
            "INSERT INTO APPBOOKING (APBK_SLNO, APBK_PTNO, APBK_PTNAME, APBK_APPDATE, APBK_DOCTORCODE, MH_CODE, APBK_APPFROM, APBK_APPTO, APBK_APPREMARKS, APBK_PTADDRESS, APBK_APPSTANDBY, VSC_FOLLOWUP, ADC_TELECONSULT, ADC_CONSULTFEE) VALUES " &
            "(4,'PT4','PAT O''BRIEN','" & BookingDay(0, "yyyy-MM-dd") & "','D1','H1','" & BookingDay(0, "yyyy-MM-dd") & " 09:00','" & BookingDay(0, "yyyy-MM-dd") & " 09:00','Bring <b>scan</b>','Mg Road','N','N','N','N')," &
            "(5,'PT5','RAVI NAIR','" & BookingDay(0, "yyyy-MM-dd") & "','D1','H1','" & BookingDay(0, "yyyy-MM-dd") & " 09:00','" & BookingDay(0, "yyyy-MM-dd") & " 09:00',NULL,'Fort','Y','Y','Y','Y')," &
            "(6,'PT6','LEELA MENON','" & BookingDay(0, "yyyy-MM-dd") & "','D1','H1','" & BookingDay(0, "yyyy-MM-dd") & " 09:00','" & BookingDay(0, "yyyy-MM-dd") & " 09:00',NULL,'Kaloor','N','Y','Y','Y');" &
            "INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTC_PTTYPE) VALUES ('PT5','RAVI NAIR','VI'),('PT6','LEELA MENON','VV');" &
            "INSERT INTO APPBLOCK VALUES (7,'H1','D2',NULL,'" & BookingDay(0, "yyyy-MM-dd") & " 09:20','" & BookingDay(0, "yyyy-MM-dd") & " 09:40',NULL,NULL,'Doctor meeting');" &
            "INSERT INTO USERRIGHTS VALUES ('U1','WP','APPOINTMENT ENTRY','H1','Y','Y','Y'),('U1','WP','APPOINTMENT SLOT BLOCKING','H1','Y','Y','Y');" &
            "INSERT INTO USERSPECIALRIGHTS VALUES ('H1','nurse','OP','S','ALLOW_CANCEL_VISIT');" &
            "INSERT INTO HOSPHOLIDAY VALUES ('H1','" & BookingDay(1, "yyyy-MM-dd") & "','Founders <b>Day</b>');" &
            "INSERT INTO DOCLEAVE (DO_CODE, DO_DATE, CS_CODE, DOC_REMARKS) VALUES ('D1','" & BookingDay(2, "yyyy-MM-dd") & "','S1','Conference');")
    End Sub

    <Test>
    Public Sub DayView_BookedBlockedBreakAndFreeSlots_WithTheSummary()
        Dim html As String = Job("AppDayView&Hospital=H1&sDate=" & BookingDay(0, "dd/MM/yyyy") & "&sDoctors=D1,D2")
        ' The doctor name is title-cased, with the department description in brackets.
        StringAssert.Contains("class='DoctorHead' data-doc='D1' >Dr. Anna King (Cardiology)</div>", html)
        ' A booked slot carries mode A, the schedule code and the booking number. EditEvent is
        ' added because U1 holds entry rights in H1.
        StringAssert.Contains("<div class='AppEditSlot app WCPer  Left50 W2 EditEvent'  data-date='" & BookingDay(0, "dd/MM/yyyy") & "' data-doc='D1' data-slot='09:15' data-Sch='SC1' data-mode='A' data-app='1'", html)
        ' Booking 1 comes from module 'PP', which adds the patient-portal marker after the title.
        StringAssert.Contains("title='09:15 - PT1 - John Smith Kochi [ Review ]' > <div title='Appointment from Patient Portal'", html)
        StringAssert.Contains("<div class='AppEditSlot app WCPer  Left50 W2 NoCancel CancelVisit '", html)
        ' The block shows with mode B and the block number as data-app. UnBlockEvent appears only
        ' for users with slot-blocking rights, as the no-rights test shows.
        StringAssert.Contains("data-mode='B' data-app='7' id='divSlot" & BookingDay(0, "yyyyMMdd") & "092032' data-token='3' style='height:48px;' class='appblock WCPer  UnBlockEvent'><span class='AppTime'>09:20 AM</span> - Doctor meeting", html)
        ' The schedule's break window from SC1 is drawn as its own row instead of a free slot.
        StringAssert.Contains("<div class='blue WCPer' >09:30 AM - Break</div>", html)
        ' Free slots carry mode F and the OPD code of their schedule, taken from SC2's GEN.
        StringAssert.Contains("<div class='AppNewSlot gray WCPer  NewEvent'  data-date='" & BookingDay(0, "dd/MM/yyyy") & "' data-doc='D2' data-slot='10:00' data-Sch='SC2' data-mode='F' id='divSlot" & BookingDay(0, "yyyyMMdd") & "100052' data-token='5' data-serialno='4' data-OPDCode='GEN'>", html)
        StringAssert.Contains("<div class='SchTitleDiv'>Fracture &lt;b&gt;clinic&lt;/b&gt;</div>", html)
        ' The remarks attribute escapes only '<', while the visible text escapes both brackets.
        ' The name is title-cased to "Pat O'brien", with the apostrophe as &#39;.
        StringAssert.Contains("data-Remarks='Bring &lt;b>scan&lt;/b>' data-ptno='PT4' title='09:00 - PT4 - Pat O&#39;brien Mg Road [ Bring &lt;b>scan&lt;/b> ]' ><span class='AppTime'>09:00 AM</span> - <span class='Apptno' style='font-weight:bold;'>PT4</span> - Pat O&#39;brien [ Bring &lt;b&gt;scan&lt;/b&gt; ]</div>", html)
        ' Booking 5 is on standby, and its title omits the patient number, unlike booking 6 below.
        ' The icons follow the follow-up, teleconsult and fee flags, and patient type VI adds the
        ' vip image.
        StringAssert.Contains("title='09:00 - Ravi Nair' ><img src='Img/followup.png' border='0'   class='FollowUP'  /><img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' /><img src='Img/FullRefund.png' border='0'   style='margin-top: 5px;float:left;' class='FeeCollected' /><img src='img/vip.png' border='0' style='margin-top: 0%;float:left;' class='ImgVip' /><span class='AppTime'>", html)
        ' Patient type VV selects the vvip image and class instead.
        StringAssert.Contains("title='09:00 - PT6 - Leela Menon Kaloor' ><img src='Img/followup.png' border='0'   class='FollowUP' /><img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' /><img src='Img/FullRefund.png' border='0'  style='margin-top: 5px;float:left;' class='FeeCollected' /><img src='img/vvip.png' border='0'  style='margin-top: 0%;float:left;' class='ImgVVIP'   /><span class='AppTime'>", html)
        ' Booked counts the uncancelled bookings 1, 2, 4, 5 and 6, giving 5. Arrived counts only
        ' booking 2, marked 'Y', giving 1.
        StringAssert.Contains("Booked: <span id='spnAppBooked'>5</span> Arrived: <span id='spnAppArrived'>1</span>", html)
        ' Booking 3 is cancelled, so it is neither drawn nor counted.
        StringAssert.DoesNotContain("Old Cancel", html)
    End Sub

    <Test>
    Public Sub DayView_HolidayLeaveAndUnreadableDate()
        ' The holiday description from HOSPHOLIDAY is HTML-encoded.
        StringAssert.Contains("> Founders &lt;b&gt;Day&lt;/b&gt; </div>", Job("AppDayView&Hospital=H1&sDate=" & BookingDay(1, "dd/MM/yyyy") & "&sDoctors=D1,D2"))
        ' D1's leave row for session S1 replaces the slots with a leave panel.
        StringAssert.Contains("<div class='leavediv WCPer'  style='height:123px;width: 100%;color:black;font-weight:bold;' >Doctor on Leave</div>", Job("AppDayView&Hospital=H1&sDate=" & BookingDay(2, "dd/MM/yyyy") & "&sDoctors=D1"))
        ' A day-of-month that does not exist in that month gives No Schedule rather than an error.
        StringAssert.Contains("No Schedule", Job("AppDayView&Hospital=H1&sDate=31/02/2027&sDoctors=D1"))
    End Sub

    <Test>
    Public Sub DayView_MoreDoctorsThanThePageShows_IsPaged()
        ' Three doctors shown one per page, with page 2 requested and bShowScheduledDoctors False,
        ' so doctors without a schedule are listed too.
        Dim html As String = Job("AppDayView&Hospital=H1&sDate=" & BookingDay(0, "dd/MM/yyyy") & "&sDoctors=D1,D2,D3&nCurrentPage=2&nDisplayCount=1&bShowScheduledDoctors=False")
        ' D3 has no schedule, so its column holds only the No Schedule panel.
        StringAssert.Contains("data-doc='D3' >Dr. Carl Doe (Orthopaedics)</div>" & Environment.NewLine & "    <div class='DocDiv' id='DocDiv3'>" & Environment.NewLine & "    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:100%' id='Doc01Div'>" & Environment.NewLine & "No Schedule", html)
        StringAssert.DoesNotContain("data-doc='D1'", html)
        ' The page count written to the hidden field is 2.
        StringAssert.Contains("<input type='hidden' id='txtPageCount' value='2'/>", html)
    End Sub

    <Test>
    Public Sub DayView_UserWithoutRights_GetsNoBookingOrCancelActions()
        ' U1 has no rights rows for H2, so this view shows the effect of missing rights.
        Dim html As String = Job("AppDayView&Hospital=H2&sDate=" & BookingDay(0, "dd/MM/yyyy") & "&sDoctors=D2")
        ' Without entry rights, the free slot loses its NewEvent class and keeps the rest of its
        ' markup.
        StringAssert.Contains("<div class='AppNewSlot gray WCPer '  data-date='" & BookingDay(0, "dd/MM/yyyy") & "' data-doc='D2' data-slot='10:00'", html)
        ' D2's booked slot still renders, with class W1 and without edit or cancel classes.
        StringAssert.Contains("<div class='AppEditSlot app WCPer  Left50 W1'  data-date='" & BookingDay(0, "dd/MM/yyyy") & "' data-doc='D2' data-slot='09:00'", html)
        StringAssert.DoesNotContain("NewEvent", html)
        StringAssert.DoesNotContain("UnBlockEvent", html)
    End Sub

    <Test>
    Public Sub WeekView_BookedDayHolidayAndLeaveDay()
        ' A week view starting at day 0 for one doctor. TimeFormatCAS=24 switches the times to a
        ' 24-hour clock.
        Dim html As String = Job("AppWeekView&Hospital=H1&sDate=" & BookingDay(0, "dd/MM/yyyy") & "&sDoctors=D1&TimeFormatCAS=24")
        ' Each day's column header is the long date, formatted as "dddd, dd MMM yyyy".
        StringAssert.Contains("<div  class='DoctorHead'>" & BookingDay(0, "dddd, dd MMM yyyy") & "</div>", html)
        StringAssert.Contains("<div class=' AppEditSlot app WCPer Left50 EditEvent'  data-date='" & BookingDay(0, "dd/MM/yyyy") & "' data-doc='D1' data-slot='09:15'", html)
        StringAssert.Contains("<span class='AppTime'>09:15</span> - John Smith", html)
        ' Week-view titles join time and name with no spaces and drop the patient number.
        StringAssert.Contains("title='09:00-Ravi Nair' ><img src='Img/followup.png' border='0'   class='FollowUP' /><img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' /><img src='img/vip.png'", html)
        StringAssert.Contains("title='09:00-Leela Menon' ><img src='Img/followup.png' border='0'  class='FollowUP'  /><img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' /><img src='img/vvip.png'", html)
        StringAssert.Contains("> Founders &lt;b&gt;Day&lt;/b&gt; </div>", html)
        ' On the holiday, the day column shows the Hospital Holiday panel in place of slots.
        StringAssert.Contains(BookingDay(1, "dddd, dd MMM yyyy") & "</div>" & Environment.NewLine & "    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:87%;' id='Doc01Div'>" & Environment.NewLine & " <div style='background-color: #CA0505;color: #FFF;padding: 12px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.4em;padding-left: 7px;'> Hospital Holiday </div>", html)
        ' On the leave day, the schedule title OPD still appears above the leave panel.
        StringAssert.Contains(BookingDay(2, "dddd, dd MMM yyyy") & "</div>" & Environment.NewLine & "    <div class='DocDiv' id='DocDiv3'>" & Environment.NewLine & "<div class='SchTitleDiv'>OPD</div>" & Environment.NewLine & "<div class='leavediv WCPer'  style='height:123px;width: 98%;color:black;font-weight:bold;' >Doctor on Leave</div>", html)
        ' Day 3 has neither holiday nor leave, so it shows ordinary free slots from SC1.
        StringAssert.Contains("<div class='AppNewSlot gray WCPer NewEvent'   data-date='" & BookingDay(3, "dd/MM/yyyy") & "' data-doc='D1' data-slot='09:15'", html)
        ' The hidden txtCurDate echoes the requested start date.
        StringAssert.Contains("<input type='hidden' id='txtCurDate' value='" & BookingDay(0, "dd/MM/yyyy") & "'/>", html)
    End Sub

End Class
