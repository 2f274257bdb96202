' Renders the in-patient list for one nursing station as an HTML fragment and writes it straight
' to the HTTP response. The single method loads a DataTable from the admission business layer,
' using the last second of today as the cut-off and the hospital's discharge-hours setting. It
' emits one table row per record with hidden inputs, display cells, status icons and a shared set
' of data- attributes on the action buttons. It then appends a summary panel whose counts are
' filtered from the same DataTable. Any exception is logged and swallowed, so a failure before the
' final write sends no markup at all.
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Services
Imports System.Linq
Imports System.Web.Script.Services
Imports category.DAL.CategoryDALDB
Imports appoinments.DAL.AppointmentDALDB
Imports System.IO
Imports System.Text
Imports System.Web.UI

Partial Class IP_IPAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Takes the nursing-station code from Request.Item("nscode") and the reference-patient flag
    ''' from Request.Item("ref"). The whole fragment is built in a StringBuilder and written once at
    ''' the end.
    ''' </summary>
    Private Sub GetIp_List(DoCode As String, Optional SFilter As String = "")
        Dim GenFun = New GenFunction()
        Dim ipAdmissionBLL As IPAdmissionBLL = New IPAdmissionBLL()
        Dim IpListDT As DataTable
        Dim str As StringBuilder = New StringBuilder
        ' Counts rendered rows; it supplies the Sl# value and decides whether the empty-list row
        ' is added.
        Dim i As Int32 = 0
        Dim fromdate As DateTime
        Dim Settings As New SettingsBLL()
        Dim HospitalSettingsDto As New HospitalSettingsDto()
        ' Reused as a scratch buffer within each row: first for the Info icons, then for the data-
        ' attribute string placed on the buttons.
        Dim mlc As String = ""

        Try
            fromdate = Date.Today
            ' Builds today's date in dd/MM/yyyy with InvariantCulture, so the separator is always
            ' '/', then adds " 23:59:59". A 5 March date gives "05/03/... 23:59:59", which is the
            ' end of today.
            Dim ToDate As String = fromdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " 23:59:59"
            Dim dtTodate As DateTime

            ' Parses the text back with the same pattern, so dtTodate holds the last second of
            ' today for the list query.
            GenFun.ConvertToDate(ToDate, dtTodate, "dd/MM/yyyy HH:mm:ss")


            ' The settings object supplies DichargeHours for the query and WebImagePath for
            ' patient photo URLs.
            HospitalSettingsDto = Settings.GetHospitalSettings()

            ' Only the cut-off, the station code and the discharge hours are passed; the other
            ' filters are empty strings.
            IpListDT = ipAdmissionBLL.GetIPList(dtTodate, Request.Item("nscode"), "", HospitalSettingsDto.DichargeHours, "", "")

            str.AppendLine("<div id='DivDashBoardIP' class='LGShadow' style=''>")

            str.AppendLine("   <h1>In-Patients </h1>")
            str.AppendLine("   	<div id='DivInPatListPending' style='width: 99.5%;'>")
            ' The header defines 14 columns; the colspan='14' on the empty-list row depends on
            ' this count.
            str.AppendLine("    <table id=""tblIpList"" width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable'>")
            str.AppendLine("    <thead>")
            str.AppendLine("      <tr>")
            str.AppendLine("        <th style='width:1%' align='center'>Sl#</th>")
            str.AppendLine("        <th style='width:10%'>Admit Date</th>")
            str.AppendLine("        <th style='width:10%;text-align: left;'>Patient ID</th>")
            str.AppendLine("        <th style='width:27%;text-align: left;'>Patient Name </th>")
            str.AppendLine("        <th style='width:10%;text-align: left;'>Age/Gender</th>")
            str.AppendLine("        <th style='width:10%;text-align: left;'>Bed</th>")
            str.AppendLine("        <th style='width:10%;text-align: left;'>Nationality</th>")
            str.AppendLine("        <th style='width:10%;text-align: left;'>Doctor</th>")
            str.AppendLine("        <th style='width:10%;text-align: left;'>User</th>")
            str.AppendLine("        <th style='width:5%;'>Info</th>")
            str.AppendLine("        <th style='width:3%;'></th>")
            str.AppendLine("        <th style='width:1%;'>&nbsp;</th>")
            str.AppendLine("        <th style='width:1%;'>&nbsp;</th>")
            str.AppendLine("        <th style='width:1%;'>&nbsp;</th>")
            str.AppendLine("      </tr>")
            str.AppendLine("     </thead>")
            str.AppendLine("     <tbody>")


            i = 0

            For Each row As DataRow In IpListDT.Rows

                i = i + 1
                str.AppendLine("<tr>")
                ' Besides the serial number, the first cell carries hidden inputs holding admit
                ' date, station, doctor, IP number, patient number and display names, for client
                ' script to read from the row.
                str.AppendLine("<td style='width:1%' >" & i & "")
                str.AppendLine("<input type='hidden' id='hidAdmDate' runat='server' value='" + Convert.ToDateTime(row("IPD_DATE")).Date.ToString("dd/MM/yyyy") & "' />" &
                               "<input type='hidden' id='hdNSDesc' runat='server' value='" & HttpUtility.HtmlEncode(row("NSC_DESC")) & "' />")
                str.AppendLine("<input type='hidden' id='hidDoctorCode' runat='server' value='" & HttpUtility.HtmlEncode(row("Docode")) & "' />")
                ' hdptname strips periods from the salutation alias and then adds ". " back before
                ' the name, so "Mr." and "Mr" both give "Mr. <name>". The combined text is
                ' HTML-encoded as one value.
                str.AppendLine("<input type='hidden' id='hidIpNo' runat='server' value='" & HttpUtility.HtmlEncode(row("IP_NO")) & "' /><input type='hidden' value='" + HttpUtility.HtmlEncode(row("sac_alias").ToString().Replace(".", "") & ". " & row("PTNAME")) &
                                    "' runat='server' id='hdptname' />")
                ' A DBNull doctor name becomes an empty string, but the "Dr. " prefix is still
                ' written. A non-null name is converted to proper case.
                str.AppendLine("<input type='hidden' id='hidPtNo' runat='server' value='" & HttpUtility.HtmlEncode(row("PT_NO")) & "' /><input type='hidden' value='Dr. " + HttpUtility.HtmlEncode(If(IsDBNull(row("Doc_Name")), "", StrConv(row("Doc_Name"), VbStrConv.ProperCase))) & "' runat='server' id='hddcname' /></td>")
                str.AppendLine("<td  style='width:10%'>" + Convert.ToDateTime(row("IPD_DATE")).Date.ToString("dd/MM/yyyy") & "</td>")
                str.AppendLine("<td  style='width:10%'>" & HttpUtility.HtmlEncode(row("PT_NO")) & "</td>")
                str.AppendLine("<td style='font-weight:bold;vertical-align:middle;width:27%;' class='PInfoTd' valign='middle'>")
                ' Without a stored photo a placeholder image is shown. Otherwise the URL is
                ' WebImagePath + "/PatientPhoto/" + the encoded file name.
                If IsDBNull(row("PATIENTPHOTO")) = True Then
                    str.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                Else
                    str.AppendLine("<img src='" + HospitalSettingsDto.WebImagePath + "/PatientPhoto/" & HttpUtility.HtmlEncode(row("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")

                End If
                str.AppendLine("<span class='spnPatientName'>" & HttpUtility.HtmlEncode(row("PTNAME")) & "</span></td>")

                ' Age shows only its positive, non-null parts, each number highlighted. Year 0,
                ' month 3, day 12 gives "3M 12D"; if every part is zero or null the cell shows
                ' only " / " and the sex.
                Dim AgeSex As String = ""
                If IsDBNull(row("PTN_YEARAGE")) = False AndAlso row("PTN_YEARAGE") > 0 Then
                    AgeSex = "<span style='color:orangered;'>" & row("PTN_YEARAGE") & "</span>" & "Y "
                End If

                If Not IsDBNull(row("PTN_MONTHAGE")) AndAlso row("PTN_MONTHAGE") > 0 Then
                    AgeSex = AgeSex & "<span style='color:orangered;'>" & row("PTN_MONTHAGE") & "</span>" & "M "
                End If
                If Not IsDBNull(row("PTN_DAYAGE")) AndAlso row("PTN_DAYAGE") > 0 Then
                    AgeSex = AgeSex & "<span style='color:orangered;'>" & row("PTN_DAYAGE") & "</span>" & "D"
                End If

                Dim Ptsex As String
                ' Maps the sex code to a label. Codes other than M, F and T fall to "Other", the
                ' same as "O".
                Select Case row("PTC_SEX")
                    Case "M"
                        Ptsex = "Male"
                    Case "F"
                        Ptsex = "Female"
                    Case "T"
                        Ptsex = "Transgender"
                    Case "O"
                        Ptsex = "Other"

                    Case Else
                        Ptsex = "Other"
                End Select
                str.AppendLine("<td style='width:10%'>" & AgeSex & " / " & Ptsex & "</td>")

                str.AppendLine("<td style='width:10%'>" & HttpUtility.HtmlEncode(row("BDC_NO")) & "</td>")
                mlc = ""
                If IsDBNull(row("PTC_NATIONALITY")) = False Then
                    str.AppendLine("<td style='width:10%'>" & HttpUtility.HtmlEncode(row("PTC_NATIONALITY")) & "</td>")
                Else
                    str.AppendLine("<td style='width:10%'></td>")
                End If

                If IsDBNull(row("Doc_Name")) = False Then
                    str.AppendLine("<td style='width:10%'><span class='spnPatientName'>Dr. " + HttpUtility.HtmlEncode(StrConv(row("Doc_Name"), VbStrConv.ProperCase)) & "</span></td>")
                Else
                    str.AppendLine("<td style='width:10%'></td>")
                End If
                If Not IsDBNull(row("USC_NAME")) Then
                    str.AppendLine("<td style='width:10%'>" & HttpUtility.HtmlEncode(row("USC_NAME")) & "</td>")
                Else
                    str.AppendLine("<td style='width:10%'></td>")
                End If

                mlc = ""
                ' Insurance takes precedence over scheme: an insured patient gets only the
                ' umbrella icon even if SC_CODE is also set.
                If IsDBNull(row("INS_SLNO")) = False Then
                    mlc = "<img src='../Img/umbrella.png' title='Insured'/>"
                ElseIf Not IsDBNull(row("SC_CODE")) Then
                    mlc = "<img src='../Img/scheme.png' title='Scheme : " & HttpUtility.HtmlEncode(row("SCC_DESC").ToString()) & "' > "
                End If

                If Not IsDBNull(row("pttype")) Then

                    ' A one-line If/Else If: "VI" adds the VIP icon, "VV" adds the VVIP icon, and
                    ' any other type adds nothing.
                    If row("pttype") = "VI" Then mlc += "<img src='../Img/vip.png' title='VIP patient'/>" Else If row("pttype") = "VV" Then mlc += "<img src='../Img/vvip.png' title='VVIP patient'/>"
                End If

                If Not IsDBNull(row("Cu_code")) Then
                    mlc = mlc & "<img src='../Img/user3.png' title='Customer: " & HttpUtility.HtmlEncode(row("CuC_name").ToString()) & "' alt='alert img' style='width:'16px'/>"
                End If

                ' CDbl lets the comparison work for whatever numeric type the count column
                ' returns.
                If Not IsDBNull(row("SurgeryReqcount")) AndAlso CDbl(row("SurgeryReqcount")) > 0 Then
                    mlc = mlc & "<img src='../Img/SurgeryRequest.png' title='Surgery Request' data-SURREQ='Y'>"
                End If
                ' The MLC and package icons each appear only when their flag column is exactly
                ' "Y".
                If Not IsDBNull(row("Ipc_Mlc")) AndAlso row("Ipc_Mlc").ToString() = "Y" Then
                    mlc = mlc & "<img src='../Img/MLC.png' title='MLC' data-MLC='Y'>"
                End If
                If Not IsDBNull(row("Pkc_Status")) AndAlso row("Pkc_Status").ToString() = "Y" Then
                    mlc = mlc & "<img src='../Img/Package.png' title='Patient under package' data-MLC='Y'>"
                End If


                str.AppendLine("<td style='width:5%'>" + mlc + "</td>")

                ' mlc is rebuilt here as the attribute string. It is inserted into both the View
                ' Admission and Print buttons, so both carry identical data for the client
                ' handlers.
                mlc = "data-visitno='" & HttpUtility.HtmlEncode(row("IP_NO")) & "' "
                mlc = mlc & "data-ptno='" & HttpUtility.HtmlEncode(row("PT_NO")) & "' "
                mlc = mlc & "data-docode='" & HttpUtility.HtmlEncode(row("DoCode")) & "' "

                ' The same precedence applies as for the icons: a row gets data-InsSlno or
                ' data-ScCode, never both.
                If IsDBNull(row("INS_SLNO")) = False Then
                    mlc = mlc & "data-InsSlno='" & HttpUtility.HtmlEncode(row("INS_SLNO")) & "' "
                ElseIf Not IsDBNull(row("SC_CODE")) Then
                    mlc = mlc & "data-ScCode='" & HttpUtility.HtmlEncode(row("SC_CODE")) & "' "
                End If
                ' data-Admitdate, data-CvSlno and data-TrSlno are always written, empty when the
                ' column is null, so client code can read the keys without checking whether they
                ' exist.
                If Not IsDBNull(row("IPD_DATE")) Then
                    mlc = mlc & "data-Admitdate='" & GenFun.GetDateString(row("IPD_DATE"), "dd/MM/yyyy") & "' "
                Else
                    mlc = mlc & "data-Admitdate='' "
                End If

                If Not IsDBNull(row("CV_SLNO")) Then
                    mlc = mlc & "data-CvSlno='" & HttpUtility.HtmlEncode(row("CV_SLNO")) & "' "
                Else
                    mlc = mlc & "data-CvSlno='' "
                End If
                If Not IsDBNull(row("TR_SLNO")) Then
                    mlc = mlc & "data-TrSlno='" & HttpUtility.HtmlEncode(row("TR_SLNO")) & "' "
                Else
                    mlc = mlc & "data-TrSlno='' "
                End If

                AgeSex = ""
                ' An age attribute is written only when its column is non-null. A value of zero or
                ' below is written as '0'. A null column leaves the attribute out entirely.
                If Not IsDBNull(row("PTN_YEARAGE")) Then
                    If row("PTN_YEARAGE") > 0 Then
                        mlc = mlc & "data-Yearage='" & row("PTN_YEARAGE") & "' "
                    Else
                        mlc = mlc & "data-Yearage='0' "
                    End If

                End If
                If Not IsDBNull(row("PTN_MONTHAGE")) Then
                    If row("PTN_MONTHAGE") > 0 Then
                        mlc = mlc & "data-Monage='" & row("PTN_MONTHAGE") & "' "
                    Else
                        mlc = mlc & "data-Monage='0'"
                    End If

                End If
                If Not IsDBNull(row("PTN_DAYAGE")) Then
                    If row("PTN_DAYAGE") > 0 Then
                        mlc = mlc & "data-Dayage='" & row("PTN_DAYAGE") & "' "
                    Else
                        mlc = mlc & "data-Dayage='0'"
                    End If

                End If

                '' Infection Flag
                Dim InfectionFlag As String = ""
                ' Only "VL" and "CN" produce a flag. Both use the same icon, and "CN" adds the
                ' Contagious class. Any other status leaves the cell empty.
                If Not IsDBNull(row("InfectStatus")) Then
                    Dim filename As String = ""
                    If Not IsDBNull(row("PT_NO")) Then
                        filename = HttpUtility.HtmlEncode(row("PT_NO"))
                    End If
                    If row("InfectStatus") = "VL" Then InfectionFlag = "<div class='InfectionFlag' data-infdisptno='" & filename & "'><img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                    If row("InfectStatus") = "CN" Then InfectionFlag = "<div class='InfectionFlag' data-infdisptno='" & filename & "'><img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                End If

                '' Appended InfectionFlag after mlc
                str.AppendLine("<td style='width:3%'>" + InfectionFlag + "</td>")
                ' A positive rounds count is shown in parentheses, so 2 renders as "(2)".
                If row("RoundsCnt") > 0 Then
                    str.AppendLine("<td style='width:1%' title='Todays Rounds'>" & "(" & row("RoundsCnt") & ")" & "</td>")
                Else
                    str.AppendLine("<td style='width:1%'></td>")
                End If

                str.AppendLine("<td style='width:1%' class='btnclass'><img src='../Img/ico-search2.png' class='ClsAdmission PLink NewButton' " & mlc & " title='View Admission' style='margin-top:0px;padding:2px;width:16px;height:16px;' id='btnAdmission' ></td>")

                str.AppendLine("<td style='width:1%' class='btnclass'><img src='../Img/print.png' class='PLink NewButton' " & mlc & " title='Print' id='btnPrint' style='margin-top:0px;padding:2px;width:16px;height:16px;' ></td>")
                ' Cleared so the next row starts with an empty buffer.
                mlc = ""

                str.AppendLine("</tr>")
            Next
            str.AppendLine("        </tbody>")

            ' i stays 0 only when the DataTable had no rows; a message row spanning all 14 columns
            ' is then added.
            If i = 0 Then
                str.AppendLine("<tr>")
                str.AppendLine("<td colspan='14' style='text-align:center'>No Admission Found</td>")
                str.AppendLine("</tr>")
            End If
            str.AppendLine("</table>")
            str.AppendLine("    </div>")
            str.AppendLine(" </div>")

            str.AppendLine("         <div id='DivRightSummary' style='' class='LGShadow'>                  ")
            str.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            str.AppendLine("      <!-- Summary Values and Notes -->                               ")
            str.AppendLine("     <div class='SummaryMain'>                                        ")

            ' The summary counts use DataTable.Select filter expressions on the already loaded
            ' table, with no further query. "Admitted" counts rows whose ipc_status is null, so it
            ' can differ from the number of rendered rows.
            Dim SummaryCount As Int32 = IpListDT.Select("ipc_status is null").Count
            str.AppendLine("     	<div class='SummaryCount'>" & SummaryCount & "</div>")
            str.AppendLine("         <div class='SummaryNote'>Admitted Patients</div>          ")

            SummaryCount = IpListDT.Select("ins_slno is not null ").Count
            str.AppendLine("     	<div class='SummaryCount'>" & SummaryCount & "</div>")
            str.AppendLine("         <div class='SummaryNote'>Insured Patients</div>          ")

            ' pttype is bracketed in the filter expression, and the VIP and VVIP counts match the
            ' same codes used for the row icons.
            SummaryCount = IpListDT.Select("[pttype]='VI'").Count
            str.AppendLine("     	<div class='SummaryCount'>" & SummaryCount & "</div>")
            str.AppendLine("         <div class='SummaryNote'>VIP Patients</div>          ")

            SummaryCount = IpListDT.Select("[pttype]='VV'").Count
            str.AppendLine("     	<div class='SummaryCount'>" & SummaryCount & "</div>")
            str.AppendLine("         <div class='SummaryNote'>VVIP Patients</div>          ")

            ' The reference/transferred-patient toggle starts hidden with display: none.
            str.AppendLine("  <div id='DivRefPatient' style='z-index: 1;left: 0%;bottom:0;width:95% ; display: none; background: -webkit-linear-gradient(rgb(155, 154, 154),rgb(255, 255, 255));'>")

            ' When the request carries ref=REF the checkbox is rendered checked, so the toggle
            ' keeps its state across reloads driven by that parameter.
            If Request.Item("ref") = "REF" Then
                str.AppendLine(" <input type='checkbox' id='chkRefPatient' checked='ckecked' />")
            Else
                str.AppendLine("<input type='checkbox' id='chkRefPatient' />")
            End If
            str.AppendLine("<label for='chkRefPatient' style='cursor: pointer;'>")
            str.AppendLine("Show Reference/Transferred patient</label></div>")
            str.AppendLine("     </div>")

            str.AppendLine(" </div> ")

            ' This is the only write to the response, so the fragment is sent only after every row
            ' has been built.
            Response.Write(str.ToString())

        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL. The exception is not rethrown, so the caller gets an empty body rather than an
            ' error.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
