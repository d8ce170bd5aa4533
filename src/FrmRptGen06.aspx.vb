' Reads voucher query values from the URL, fills in a treasury payment number when none is given,
' fetches the Gen06 table and sends it to the browser as an Excel workbook split into pages by
' GroupNo. Page_Load gathers the values and builds the table. PrintExcel only formats and sends
' it. PrintExcel is Shared and takes the report name and table as arguments, so FrmRptGen21 reuses
' it with its own data.
Imports ExcelHelper.ShowExcelObj
Imports ToolsFun

Public Class FrmRptGen06
    Inherits System.Web.UI.Page

#Region "變數"
    Dim strRptFlag As String        '報表種類'1.應付憑單2.領現憑單3.匯款憑單
    Dim intAcmYear, intAcmNoPrv As Integer    '會計年度
    Dim intAcmNo, intAcmNo1 As Integer    '關聯號查詢區間_起迄
    Dim intAcpPayYear As Integer    '不定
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
        intAcmNo1 = Request.QueryString("AcmNo1")
        intAcpPayYear = Request.QueryString("AcpPayYear")
        ' Val with & "" turns a missing or non-numeric AcpPayNo into 0, and 0 sends control into
        ' the lookup below.
        intAcpPayNo = Val(Request.QueryString("AcpPayNo") & "")
        strAcmWordNum = Request.QueryString("AcmWordNum")
        strRptStyle = Val(Request.QueryString("rptstyle") & "") ' 0:直2:橫

        ' With no payment number given, GetAutoTmpPayNoVal supplies one. It gets the same year as
        ' both start and end year and AcmNo..AcmNo1 as the number range.
        If intAcpPayNo = 0 Then
            intAcpPayNo = DB.BaseSql.DAT.BasePayVal.GetAutoTmpPayNoVal(intAcmYear, intAcmNo, intAcmYear, intAcmNo1, Nothing, Nothing, Nothing)
        End If

        Dim reportName As String = "Gen06" '報表名稱

        ' The query uses only the start number AcmNo. AcmNo1 reaches only the payment-number
        ' lookup above.
        Dim dt As DataTable = DB.ActReports.DAT.CDC.GetGen06DT(intAcmYear, intAcmNo, strAcmWordNum, intAcpPayYear, intAcpPayNo, Nothing, Nothing, Nothing)

        PrintExcel(reportName, dt)

    End Sub

    ''' <summary>
    ''' 列印Excel
    ''' </summary>
    ''' <param name="parReportName"></param>
    ''' <param name="objDT"></param>
    ''' <remarks></remarks>
    Shared Sub PrintExcel(ByVal parReportName As String, ByVal objDT As DataTable)

        ' Rows sharing a GroupNo value stay on one page, and each new value starts a page.
        Const conPageBreakFieldName As String = "GroupNo" '依照傳票號碼分頁
        Dim strPageBreakValue As String = "1"

        ' A Nothing table produces neither a file nor a message. An empty table shows a message
        ' instead of an empty workbook.
        If Not objDT Is Nothing Then
            If objDT.Rows.Count > 0 Then
                ' The file name is the report name plus ".xls", for example "Gen06" gives
                ' "Gen06.xls".
                ShowExcel(objDT, parReportName & ".xls", conPageBreakFieldName, True, Nothing, True, Nothing, 1, 0, strPageBreakValue, Nothing, Nothing, Nothing)
            Else
                WebMsgFun.Show("找不到該筆資料列印。")
            End If
        End If

    End Sub

End Class
