Imports System.Web

Namespace Global.ToolsFun
    Public Class WebMsgFun
        ''' <summary>Tells the user msg in the browser: an alert on the current page.</summary>
        Public Shared Sub Show(ByVal msg As String)
            HttpContext.Current.Response.Write("<script type=""text/javascript"">alert('" & HttpUtility.JavaScriptStringEncode(msg) & "');</script>")
        End Sub
    End Class
End Namespace
