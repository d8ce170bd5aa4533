' Produces an Excel report: Page_Load copies the query-string parameters into page fields and
' calls ActCDCProd03, which fetches a DataTable with them, turns RptFlag into an .xls file name
' and passes both to ExcelHelper.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class FrmRptProd03
    Inherits System.Web.UI.Page

    Dim strRptFlag As String
    Dim intAcmYear As Integer
    Dim intAcmNo As Integer
    Dim intAcmNo1 As Integer
    Dim strAcmWordNum As String
    Dim intAcpPayYear As Integer = 0
    Dim intAcpPayNo As Integer = 0
    Dim intAcpPayNo1 As Integer = 0
    Dim bolDownLoadFlag As Boolean = False
    Dim intPage1Qty As Integer '第1頁筆數, 因為是給頂呈文准單用, 故可能需要小於14筆
    Dim intPage2Qty As Integer '第2頁後筆數
    Dim strRptStyle As String = "0" '報表類別: 0:不帶log, 1:帶log

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strRptFlag = Request.QueryString("RptFlag")
        ' AcmYear, AcmNo and AcmNo1 are converted from the raw query text to Integer on
        ' assignment, without Val.
        intAcmYear = Request.QueryString("AcmYear")
        intAcmNo = Request.QueryString("AcmNo")
        intAcmNo1 = Request.QueryString("AcmNo1")
        strAcmWordNum = Request.QueryString("AcmWordNum")
        intAcpPayYear = Val(Request.QueryString("acppayyear") & "")
        intAcpPayNo = Val(Request.QueryString("acppayno") & "")
        intAcpPayNo1 = Val(Request.QueryString("acppayno1") & "")
        ' Val after appending "" gives 0 for a missing or non-numeric page count.
        intPage1Qty = Val(Request.QueryString("page1qty") & "")
        intPage2Qty = Val(Request.QueryString("page2qty") & "")
        strRptStyle = Request.QueryString("rptstyle")

        ActCDCProd03()

    End Sub

    Private Sub ActCDCProd03()
        Dim dt As DataTable

        dt = DB.ActReports.DAT.CDC.GetProd03DT(intAcmYear, intAcmNo, , strAcmWordNum, -1, , , , intAcmNo1, intPage1Qty, intPage2Qty, strRptStyle)
        Dim strOtherRptFlag As String = ""
        ' With strOtherRptFlag empty, only the text before the first dot is kept and ".xls" added,
        ' so "Prod03.xlsx" and "Prod03" both become "Prod03.xls"; RptFlag must be supplied for
        ' IndexOf to run.
        If strRptFlag.IndexOf(".") > 0 Then
            strRptFlag = strRptFlag.Split("."c)(0) & strOtherRptFlag & ".xls"
        Else
            strRptFlag = strRptFlag & strOtherRptFlag & ".xls"
        End If

        '輸出文件保存的實體路徑（download地址由webconfig中的獲取)---必填項，系統自動獲取保存路徑
        Dim ReportPath As String = ""
        ExcelHelper.ShowExcelObj.ShowExcel(dt, strRptFlag, ReportPath, strRptStyle, Nothing, True, Nothing, 1, 0, "1", Nothing, Nothing, Nothing)

    End Sub

End Class
