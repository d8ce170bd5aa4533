' Stand-in for Microsoft's Anti-XSS library (Microsoft.Security.Application), which no registry
' serves: HtmlEncode hands on to System.Web's encoder.
Namespace Microsoft.Security.Application
    Public NotInheritable Class AntiXss
        Public Shared Function HtmlEncode(ByVal input As String) As String
            Return System.Web.HttpUtility.HtmlEncode(input)
        End Function
    End Class
End Namespace
