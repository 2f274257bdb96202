Imports Cylaza.Mediware.CAS.Domain

Partial Class IP_IPAjaxRequest
    Inherits System.Web.UI.Page

#Region "Pick-lists"
    Private Sub IP_DoctorList(ByVal mhcode As String, ByVal searchval As String)
        ' The query is wrapped in a lambda, so the BLL object is created and the lookup runs only
        ' when WriteList invokes it. DOC_NAME is passed as the display column and also heads the
        ' column list "DOC_NAME,DO_CODE".
        WriteList(Function() New IPAdmissionBLL().GetMultiDoctor(mhcode, searchval), "InsertDoctorList", "DOC_NAME", "DOC_NAME,DO_CODE", searchval)
    End Sub

    Private Sub IP_DoctorList2(ByVal mhcode As String, ByVal searchval As String)
        ' This runs the same GetMultiDoctor query with the same columns as IP_DoctorList. Only the
        ' client function name passed to WriteList differs.
        WriteList(Function() New IPAdmissionBLL().GetMultiDoctor(mhcode, searchval), "InsertDoctorList2", "DOC_NAME", "DOC_NAME,DO_CODE", searchval)
    End Sub

    Private Sub IP_StillBirthDoctorList(ByVal mhcode As String, ByVal searchval As String)
        ' This is the third copy of the doctor query. InsertStillBirthDoctor is the only argument
        ' that sets it apart from the two lists above.
        WriteList(Function() New IPAdmissionBLL().GetMultiDoctor(mhcode, searchval), "InsertStillBirthDoctor", "DOC_NAME", "DOC_NAME,DO_CODE", searchval)
    End Sub

    Private Sub IP_GetSalutation(ByVal searchval As String)
        ' The code-list pick-lists differ only in the three-letter category passed to GetCodeList
        ' and the client function name. Every GetCodeList call in this file reads DESCR and CODE
        ' from the result.
        WriteList(Function() New IPAdmissionBLL().GetCodeList("SAL", searchval), "InsertSalutation", "DESCR", "DESCR,CODE", searchval)
    End Sub

    Private Sub IP_GetDelivery(ByVal searchval As String)
        WriteList(Function() New IPAdmissionBLL().GetCodeList("DEL", searchval), "InsertDelivery", "DESCR", "DESCR,CODE", searchval)
    End Sub

    Private Sub IP_GetDeliveryType(ByVal searchval As String)
        WriteList(Function() New IPAdmissionBLL().GetCodeList("DLT", searchval), "InsertDeliveryType", "DESCR", "DESCR,CODE", searchval)
    End Sub

    Private Sub IP_GetGravida(ByVal searchval As String)
        WriteList(Function() New IPAdmissionBLL().GetCodeList("GRA", searchval), "InsertGravida", "DESCR", "DESCR,CODE", searchval)
    End Sub

    Private Sub IP_GetPara(ByVal searchval As String)
        WriteList(Function() New IPAdmissionBLL().GetCodeList("PAR", searchval), "InsertPara", "DESCR", "DESCR,CODE", searchval)
    End Sub

    Private Sub IP_GetGender(ByVal Id As String, ByVal searchval As String)
        ' Id is passed after searchval as WriteList's extra argument, which the other code lists
        ' here do not pass.
        WriteList(Function() New IPAdmissionBLL().GetCodeList("SEX", searchval), "InsertGender", "DESCR", "DESCR,CODE", searchval, Id)
    End Sub

    Private Sub IP_GetReasonForAdmissionType2(ByVal searchval As String)
        ' The reason list adds a third column, RSN_DAYS, after the description and code.
        WriteList(Function() New IPAdmissionBLL().GetReasonForAdmissionType(searchval), "InsertReasonForAdmission2", "RSC_DESC", "RSC_DESC,RS_CODE,RSN_DAYS", searchval)
    End Sub

    Private Sub IP_StateList(ByVal sWord As String, ByVal nccode As String)
        ' nccode goes to GetCodeList as the third argument, after the search text. The ICD and NST
        ' lists pass their filter code the same way.
        WriteList(Function() New IPAdmissionBLL().GetCodeList("STA", sWord, nccode), "InsertState", "DESCR", "DESCR,CODE", sWord)
    End Sub

    Private Sub IP_GetAdmissionCategory(ByVal sWord As String)
        WriteList(Function() New IPAdmissionBLL().GetCodeList("ADC", sWord), "InsertAdmissionCategory", "DESCR", "DESCR,CODE", sWord)
    End Sub

    Private Sub IP_ICDSCategoryList(ByVal searchval As String)
        WriteList(Function() New IPAdmissionBLL().GetCodeList("ICC", searchval), "InsertICDSCategory", "DESCR", "DESCR,CODE", searchval)
    End Sub

    Private Sub IP_ICDSDescriptionList(ByVal IcCode As String, ByVal searchval As String)
        ' IcCode narrows the descriptions, so an ICD category code goes in as the third
        ' GetCodeList argument.
        WriteList(Function() New IPAdmissionBLL().GetCodeList("ICD", searchval, IcCode), "InsertICDSDescription", "DESCR", "DESCR,CODE", searchval)
    End Sub
#End Region

