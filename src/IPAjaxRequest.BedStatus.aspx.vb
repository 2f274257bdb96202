' Builds the HTML for a nursing-station bed status dashboard and writes it to the response of an
' AJAX request. NS_GetBedStatus first loads hospital settings and turns an optional category code
' into an extra SQL filter. It then fetches the bed rows and the current in-patient list, and
' walks the beds grouped by RTC_DESC, emitting one clickable div per bed carrying status, patient
' data attributes and hidden patient lines. A summary panel of counts follows. Its bystander
' figure is gathered during the bed loop, so the loop must finish before the summary is written.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain


Partial Public Class IP_IPAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Nursing Station"

    ''' <summary>
    ''' NSCode selects the station whose beds are listed. RcCatCode, when not blank, narrows the
    ''' beds to one category. Output goes to Response only at the very end, so any failure before
    ''' that leaves the response empty and is only logged.
    ''' </summary>
    Private Sub NS_GetBedStatus(ByVal NSCode As String, Optional ByVal RcCatCode As String = "")
        ' Declared outside the Try so the Catch block can use it to write the log entry.
        Dim objGenFunction As New GenFunction
        Try
            Dim DtBedStatusDetails As New DataTable
            Dim objBedStatusBLL As New IPBedStatusBLL
            Dim objIPAdmissionBLL As New IPAdmissionBLL
            Dim objSettingsBLL As New SettingsBLL
            Dim objHospitalSettingsDto As New HospitalSettingsDto
            Dim strBuilder As New System.Text.StringBuilder()
            Dim DtIPDetails As New DataTable

            Dim StatusCounter As Integer
            Dim ByStanderCounter As Integer = 0
            Dim NSDesc As String = ""
            Dim subNsDesc As String = ""
            Dim StatusClass As String = ""
            Dim QryOpe As String = ""

            ' Defaults to "R" when the Type request value is missing or empty. It is passed to
            ' GetBedStatus and, when ShowSub is Y, decides whether sub-headings come from nsDesc
            ' ("R") or roomTypeDesc (anything else).
            Dim BedStatusType As String = "R"
            If Len(Request("Type")) > 0 Then
                BedStatusType = Request("Type")
            End If
            ' Settings must be loaded before the filter is built, because the "S" branch and
            ' GetIPList both read DichargeHours.
            objHospitalSettingsDto = objSettingsBLL.GetHospitalSettings()
            ' QryOpe is a fragment starting with " and", appended by GetBedStatus. "O" keeps
            ' occupied beds with at most one unreleased rmall row, and "M" keeps beds with more
            ' than one unreleased row.
            If RcCatCode.Trim.Length > 0 Then
                If RcCatCode = "O" Then
                    QryOpe = " and BED.BDC_OCCUP='" & RcCatCode & "' and (select count(bd_code) from rmall where rmall.bd_code=bed.bd_code and rmall.RMD_RELESEDATE is null)<=1"
                ElseIf RcCatCode = "VIP" Then
                    QryOpe = " and BED.BDC_VIPBED='Y'"
                ElseIf RcCatCode = "M" Then
                    QryOpe = " and (select count(bd_code) from rmall where rmall.bd_code=bed.bd_code and rmall.RMD_RELESEDATE is null)>1"
                ElseIf RcCatCode = "H" Then
                    QryOpe = " and REQ_STATUS='H' "
                ElseIf RcCatCode = "N" Then
                    QryOpe = " and BDC_OCCUP='N' "
                ElseIf RcCatCode = "S" Then ' Soon to avaialbe
                    ' "S" keeps beds that have an rmall row with Rmc_Occupby 'B' linked to an
                    ' admission whose decoded status is 'N' and whose Ipc_Mhcode matches the
                    ' session's hoCode. The closing parenthesis of the "In (Select" is supplied by
                    ' the date clause below.
                    QryOpe = " and BED.BD_CODE In (Select Rmall.Bd_Code From Rmall,Ipadmiss Where Rmall.Ip_No = Ipadmiss.Ip_No And Rmall.Rmc_Occupby = 'B' "
                    QryOpe &= " And  Decode(Nvl(Ipadmiss.Ipc_Status,'N'),'N','N',Trim(Ipadmiss.Ipc_Status),'','N') ='N' "
                    QryOpe &= " And Ipadmiss.Ipc_Mhcode = '" & Convert.ToString(System.Web.HttpContext.Current.Session("hoCode")).Replace("'", "''") & "' "
                    ' With DichargeHours 6 at 14:00, the cutoff is 08:00 today. With 0, the cutoff
                    ' is the start of today. Nvl(Ipd_Disc,Sysdate) lets admissions with no
                    ' discharge date pass. The invariant culture keeps the AM/PM text matching
                    ' Oracle's 'am' mask.
                    If objHospitalSettingsDto.DichargeHours <> 0 Then
                        QryOpe &= " And Nvl(Ipd_Disc,Sysdate) >= To_Date('" & Date.Now.AddHours(-objHospitalSettingsDto.DichargeHours).ToString("dd/MM/yyyy hh:mm:ss tt", Globalization.CultureInfo.InvariantCulture) & "', 'dd/MM/yyyy hh:mi:ss am'))  "
                    Else
                        QryOpe &= " And Nvl(Ipd_Disc,Sysdate) >= To_Date('" & Date.Now.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "', 'dd/MM/yyyy'))  "
                    End If
                Else
                    ' Any other code is taken as a BDC_OCCUP value, with single quotes doubled.
                    QryOpe = " and BED.BDC_OCCUP='" & RcCatCode.Replace("'", "''") & "'"
                End If
                DtBedStatusDetails = objBedStatusBLL.GetBedStatus(NSCode, QryOpe, "Y", BedStatusType)
            Else
                DtBedStatusDetails = objBedStatusBLL.GetBedStatus(NSCode, "", "Y", BedStatusType)
            End If
            ' Today plus one day minus one second gives 23:59:59 today. The rows feed the
            ' bystander checks, the patient data attributes and the hidden patient lines.
            DtIPDetails = objIPAdmissionBLL.GetIPList(Date.Today.AddDays(1).AddSeconds(-1), NSCode, "", objHospitalSettingsDto.DichargeHours, "", "BS")
            strBuilder.AppendLine("<div style='height:100%' id='DivDashBoardIP' class='LGShadow'>")
            strBuilder.AppendLine("<h1>Bed Status</h1>")
            strBuilder.AppendLine("<div style='padding-right:10px;' class='DivDashContainer'>")
            strBuilder.AppendLine("<input type='text' name='search' class='input_single dispNone' placeholder='Search'>")
            ' RTC_DESC must be the first sort key, because groups are opened by comparing it with
            ' the previous drawn row. With ShowSub the sub-column comes second, so each
            ' sub-heading appears once per run of equal values.
            Dim SortBy As String = ""
            If Request("ShowSub") = "Y" Then
                If BedStatusType = "R" Then
                    SortBy = "RTC_DESC,nsDesc,BDC_NO"
                Else
                    SortBy = "RTC_DESC,roomTypeDesc,BDC_NO"
                End If
            Else
                SortBy = "RTC_DESC,BDC_NO"
            End If
            ' An empty filter returns every row, ordered by SortBy.
            For Each dr As DataRow In DtBedStatusDetails.Select("", SortBy)
                ' Counts every row, including ones skipped later. It serves only to give each
                ' group div a distinct id, divTableStatusN, which its header's title points to.
                StatusCounter = StatusCounter + 1
                ' A hold request takes priority over the bed's occupancy code.
                If dr("REQ_STATUS").ToString() = "H" Then
                    StatusClass = "Hold"
                Else
                    Select Case dr("BDC_OCCUP")
                        Case "M" : StatusClass = "Multiple"
                        Case "O"
                            StatusClass = "occupied"
                            'Code for Check ByStander
                            ' An occupied bed becomes "Bystander" when any admission row on it has
                            ' Rmc_Occupby 'B'. ByStanderCounter feeds the summary panel, because
                            ' bystander is not a BDC_OCCUP value that Select could count.
                            Dim drs As DataRow() = DtIPDetails.Select("BD_CODE='" & dr("BD_CODE") & "' And Rmc_Occupby = 'B' ")
                            If drs.Count > 0 Then
                                StatusClass = "Bystander"
                                ByStanderCounter = ByStanderCounter + 1
                            End If
                            'Code for Check ByStander End
                        Case "A" : StatusClass = "Available"
                        Case "T" : StatusClass = "Discharged"
                        Case "R" : StatusClass = "Renovation"
                        Case "N" : StatusClass = "NotReady"
                        Case "F" : StatusClass = "Fumigation"
                        Case "B" : StatusClass = "Blocking"
                        ' Codes not listed above are only checked for a bystander. Otherwise
                        ' StatusClass stays empty.
                        Case Else
                            StatusClass = ""
                            Dim drs As DataRow() = DtIPDetails.Select("BD_CODE='" & dr("BD_CODE") & "' And Rmc_Occupby = 'B' ")
                            If drs.Count > 0 Then
                                StatusClass = "Bystander"
                                ByStanderCounter = ByStanderCounter + 1
                            End If

                    End Select
                End If

                ' In the "S" category only bystander beds are drawn. The check comes after
                ' classification, so a skipped bed never opens a group.
                If RcCatCode = "S" AndAlso StatusClass <> "Bystander" Then Continue For
                ' A change of RTC_DESC closes the previous group div, unless this is the first
                ' drawn row, and opens a new header and group.
                If NSDesc <> dr("RTC_DESC") Then
                    If NSDesc <> "" Then strBuilder.AppendLine("</div>")
                    ' Cleared so the first sub-heading is written again inside each new group.
                    subNsDesc = ""
                    strBuilder.AppendLine("<div class='divRoomStatusHeader' title='divTableStatus" & StatusCounter & "'>" & Server.HtmlEncode(Convert.ToString(dr("RTC_DESC"))) & "</div><div class='divRoomStatusGroup' style='display:block' id='divTableStatus" & StatusCounter & "'>")
                End If
                NSDesc = dr("RTC_DESC")
                If Request("ShowSub") = "Y" Then
                    Dim strSubNs = ""
                    Dim strSubNsTitle = ""
                    If BedStatusType = "R" Then
                        strSubNs = dr("nsDesc").ToString()
                        strSubNsTitle = "Nursing Station"
                    Else
                        strSubNs = dr("roomTypeDesc").ToString()
                        strSubNsTitle = "Room Type"
                    End If

                    ' A sub-header is written at the start of each group and then only when the
                    ' sub value changes from the previous row.
                    If subNsDesc <> strSubNs Then strBuilder.AppendLine("<div class='Clear'></div><div class='divSubRoomStatusHeader' title='" & strSubNsTitle & "'>" & Server.HtmlEncode(strSubNs) & "</div><div class='Clear'></div>")
                    If BedStatusType = "R" Then
                        subNsDesc = dr("nsDesc").ToString()
                    Else
                        subNsDesc = dr("roomTypeDesc").ToString()
                    End If
                End If


                Dim Patsex = ""
                Dim PatNo = ""
                Dim PatName = ""
                Dim IPNo = ""
                Dim DocCode = ""
                Dim AdmitDate = ""
                Dim otherInfo As String = ""
                ' For occupancy number "1", the first in-patient row on the bed supplies the sex
                ' marker and data attributes. Any other value except "0" shows "MP" instead of a
                ' sex. "0" leaves the marker blank.
                If dr("BDN_OCCNO") = "1" Then
                    Dim drs As DataRow() = DtIPDetails.Select("BD_CODE='" & dr("BD_CODE") & "'")
                    If drs.Count > 0 Then
                        Patsex = drs(0)("PTC_SEX")
                        PatNo = drs(0)("PT_NO")
                        PatName = drs(0)("PTNAME")
                        IPNo = drs(0)("IP_NO")
                        DocCode = drs(0)("DOCODE")
                        ' The admit date is carried as dd/MM/yyyy text in data-admitdate.
                        AdmitDate = objGenFunction.GetDateString(drs(0)("IPD_DATE"), "dd/MM/yyyy")
                        ' The &#13 entity puts the patient name on a second tooltip line.
                        otherInfo = "data-ptno='" & Server.HtmlEncode(PatNo) & "' data-ptname='" & Server.HtmlEncode(PatName) & "' " & " data-ipno='" & Server.HtmlEncode(IPNo) & "' data-docode='" & Server.HtmlEncode(DocCode) & "' data-admitdate='" & Server.HtmlEncode(AdmitDate) & "' " & " title='Patient ID: " & Server.HtmlEncode(PatNo) & "&#13Patient Name: " & Server.HtmlEncode(PatName) & "' "
                    End If
                ElseIf dr("BDN_OCCNO") <> "0" Then
                    Patsex = "MP"
                End If
                ' For BDC_NO "A 12" and BDN_OCCNO "1", BedId becomes "A12_1". It stays empty when
                ' BDN_OCCNO is empty. The VIP branch builds its id from the same values without
                ' removing spaces.
                Dim BedId As String = ""
                If dr("BDN_OCCNO").ToString() <> "" Then
                    BedId = dr("BDC_NO") + "_" + dr("BDN_OCCNO").ToString()
                End If
                BedId = BedId.Replace(" ", "")
                Dim BedCd As String = dr("BD_CODE")
                Dim BedCdHtml As String = Server.HtmlEncode(BedCd)
                Dim BedNoHtml As String = Server.HtmlEncode(Convert.ToString(dr("BDC_NO")))
                ' The bed code and number are first escaped as JavaScript string content, then the
                ' whole call is HTML-encoded. The browser decodes the single-quoted attribute
                ' before running the script, so the two encodings must be applied in this order.
                Dim RoomClickHtml As String = Server.HtmlEncode("roomclick(""" & System.Web.HttpUtility.JavaScriptStringEncode(BedCd) & """,""" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(dr("BDC_NO"))) & """);")
                ' VIP beds get a VIP badge before the bed number. Both branches leave the bed div
                ' open, and the block below closes it.
                If dr("BDC_VIPBED") = "Y" Then
                    strBuilder.AppendLine("<div data-statusclass='" & StatusClass & "' data-bedcode='" & BedCdHtml & "' data-bedname='" & BedNoHtml & "'    id='" & Server.HtmlEncode(Convert.ToString(dr("BDC_NO")) & "_" & Convert.ToString(dr("BDN_OCCNO"))) & "' " & IIf(dr("BDN_OCCNO") = "1", otherInfo, "") & "  class='bedno_clm " & StatusClass & "'  onclick='" & RoomClickHtml & "'>")
                    strBuilder.AppendLine("<div  class='VIP' style='display:inline-block; color: black; margin-left:-20px; border:1px solid white; margin-right:5px'>VIP</div>" & BedNoHtml & " <b style='float:right; color:black'>" & Server.HtmlEncode(Patsex) & "</b>")
                Else
                    strBuilder.AppendLine("<div data-statusclass='" & StatusClass & "' data-bedcode='" & BedCdHtml & "' data-bedname='" & BedNoHtml & "'    id='" & Server.HtmlEncode(BedId) & "' " & IIf(dr("BDN_OCCNO") = "1", otherInfo, "") & "  class='bedno_clm " & StatusClass & "'  onclick='" & RoomClickHtml & "' >" & BedNoHtml & " <b style='float:right; color:black'>" & Server.HtmlEncode(Patsex) & "</b>")
                End If

                ' Every in-patient row on the bed becomes a hidden PatDetails line inside the bed
                ' div, so a bed with two admissions carries two lines. Both branches close the bed
                ' div.
                Dim PatientInBed As New DataTable
                If DtIPDetails.Select("BD_CODE='" & dr("BD_CODE") & "'").Count > 0 Then
                    PatientInBed = DtIPDetails.Select("BD_CODE='" & dr("BD_CODE") & "'").CopyToDataTable
                    For Each drw As DataRow In PatientInBed.Rows
                        strBuilder.AppendLine("<div class='PatDetails' style='display:none' >" & Server.HtmlEncode(Convert.ToString(drw("PT_NO"))) & "   " & Server.HtmlEncode(Convert.ToString(drw("PTNAME"))) & "</div>")
                    Next
                    strBuilder.AppendLine("</div>")
                Else
                    strBuilder.AppendLine("</div>")
                End If

            Next
            ' NSDesc stays empty only when no bed was drawn; otherwise the last group is still open.
            If NSDesc = "" Then
                strBuilder.AppendLine("<div class='BedStatusEmpty'  style='color:black;margin-bottom:3px;font-size:14px;'>")
                strBuilder.AppendLine("Bed Status Not Avaialbe !")
                strBuilder.AppendLine("</div>")
            End If

            ' Closes the last group left open by the loop, then the container and dashboard divs.
            If NSDesc <> "" Then strBuilder.AppendLine("</div>")
            strBuilder.AppendLine("</div>")
            strBuilder.AppendLine("</div>")
            strBuilder.AppendLine("   <div id='DivRightSummary' class='LGShadow'>                  ")
            strBuilder.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            strBuilder.AppendLine("      <!-- Summary Values and Notes -->                               ")
            Dim SummaryCount As Integer
            ' Counts use the full DtBedStatusDetails, not just the rows drawn, so in the "S"
            ' category the tiles still count every fetched bed. "Beds Occupied" includes both 'O'
            ' and 'M', so a multiple-occupancy bed is counted here and again in the next tile.
            ' Held beds are counted under their BDC_OCCUP code.
            SummaryCount = DtBedStatusDetails.Select("[BDC_OCCUP]in ('O','M')").Count
            strBuilder.AppendLine("  <div style='height:90%; overflow-y:auto;'>   <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SummaryCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'>Beds Occupied</div>          ")
            strBuilder.AppendLine("     </div>")
            SummaryCount = DtBedStatusDetails.Select("[BDC_OCCUP]in ('M')").Count
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SummaryCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'>Multiple Occupancy</div>          ")
            strBuilder.AppendLine("     </div>")
            SummaryCount = DtBedStatusDetails.Select("[BDC_OCCUP]in ('T')").Count
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SummaryCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'>Discharged</div>          ")
            strBuilder.AppendLine("     </div>")
            SummaryCount = DtBedStatusDetails.Select("[BDC_OCCUP]in ('N')").Count
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SummaryCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'>Not Ready</div>          ")
            strBuilder.AppendLine("     </div>")

            SummaryCount = DtBedStatusDetails.Select("[BDC_OCCUP]in ('F')").Count
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SummaryCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'>Fumigation</div>          ")
            strBuilder.AppendLine("     </div>")
            SummaryCount = DtBedStatusDetails.Select("[BDC_OCCUP]in ('R')").Count
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SummaryCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'>Renovation</div>          ")
            strBuilder.AppendLine("     </div>")
            SummaryCount = DtBedStatusDetails.Select("[BDC_OCCUP]in ('A')").Count
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SummaryCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'>Available</div>          ")
            strBuilder.AppendLine("     </div>")
            SummaryCount = DtBedStatusDetails.Select("[BDC_OCCUP]in ('B')").Count
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SummaryCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'>Blocking</div>          ")
            strBuilder.AppendLine("     </div>")

            ' VIP is counted from BDC_VIPBED, independent of occupancy, so a VIP bed also appears
            ' in its status tile.
            SummaryCount = DtBedStatusDetails.Select("[BDC_VIPBED]in ('Y')").Count
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SummaryCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'>VIP</div>          ")
            strBuilder.AppendLine("     </div>")

            'Code for Check ByStander
            SummaryCount = ByStanderCounter
            ' This is the only tile whose count comes from the loop. It covers drawn and skipped
            ' beds alike, since counting happens before the "S" skip.
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SummaryCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'>Bystander</div>          ")
            ' Closes the last SummaryMain and the scrolling wrapper. The next line closes
            ' DivRightSummary.
            strBuilder.AppendLine("     </div></div>")
            strBuilder.AppendLine("     </div>")
            ' The whole fragment is written in one call, so the client receives either the
            ' complete markup or nothing.
            Response.Write(strBuilder.ToString())
        Catch ex As Exception
            ' The log entry records the method name, message and raw request URL. The exception is
            ' not rethrown, so the AJAX caller receives an empty response instead of an error.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " + ex.Message + " Exception Path : " + Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


#End Region

End Class
