Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Core.Security
Imports Cylaza.Mediware.CAS.Core.Transactions
Imports Cylaza.Mediware.CAS.Core.Utility
Imports Cylaza.Mediware.CAS.Domain
Imports Image = System.Web.UI.WebControls.Image
Imports System.Text.RegularExpressions
Imports System.Web.HttpContext

Partial Public Class IP_IPAjaxRequest
    Inherits System.Web.UI.Page
#Region " GetCustomermulti "
    ''' <summary>
    ''' The method builds a list of customer links whose names contain sWord. It narrows the list to
    ''' one customer when the request carries CustCode.
    ''' </summary>
    Private Sub GetCustomermulti(ByVal sWord As String)
        Dim ObjBLL As New Cylaza.Mediware.CAS.Domain.IPAdmissionBLL
        Dim dt As New DataTable

        Dim sb As New StringBuilder
        Dim sQuery As String
        Try
            ' Request.Item searches the query string, form, cookies and server variables. VB's
            ' string comparison treats Nothing as "", so a missing CustCode counts as empty.
            If Request.Item("CustCode") <> "" Then
                ' The filter is a SQL fragment built by concatenation. Doubling single quotes
                ' keeps a quote inside the literal: "o'neil" becomes CUC_NAME like '%O''NEIL%'.
                ' sWord is upper-cased, while CustCode is only trimmed.
                sQuery = " CUC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' AND CU_CODE='" & Request.Item("CustCode").Trim.Replace("'", "''") & "'"
            Else
                sQuery = " CUC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%'"
            End If

            ' If the session has no HoCode, calling ToString on Nothing throws. The exception is
            ' then caught and logged, and nothing is written.
            dt = ObjBLL.GetCustomermulti(sQuery, HttpContext.Current.Session("HoCode").ToString())
            ' The list tags are written only when rows exist, so an empty result gives an empty
            ' body.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            ' With ctrlId present, InsertCustomer receives four arguments (name, ctrlId, code and
            ' insurance). Without it, the call has three, so the client must accept both shapes.
            If Request.Item("ctrlId") <> "" Then
                For Each InvRow As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertCustomer('" + JsArg(InvRow("CUC_NAME")) + "','" + JsArg(Request.Item("ctrlId")) + "','" & JsArg(InvRow("CU_CODE")) & "','" & JsArg(InvRow("CUC_INSURANCE")) & "');"">" & HighlightMatch(InvRow("CUC_NAME").ToString, sWord) & "</a></li>")
                Next
            Else
                For Each InvRow As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertCustomer('" + JsArg(InvRow("CUC_NAME")) + "','" & JsArg(InvRow("CU_CODE")) & "','" & JsArg(InvRow("CUC_INSURANCE")) & "');"">" & HighlightMatch(InvRow("CUC_NAME").ToString, sWord) & "</a></li>")
                Next

            End If


            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            ' The response is written once at the end, so a failure inside the loop sends nothing.
            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim ObjGenFunction As New GenFunction
            ObjGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try





    End Sub
#End Region

    ''' <summary>
    ''' searchval is used only by HighlightMatch. The room-type query takes just the session
    ''' hospital code, so every room type is listed.
    ''' </summary>
    Private Sub IP_GetRoomTypeForIPBooking(ByVal searchval As String)
        Dim GenFun As New GenFunction
        Dim ObjIPAdmissionBLL As New Cylaza.Mediware.CAS.Domain.IPAdmissionBLL
        Dim ObjRoomtype As New DataTable
        Dim sb As New StringBuilder
        Dim i As Integer = 0
        Try

            ObjRoomtype = ObjIPAdmissionBLL.GetRoomType(Session("HoCode"))
            ' The header, body and closing tags all depend on the row count, so no rows produce an
            ' empty body.
            If ObjRoomtype.Rows.Count > 0 Then

                sb.AppendLine("<table class='clsDict'  cellspacing='0' cellpadding='3px' rules='none' style='width:100%; margin-left:none;' id='TblAutocomplteUOM' tabindex='0' >")
                sb.AppendLine("<thead style='background-color:#00BBFF'>")
                sb.AppendLine("<td style='font-weight:bold;'>Room Type(Room Tariff)")
                sb.AppendLine("</td>")
                sb.AppendLine("<td style='font-weight:bold;'>Alias")
                sb.AppendLine("</td>")
                sb.AppendLine("</thead>")
                sb.AppendLine("<tbody>")


                For Each InvRow As DataRow In ObjRoomtype.Rows
                    ' Each row calls InsertRoomType with code, description and alias, in that
                    ' order, which differs from the (alias, code) order in IP_GetRoomTypeBS. Both
                    ' cells in a row get the same id, row_i, with i counting from 0.
                    sb.AppendLine("<tr class='bedrow' style='cursor:pointer;  background-color:#e1e1e1; border-bottom:1px solid #e1e1e1' tabindex='1' onclick=""javascript:InsertRoomType('" + JsArg(InvRow("Rt_Code")) + "','" & JsArg(InvRow("Rtc_Desc")) & "','" & JsArg(InvRow("Rtc_Alias")) & "');""><td class='trclassUOM' tabindex='1' id=row_" & i & " >" & HighlightMatch(InvRow("Rtc_Desc").ToString, searchval) & "</td><td style='text-decoration: none;' class='trclassUOM' tabindex='2' id=row_" & i & "><span>" & HighlightMatch(InvRow("Rtc_Alias").ToString, searchval) & "</span></td></tr>")
                    i = i + 1
                Next


            End If
            If ObjRoomtype.Rows.Count > 0 Then
                sb.AppendLine("</tbody></table>")

            End If
            Response.Write(sb.ToString())

        Catch ex As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    Private Sub IP_GetRoomTypeBS(ByVal rccode As String, ByVal mhcode As String, Optional ByVal ptno As String = "", Optional ByVal blockedstats As String = "", Optional ByVal bookedroomtype As String = "", Optional ByVal nscode As String = "", Optional ByVal searchval As String = "", Optional ByVal Mode As String = "", Optional ByVal SharedRoomType As String = "")
        Dim GenFun As New GenFunction
        Dim ObjIPAdmissionBLL As New Cylaza.Mediware.CAS.Domain.IPAdmissionBLL
        Dim ObjRoomtype As New DataTable
        Dim sb As New StringBuilder
        Dim bdry_id As String
        bdry_id = ""
        Try
            ' The fourth GetRoomType argument comes from the request item "bookedroomtype" only
            ' when SharedRoomType is non-empty. Otherwise it stays empty.
            If SharedRoomType <> "" Then
                bdry_id = Request.Item("bookedroomtype")
            End If
            ' Only rccode, mhcode, searchval and SharedRoomType are passed on from the parameters.
            ObjRoomtype = ObjIPAdmissionBLL.GetRoomType(rccode, mhcode, "", bdry_id, "", "", searchval, SharedRoomType)
            If ObjRoomtype.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each InvRow As DataRow In ObjRoomtype.Rows
                ' Items are written only when Mode is Nothing or trims to "ByStandRoomType". With
                ' the default "", IsNothing is False and no branch matches, so existing rows leave
                ' an empty list. Because IsNothing is checked first, Mode.Trim is never called on
                ' Nothing.
                If IsNothing(Mode) Then
                    ' The link text shows the highlighted description, followed by the highlighted
                    ' alias in parentheses inside a styled span.
                    sb.AppendLine("<li><a href='javascript:InsertRoomType('" & JsArg(InvRow("RTC_ALIAS")) & "','" & JsArg(InvRow("RT_CODE")) & "');' onclick=""javascript:InsertRoomType('" & JsArg(InvRow("RTC_ALIAS")) & "','" & JsArg(InvRow("RT_CODE")) & "');"">" & HighlightMatch(InvRow("RTC_DESC").ToString, searchval) & "<span style='color:rgb(7, 107, 173);margin-left: 7px;font-weight: bold;'>(" & HighlightMatch(InvRow("RTC_ALIAS").ToString, searchval) & ")</span></a></li>")
                ElseIf Mode.Trim = "ByStandRoomType" Then
                    ' This matches the branch above except for the client function,
                    ' InsertByStandRoomType.
                    sb.AppendLine("<li><a href='javascript:InsertByStandRoomType('" & JsArg(InvRow("RTC_ALIAS")) & "','" & JsArg(InvRow("RT_CODE")) & "');' onclick=""javascript:InsertByStandRoomType('" & JsArg(InvRow("RTC_ALIAS")) & "','" & JsArg(InvRow("RT_CODE")) & "');"">" & HighlightMatch(InvRow("RTC_DESC").ToString, searchval) & "<span style='color:rgb(7, 107, 173);margin-left: 7px;font-weight: bold;'>(" & HighlightMatch(InvRow("RTC_ALIAS").ToString, searchval) & ")</span></a></li>")
                End If
            Next
            If ObjRoomtype.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception

            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub

    ''' <summary>
    ''' Emergency defaults to "N" when the caller omits it, and it is passed unchanged to
    ''' GetEncounterType.
    ''' </summary>
    Private Sub IP_GetEncounterType(ByVal Type As String, ByVal searchval As String, Optional ByVal Emergency As String = "N")
        Dim GenFun As New GenFunction
        Dim ObjIPAdmissionBLL As New Cylaza.Mediware.CAS.Domain.IPAdmissionBLL
        Dim ObjEncounterType As New DataTable
        Dim sb As New StringBuilder
        Try
            ObjEncounterType = ObjIPAdmissionBLL.GetEncounterType(Type, searchval, Emergency)
            If ObjEncounterType.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each InvRow As DataRow In ObjEncounterType.Rows
                ' Type is echoed back as the third InsertEncounterType argument, so the client can
                ' tell which list the choice came from. The call sits in href, with no onclick.
                sb.AppendLine("<li><a href=""javascript:InsertEncounterType('" & JsArg(InvRow("ECC_DESC")) & "','" & JsArg(InvRow("EC_CODE")) & "','" & JsArg(Type) & "');"">" & _
                              HighlightMatch(InvRow("ECC_DESC").ToString, searchval) & "</a></li>")
            Next
            If ObjEncounterType.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception

            ' The error is logged and swallowed, so the caller receives an empty response.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub

End Class
