Imports NUnit.Framework

''' <summary>The token appointment day and week views of AjaxRequest.AppTokenDayView.vb and AjaxRequest.AppTokenWeekView.vb.</summary>
<TestFixture>
Public Class TokenSchedulerTests

    ''' <summary>
    ''' Runs once before the fixture's tests and rebuilds every table the views read, so rows from
    ''' earlier runs cannot change the counts asserted below. All dates come from BookingDay: day 0
    ''' is a Monday at least 30 days ahead, day 1 a Tuesday and day 6 a Sunday.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Seed()
        ' Sql sends the whole string as one command, so the truncation runs before the inserts.
        ' Seeded: D1 consults Monday, D3 has MON,TUE as non-consulting days, booking 11 and block
        ' 8 (tokens 4 to 5) on day 0, a holiday on day 1, D1's S1 leave on day 2, and bookings 12
        ' and 13 with block 9 on day 3.
        Sql("TRUNCATE PATIENT, CONSULTSESSION, DOCTOKENSETTINGS, APPBOOKING, APPBLOCK, USERRIGHTS, USERSPECIALRIGHTS, HOSPHOLIDAY, DOCLEAVE, DOCTOR, DEPARTMENT;" &
            "INSERT INTO DEPARTMENT VALUES ('CAR','Cardiology','C'),('ORT','Orthopaedics','C');" &
            "INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DP_CODE, MH_CODE, DOC_NONCON) VALUES ('D1','ANNA KING','CAR','H1','SUN'),('D2','BEN LEE','ORT','H1',NULL),('D3','CARL DOE','ORT','H1','MON,TUE');" &
            "INSERT INTO CONSULTSESSION VALUES ('S1','Morning','2000-01-01 09:00','2000-01-01 10:00'),('S2','Evening','2000-01-01 17:00','2000-01-01 18:00');" &
            "INSERT INTO DOCTOKENSETTINGS VALUES ('D1','H1','S1',6,3,10,NULL),('D1','H1','S2',2,1,NULL,NULL),('D2','H1','S1',3,1,NULL,NULL),('D3','H1','S1',2,1,NULL,NULL);" &
            "INSERT INTO APPBOOKING (APBK_SLNO, APBK_PTNO, APBK_PTNAME, APBK_APPDATE, APBK_DOCTORCODE, MH_CODE, APBK_APPFROM, APBK_APPTO, APBK_APPCONFIRM, APBK_APPREMARKS, APBK_PTADDRESS, APBK_APPTOKEN, APBK_SESSIONCODE) VALUES " &
            "(11,'PT1','JOHN SMITH','" & BookingDay(0, "yyyy-MM-dd") & "','D1','H1','" & BookingDay(0, "yyyy-MM-dd") & " 09:10','" & BookingDay(0, "yyyy-MM-dd") & " 09:10','Y','Fasting','Kochi',2,'S1'),(12,NULL,'MARY JONES','" & BookingDay(3, "yyyy-MM-dd") & "','D1','H1','" & BookingDay(3, "yyyy-MM-dd") & " 09:00','" & BookingDay(3, "yyyy-MM-dd") & " 09:00','N',NULL,NULL,1,'S1')," &
            "(13,'PT2',NULL,'" & BookingDay(3, "yyyy-MM-dd") & "','D1','H1','" & BookingDay(3, "yyyy-MM-dd") & " 09:20','" & BookingDay(3, "yyyy-MM-dd") & " 09:20','N',NULL,NULL,3,'S1');" &
            "INSERT INTO APPBLOCK VALUES (8,'H1','D1','S1','" & BookingDay(0, "yyyy-MM-dd") & " 09:30','" & BookingDay(0, "yyyy-MM-dd") & " 09:40',4,5,'Late start'),(9,'H1','D1','S1','" & BookingDay(3, "yyyy-MM-dd") & " 09:50','" & BookingDay(3, "yyyy-MM-dd") & " 09:50',6,6,'Meeting');" &
            "INSERT INTO USERRIGHTS VALUES ('U1','WP','APPOINTMENT ENTRY','H1','Y','Y','Y'),('U1','WP','APPOINTMENT SLOT BLOCKING','H1','Y','Y','Y');" &
            "INSERT INTO HOSPHOLIDAY VALUES ('H1','" & BookingDay(1, "yyyy-MM-dd") & "','Founders Day');" &
            "INSERT INTO DOCLEAVE (DO_CODE, DO_DATE, CS_CODE, DOC_REMARKS) VALUES ('D1','" & BookingDay(2, "yyyy-MM-dd") & "','S1','Conference');")
    End Sub

    <Test>
    Public Sub TokenDayView_PriorityBookedBlockedAndFreeTokens_WithoutTheNonConsultingDoctor()
        ' D3 is non-consulting on Monday, so only D1 and D2 take columns, which is why each column
        ' is 50% wide.
        Dim html As String = Job("AppToken_DayView&Hospital=H1&sDate=" & BookingDay(0, "dd/MM/yyyy") & "&sDoctors=D1,D2,D3")
        StringAssert.Contains("<div class='divDocOuter' style='width:50%'><div title='Dr. Anna King (Cardiology)' class='DoctorHead' data-doc='D1'>", html)
        ' Token 1 is free, yet it carries the priority marker.
        StringAssert.Contains("data-token='1' data-SerialNo='1'>1" & Environment.NewLine & "<div class='Priority '>P</div>", html)
        StringAssert.Contains("<div class='AppEditSlot app WCPer EditEvent'  data-date='" & BookingDay(0, "dd/MM/yyyy") & "' data-doc='D1' data-mode='A' data-session='S1' id='divSlot" & BookingDay(0, "yyyyMMdd") & "S121' data-token='2' data-app='11'", html)
        ' The title is built as token, patient number, name in title case, address and then
        ' remarks in brackets. APBK_APPCONFIRM 'Y' is what brings the confirm image.
        StringAssert.Contains("title='2 - PT1 - John Smith Kochi [ Fasting ]' ><img src='img/confirm.png' border='0'  class='Confirmed' />", html)
        ' Block 8 covers tokens 4 and 5, and the expected markup shows it as one block with its
        ' range and reason rather than two slots.
        StringAssert.Contains("data-app='8' id='divSlot" & BookingDay(0, "yyyyMMdd") & "51' data-token='4' data-totoken='5' data-session='S1' style='height:50px;text-align:center;white-space: normal;word-break: break-word;' class='appblock WCPer  UnBlockEvent'><span class='AppTime'>4 - 5</span> - Late start", html)
        ' Token 6 is still free, so it is rendered as an open slot for session S1.
        StringAssert.Contains("data-session='S1' id='divSlot" & BookingDay(0, "yyyyMMdd") & "S161' data-token='6' data-SerialNo='6'>6", html)
        StringAssert.DoesNotContain("data-doc='D3'", html)
        ' Only booking 11 falls on day 0 and it is confirmed, so Booked and Confirmed both read 1.
        StringAssert.Contains("Booked: <span id='spnAppBooked'>1</span> Arrived: <span id='spnAppArrived'>0</span> Confirmed: <span id='spnAppConfirmed'>1</span>", html)
    End Sub

    <Test>
    Public Sub TokenDayView_PagedByConsultingDoctors_AndAHoliday()
        ' With one doctor per page and D3 left out, page 1 shows D2 and no D1, and the hidden page
        ' count reads 1.
        Dim html As String = Job("AppToken_DayView&Hospital=H1&sDate=" & BookingDay(0, "dd/MM/yyyy") & "&sDoctors=D1,D2,D3&nCurrentPage=1&nDisplayCount=1")
        StringAssert.Contains("<div class='divDocOuter' style='width:100%'><div title='Dr. Ben Lee (Orthopaedics)'", html)
        StringAssert.DoesNotContain("data-doc='D1'", html)
        StringAssert.Contains("<input type='hidden' id='txtPageCount' value='1'/>", html)
        ' Day 1 is the seeded HOSPHOLIDAY row, so its name replaces the token grid.
        StringAssert.Contains("> Founders Day </div>", Job("AppToken_DayView&Hospital=H1&sDate=" & BookingDay(1, "dd/MM/yyyy") & "&sDoctors=D1"))
    End Sub

    <Test>
    Public Sub TokenWeekView_BookedDayHolidayLeaveSessionAndNonConsultingDay()
        ' The week runs from day 0 to day 6 for D1 alone.
        Dim html As String = Job("AppToken_WeekView&Hospital=H1&sDate=" & BookingDay(0, "dd/MM/yyyy") & "&sDoctors=D1")
        ' Booking 11 shows up again here, but its slot id ends S120 where the day view's ends
        ' S121.
        StringAssert.Contains("<div class='AppEditSlot app WCPer EditEvent'  data-date='" & BookingDay(0, "dd/MM/yyyy") & "' data-doc='D1' data-mode='A' data-session='S1' id='divSlot" & BookingDay(0, "yyyyMMdd") & "S120' data-token='2' data-app='11'", html)
        ' On day 1, the holiday, only the grey day block follows the date heading.
        StringAssert.Contains(BookingDay(1, "dddd, dd MMM yyyy") & "</div>" & Environment.NewLine & "    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:87%;' id='Doc01Div'>", html)
        ' The DOCLEAVE row names session S1 only, so the leave notice appears under Morning.
        StringAssert.Contains("title='Morning'>Morning</div>" & Environment.NewLine & "    <div class='DocDiv AppNewSlot leavediv WCPer' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:97%;color:black;font-size:15px;font-weight:bold;height:35px;' id='Doc01Div'>" & Environment.NewLine & "Doctor on Leave", html)
        ' On day 2, session S2 is untouched by the leave and still offers free slots (mode F),
        ' while S1 offers none.
        StringAssert.Contains("data-date='" & BookingDay(2, "dd/MM/yyyy") & "' data-doc='D1' data-mode='F' data-session='S2'", html)
        StringAssert.DoesNotContain("data-date='" & BookingDay(2, "dd/MM/yyyy") & "' data-doc='D1' data-mode='F' data-session='S1'", html)
        ' Day 6 is Sunday, D1's DOC_NONCON day, and the text expected there is the
        ' no-token-settings message.
        StringAssert.Contains("<div  class='DoctorHead'>" & BookingDay(6, "dddd, dd MMM yyyy") & "</div>" & Environment.NewLine & "    <div class='DocDiv' id='DocDiv7'>" & Environment.NewLine & "<div class='WCPer' style='height:35px;float:left;'>&nbsp;</div>" & Environment.NewLine &
            "    <div class='DocDiv' style='text-align: center;width: 100%;height: 467px;background-color: rgba(250, 248, 207, 0.619608);white-space: normal;padding: 8px;' id='Doc01Div'>" & Environment.NewLine & "No Token Settings found for this Doctor.", html)
        ' Bookings 11, 12 and 13 all fall between day 0 and day 6, which gives Booked 3.
        StringAssert.Contains("data-from='" & BookingDay(0, "dd/MM/yyyy") & "' data-to='" & BookingDay(6, "dd/MM/yyyy") & "'>Booked: <span id='spnAppBooked'>3</span>", html)
        ' Block 9 covers only token 6 on day 3 and is shown in mode B.
        StringAssert.Contains("data-date='" & BookingDay(3, "dd/MM/yyyy") & "' data-slot='6' data-mode='B' data-app='9' id='divSlot" & BookingDay(3, "yyyyMMdd") & "6'", html)
        ' Booking 13 has a null patient name, yet it is still rendered.
        StringAssert.Contains("data-app='13'", html)
    End Sub

End Class
