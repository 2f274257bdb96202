Imports System.Data
Imports System.Web.Script.Services
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.IO
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Entity
Imports CylazaFx40
Imports System.Reflection

Partial Class IP_IPAjaxRequest
    Inherits System.Web.UI.Page

#Region "IP_GetDoctor"
    ''' <summary>
    ''' Writes the doctor pick-list of hospital mhcode as an HTML list of links, and txtInput
    ''' chooses which page script receives the choice, so one query serves two inputs.
    ''' </summary>
    Private Sub IP_GetDoctor(ByVal mhcode As String, ByVal searchval As String, Optional ByVal txtInput As String = "")
        Dim GenFun As New GenFunction
        Dim ObjIPAdmissionBLL As New IPAdmissionBLL()
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Try
            ' GetMultiDoctor reads the DOC code list under parent mhcode whose code or name
            ' contains searchval, already sorted by name, so the links keep that order.
            dt = ObjIPAdmissionBLL.GetMultiDoctor(mhcode, searchval)
            ' With no rows the <Ul> pair is left out, so an empty result writes an empty body
            ' rather than an empty list.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' Only the exact value "txtAssignedDoctor" selects InsertAssignedDoctor; any other
                ' value, including the default empty string, falls to InsertDoctor.
                If txtInput = "txtAssignedDoctor" Then
                    ' The name comes before the code in the call. JsArg encodes each value for a
                    ' quoted script string inside the href attribute, while HighlightMatch
                    ' HTML-encodes the shown name and marks the typed text.
                    sb.AppendLine("<li><a href=""javascript:InsertAssignedDoctor('" & JsArg(dr.Item("DOC_NAME")) & "','" & JsArg(dr.Item("DO_CODE")) & "');"">" & HighlightMatch(dr.Item("DOC_NAME").ToString(), searchval) & "</a></li>")
                Else
                    sb.AppendLine("<li><a href=""javascript:InsertDoctor('" & JsArg(dr.Item("DOC_NAME")) & "','" & JsArg(dr.Item("DO_CODE")) & "');"">" & HighlightMatch(dr.Item("DOC_NAME").ToString(), searchval) & "</a></li>")
                End If
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            ' Nothing is written until the whole list is built, so a failure on any row leaves the
            ' response empty instead of holding half a list.
            Response.Write(sb.ToString())
        Catch Ex As Exception
            ' The exception is logged and not rethrown, so the request still completes normally
            ' with nothing written by this method.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & Ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, Ex)
        End Try
    End Sub
#End Region

