Imports System.IO
Imports Xunit

''' <summary>
''' Checks Page_Load itself: the session test, the ReqType dispatch and the hospital decimal
''' setting.
''' </summary>
Public Class PageTests
    <Fact>
    Public Sub NoSessionOrEmptyUserAnswersSessionExpired()
        Using anonymous As New Net.Http.HttpClient
            Assert.Equal("Session Expired.", anonymous.GetStringAsync(BaseUrl & "/IP/IPAjaxRequest.aspx?ReqType=IP_SetBLCounter&MHCODE=H1").Result)
        End Using
        ' An empty user code also has length 0, so it gets the same answer as having no session.
        Assert.Equal("Session Expired.", Ask(SignedIn(""), "ReqType=IP_SetBLCounter&MHCODE=H1"))
    End Sub

    <Fact>
    Public Sub UnknownOrMissingReqTypeAnswersEmpty()
        ' A ReqType that matches no Case, or no ReqType at all, leaves the body empty.
        Assert.Equal("", Page("ReqType=NoSuchJob"))
        Assert.Equal("", Page(""))
    End Sub

    <Fact>
    Public Sub HospitalDecimalSettingFormatsAmountsOrStopsTheRequest()
        Try
            ' H1's setting of '3' gives three decimal places; once the setting is emptied,
            ' Page_Load falls back to 2 places.
            Assert.Contains("'RT1','1500.000'", Page("ReqType=IP_AdmGetRoomType&searchval=room"))
            Sql("UPDATE hospital SET MHC_DECIMAL = '' WHERE MH_CODE = 'H1'")
            Assert.Contains("'RT1','1500.00'", Page("ReqType=IP_AdmGetRoomType&searchval=room"))
            ' Each entry is "SQL|exception". A setting of 'x' makes CDec throw
            ' InvalidCastException, and an empty hospital table makes the (0) index throw
            ' ArgumentOutOfRangeException.
            For Each breakIt In {"UPDATE hospital SET MHC_DECIMAL = 'x' WHERE MH_CODE = 'H1'|InvalidCastException", "DELETE FROM hospital|ArgumentOutOfRangeException"}
                Sql(breakIt.Split("|"c)(0))
                If File.Exists(LogFile) Then File.Delete(LogFile)
                Assert.Equal("", Page("ReqType=IP_AdmGetRoomType&searchval=room"))
                Dim log = File.ReadAllText(LogFile)
                Assert.Contains("Method : Page_Load , Exception: ", log)
                Assert.Contains("Exception Path : /IP/IPAjaxRequest.aspx?ReqType=IP_AdmGetRoomType&searchval=room" & vbLf & "System." & breakIt.Split("|"c)(1), log)
            Next
        Finally
            ' Restores H1's '3' setting, which the three-place amounts in other tests rely on.
            Sql("DELETE FROM hospital; INSERT INTO hospital VALUES ('H1','Main Hospital','3'), ('H2','Branch Hospital','')")
        End Try
    End Sub
End Class
