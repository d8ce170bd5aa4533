Imports DB.LSBAct.DAT
Imports DB.BasicData.DAT
Imports DB.ActReports.DAT
Imports ToolsFun.WebMsgFun
Imports ToolsFun.SysFun
Imports System.Web.UI.WebControls

Partial Public Class FrmRptGen02
    Inherits System.Web.UI.Page
    Dim strRptFlag As String
    Dim intAcmYear, intAcmNoPrv, intAcmNo1, intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, intAcpPayNo1 As Integer
    Dim strAcmWordNum, strMainCode As String
    ''' <summary>
    ''' strMainCode holds six colon-separated parts: year, previous acm number, acmNo1, pay year,
    ''' pay number, word number. For example, "7:5:0:7:3:AB12" gives acm year 7, previous number 5,
    ''' acmNo1 0, pay year 7, pay number 3 and word number "AB12". A non-numeric part or fewer than
    ''' six parts raises an exception.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strMainCode = Request.QueryString("strMainCode")
        If strMainCode <> "" Then
            Dim strArr() As String = Split(strMainCode, ":")
            intAcmYear = CInt(strArr(0))
            intAcmNoPrv = CInt(strArr(1))
            intAcmNo1 = CInt(strArr(2))
            intAcpPayYear = CInt(strArr(3))
            intAcpPayNo = CInt(strArr(4))
            strAcmWordNum = strArr(5)
            ' CInt of a missing query value gives 0.
            intAcpPayNoPrv = CInt(Request.QueryString("acpPayNoPrv"))
            intAcpPayNo1 = CInt(Request.QueryString("acpPayNo1"))
        Else
            Show("無資料可列印")
            Exit Sub
        End If

        Dim ds As DataSet = BL.Act.WS.BLRptGen02.GetPrintData(strAcmWordNum, intAcmYear, intAcmNoPrv, intAcmNo1, Nothing, intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, intAcpPayNo1)

        Dim dtDetail As DataTable = ds.Tables(0)
        If dtDetail.Rows.Count > 0 Then
            ' The remark column is filled only on the first detail row.
            dtDetail.Columns.Add("備註")

            Dim strContent As String
            Dim dtTsbPayAttPaid As DataTable = BL.Act.WS.BLRptGen02.GettsbPayAttPaidFromDT(strMainCode, 1)
            If dtTsbPayAttPaid.Rows.Count > 0 Then
                Dim strSelect As String = "  tsbFieldName= '{@tsbFieldName}' "
                strSelect = strSelect.Replace("{@tsbFieldName}", "備註")
                ' When attachment rows exist, at least one must have tsbFieldName 備註, because the
                ' first match is indexed directly.
                strContent = dtTsbPayAttPaid.Select(strSelect)(0)("tsbContent").ToString
                dtDetail.Rows(0)("備註") = strContent
            Else
                dtDetail.Rows(0)("備註") = ""
            End If

            PrintExcel("Gen02", dtDetail)
        Else
            Show("無資料可列印")
        End If
    End Sub

    ''' <summary>
    ''' Shared, so it can be called without a page instance. It passes no group column and one copy,
    ''' and does nothing when objDT is Nothing.
    ''' </summary>
    Public Shared Sub PrintExcel(ByVal parReportName As String, ByVal objDT As DataTable)
        Dim strGroupNo As String
        Dim strCopies As String = "1" '列印份數

        If Not objDT Is Nothing Then
            If objDT.Rows.Count > 0 Then
                ExcelHelper.ShowExcelObj.ShowExcel(objDT, parReportName & ".xls", strGroupNo, True, Nothing, True, Nothing, 1, 0, strCopies, Nothing, Nothing, Nothing) '列印檔案
            Else
                Show("找不到該筆資料列印。")
            End If
        End If
    End Sub

End Class
