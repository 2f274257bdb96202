Imports System.Globalization
Imports Xunit

''' <summary>
''' Checks the HTML panels built for the in-patient list, the bed status board, the admission search
''' and the room allotment report.
''' </summary>
Public Class PanelTests
    Private Const Beds As String = "data-bedname='([^']*)'"

    <Fact>
    Public Sub InPatientListShowsEachAdmissionWithItsInfoAndTheSummary()
        ' Page_Load forwards only Filter for IP_IpList, yet the rows here change with nscode and
        ' ref.
        Dim html = Page("ReqType=IP_IpList&nscode=N1&ref=REF")
        Assert.Equal("IP1 IP2 IP3", All(html, "id='hidIpNo' runat='server' value='([^']*)'"))
        Assert.Contains("value='Mr. RAVI KUMAR'", html)
        ' An infant's age is shown in months and days and an adult's in years, each followed by
        ' the gender.
        Assert.Contains("<span style='color:orangered;'>4</span>M <span style='color:orangered;'>10</span>D / Male", html)
        Assert.Contains("<span style='color:orangered;'>34</span>Y  / Female", html)
        Assert.Contains("Y  / Transgender", html)
        Assert.Contains("<td style='width:5%'><img src='../Img/umbrella.png' title='Insured'/><img src='../Img/vip.png' title='VIP patient'/><img src='../Img/user3.png' title='Customer: ACME CORP'", html)
        Assert.Contains("title='Surgery Request'", html)
        Assert.Contains("<img src='../Img/MLC.png'", html)
        Assert.Contains("title='Patient under package'", html)
        Assert.Contains("<img src='../Img/scheme.png' title='Scheme : Silver Scheme' > <img src='../Img/vvip.png'", html)
        Assert.Contains("data-infdisptno='P001'><img id='imgalert' class='Vulnerable Contagious'", html)
        Assert.Contains("title='Todays Rounds'>(2)</td>", html)
        ' Dates are built with the invariant culture, so the dd/MM/yyyy slashes do not depend on
        ' the test machine's culture.
        Assert.Contains("data-visitno='IP1' data-ptno='P001' data-docode='D1' data-InsSlno='I1' data-Admitdate='" & Date.Today.AddDays(-3).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' data-CvSlno='CV1'", html)
        Assert.Contains("<img src='http://img.test/PatientPhoto/p1.jpg'", html)
        ' Four summary counts follow the rows; the first is 3, the number of admissions listed.
        Assert.Equal("3 1 1 1", All(html, "<div class='SummaryCount'>(\d+)</div>"))
        Assert.Contains("id='chkRefPatient' checked", html)
        ' Without ref, the reference checkbox is left unchecked.
        Assert.Contains("<input type='checkbox' id='chkRefPatient' />", Page("ReqType=IP_IpList&nscode=N1"))
        Assert.Contains("No Admission Found", Page("ReqType=IP_IpList&nscode=N3"))
        ' A row without a doctor name still shows the "Dr. " prefix.
        Assert.Contains("value='Dr. ' runat='server' id='hddcname'", Page("ReqType=IP_IpList&nscode=N2"))
    End Sub

    <Fact>
    Public Sub InPatientListKeepsDischargedPatientsForTheDischargeHours()
        ' IP4 was discharged ten days ago and is not listed. With its discharge set to two hours
        ' ago, it is listed first and the first summary count rises from 3 to 4.
        Assert.DoesNotContain("value='IP4'", Page("ReqType=IP_IpList"))
        Try
            Sql("UPDATE ipadmiss SET IPD_DISC = NOW() - INTERVAL 2 HOUR WHERE IP_NO = 'IP4'")
            Dim html = Page("ReqType=IP_IpList")
            Assert.Equal("IP4 IP5 IP1 IP2 IP3", All(html, "id='hidIpNo' runat='server' value='([^']*)'"))
            Assert.StartsWith("4 ", All(html, "<div class='SummaryCount'>(\d+)</div>"))
        Finally
            ' Puts IP4's discharge back to ten days ago, so the list returns to its three
            ' admissions.
            Sql("UPDATE ipadmiss SET IPD_DISC = NOW() - INTERVAL 10 DAY WHERE IP_NO = 'IP4'")
        End Try
    End Sub

    <Fact>
    Public Sub BedStatusBoardGroupsBedsWithTheirStatusAndSummary()
        ' Type=R groups beds under room type headers and Type=N under nursing station headers.
        ' ShowSub=Y adds a sub-header for the other grouping.
        Dim html = Page("ReqType=NS-BedStatus&NSCode=N1&Type=R&ShowSub=Y")
        Assert.Equal("Deluxe Room Deluxe Suite General Ward", All(html, "<div class='divRoomStatusHeader' title='divTableStatus\d+'>([^<]*)<"))
        Assert.Contains("<div class='divSubRoomStatusHeader' title='Nursing Station'>Ward A</div>", html)
        Assert.Equal("occupied Bystander Available Blocking Available Hold Multiple NotReady", All(html, "data-statusclass='([^']*)'"))
        Assert.Contains("id='A-101_1' data-ptno='P001' data-ptname='RAVI KUMAR'  data-ipno='IP1' data-docode='D1'", html)
        Assert.Contains("A-105 <b style='float:right; color:black'>MP</b>", html)
        Assert.Equal("3 1 0 1 0 0 3 1 1 1", All(html, "<div class='SummaryCount'>(\d+)</div>"))
        html = Page("ReqType=NS-BedStatus&NSCode=N1&Type=N&ShowSub=Y")
        Assert.Equal("Ward A", All(html, "<div class='divRoomStatusHeader' title='divTableStatus\d+'>([^<]*)<"))
        Assert.Contains("<div class='divSubRoomStatusHeader' title='Room Type'>Deluxe Suite</div>", html)
    End Sub

    ''' <summary>
    ''' Rc_Code keeps only the beds of one category. A-102 is kept under VIP, M and S, so one bed
    ''' can fall in several categories.
    ''' </summary>
    <Theory>
    <InlineData("O", "A-101")>
    <InlineData("VIP", "A-102")>
    <InlineData("M", "A-102 A-105")>
    <InlineData("H", "A-104")>
    <InlineData("N", "A-106")>
    <InlineData("S", "A-102")>
    <InlineData("A", "A-103 A-110 A-104")>
    Public Sub BedStatusFilterKeepsTheBedsOfItsCategory(ByVal category As String, ByVal bedNames As String)
        Assert.Equal(bedNames, All(Page("ReqType=NS-BedStatus&NSCode=N1&Rc_Code=" & category), Beds))
    End Sub

    <Fact>
    Public Sub BedStatusSoonAvailableReadsTheDischargeHoursAndSaysWhenNoBedMatches()
        ' On N2 the S filter keeps only B-201. On N1 the F filter matches no bed, and the board
        ' shows a not-available message instead.
        Assert.Equal("B-201", All(Page("ReqType=NS-BedStatus&NSCode=N2&Rc_Code=S"), Beds))
        Assert.Contains("Bed Status Not Avaialbe !", Page("ReqType=NS-BedStatus&NSCode=N1&Rc_Code=F"))
    End Sub

    <Fact>
    Public Sub AdmissionSearchNarrowsByEachCriterion()
        Const Rows As String = "id='ipnosearchhidden' value='(\w+)'"
        Assert.Contains("No data available in table", Page("ReqType=IP_IpListAdm"))
        ' The padded, lower-case patient number still finds P004, so the value is matched after
        ' trimming and without regard to case.
        Dim html = Page("ReqType=IP_IpListAdm&ptno=%20p004%20")
        Assert.Equal("IP4", All(html, Rows))
        Assert.Contains("<tr class='searchclick' style='color:red'>", html)
        Assert.Contains("<td class='IpTableField' style='text-align: left;'>JONES &amp; &quot;SONS&quot;</td>", html)
        Assert.Contains(Date.Today.AddDays(-20).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " 09:00:00 AM</td>", html)
        ' ptname matches part of the name regardless of case.
        Assert.Equal("IP4 IP1", All(Page("ReqType=IP_IpListAdm&ptname=kumar&MhCode=H1"), Rows))
        ' The admission date range uses the same dd/MM/yyyy form; the day before yesterday through
        ' yesterday yields IP2 and IP3.
        Assert.Equal("IP2 IP3", All(Page("ReqType=IP_IpListAdm&admfrom=" & Date.Today.AddDays(-2).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "&admto=" & Date.Today.AddDays(-1).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)), Rows))
        Assert.Equal("IP1 IP3", All(Page("ReqType=IP_IpListAdm&ChkPList=Y&dcname=smith"), Rows))
    End Sub

    <Fact>
    Public Sub RoomAllotmentReportListsTheBookingsOfThePeriod()
        ' Page_Load calls RoomAlotmnt with no arguments, yet the bookings change with fdate,
        ' tdate, docode and stat.
        Dim today = Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        Dim html = Page("ReqType=RoomAlot&fdate=" & today & "&tdate=" & today)
        ' Today's bookings are 1, 2 and 4, and each row's status option is preselected: F, A and C
        ' in turn.
        Assert.Equal("1 2 4", All(html, "class='bkslno' value='(\d+)'"))
        Assert.Equal("F A C", All(html, "<option value='(\w)' selected='selected'>"))
        Assert.Contains("<td style='width: 20%; padding-left:1%'>. </td>", html)
        Assert.Contains("<td style='width: 20%; padding-left:1%'>Dr.</td>", html)
        Assert.Contains("<td style='width: 20%; padding-left:1%'>Mr. Ravi Kumar</td>", html)
        ' Adding docode=D2 and stat=A leaves only booking 2.
        Assert.Equal("2", All(Page("ReqType=RoomAlot&fdate=" & today & "&tdate=" & today & "&docode=D2&stat=A"), "class='bkslno' value='(\d+)'"))
        ' A period with no bookings still writes the header, so the output ends right after the
        ' thead.
        html = Page("ReqType=RoomAlot&fdate=01/01/2020&tdate=01/01/2020")
        Assert.EndsWith("</tr></thead></table>", html.Trim())
    End Sub
End Class
