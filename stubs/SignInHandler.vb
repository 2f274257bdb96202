' Stand-in for the sign-in of the larger program, which is not part of this module: GET
' /SignIn.axd?UserCode=..&HoCode=.. stores the user and the hospital in the session, as that
' sign-in does, so the page's jobs can run. It checks no password.
Public Class SignInHandler
    Implements IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Session("UserCode") = context.Request("UserCode")
        context.Session("HoCode") = context.Request("HoCode")
    End Sub
End Class
