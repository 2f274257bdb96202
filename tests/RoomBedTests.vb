Imports Xunit

Public Class RoomBedTests
    Private Const Calls As String = "javascript:(\w+\([^)]*\));"

    <Theory>
    <InlineData("Ip_GetRoomTypeForBlocking&MhCode=H1&searchval=deluxe", "InsertRoomTypeForBlocking('Deluxe Room','RT1') InsertRoomTypeForBlocking('Deluxe Suite','RT2')")>
    <InlineData("IP_AdmGetRoomType&searchval=deluxe", "InsertAdmRoomType('Deluxe Room','RT1','1500.000') InsertAdmRoomType('Deluxe Suite','RT2','2500.000')")>
    <InlineData("IP_GetRoomType&rcCode=RC1&MhCode=H1&searchval=del", "InsertRoomType('DLX','RT1') InsertRoomType('DST','RT2')")>
    <InlineData("IP_GetBedForBlocking&rtCode=RT1&searchval=a", "InsertBedForBlocking('A-103','B3') InsertBedForBlocking('A-109','B11') InsertBedForBlocking('A-110','B12')")>
    <InlineData("IP_BedDetails&roomTypeCode=RT1&searchval=10", "InsertBedDetails('A-103','B3','Ward A') InsertBedDetails('A-109','B11','Ward B') InsertBedDetails('A-110','B12','Ward A')")>
    <InlineData("IP_GetBed&nsCode=N1&MhCode=H1&selectionstatus=S1&roomcatcode=RT1&searchval=a", "InsertBed('A-103','B3','S1') InsertBed('A-110','B12','S1')")>
    <InlineData("IP_GetNursingStation&MhCode=H1&searchval=ward", "InsertNursingStation('Ward A','N1') InsertNursingStation('Ward B','N2')")>
    <InlineData("GetNursingStation&usCode=U1&oucode=H1&from=adm&Word=ward", "InsertNursingStation('Ward A','N1','adm') InsertNursingStation('Ward B','N2','adm')")>
    Public Sub ListAnswersTheHospitalsMatchingRoomsBedsAndStations(ByVal query As String, ByVal items As String)
        Dim html = Page("ReqType=" & query)
        Assert.Equal(items, All(html, Calls))
        Assert.Contains("<span style='color:red'>" & query.Substring(query.LastIndexOf("="c) + 1) & "</span>", html)
        Assert.Equal("", Page("ReqType=" & query.Substring(0, query.LastIndexOf("="c) + 1) & "zzz"))
    End Sub

    <Fact>
    Public Sub RoomTypesAndBedsNarrowByStationAndBlocking()
        Assert.Equal("InsertRoomType('DLX','RT1')", All(Page("ReqType=IP_GetRoomType&rcCode=RC1&MhCode=H1&nsCode=N2&searchval=del"), Calls))
        Assert.Equal("InsertBed('A-107','B7','S1')", All(Page("ReqType=IP_GetBed&nsCode=N1&MhCode=H1&selectionstatus=S1&roomcatcode=RT1&blockedstatus=Y&searchval=a"), Calls))
        Assert.Equal("InsertNursingStation('Ward A','N1','adm')", All(Page("ReqType=GetNursingStation&usCode=U2&oucode=H1&from=adm&Word=ward"), Calls))
    End Sub

    <Fact>
    Public Sub CountersOfTheHospitalAsOptions()
        Dim html = Page("ReqType=IP_SetBLCounter&MHCODE=H1")
        Assert.Equal("CT1 CT2", All(html, "<option value='(\w+)'>"))
        Assert.Contains("<option value='CT2'>Counter Two</option>", html)
    End Sub

    <Fact>
    Public Sub SwitchingTheHospitalServesTheNewHospitalsRooms()
        Dim client = SignedIn()
        Assert.Equal("", Ask(client, "ReqType=IP_SetMHCode&MH_Code=H2&CounterCode=CT3&countername=Branch"))
        Assert.Equal("RT9", All(Ask(client, "ReqType=GetRoomTypeIpBooking&searchval=d"), "InsertRoomType\('(\w+)'"))
    End Sub
End Class
