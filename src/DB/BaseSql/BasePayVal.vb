Imports ToolsFun.MsDbFun

Namespace Global.DB.BaseSql.DAT
    Public Class BasePayVal
        ''' <summary>
        ''' The acpPayNo of the automatic advance payment (acpAutoPrePayFlag '1') among the cases
        ''' parAcmNo to parAcmNo1 (0: parAcmNo alone) of the year; 0 when there is none.
        ''' </summary>
        Public Shared Function GetAutoTmpPayNoVal(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmYear1 As Integer, ByVal parAcmNo1 As Integer, Optional ByVal parUnused5 As Object = Nothing, Optional ByVal parUnused6 As Object = Nothing, Optional ByVal parUnused7 As Object = Nothing) As Integer
            Return Val(GetDbVal(" Select Max(acpPayNo) From actPay " & vbCrLf &
                                "  Where acmYear Between @acmYear And @acmYear1 And acmNo Between @acmNo And @acmNo1 And acpAutoPrePayFlag='1'",
                                New Hashtable From {{"@acmYear", parAcmYear}, {"@acmNo", parAcmNo}, {"@acmYear1", parAcmYear1}, {"@acmNo1", If(parAcmNo1 = 0, parAcmNo, parAcmNo1)}}) & "")
        End Function
    End Class
End Namespace
