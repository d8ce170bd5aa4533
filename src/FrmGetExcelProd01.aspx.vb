' Produces an Excel report in one of two forms chosen by the query string. Page_Load fills the
' page fields, then calls ActAcpPayProd01 when acppayno or acppayno1 is positive and ActCDCProd01
' otherwise. Each routine fetches its data with those fields, turns RptFlag into an .xls file name
' and hands both to ExcelHelper.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class FrmRptProd01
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
        ' These three are converted from the raw query text to Integer on assignment, without Val.
        intAcmYear = Request.QueryString("AcmYear")
        intAcmNo = Request.QueryString("AcmNo")
        intAcmNo1 = Request.QueryString("AcmNo1")
        strAcmWordNum = Request.QueryString("AcmWordNum")
        intAcpPayYear = Val(Request.QueryString("acppayyear") & "")
        intAcpPayNo = Val(Request.QueryString("acppayno") & "")
        intAcpPayNo1 = Val(Request.QueryString("acppayno1") & "")
        intPage1Qty = Val(Request.QueryString("page1qty") & "")
        intPage2Qty = Val(Request.QueryString("page2qty") & "")
        strRptStyle = Request.QueryString("rptstyle")
        ' Either number alone suffices: acppayno 0 with acppayno1 3 still selects the
        ' approval-batch report.
        If intAcpPayNo > 0 Or intAcpPayNo1 > 0 Then
            ActAcpPayProd01()
        Else
            ActCDCProd01()
        End If
    End Sub

    Private Sub ActCDCProd01()
        Dim aryParms As SortedList = DB.ActReports.DAT.CDC.GetProd01DT_NTPH(intAcmYear, intAcmNo, , strAcmWordNum, -1, , , , intAcmNo1, intPage1Qty, intPage2Qty, strRptStyle)
        Dim strOtherRptFlag As String = ""
        ' strOtherRptFlag is always empty here, so any text from the first dot on is dropped and
        ' ".xls" added: "Prod01.xlsx" and "Prod01" both become "Prod01.xls".
        If strRptFlag.IndexOf(".") > 0 Then
            strRptFlag = strRptFlag.Split("."c)(0) & strOtherRptFlag & ".xls"
        Else
            strRptFlag = strRptFlag & strOtherRptFlag & ".xls"
        End If

        '輸出文件保存的實體路徑（download地址由webconfig中的獲取)---必填項，系統自動獲取保存路徑
        Dim ReportPath As String = ""
        ExcelHelper.ShowExcelObj.ShowExcel(aryParms, strRptFlag, ReportPath, strRptStyle, Nothing, True, Nothing, 1, 0, "1", Nothing, True, Nothing, Nothing)

    End Sub

    Private Sub ActAcpPayProd01()
        Dim dt As DataTable

        dt = DB.ActReports.DAT.CDC.GetAcpPayProd01DT(intAcmYear, intAcmNo, intAcpPayYear, intAcpPayNo, intAcpPayNo1, intAcmNo1, , strAcmWordNum, -1, , , , -1, intPage1Qty, intPage2Qty, strRptStyle)
        ' 自訂備註 
        Dim strOtherRptFlag As String = ""
        ' Scans rows only until the first one whose acmEtcPayment reads as 1; a match sets the
        ' file-name suffix to "1", and an empty table leaves it empty.
        Dim i As Integer
        For i = 0 To dt.Rows.Count - 1
            If Val(dt.Rows(i).Item("acmEtcPayment") & "") = "1" Then '自訂備註="1"即代表刊物費
                strOtherRptFlag = "1"
                Exit For
            End If
        Next
        ' The suffix goes before ".xls": with a matching row, "Prod01" and "Prod01.xls" both
        ' become "Prod011.xls".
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
