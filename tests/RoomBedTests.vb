Imports Xunit

''' <summary>
''' Sends queries to the inpatient AJAX page and compares the script calls or option values it
''' returns, as extracted by All; Page signs a fresh client in per query, so only the last test
''' reuses one client.
''' </summary>
Public Class RoomBedTests
    ''' <summary>
    ''' Captures the call between "javascript:" and ";", so comparing the joined result to one call
    ''' also asserts no other call was returned.
    ''' </summary>
    Private Const Calls As String = "javascript:(\w+\([^)]*\));"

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
        ' The hospital switch answers with an empty body and takes effect through this client's
        ' session cookie, so the next request lists H2's room types.
        Assert.Equal("", Ask(client, "ReqType=IP_SetMHCode&MH_Code=H2&CounterCode=CT3&countername=Branch"))
        Assert.Equal("RT9", All(Ask(client, "ReqType=GetRoomTypeIpBooking&searchval=d"), "InsertRoomType\('(\w+)'"))
    End Sub
End Class
