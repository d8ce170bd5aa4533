' Produces an Excel report from a DataSet whose content depends on the VisaStage query parameter.
' Page_Load reads the query string and defaults the first-page row count. It then asks
' BLRptGen031.GetPrintData for the data with a stage-specific list of codes. Finally it either
' sends the workbook through ExcelHelper or shows a no-data message.
Imports System.Web
Imports System.Web.UI
Imports BL.Act.WS

Public Class FrmRptGen031
    Inherits System.Web.UI.Page
    Dim intAcmYear As Integer
    Dim intAcmNo As Integer
    Dim intAcmNo1 As Integer
    Dim intAcmNoPrv As Integer '上一批次服務計畫編號
    Dim intAcpPayYear As Integer
    Dim intAcpPayNo As Integer
    Dim intAcpPayNo1 As Integer = 0
    Dim intAcpPayNoPrv As Integer '上一批次核定編號
    Dim strRptStyle As String = "0" '報表類別: 0:不帶log, 1:帶log
    Dim strRptFlag As String
    Dim intPage1Qty As Integer '第1頁筆數, 因為是給頂呈文准單用, 故可能需要小於14筆
    Dim intPage2Qty As Integer '第2頁後筆數
    Dim strVisaStage As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strRptFlag = Request.QueryString("RptFlag")
        intAcmYear = Val(Request.QueryString("acmyear") & "")
        intAcmNo = Val(Request.QueryString("acmno") & "")
        intAcmNo1 = Val(Request.QueryString("acmno1") & "")
        intAcmNoPrv = Request.QueryString("AcmNoPrv")
        intAcpPayYear = Val(Request.QueryString("acppayyear") & "")
        intAcpPayNo = Val(Request.QueryString("acppayno") & "")
        intAcpPayNo1 = Val(Request.QueryString("acppayno1") & "")
        intAcpPayNoPrv = Request.QueryString("acpPayNoPrv")
        strRptStyle = Val(Request.QueryString("rptstyle") & "")
        intPage1Qty = Val(Request.QueryString("page1qty") & "")
        intPage2Qty = Val(Request.QueryString("page2qty") & "")
        strVisaStage = Request.QueryString("VisaStage") & ""
        ' A missing or zero page1qty falls back to 5 rows on the first page.
        If intPage1Qty = 0 Then
            intPage1Qty = 5
        End If
        ' Starts as an empty DataSet, so when VisaStage matches none of P, PM or P1 no query runs,
        ' Tables.Count stays 0 and the no-data message is shown.
        Dim ds As New DataSet
        ''#1040104-108年管控表:資產負債表報表移除科目欄位的中文名稱,依VisaStage過濾資料
        ''20191224-108年度管控表:資產負債表，報表增列第3欄科目代號與科目名稱
        '最終核定數
        If strVisaStage = "P" Then
            ' Every branch passes the previous plan number when it is non-zero, else the current
            ' one (AcmNoPrv=0 with acmno=7 gives 7); the branches differ only in the code list: P
            ' sends 1 and 2, PM sends 2 and 3, P1 sends 3.
            ds = BLRptGen031.GetPrintData(intAcmYear,
                                          If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv),
                                          intAcpPayYear,
                                          intAcpPayNo,
                                          intAcpPayNoPrv, intAcmNo1, intAcpPayNo1,
                                          New List(Of String) From {"1", "2"})
            '覆核數＝上一批次覆核數 - 本批次負償覆核數本次情形
        ElseIf strVisaStage = "PM" Then
            ds = BLRptGen031.GetPrintData(intAcmYear,
                                          If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv),
                                          intAcpPayYear,
                                          intAcpPayNo,
                                          intAcpPayNoPrv, intAcmNo1, intAcpPayNo1,
                                          New List(Of String) From {"2", "3"})
        ElseIf strVisaStage = "P1" Then
            ds = BLRptGen031.GetPrintData(intAcmYear,
                                          If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv),
                                          intAcpPayYear,
                                          intAcpPayNo,
                                          intAcpPayNoPrv, intAcmNo1, intAcpPayNo1,
                                          New List(Of String) From {"3"})
        End If
        ' IIf adds ".xls" only when no dot appears after the first character, so a name with an
        ' existing extension is kept as given.
        Dim strOtherRptFlag As String = strRptFlag & IIf(strRptFlag.IndexOf(".") > 0, "", ".xls")

        '輸出文件保存的實體路徑（download地址由webconfig中的獲取)---必填項，系統自動獲取保存路徑
        Dim ReportPath As String = ""
        ' Output needs at least one table whose first table has rows; an empty result from any
        ' stage ends in the message instead.
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            ' strRptStyle came through Val, so an absent or non-numeric rptstyle gives "0"; the
            ' two calls differ only in the fourth argument, False here and True otherwise.
            If strRptStyle = "0" Then

                ExcelHelper.ShowExcelObj.ShowExcel(ds, strOtherRptFlag, Nothing, False, Nothing, True, Nothing, 1, 0, "1", Nothing, True, Nothing, Nothing, Nothing)
            Else

                ExcelHelper.ShowExcelObj.ShowExcel(ds, strOtherRptFlag, Nothing, True, Nothing, True, Nothing, 1, 0, "1", Nothing, True, Nothing, Nothing, Nothing)
            End If
        Else
            ToolsFun.WebMsgFun.Show("無資料可列印")
        End If
    End Sub


End Class
