' Builds the Gen08 report. Page_Load copies the range, previous-number, visa-stage and print-flag
' values into fields, then calls PrintExcel, which reads those fields. That call therefore has to
' come after every assignment. PrintExcel fetches one DataTable, takes the download file name from
' RptFlag, and sends the workbook paged by GroupNo. A style other than "0" selects the other
' layout.
Imports ExcelHelper.ShowExcelObj
Imports ToolsFun

Public Class FrmRptGen08
    Inherits System.Web.UI.Page

#Region "變數"
    Dim strRptFlag As String        '報表種類'1.應付憑單2.領現憑單3.匯款憑單
    Dim intAcmYear As Integer    '會計年度
    Dim intAcmNo As Integer    '關聯號查詢區間_起迄
    Dim intAcmNo1 As Integer    '關聯號查詢區間_起迄
    Dim intAcmNoPrv As Integer
    Dim strAcmWordNum As String        '類別
    Dim intAcpPayYear As Integer
    Dim intAcpPayNo As Integer    '國庫支付交易號
    Dim intAcpPayNo1 As Integer
    Dim intAcpPayNoPrv As Integer
    Dim strRptStyle As String = "0"    ' 0:直式2:橫式
    Dim strVisaStage As String
    Dim strPrintAddVisaFlag As String = "0"

#End Region

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '從前一個頁面傳來的參數
        strRptFlag = Request.QueryString("RptFlag")
        intAcmYear = Request.QueryString("AcmYear")
        intAcmNo = Request.QueryString("AcmNo")
        intAcmNo1 = Request.QueryString("AcmNo1")
        intAcmNoPrv = Request.QueryString("AcmNoPrv")
        strAcmWordNum = Request.QueryString("AcmWordNum")
        ' Request(...) searches the query string, form, cookies and server variables, while the
        ' values above come only from the query string.
        intAcpPayYear = Request("acpPayYear")
        intAcpPayNo = Request("acpPayNo")
        intAcpPayNo1 = Request("acpPayNo1")
        intAcpPayNoPrv = Request("acpPayNoPrv")
        ' Val returns a number that becomes its text form, so a missing rptstyle gives "0" and "2"
        ' stays "2".
        strRptStyle = Val(Request.QueryString("rptstyle") & "") ' 0:直2:橫
        strVisaStage = Request.QueryString("VisaStage") & ""
        strPrintAddVisaFlag = Val(Request.QueryString("printAddvisa") & "")

        PrintExcel()

    End Sub

    ''' <summary>
    ''' 列印Excel
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PrintExcel()

        ' A non-zero AcmNoPrv replaces AcmNo as the start number. For example, AcmNoPrv=0 with
        ' AcmNo=15 queries from 15, and AcmNoPrv=12 queries from 12.
        Dim dt As DataTable = DB.ActReports.DAT.CDC.GetGen08DT(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, strAcmWordNum, intAcpPayNo1, intAcmNo1, strVisaStage, strPrintAddVisaFlag)

        ' A dot after the first character counts as an extension. "Gen08.xls" is kept as is, and
        ' "Gen08" becomes "Gen08.xls".
        If strRptFlag.IndexOf(".") > 0 Then
            strRptFlag = strRptFlag
        Else
            strRptFlag = strRptFlag & ".xls"
        End If

        Dim strPageBreakFieldName As String = "GroupNo" '依照傳票號碼分頁
        If dt.Rows.Count > 0 Then

            ' The two calls differ only in the fourth argument: False for style "0", True for any
            ' other style.
            If strRptStyle = "0" Then
                ShowExcel(dt, strRptFlag, strPageBreakFieldName, False, Nothing, True, Nothing, 1, 0, "1", Nothing, Nothing, Nothing)
            Else
                ShowExcel(dt, strRptFlag, strPageBreakFieldName, True, Nothing, True, Nothing, 1, 0, "1", Nothing, Nothing, Nothing)
            End If

        Else
            WebMsgFun.Show("無資料可列印")
        End If

    End Sub

End Class
