''' <summary>
''' Two page helpers. RunScript registers a script block, optionally wrapped to run on jQuery's
''' document ready, under a key built from the time and Rnd so that each call gets its own key.
''' AddToLogFile appends a timestamped message and the full exception text to App_Data/ErrorLog.txt.
''' </summary>
Public Class GenFunction
    Public Sub RunScript(ByVal Page As Page, ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag = True Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), (Date.Now.ToString("yyyyMMddHHmmss")) & Rnd(1500), Script, True)
    End Sub

    Public Sub AddToLogFile(ByVal Message As String, ByVal ex As Exception, ByVal Source As String, ByVal Details As String)
        IO.File.AppendAllText(Hosting.HostingEnvironment.MapPath("~/App_Data/ErrorLog.txt"), Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Message & vbCrLf & ex.ToString() & vbCrLf)
    End Sub
End Class
