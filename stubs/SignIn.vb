' Stand-in for the hospital's sign-in, which is not rebuilt here. /SignIn.axd?UserCode=U1&NSCode=NS1&OutletCode=O1 puts the
' three values into the session under the names that the page reads and opens the page: no password, no other check.
Public Class SignIn
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        For Each Name As String In {"UserCode", "NSCode", "OutletCode"}
            context.Session(Name) = context.Request.QueryString(Name)
        Next
        context.Response.Redirect("~/NS/NursingHandover.aspx")
    End Sub
End Class
