Imports Xunit

''' <summary>
''' Checks the pick lists each ReqType writes: the JavaScript call behind each item, the typed text
''' highlighted in red, and an empty body when nothing matches.
''' </summary>
Public Class PickListTests
    ''' <summary>
    ''' Captures each javascript: call with its arguments, so one string checks both which items
    ''' come back and their order.
    ''' </summary>
    Private Const Calls As String = "javascript:(\w+\([^)]*\));"

    <Fact>
    Public Sub CustomersOfTheSessionHospital()
        ' Customer C1 carries flag Y and C2 carries flag N; the matched part of each name is
        ' wrapped in a red span.
        Dim html = Page("ReqType=GetCustomermulti&Word=acme")
        Assert.Equal("InsertCustomer('ACME CORP','C1','Y') InsertCustomer('ACME TRADERS','C2','N')", All(html, Calls))
        Assert.Contains("<span style='color:red'>ACME</span> CORP", html)
        html = Page("ReqType=GetCustomermulti&Word=jones")
        ' In the call, the name keeps its HTML entities and each quote entity gains a backslash;
        ' the link text shows the same entities without it.
        Assert.Equal("InsertCustomer('JONES &amp; \&quot;SONS\&quot;','C4','N')", All(html, Calls))
        Assert.Contains("<span style='color:red'>JONES</span> &amp; &quot;SONS&quot;</a>", html)
        ' With CustCode and ctrlId given, only C2 comes back, and ctrlId becomes the second
        ' argument of the call.
        Assert.Equal("InsertCustomer('ACME TRADERS','txtCus','C2','N')", All(Page("ReqType=GetCustomermulti&Word=acme&CustCode=C2&ctrlId=txtCus"), Calls))
        ' A word matching no customer gives an empty body.
        Assert.Equal("", Page("ReqType=GetCustomermulti&Word=zzz"))
    End Sub

    <Fact>
    Public Sub RoomTypesForBookingOfTheSessionHospital()
        ' All three room types come back for "dlx", and the DLX code is highlighted inside a
        ' nested span.
        Dim html = Page("ReqType=GetRoomTypeIpBooking&searchval=dlx")
        Assert.Equal("InsertRoomType('RT1','Deluxe Room','DLX') InsertRoomType('RT2','Deluxe Suite','DST') InsertRoomType('RT3','General Ward','GEN')", All(html, "onclick=""javascript:(\w+\([^)]*\));"))
        Assert.Contains("<span><span style='color:red'>DLX</span></span>", html)
    End Sub

    <Fact>
    Public Sub RoomTypesForBystanderAndSharedRooms()
        Const Query As String = "ReqType=IP_GetRoomTypeBS&rcCode=RC1&MhCode=H1&searchval=del&Word=del"
        ' Page_Load fixes three empty arguments for this type. Mode=ByStandRoomType renames the
        ' call, and SharedRoomType=Y with bookedroomtype RT2 leaves only RT2.
        Assert.Equal("InsertRoomType('DLX','RT1') InsertRoomType('DST','RT2')", All(Page(Query), "onclick=""javascript:(\w+\([^)]*\));"))
        Assert.Equal("InsertByStandRoomType('DLX','RT1') InsertByStandRoomType('DST','RT2')", All(Page(Query & "&Mode=ByStandRoomType"), "onclick=""javascript:(\w+\([^)]*\));"))
        Assert.Equal("InsertRoomType('DST','RT2')", All(Page(Query & "&SharedRoomType=Y&bookedroomtype=RT2"), "onclick=""javascript:(\w+\([^)]*\));"))
    End Sub

    <Fact>
    Public Sub DoctorsOfTheHospitalForEachField()
        ' IP_GetDoctor and IP_GetAssignedDoctor reach the same handler; passing txtInput switches
        ' the call to InsertAssignedDoctor.
        Assert.Equal("InsertDoctor('JOHN SMITH','D1') InsertDoctor('JOHNNY WALKER','D2')", All(Page("ReqType=IP_GetDoctor&MhCode=H1&searchval=john"), Calls))
        Assert.Equal("InsertAssignedDoctor('JOHN SMITH','D1') InsertAssignedDoctor('JOHNNY WALKER','D2')", All(Page("ReqType=IP_GetAssignedDoctor&MhCode=H1&searchval=john&txtInput=txtAssignedDoctor"), Calls))
        ' IP_GetSearchDoctor answers with InsertSearchDoctor, and "walk" matches only JOHNNY
        ' WALKER.
        Assert.Equal("InsertSearchDoctor('JOHNNY WALKER','D2')", All(Page("ReqType=IP_GetSearchDoctor&MhCode=H1&searchval=walk"), Calls))
        Assert.Equal("InsertDoctor('PETER O\u0027NEIL','D4')", All(Page("ReqType=IP_GetDoctor&MhCode=H1&searchval=neil"), Calls))
        Assert.Equal("InsertAssignedDoctor('PETER O\u0027NEIL','D4')", All(Page("ReqType=IP_GetAssignedDoctor&MhCode=H1&searchval=neil&txtInput=txtAssignedDoctor"), Calls))
        Assert.Equal("InsertSearchDoctor('PETER O\u0027NEIL','D4')", All(Page("ReqType=IP_GetSearchDoctor&MhCode=H1&searchval=neil"), Calls))
        ' Each entry is "ReqType:function"; the three lists answer the same query with calls under
        ' different names.
        For Each list In {"IP_DoctorList:InsertDoctorList", "IP_DoctorList2:InsertDoctorList2", "IP_StillBirthDoctorList:InsertStillBirthDoctor"}
            Dim parts = list.Split(":"c)
            Dim html = Page("ReqType=" & parts(0) & "&MhCode=H1&searchval=john")
            Assert.Equal(parts(1) & "('JOHN SMITH','D1') " & parts(1) & "('JOHNNY WALKER','D2')", All(html, Calls))
            ' Only the typed part of a name is red, here JOHN inside JOHNNY WALKER.
            Assert.Contains("<span style='color:red'>JOHN</span>NY WALKER", html)
            ' For each of these lists, "zzz" matches no doctor and the body is empty.
            Assert.Equal("", Page("ReqType=" & parts(0) & "&MhCode=H1&searchval=zzz"))
        Next
    End Sub

    ''' <summary>
    ''' Every query ends with the typed text as its last value, and in each row the expected items
    ''' run in alphabetical order of their displayed name. Amounts such as '30000.000' carry three
    ''' places from H1's setting of '3'. IP_GetGender repeats the Id as a third argument, with its
    ''' apostrophe escaped.
    ''' </summary>
    <Theory>
    <InlineData("IP_GetEncounterEndStartType&Type=S&Emergency=N&searchval=adm", "InsertEncounterType('Admission Start','E1','S') InsertEncounterType('Admission Stay','E3','S')")>
    <InlineData("IP_GetAdmissionType&searchval=e", "InsertAdmissionType('Elective','A2') InsertAdmissionType('Emergency','A1')")>
    <InlineData("IP_GetReasonForAdmissionType&searchval=fev", "InsertReasonForAdmission('Fever and cough','RS2','3') InsertReasonForAdmission('Fever observation','RS1','2')")>
    <InlineData("IP_GetReasonForAdmissionType&searchval=mother", "InsertReasonForAdmission('Mother\u0027s request','RS4','1')")>
    <InlineData("IP_RelationsList&sWord=father", "InsertSpouceRelation('R1','Father') InsertSpouceRelation('R2','Grandfather')")>
    <InlineData("IP_GetPackage&Rccode=RC1&Rtcode=RT1&Sccode=SC1&sWord=knee", "InsertPackage('Knee Scope Package','PK2','30000.000','30000.000','2') InsertPackage('Knee Surgery Package','PK1','45000.000','50000.000','3')")>
    <InlineData("GetScheme&sWord=scheme", "InsertPtScheme('SC1','Gold Scheme') InsertPtScheme('SC2','Silver Scheme')")>
    <InlineData("Getidproof&searchval=pass", "InsertID('ID2','Pass Book') InsertID('ID1','Passport')")>
    <InlineData("IP_Description&searchval=ta", "InsertDescription('Taxi fare','P1')")>
    <InlineData("getprocategory&searchval=surgery", "Insertcategory('Surgery Major','PC2') Insertcategory('Surgery Minor','PC1')")>
    <InlineData("IP_GetSalutation&searchval=m", "InsertSalutation('Master','S3') InsertSalutation('Mr.','S1') InsertSalutation('Mrs.','S2')")>
    <InlineData("IP_GetDelivery&searchval=delivery", "InsertDelivery('Caesarean Delivery','DL2') InsertDelivery('Normal Delivery','DL1')")>
    <InlineData("IP_GetDeliveryType&searchval=birth", "InsertDeliveryType('Single Birth','DT1') InsertDeliveryType('Twin Birth','DT2')")>
    <InlineData("IP_GetGravida&searchval=gravida", "InsertGravida('Gravida 1','G1') InsertGravida('Gravida 2','G2')")>
    <InlineData("IP_GetPara&searchval=para", "InsertPara('Para 1','PA1') InsertPara('Para 2','PA2')")>
    <InlineData("IP_GetGender&Id=ctl'1&searchval=ale", "InsertGender('Female','F','ctl\u00271') InsertGender('Male','M','ctl\u00271')")>
    <InlineData("IP_GetReasonForAdmissionType2&searchval=fever", "InsertReasonForAdmission2('Fever and cough','RS2','3') InsertReasonForAdmission2('Fever observation','RS1','2')")>
    <InlineData("IP_GetState&nccode=IN&sWord=ka", "InsertState('Karnataka','ST1') InsertState('Kashmir','ST2')")>
    <InlineData("IP_GetAdmissionCategory&sWord=category", "InsertAdmissionCategory('General Category','AC1') InsertAdmissionCategory('Private Category','AC2')")>
    <InlineData("IP_ICDSCategory&searchval=diseases", "InsertICDSCategory('Infectious diseases','IC1') InsertICDSCategory('Neoplasm diseases','IC2')")>
    <InlineData("IP_ICDSDescription&IcCode=IC1&searchval=cholera", "InsertICDSDescription('Cholera classical','A00') InsertICDSDescription('Cholera eltor','A01')")>
    <InlineData("Ip_GetRoomTypeForBlocking&MhCode=H1&searchval=deluxe", "InsertRoomTypeForBlocking('Deluxe Room','RT1') InsertRoomTypeForBlocking('Deluxe Suite','RT2')")>
    <InlineData("IP_AdmGetRoomType&searchval=deluxe", "InsertAdmRoomType('Deluxe Room','RT1','1500.000') InsertAdmRoomType('Deluxe Suite','RT2','2500.000')")>
    <InlineData("IP_GetRoomType&rcCode=RC1&MhCode=H1&searchval=del", "InsertRoomType('DLX','RT1') InsertRoomType('DST','RT2')")>
    <InlineData("IP_GetBedForBlocking&rtCode=RT1&searchval=a", "InsertBedForBlocking('A-103','B3') InsertBedForBlocking('A-109','B11') InsertBedForBlocking('A-110','B12')")>
    <InlineData("IP_BedDetails&roomTypeCode=RT1&searchval=10", "InsertBedDetails('A-103','B3','Ward A') InsertBedDetails('A-109','B11','Ward B') InsertBedDetails('A-110','B12','Ward A')")>
    <InlineData("IP_GetBed&nsCode=N1&MhCode=H1&selectionstatus=S1&roomcatcode=RT1&searchval=a", "InsertBed('A-103','B3','S1') InsertBed('A-110','B12','S1')")>
    <InlineData("IP_GetNursingStation&MhCode=H1&searchval=ward", "InsertNursingStation('Ward A','N1') InsertNursingStation('Ward B','N2')")>
    <InlineData("GetNursingStation&usCode=U1&oucode=H1&from=adm&Word=ward", "InsertNursingStation('Ward A','N1','adm') InsertNursingStation('Ward B','N2','adm')")>
    Public Sub ListAnswersTheMatchingItemsInRedAndNothingForNoMatch(ByVal query As String, ByVal items As String)
        Dim html = Page("ReqType=" & query)
        Assert.Equal(items, All(html, Calls))
        ' Takes the text after the last "=", for example "ka" from
        ' "IP_GetState&nccode=IN&sWord=ka".
        Dim typed = query.Substring(query.LastIndexOf("="c) + 1)
        ' The comparison ignores case, since the highlight can show the typed text in capitals, as
        ' DLX does for "dlx".
        Assert.Contains("<span style='color:red'>" & typed & "</span>", html, StringComparison.OrdinalIgnoreCase)
        If Not query.StartsWith("IP_GetAdmissionType") Then
            ' Replaces only the typed text with "zzz" and keeps the other parameters, giving for
            ' example "...&sWord=zzz".
            Assert.Equal("", Page("ReqType=" & query.Substring(0, query.LastIndexOf("="c) + 1) & "zzz"))
        End If
    End Sub

    <Fact>
    Public Sub ExchangeRatesHighlightTheTypedText()
        ' Both AUD and USD match "dollar". The pattern captures each currency code, and the link
        ' text keeps the match highlighted in capitals.
        Dim html = Page("ReqType=GetExchangeRate&searchval=dollar")
        Assert.Equal("AUD USD", All(html, "onclick=""javascript:InsertCurrency\('(\w+)'.*?</a>"))
        Assert.Contains("US <span style='color:red'>DOLLAR</span></a>", html)
        ' A word with no match gives a fixed red not-found message rather than an empty body.
        Assert.Equal("<span style='color:red'>Batch Not Found<span>", Page("ReqType=GetExchangeRate&searchval=yen"))
    End Sub
End Class
