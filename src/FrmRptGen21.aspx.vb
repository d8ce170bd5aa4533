' Builds the Gen21 report by reading the query values and passing the Gen21 data and report name
' to the shared FrmRptGen06.PrintExcel. The file name, GroupNo page breaks and empty-data message
' therefore follow Gen06.
Imports ExcelHelper.ShowExcelObj
Imports ToolsFun

Public Class FrmRptGen21
    Inherits System.Web.UI.Page

#Region "變數"
    Dim strRptFlag As String        '報表種類'1.應付憑單2.領現憑單3.匯款憑單
    Dim intAcmYear As Integer    '會計年度
    Dim intAcmNo As Integer    '關聯號查詢區間_起迄
    Dim intAcmNo1 As Integer    '關聯號查詢區間_起迄
    Dim intAcpPayYear As Integer
    Dim intAcpPayNo As Integer    '國庫支付交易號
    Dim strAcmWordNum As String        '類別
    Dim strRptStyle As String    ' 0:直式2:橫式


#End Region

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '從前一個頁面傳來的參數
        strRptFlag = Request.QueryString("rptflag")
        intAcmYear = Request.QueryString("acmYear")
        intAcmNo = Request.QueryString("AcmNo")
        intAcpPayYear = Request.QueryString("AcpPayYear")
        intAcpPayNo = Request.QueryString("AcpPayNo")
        strAcmWordNum = Request.QueryString("AcmWordNum")
        strRptStyle = Val(Request.QueryString("rptstyle") & "") ' 0:直2:橫

        ' Only the year and AcmNo reach GetGen21DT. The result goes out as "Gen21.xls", and a
        ' Nothing table produces no output.
        FrmRptGen06.PrintExcel("Gen21", DB.ActReports.DAT.CDC.GetGen21DT(intAcmYear, intAcmNo))

    End Sub

End Class