#Region "IP_GetSearchDoctor"
    ''' <summary>
    ''' Gives the same doctor list as IP_GetDoctor, but the links always call InsertSearchDoctor.
    ''' </summary>
    Private Sub IP_GetSearchDoctor(ByVal mhcode As String, ByVal searchval As String)
        Dim GenFun As New GenFunction
        Dim ObjIPAdmissionBLL As New IPAdmissionBLL()
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Try
            dt = ObjIPAdmissionBLL.GetMultiDoctor(mhcode, searchval)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<li><a href=""javascript:InsertSearchDoctor('" & JsArg(dr.Item("DOC_NAME")) & "','" & JsArg(dr.Item("DO_CODE")) & "');"">" & HighlightMatch(dr.Item("DOC_NAME").ToString(), searchval) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch Ex As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & Ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, Ex)
        End Try
    End Sub
#End Region

#Region "IP_GetAdmissionType"
    ''' <summary>
    ''' GetAdmissionType ignores the typed text and returns every ADT entry, so searchval here only
    ''' highlights matches and does not narrow the list.
    ''' </summary>
    Private Sub IP_GetAdmissionType(ByVal searchval As String)
        Dim GenFun As New GenFunction
        Dim ObjIPAdmissionBLL As New IPAdmissionBLL()
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Try
            dt = ObjIPAdmissionBLL.GetAdmissionType()
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<li><a href=""javascript:InsertAdmissionType('" & JsArg(dr.Item("ADC_DESCRIPTION")) & "','" & JsArg(dr.Item("AD_CODE")) & "');"">" & HighlightMatch(dr.Item("ADC_DESCRIPTION").ToString(), searchval) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch Ex As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & Ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, Ex)
        End Try
    End Sub
#End Region

#Region "IP_GetReasonForAdmissionType"
    Private Sub IP_GetReasonForAdmissionType(ByVal searchval As String)
        Dim GenFun As New GenFunction
        Dim ObjIPAdmissionBLL As New IPAdmissionBLL()
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Try
            dt = ObjIPAdmissionBLL.GetReasonForAdmissionType(searchval)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' The third argument passes RSN_DAYS, the days stored with each reason, as a
                ' string after the text and code.
                sb.AppendLine("<li><a href=""javascript:InsertReasonForAdmission('" & JsArg(dr.Item("RSC_DESC")) & "','" & JsArg(dr.Item("RS_CODE")) & "','" & JsArg(dr.Item("RSN_DAYS")) & "');"">" & HighlightMatch(dr.Item("RSC_DESC").ToString(), searchval) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch Ex As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & Ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, Ex)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Relation picks pass the code first and the text second, the reverse of the doctor and
    ''' admission lists, so InsertSpouceRelation receives them in that order.
    ''' </summary>
    Private Sub IP_RelationsList(ByVal sWord As String)
        Dim GenFun As New GenFunction
        Dim ogencls As New SettingsBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Try
            dt = ogencls.GetRelations(sWord)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<li><a href=""javascript:InsertSpouceRelation('" & JsArg(dr.Item("RELATIONCODE")) & "','" & JsArg(dr.Item("RELATIONSHIP")) & "');"">" & HighlightMatch(dr.Item("RELATIONSHIP").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch Ex As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & Ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, Ex)
        End Try
    End Sub

    Private Sub IP_GetPackage(ByVal sWord As String, Optional ByVal rcCode As String = "", Optional ByVal rtCode As String = "",
Optional ByVal scCode As String = "")
        Dim dt As New DataTable
        Dim GenFun As New GenFunction
        Dim ObjBllIPAdmission As New IPAdmissionBLL
        Dim sb As New Text.StringBuilder
        Try
            ' The skipped argument leaves pkCode at its empty default. rcCode, rtCode and scCode
            ' select the package rate, and when no rate row fits, Amount falls back to the
            ' package's own amount, so Amount equals PackAmount.
            dt = ObjBllIPAdmission.GetDatatableForPackage(sWord, , rcCode, rtCode, scCode)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' Amount, PackAmount and pkc_ipstay go through Convert.ToString in JsArg, so their
                ' number format follows the current culture, unlike WriteList, which formats
                ' decimals in invariant culture.
                sb.AppendLine("<li><a href=""javascript:InsertPackage('" & JsArg(dr.Item("PKC_DESC")) & "','" & JsArg(dr.Item("PK_CODE")) & "','" & JsArg(dr.Item("Amount")) & "','" & JsArg(dr.Item("PackAmount")) & "','" & JsArg(dr.Item("pkc_ipstay")) & "');"">" & HighlightMatch(dr.Item("PKC_DESC").ToString(), sWord) & "</a></li>")
            Next

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())

        Catch ap As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ap.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ap)
        End Try

    End Sub

    ''' <summary>
    ''' The scheme list comes from the SCH code list and passes the code first and the description
    ''' second to InsertPtScheme.
    ''' </summary>
    Private Sub SchemeList(ByVal sWord As String)
        Dim dt As New DataTable
        Dim GenFun As New GenFunction
        Dim ObjBllIPAdmission As New IPAdmissionBLL
        Dim sb As New Text.StringBuilder
        Try
            dt = ObjBllIPAdmission.GetAllScheme(sWord)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<li><a href=""javascript:InsertPtScheme('" & JsArg(dr.Item("SC_CODE")) & "','" & JsArg(dr.Item("SCC_DESC")) & "');"">" & HighlightMatch(dr.Item("SCC_DESC").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ap As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ap.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ap)
        End Try
    End Sub


    ''' <summary>
    ''' The ID list comes from the IDP code list and passes the code then the description to
    ''' InsertID.
    ''' </summary>
    Private Sub IP_Getid(ByVal searchval As String)
        Dim dt As New DataTable
        Dim GenFun As New GenFunction
        Dim ObjBllIPAdmission As New IPAdmissionBLL
        Dim sb As New Text.StringBuilder
        Try
            dt = ObjBllIPAdmission.GetID(searchval)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<li><a href=""javascript:InsertID('" & JsArg(dr.Item("ID_CODE")) & "','" & JsArg(dr.Item("IDC_DESC")) & "');"">" & HighlightMatch(dr.Item("IDC_DESC").ToString(), searchval) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ap As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ap.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ap)
        End Try
    End Sub

    Private Sub IP_Description(Optional ByVal sWord As String = "")
        Dim GenFun As New GenFunction
        Dim ObjIpPettyCashBLL As New IPPettyCashBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Try
            ' With sWord empty, the LIKE pattern becomes '%%', which matches every non-null entry,
            ' so the whole PCD list is written.
            dt = ObjIpPettyCashBLL.GeDescriptionList(sWord)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<li><a href=""javascript:InsertDescription('" & JsArg(dr.Item("PtC_DESCRIPTION")) & "','" & JsArg(dr.Item("PtC_CODE")) & "');"">" & HighlightMatch(dr.Item("PtC_DESCRIPTION").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    Public Sub getprocategory(ByVal mhcode As String, ByVal seachval As String)
        Dim objinp As New IPHeadBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Try
            dt = objinp.getprocategory(seachval)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' Unlike the other lists, this link's href does nothing and the choice runs from
                ' onclick, which here sits inside a double-quoted attribute that JsArg encodes
                ' for.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:Insertcategory('" & JsArg(dr.Item("PCC_DESC")) & "','" & JsArg(dr.Item("PC_CODE")) & "');"">" & HighlightMatch(dr.Item("PCC_DESC").ToString(), seachval) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            ' GenFunction is created only when there is something to log.
            Dim GenFun As New GenFunction
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns text HTML-encoded with each case-insensitive occurrence of searchval wrapped in a
    ''' red span. For "Dr. Anand" and "an", the matches are "An" at 4 and "an" at 6, giving "Dr. " +
    ''' red "An" + red "an" + "d", and the shown text keeps its own case.
    ''' </summary>
    Private Function HighlightMatch(ByVal text As String, ByVal searchval As String) As String
        If String.IsNullOrEmpty(searchval) Then Return HttpUtility.HtmlEncode(text)
        Dim result As New StringBuilder
        Dim last As Integer = 0
        ' Regex.Escape makes characters such as . or ( in the typed text match literally, and
        ' IgnoreCase lets "an" mark "An".
        For Each m As Match In Regex.Matches(text, Regex.Escape(searchval), RegexOptions.IgnoreCase)
            ' The text between matches and each match are HTML-encoded separately, so only the
            ' span tags added here reach the page as markup.
            result.Append(HttpUtility.HtmlEncode(text.Substring(last, m.Index - last)))
            result.Append("<span style='color:red'>").Append(HttpUtility.HtmlEncode(m.Value)).Append("</span>")
            last = m.Index + m.Length
        Next
        ' Appends what follows the last match, or the whole text when nothing matched.
        result.Append(HttpUtility.HtmlEncode(text.Substring(last)))
        Return result.ToString()
    End Function

    ''' <summary>A value as a string argument of a script call inside a double-quoted HTML attribute.</summary>
    Private Function JsArg(ByVal value As Object) As String
        ' Script-string encoding runs first and attribute encoding second because the browser
        ' decodes the attribute before it runs the script. Convert.ToString turns Nothing and
        ' DBNull into an empty string.
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)))
    End Function

    ''' <summary>
    ''' Writes a pick-list: an item for each row of the table that load returns, calling jsFunction
    ''' with the values of the columns named in args (and extra, when given) and showing textColumn
    ''' with the typed text in red. Amounts (decimal values) have decimalCount places.
    ''' </summary>
    Private Sub WriteList(ByVal load As Func(Of DataTable), ByVal jsFunction As String, ByVal textColumn As String, ByVal args As String, ByVal searchval As String, Optional ByVal extra As String = Nothing, <System.Runtime.CompilerServices.CallerMemberName> Optional ByVal method As String = "")
        ' The whole list is built before anything is written, as in the list methods above, so a
        ' failure writes nothing.
        Dim sb As New StringBuilder
        Try
            ' load runs inside the Try, so a query failure is logged under the caller's name
            ' rather than thrown to it.
            Dim dt As DataTable = load()
            If dt.Rows.Count > 0 Then sb.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                Dim values As New List(Of String)
                ' args is split on commas only, so the column names must be listed without spaces,
                ' for example "CODE,DESCR".
                For Each col As String In args.Split(","c)
                    ' Decimal values get exactly decimalCount places in invariant culture, so
                    ' 1500.5 with decimalCount 2 becomes 1500.50. Other values use ToString, so
                    ' DBNull gives an empty string.
                    values.Add(If(TypeOf dr(col) Is Decimal, CDec(dr(col)).ToString("F" & decimalCount, System.Globalization.CultureInfo.InvariantCulture), dr(col).ToString()))
                Next
                ' extra is one fixed value added after the column values as the last script
                ' argument, the same for every row.
                If extra IsNot Nothing Then values.Add(extra)
                sb.AppendLine("<li><a href=""javascript:" & jsFunction & "('" & String.Join("','", values.Select(Function(v) JsArg(v))) & "');"">" & HighlightMatch(dr(textColumn).ToString(), searchval) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then sb.AppendLine("</Ul>")
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim GenFun As New GenFunction
            ' method comes from CallerMemberName, so the log names the method that called
            ' WriteList, where GetCurrentMethod would give WriteList itself.
            GenFun.AddToLogFile("Method : " & method & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
End Class
