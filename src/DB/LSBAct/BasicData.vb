Namespace Global.DB.LSBAct.DAT
    Public Class BasicData
        ''' <summary>
        ''' With no user name in the session the page goes no further and tells the user to sign in.
        ''' </summary>
        Public Shared Sub CheckSession(ByVal page As System.Web.UI.Page, ByVal userName As Object, ByVal parKind As Integer)
            If userName & "" = "" Then
                ToolsFun.WebMsgFun.Show("請先登入系統。")
                page.Response.End()
            End If
        End Sub
    End Class
End Namespace
