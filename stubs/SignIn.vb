' Stand-in for the sign-in of the larger hospital system (not part of this screen): it checks nothing.
' It puts UserCode, UserName, HoCode and DoCode from its request into the session, as the real sign-in does,
' and sends the user to the Patient Search screen. Mapped to /SignIn.aspx in Web.config.
Public Class SignIn
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        For Each sKey As String In New String() {"UserCode", "UserName", "HoCode", "DoCode"}
            context.Session(sKey) = If(context.Request(sKey), "")
        Next
        context.Response.Redirect("/CareDesk/PatientSearch.aspx")
    End Sub
End Class
