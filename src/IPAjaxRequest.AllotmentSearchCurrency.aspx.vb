Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports System.Web.HttpServerUtility
Imports System.Globalization
Imports System.Web.Configuration
Imports System.Text

Partial Class IP_IPAjaxRequest
    Inherits System.Web.UI.Page
#Region "Functions"
    ''' <summary>
    ''' Writes an HTML room-allotment report straight to the response. Booking rows come from
    ''' RoomAllotmentBLL.GetData, filtered by the doctor code, date range and status sent in the
    ''' request. An empty result still produces the same table id with headers only, so client code
    ''' that looks up rptRoomAltTable finds it in both cases.
    ''' </summary>
    Public Sub RoomAlotmnt()
        Dim ds As New DataTable
        Dim sb As New System.Text.StringBuilder
        Dim fromdate, todate As DateTime
        Dim objalloted As New RoomAllotmentBLL

        Dim objGF As New GenFunction
        Try
            ' Both request dates are read with the dd/MM/yyyy pattern, so the client must send
            ' day-first dates for the range passed to GetData.
            objGF.ConvertToDate(Request("fdate"), fromdate, "dd/MM/yyyy")
            objGF.ConvertToDate(Request("tdate"), todate, "dd/MM/yyyy")
            ds = objalloted.GetData(Request("docode"), fromdate, todate, Request("stat"))
            If ds.Rows.Count > 0 Then

                ''Table head start
                sb.AppendLine("<table class='CommonTable dataTable' id='rptRoomAltTable' align='center' cellpadding='5' cellspacing='0' style='width:100%'><thead>")
                sb.AppendLine(" <tr>")


                ' The seven header cells match the seven cells written for each booking row below.
                ' Adding a column means changing both places, and the empty-result header as well.
                sb.AppendLine("<th width='10%' style='padding-left:1%'>Room Type</th>")
                sb.AppendLine("<th width='20%' style='padding-left:1%'>Patient ID</th>")
                sb.AppendLine("<th width='20%' style='padding-left:1%'>Name</th>")
                sb.AppendLine("<th width='10%' style='padding-left:1%'>Booked Date</th>")
                sb.AppendLine("<th width='10%' style='padding-left:1%'>Booking Date</th>")
                sb.AppendLine("<th width='20%' style='padding-left:1%'>Doctor</th>")
                sb.AppendLine("<th width='20%' style='padding-left:1%'>Status</th>")
                sb.AppendLine("</tr></thead><tbody>")

                '''Table Head end
                For Each dr As DataRow In ds.Rows
                    ''rptRoomAltTable
                    sb.AppendLine("<tr>")

                    sb.AppendLine(" <td style='width: 10%; padding-left:1%'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(dr("RTC_DESC").ToString()), "", dr("RTC_DESC"))) & "</td>")
                    sb.AppendLine(" <td style='width: 20%; padding-left:1%'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(dr("PT_NO").ToString()), "", dr("PT_NO"))) & "</td>")
                    ''Issue id=3028
                    sb.AppendLine(" <td style='width: 20%; padding-left:1%'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(dr("sacalias").ToString()), "", dr("sacalias").ToString().Replace(".", "")) & ". " & If(IsDBNull(dr("PTC_PTNAME")), "", StrConv(dr("PTC_PTNAME"), vbProperCase))) & "</td>")
                    ' CDate runs on the raw column value, so a null booking date throws. The Catch
                    ' below then logs it, and nothing is written, because the only Response.Write
                    ' comes after the loop.
                    sb.AppendLine(" <td style='width: 10%; padding-left:1%'>" & CDate(dr("BKD_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</td>")
                    sb.AppendLine(" <td style='width: 10%; padding-left:1%'>" & CDate(dr("BKD_BOOKING")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</td>")
                    ' The "Dr." prefix is literal text. A null DOC_NAME still shows "Dr." with
                    ' nothing after it.
                    sb.AppendLine(" <td style='width: 20%; padding-left:1%'>Dr." & HttpUtility.HtmlEncode(If(IsDBNull(dr("DOC_NAME")), "", StrConv(dr("DOC_NAME"), vbProperCase))) & "</td>")
                    ' The hidden bkslno input carries the row's BK_SLNO in the same cell as the
                    ' status select, so the two can be read together from one cell.
                    sb.AppendLine(" <td style='width: 20%; padding-left:1%'><input type='hidden' runat='server' class='bkslno' value='" & dr("BK_SLNO") & "'/>")
                    If dr("BKC_CANCEL") <> "C" Then
                        sb.AppendLine(" <select id='Rptstatusselect' class='statRpt' runat='server' style='width:110px' >")
                    Else
                        sb.AppendLine(" <select  id='Rptstatusselect' class='statRpt' runat='server' style='width:110px' >")
                    End If
                    ' Each option is marked selected only when BKC_CANCEL equals its code. For a
                    ' code other than F, A or C, none is selected, and the browser shows the first
                    ' option, Carry Forward.
                    If dr("BKC_CANCEL") = "F" Then
                        sb.AppendLine("  <option value='F' selected='selected'>Carry Forward</option>")
                    Else
                        sb.AppendLine("  <option value='F'>Carry Forward</option>")
                    End If
                    If dr("BKC_CANCEL") = "A" Then
                        sb.AppendLine("  <option value='A' selected='selected'>Allotted</option>")
                    Else
                        sb.AppendLine("  <option value='A'>Allotted</option>")
                    End If
                    If dr("BKC_CANCEL") = "C" Then
                        sb.AppendLine("  <option value='C' selected='selected'>Cancelled</option>")
                    Else
                        sb.AppendLine("  <option value='C'>Cancelled</option>")
                    End If
                    sb.AppendLine("  </select></td>")
                    sb.AppendLine("</tr>")
                Next
                sb.AppendLine("</tbody></table>")
                ' The divstat hidden input is appended only when there are rows. The empty-result
                ' branch leaves it out.
                sb.AppendLine("<input type='hidden' runat='server' id='divstat' value='0'/>")
            Else

                ' This is the header-only table for an empty result. It is closed right after
                ' thead, with no tbody.
                sb.AppendLine("<table class='CommonTable dataTable' id='rptRoomAltTable' align='center' cellpadding='5' cellspacing='0' style='width:100%'><thead>")
                sb.AppendLine(" <tr>")


                sb.AppendLine("<th width='10%' style='padding-left:1%'>Room Type</th>")
                sb.AppendLine("<th width='20%' style='padding-left:1%'>Patient ID</th>")
                sb.AppendLine("<th width='20%' style='padding-left:1%'>Name</th>")
                sb.AppendLine("<th width='10%' style='padding-left:1%'>Booked Date</th>")
                sb.AppendLine("<th width='10%' style='padding-left:1%'>Booking Date</th>")
                sb.AppendLine("<th width='20%' style='padding-left:1%'>Doctor</th>")
                sb.AppendLine("<th width='20%' style='padding-left:1%'>Status</th>")
                sb.AppendLine("</tr></thead></table>")
            End If
            ' The markup is built fully in memory and written once, so a failure part-way leaves
            ' the response empty rather than half-written.
            Response.Write(sb.ToString())
        Catch ex As Exception

            ' The method name, message and raw URL are logged, and the exception is not rethrown.
            objGF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the in-patient search list for admissions. When every filter except ChkPList is
    ''' empty, it writes a placeholder table without querying. Otherwise it queries GetIPListSearch
    ''' and writes one clickable row per admission, followed by a legend.
    ''' </summary>
    Private Sub GetIp_ListForAdmission(ByVal ptno As String, ByVal ChkPList As String, ByVal dcname As String, ByVal cusname As String, ByVal insname As String, ByVal ptname As String, ByVal phn As String, ByVal admfrom As String, ByVal admto As String, ByVal mhcode As String)
        Dim objGF As New GenFunction
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Dim objadm As New IPAdmissionBLL
        Dim listAdmFrom, listAdmTo As DateTime
        Dim count = 0
        ' Both dates are converted before the branch, even when the placeholder path ignores them.
        ' They are only used by the search call.
        objGF.ConvertToDate(admfrom, listAdmFrom, "dd/MM/yyyy")
        objGF.ConvertToDate(admto, listAdmTo, "dd/MM/yyyy")
        ' ChkPList is not part of this emptiness test, so a request that sets only ChkPList still
        ' gets the placeholder table.
        If ptname = "" And ptno = "" And dcname = "" And cusname = "" And insname = "" And phn = "" And admfrom = "" And admto = "" And mhcode = "" Then

            Try

                sb.AppendLine("<div id='DivDashBoardIP'  style='width:100%;'>")
                sb.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;'>")
                ' The placeholder uses the id tblIpList1, while the search result uses tblIpList.
                ' Client code can therefore tell the two apart.
                sb.AppendLine("    <table   border='0' cellspacing='0' cellpadding='0' style='padding:0px;width:100%';  class='CommonTable' id='tblIpList1'>")
                sb.AppendLine("    <thead>")
                sb.AppendLine("      <tr>")
                sb.AppendLine("        <th align='center'>Sl#</th>")
                sb.AppendLine("        <th align='center'>Admit Date</th>")
                sb.AppendLine("        <th align='center'>IP#</th>")
                sb.AppendLine("        <th style='text-align: left;'>Patient ID</th>")
                sb.AppendLine("        <th style='text-align: left;'>Patient Name </th>")
                sb.AppendLine("         <th style='text-align: left;'>Doctor</th>")
                sb.AppendLine("        <th style='text-align: left;'>Insurance</th>")
                sb.AppendLine("        <th style='text-align: left;'>Customer</th>")
                sb.AppendLine("      </tr>")
                sb.AppendLine("     </thead>")
                sb.AppendLine("     <tbody>")
                ''---------------------------------------Nodata Entry start----------------------------------------------
                sb.AppendLine("<tr>")
                ' One text cell plus seven empty cells make eight cells, matching the eight
                ' headers, so the row lines up with the header columns.
                sb.AppendLine("<td  >No data available in table</td>")

                sb.AppendLine("<td ></td>")
                sb.AppendLine("<td></td>")

                sb.AppendLine("<td ></td>")
                sb.AppendLine("<td ></td>")
                sb.AppendLine("<td ></td>")
                sb.AppendLine("<td ></td>")
                sb.AppendLine("<td ></td>")

                sb.AppendLine("</tr>")
                '''-------------------------------------Nodata entry end----------------------------------------------------
                sb.AppendLine("        </tbody>")
                sb.AppendLine("</table>")
                sb.AppendLine("    </div>")
                sb.AppendLine(" </div>")
                Response.Write(sb.ToString())

            Catch ex As Exception
                objGF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            End Try
        Else
            Dim convertedptno As String = ""
            ' The patient number is converted through PatientNumberConvert only when one was
            ' entered. Otherwise an empty string reaches the search.
            If ptno <> "" Then
                Dim objpt As New PatientBLL
                convertedptno = objpt.PatientNumberConvert(ptno)
            End If
            ' This query runs before the Try, so an exception from it is not logged here and
            ' passes to the caller.
            dt = objadm.GetIPListSearch(convertedptno, ChkPList, dcname, cusname, insname, ptname, phn, listAdmFrom, listAdmTo, mhcode)

            Try

                sb.AppendLine("<div id='DivDashBoardIP'  style='width:100%; height:450px'>")
                sb.AppendLine("   	<div id='DivInPatListPending' style='width: 100%;'>")
                sb.AppendLine("    <table width='99.5%'  border='0' cellspacing='0' cellpadding='0' style='padding:0px'  class='CommonTable' id='tblIpList'>")
                sb.AppendLine("    <thead>")
                sb.AppendLine("      <tr>")

                sb.AppendLine("        <th style='text-align: left;'>Sl#</th>")
                sb.AppendLine("        <th style='text-align: left;'>Admit Date</th>")
                sb.AppendLine("        <th style='text-align: left;'>IP#</th>")
                sb.AppendLine("        <th style='text-align: left;'>Patient ID</th>")
                sb.AppendLine("        <th style='text-align: left;'>Patient Name </th>")
                sb.AppendLine("         <th style='text-align: left;'>Doctor</th>")
                sb.AppendLine("        <th style='text-align: left;'>Insurance</th>")
                sb.AppendLine("        <th style='text-align: left;'>Customer</th>")
                sb.AppendLine("      </tr>")
                sb.AppendLine("     </thead>")
                sb.AppendLine("     <tbody>")

                ' count numbers the rows from 1 for the Sl# column, in the order GetIPListSearch
                ' returns them.
                count = 0

                For Each dr As DataRow In dt.Rows
                    count = count + 1

                    ' Rows with IPC_STATUS "R" are coloured red. The legend written after the
                    ' table explains red as a discharge entry.
                    If dr("IPC_STATUS").ToString() = "R" Then
                        sb.AppendLine("<tr class='searchclick' style='color:red'>")
                    Else
                        sb.AppendLine("<tr class='searchclick'>")
                    End If

                    ' The first cell holds hidden inputs with the row's IP number, doctor code,
                    ' admission date and patient number next to the serial number, so the row's
                    ' values can be read from the row itself.
                    sb.AppendLine("<td style='text-align: left;'>" & count & " <input type='hidden' runat='server' id='ipnosearchhidden' value='" & HttpUtility.HtmlEncode(dr("IP_NO")) & "' /><input type='hidden' runat='server' id='docodesearchhidden' value='" & HttpUtility.HtmlEncode(dr("DO_CODE")) & "' /><input type='hidden' runat='server' id='admdatesearchhidden' value='" & dr("IPD_DATE") & "' /><input type='hidden' runat='server' id='ptnosearchhidden' value='" & HttpUtility.HtmlEncode(dr("PT_NO")) & "' /> </td>")
                    ' The admission time is shown on a 12-hour clock with AM/PM through
                    ' GetDateString.
                    sb.AppendLine("<td style='text-align: left;'>" & objGF.GetDateString(CDate(dr("IPD_DATE")), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                    sb.AppendLine("<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr("IP_NO")) & "</td>")
                    sb.AppendLine("<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr("PT_NO")) & "</td>")
                    ''Issue id=3028
                    sb.AppendLine("<td class='IpTableField' style='text-align: left; '>" & HttpUtility.HtmlEncode(dr("SACALIAS").ToString().Replace(".", "") & "." & StrConv(dr("PTC_PTNAME"), vbProperCase)) & " </td>")
                    sb.AppendLine("<td class='IpTableField' style='text-align: left; '>Dr." & HttpUtility.HtmlEncode(StrConv(dr("DOC_NAME"), vbProperCase)) & "</td>")
                    sb.AppendLine("<td class='IpTableField' style='text-align: left; '>" & HttpUtility.HtmlEncode(dr("INC_DESC")) & "</td>")
                    sb.AppendLine("<td class='IpTableField' style='text-align: left;'>" & HttpUtility.HtmlEncode(dr("CUC_NAME")) & "</td>")
                    sb.AppendLine("</tr>")
                Next
                sb.AppendLine("        </tbody>")
                sb.AppendLine("</table>")
                sb.AppendLine("    </div>")
                sb.AppendLine(" </div>")
                ' The legend div is written only on the search path, after the results table.
                sb.AppendLine("<div id='Indication'  style='width:100%;box-sizing:border-box;margin-top:-9px;'>")
                sb.AppendLine("<img style='margin-right: 2px;margin-left: 10px; margin-top: -1px; float: left;' alt='' src='../img/info.png'>")
                sb.AppendLine("<label style=''>")
                sb.AppendLine("<b>Red colour indicates discharge entry.</b>")

                sb.AppendLine("  </label>")
                sb.AppendLine(" </div>")
                Response.Write(sb.ToString())

            Catch ex As Exception
                objGF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            End Try
        End If


    End Sub
    ''' <summary>
    ''' Writes an autocomplete table of currencies whose name contains the typed text. Each row is
    ''' clickable and passes that currency's code, rate, name and notation to the client function
    ''' InsertCurrency.
    ''' </summary>
    Public Sub GetExchangeRate(ByVal seachval As String)
        Dim objipadm As New IPAdmissionBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Dim count As Integer = 0
        Dim flag As Integer = 0

        Try

            Dim wherecond As String

            ' The search text is upper-cased and its single quotes are doubled before it is placed
            ' inside the LIKE pattern. For example, "us" becomes " Cr_Name like '%US%'".
            wherecond = " Cr_Name like '%" & seachval.ToUpper().Replace("'", "''") & "%'"

            dt = objipadm.GetExchangeRate(wherecond)

            ' With no matches, only a red message span is written and no table, so client code
            ' must handle both shapes of response.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<table class='clsDict'  cellspacing='1' border='1px' style='border-top:none;width:100%' id='TblAutocomplteUOM' tabindex=0 >")
                sb.AppendLine("<thead>")
                sb.AppendLine("<td>Currency")
                sb.AppendLine("</td>")
                sb.AppendLine("<td>Exch. Rate")
                sb.AppendLine("</td>")
                sb.AppendLine("</thead>")
                sb.AppendLine("<tbody>")

                For Each dr As DataRow In dt.Rows
                    ' Rows whose Cr_Name text is the literal string "null" are skipped.
                    If Not dr("Cr_Name").ToString.Equals("null") Then
                        ' Each value in the onclick call goes through JsArg before being placed
                        ' inside the quoted script arguments. The visible text goes through
                        ' HighlightMatch with the original, not upper-cased, search value. count
                        ' stays 0, so every tabindex is 0.
                        sb.AppendLine("<tr tabindex='" & count & "'><td class='trclassUOM' tabindex='" & count & "' id=row_" & flag & "><a href='javascript:void(0)'  style='text-decoration: none' onclick=""javascript:InsertCurrency('" & JsArg(dr("Cr_Code")) & "','" & JsArg(dr("Cr_Rate")) & "','" & JsArg(dr("Cr_Name")) & "','" & JsArg(dr("Cr_Notation")) & "');"">" & HighlightMatch(dr("Cr_Name").ToString(), seachval) & "</a></td><td class='trclassUOM' tabindex='" & count & "' id=row_" & flag & "><spab    onclick=""javascript:InsertCurrency('" & JsArg(dr("Cr_Code")) & "','" & JsArg(dr("Cr_Rate")) & "','" & JsArg(dr("Cr_Name")) & "','" & JsArg(dr("Cr_Notation")) & "');"">" & HighlightMatch(dr("Cr_Rate").ToString(), seachval) & "</span></td></tr>")
                        ' flag rises only for rows that are written, so the row_ ids stay
                        ' consecutive even when rows are skipped.
                        flag = flag + 1
                    End If
                Next
                sb.AppendLine("</tbody>")
                sb.AppendLine("</table>")
            Else
                ' This branch is reached only when the query returns nothing. Rows dropped by the
                ' "null" check above still leave an empty table instead.
                sb.Append("<span style='color:red'>Batch Not Found<span>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGF As New GenFunction
            ' Errors are logged and not rethrown, so the caller receives an empty response.
            objGF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

End Class
