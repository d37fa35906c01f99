' Lists as JSON the nurses whose name holds the text ?term=, for the page's "Handover to" picker.
Public Class NS_NurseList
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            ' The handler keeps nothing per request in fields, so one instance can serve many
            ' requests.
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim objUserProfileBLL As New Cylaza.Mediware.CAS.Domain.UserProfileBLL
        Dim Nurses As New List(Of Object)
        For Each row As DataRow In objUserProfileBLL.GetNurseList(context.Request.QueryString("term")).Rows
            ' The anonymous object's property names become the JSON keys, in this order:
            ' NurseName, NurseCode, UserCode.
            Nurses.Add(New With {.NurseName = row("NurseName"), .NurseCode = row("NurseCode"), .UserCode = row("UserCode")})
        Next
        context.Response.ContentType = "application/json"
        ' No match serialises to an empty array, "[]".
        context.Response.Write(New Script.Serialization.JavaScriptSerializer().Serialize(Nurses))
    End Sub
End Class
