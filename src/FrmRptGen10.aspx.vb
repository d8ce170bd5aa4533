' Builds the Gen10 report. It follows the DataSet path of Gen09 but passes an extra "type" value
' to the data call and names the file without a table count. Page_Load stores every value in
' fields before PrintExcel reads them. Unlike Gen08 and Gen09, every value, including the payment
' numbers, is read only from the query string.
Imports ExcelHelper.ShowExcelObj
Imports ToolsFun
Imports DB.ActReports.DAT

Public Class FrmRptGen10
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
    Dim strType As String = ""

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
        ' Unlike Gen08 and Gen09, these come only from QueryString, so form or cookie values with
        ' the same name are ignored.
        intAcpPayYear = Request.QueryString("acpPayYear")
        intAcpPayNo = Request.QueryString("acpPayNo")
        intAcpPayNo1 = Request.QueryString("acpPayNo1")
        intAcpPayNoPrv = Request.QueryString("acpPayNoPrv")
        strRptStyle = Val(Request.QueryString("rptstyle") & "") ' 0:直2:橫
        strVisaStage = Request.QueryString("VisaStage") & ""
        strPrintAddVisaFlag = Val(Request.QueryString("printAddvisa") & "")

        ' Read without & "", so a missing type reaches GetGen10DT as Nothing.
        strType = Request.QueryString("type")

        PrintExcel()

    End Sub

    ''' <summary>
    ''' 列印Excel
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PrintExcel()

        ' CDC is imported at file level, so it is named here without the DB.ActReports.DAT prefix.
        Dim ds As DataSet = CDC.GetGen10DT(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, strAcmWordNum, intAcpPayNo1, intAcmNo1, strVisaStage, strPrintAddVisaFlag, strType)

        ' A name with an extension is kept, and otherwise ".xls" is added. For example, "Gen10"
        ' becomes "Gen10.xls".
        If strRptFlag.IndexOf(".") > 0 Then
            strRptFlag = strRptFlag
        Else
            strRptFlag = strRptFlag & ".xls"
        End If

        Dim strPageBreakFieldName As String = ""
        ' Printing depends on the first table having rows. Further tables are sent as they come.
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then

            If strRptStyle = "0" Then
                ShowExcel(ds, strRptFlag, strPageBreakFieldName, False, Nothing, True, Nothing, 1, 0, "1", Nothing, True, Nothing, Nothing, Nothing)
            Else
                ShowExcel(ds, strRptFlag, strPageBreakFieldName, True, Nothing, True, Nothing, 1, 0, "1", Nothing, True, Nothing, Nothing, Nothing)
            End If

        Else
            WebMsgFun.Show("無資料可列印")
        End If

    End Sub

End Class
