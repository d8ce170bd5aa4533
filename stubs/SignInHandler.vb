Imports System.Web
Imports System.Web.SessionState

' Stand-in for the sign-in of the larger program: SignIn.axd?Default_UserName=..&Default_UserNo=..
' &Default_UnitNo=..&Default_Year=..&ReturnUrl=.. stores the four values in the session, as that
' program does, and goes on to ReturnUrl.
Public Class SignInHandler
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        For Each key As String In New String() {"Default_UserName", "Default_UserNo", "Default_UnitNo", "Default_Year"}
            context.Session(key) = context.Request.QueryString(key)
        Next
        Dim returnUrl As String = context.Request.QueryString("ReturnUrl")
        If String.IsNullOrEmpty(returnUrl) Then
            context.Response.Write("signed in")
        Else
            context.Response.Redirect(returnUrl, False)
        End If
    End Sub
End Class
