' Builds the Gen09 report in the same way as Gen08, except that the data arrives as a DataSet that
' may hold several tables. Each table is passed to the DataSet overload of ShowExcel. The workbook
' name records how many tables there are, and no page-break field is used. Page_Load fills the
' fields and then calls PrintExcel, which reads them.
Imports ExcelHelper.ShowExcelObj
Imports ToolsFun

Public Class FrmRptGen09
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
        intAcpPayYear = Request("acpPayYear")
        intAcpPayNo = Request("acpPayNo")
        intAcpPayNo1 = Request("acpPayNo1")
        intAcpPayNoPrv = Request("acpPayNoPrv")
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

        ' As in Gen08, a non-zero AcmNoPrv is used as the start number instead of AcmNo.
        Dim ds As DataSet = DB.ActReports.DAT.CDC.GetGen09DT(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, strAcmWordNum, intAcpPayNo1, intAcmNo1, strVisaStage, strPrintAddVisaFlag)

        Dim strPageBreakFieldName As String = ""
        ' Only the first table's row count decides whether to print. Later tables may be empty.
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then

            ' When the name has a dot, its last four characters are dropped, assuming an extension
            ' such as ".xls". For example, "Gen09.xls" becomes "Gen09".
            If strRptFlag.IndexOf(".") > 0 Then
                strRptFlag = Left(strRptFlag, Len(strRptFlag) - 4)
            End If

            ' The table count is appended, so "Gen09" with 3 tables becomes "Gen09_3.xls".
            strRptFlag = strRptFlag & "_" & ds.Tables.Count
            strRptFlag = strRptFlag & ".xls"

            If strRptStyle = "0" Then
                ' The DataSet overload takes two more arguments than the DataTable one. Its fourth
                ' argument is False for style "0" and True otherwise.
                ShowExcel(ds, strRptFlag, strPageBreakFieldName, False, Nothing, True, Nothing, 1, 0, "1", Nothing, True, Nothing, Nothing, Nothing)
            Else
                ShowExcel(ds, strRptFlag, strPageBreakFieldName, True, Nothing, True, Nothing, 1, 0, "1", Nothing, True, Nothing, Nothing, Nothing)
            End If

        Else
            WebMsgFun.Show("無資料可列印")
        End If

    End Sub

End Class
