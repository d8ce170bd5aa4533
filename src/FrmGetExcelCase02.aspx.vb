' Produces an Excel report download. Page_Load copies the query-string parameters into page fields
' and then calls ActCase02, which reads those fields. ActCase02 fetches the report table, settles
' the output file name and passes both to ExcelHelper.
Imports System.Web

Public Class FrmRptCase02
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
        ' Appending "" turns a missing parameter into an empty string, and Val yields 0 for empty
        ' or non-numeric text; the Double it returns is converted to Integer on assignment.
        intAcmYear = Val(Request.QueryString("acmyear") & "")
        intAcmNo = Val(Request.QueryString("acmno") & "")
        intAcmNo1 = Val(Request.QueryString("acmno1") & "")
        intAcmNoPrv = Request.QueryString("AcmNoPrv")
        intAcpPayYear = Val(Request.QueryString("acppayyear") & "")
        intAcpPayNo = Val(Request.QueryString("acppayno") & "")
        intAcpPayNo1 = Val(Request.QueryString("acppayno1") & "")
        intAcpPayNoPrv = Request.QueryString("acpPayNoPrv")
        ' Val's numeric result is stored as text, so an absent rptstyle gives "0".
        strRptStyle = Val(Request.QueryString("rptstyle") & "")
        intPage1Qty = Val(Request.QueryString("page1qty") & "")
        intPage2Qty = Val(Request.QueryString("page2qty") & "")
        strVisaStage = Request.QueryString("VisaStage") & ""
        ActCase02()
    End Sub

    Private Sub ActCase02()
        Dim connectionString As String = System.Web.Configuration.WebConfigurationManager.ConnectionStrings("SqlDbConnStr").ToString
        Dim isHakka As Boolean = False
        ' The flag is set only when the configured connection string contains this marker text,
        ' and it goes to the query as its last argument.
        If connectionString.Contains("HPAGFC") Then
            isHakka = True
        End If

        Dim dt As DataTable
        dt = DB.ActReports.DAT.CDC.GetCase02DT(intAcmYear, intAcmNoPrv, intAcmNo, intAcmNo1, intAcpPayYear, intAcpPayNo, intAcpPayNo1, intAcpPayNoPrv, , , , strVisaStage, isHakka)
        ' RptFlag must be present, since IndexOf is called on it; a dot after the first character
        ' keeps the name as given ("Rpt.xlsx" stays), while "Rpt" becomes "Rpt.xls".
        If strRptFlag.IndexOf(".") > 0 Then
            strRptFlag = strRptFlag
        Else
            strRptFlag = strRptFlag & ".xls"
        End If

        '輸出文件保存的實體路徑（download地址由webconfig中的獲取)---必填項，系統自動獲取保存路徑
        Dim ReportPath As String = ""
        ExcelHelper.ShowExcelObj.ShowExcel(dt, strRptFlag, ReportPath, strRptStyle, Nothing, True, Nothing, 1, 0, "1", Nothing, Nothing, Nothing)

    End Sub

End Class