#Region "Rooms, beds, nursing stations and counters"
    Private Sub Ip_GetRoomTypeForBlocking(ByVal mhcode As String, ByVal searchval As String)
        ' Only the hospital code and search text carry values here, and every other GetRoomType
        ' argument is an empty string. The last argument is the shared-room-type slot that
        ' IP_GetRoomTypeBS fills.
        WriteList(Function() New IPAdmissionBLL().GetRoomType("", mhcode, "", "", "", "", searchval, ""), "InsertRoomTypeForBlocking", "RTC_DESC", "RTC_DESC,RT_CODE", searchval)
    End Sub

    Private Sub IP_AdmRoomTypes(ByVal searchval As String)
        ' Unlike Ip_GetRoomTypeForBlocking, the hospital comes from Session("HoCode") rather than
        ' a parameter, and RTN_TARIFF is added to the columns.
        WriteList(Function() New IPAdmissionBLL().GetRoomType("", Session("HoCode"), "", "", "", "", searchval, ""), "InsertAdmRoomType", "RTC_DESC", "RTC_DESC,RT_CODE,RTN_TARIFF", searchval)
    End Sub

    Private Sub IP_GetRoomType(ByVal rccode As String, ByVal mhcode As String, ByVal ptno As String, ByVal blockedstatus As String, ByVal bookedroomtype As String, ByVal nscode As String, ByVal searchval As String)
        ' The parameter order differs from GetRoomType's, so bookedroomtype goes fourth and
        ' blockedstatus fifth. The display column is RTC_DESC, while the column list starts with
        ' RTC_ALIAS.
        WriteList(Function() New IPAdmissionBLL().GetRoomType(rccode, mhcode, ptno, bookedroomtype, blockedstatus, nscode, searchval, ""), "InsertRoomType", "RTC_DESC", "RTC_ALIAS,RT_CODE", searchval)
    End Sub

    Private Sub IP_GetBedForBlocking(ByVal rtCode As String, ByVal searchval As String)
        ' The first GetBeds argument is a status letter. IP_GetBed passes "B" in its place when
        ' blockedstatus is "Y". The station and hospital filters are empty here.
        WriteList(Function() New IPBedStatusBLL().GetBeds("A", rtCode, "", "", searchval), "InsertBedForBlocking", "BDC_NO", "BDC_NO,BD_CODE", searchval)
    End Sub

    Private Sub IP_BedDetails(ByVal roomTypeCode As String, ByVal searchval As String)
        ' This is the same lookup as IP_GetBedForBlocking, with NSC_DESC added to the columns.
        WriteList(Function() New IPBedStatusBLL().GetBeds("A", roomTypeCode, "", "", searchval), "InsertBedDetails", "BDC_NO", "BDC_NO,BD_CODE,NSC_DESC", searchval)
    End Sub

    ''' <summary>The available beds, or with blockedstatus "Y" the blocked ones, of a station and room type.</summary>
    Private Sub IP_GetBed(ByVal rccode As String, ByVal nscode As String, ByVal mhcode As String, ByVal selectionstatus As String, ByVal roomcatcode As String, ByVal blockedstatus As String, ByVal searchval As String, ByVal ptno As String)
        ' Only the exact value "Y" switches the status letter to "B", so "y", "N" or an empty
        ' value all give "A". selectionstatus is forwarded as WriteList's extra argument.
        WriteList(Function() New IPBedStatusBLL().GetBeds(If(blockedstatus = "Y", "B", "A"), roomcatcode, nscode, mhcode, searchval), "InsertBed", "BDC_NO", "BDC_NO,BD_CODE", searchval, selectionstatus)
    End Sub

    Private Sub IP_GetNursingStation(ByVal mhcode As String, ByVal searchval As String)
        ' The stations are filtered by hospital through the third GetCodeList argument.
        WriteList(Function() New IPAdmissionBLL().GetCodeList("NST", searchval, mhcode), "InsertNursingStation", "DESCR", "DESCR,CODE", searchval)
    End Sub

    Private Sub LoadNursingStation(ByVal usCode As String, ByVal oucode As String, ByVal from As String, ByVal Word As String)
        ' This shares the client function InsertNursingStation with IP_GetNursingStation, but it
        ' lists stations by user and oucode through GetUserNursingStations. from is forwarded as
        ' the extra argument.
        WriteList(Function() New IPAdmissionBLL().GetUserNursingStations(usCode, oucode, Word), "InsertNursingStation", "DESCR", "DESCR,CODE", Word, from)
    End Sub

    ''' <summary>The hospital's billing counters as options of a drop-down.</summary>
    Private Sub IP_SetBLBindCounter(ByVal mhcode As String)
        Dim sb As New Text.StringBuilder
        Try
            ' Row values go straight into markup, so CODE is attribute-encoded and DESCR is
            ' HTML-encoded. An empty search text is passed, which leaves mhcode as the filter.
            For Each dr As DataRow In New IPAdmissionBLL().GetCodeList("CNT", "", mhcode).Rows
                sb.AppendLine("<option value='" & HttpUtility.HtmlAttributeEncode(dr("CODE").ToString()) & "'>" & HttpUtility.HtmlEncode(dr("DESCR").ToString()) & "</option>")
            Next
            ' All the options are written in one call after the loop. A failure partway through
            ' therefore writes nothing, and with no rows the body is empty.
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim GenFun As New GenFunction
            ' The exception is logged and not rethrown, so the caller gets an empty body.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

    ''' <summary>Switches the session to another hospital and billing counter; writes nothing.</summary>
    Private Sub IP_SetMHCodeSession(ByVal MH_Code As String, ByVal CounterCode As String, ByVal countername As String)
        ' The other handlers read these keys. IP_AdmRoomTypes and the booking room-type list take
        ' the hospital from Session("HoCode"), so switching it here changes the lists they return
        ' afterwards.
        Session("HoCode") = MH_Code
        Session("CounterCode") = CounterCode
        Session("CounterName") = countername
    End Sub
#End Region

End Class
