Imports System.Web.UI.Page
Public Class FrmRptCash06
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Dim strRptFlag As String
    Dim intAcmYear As Integer
    Dim intAcmNo As Integer
    Dim intAcmNo1 As Integer
    Dim intAcmNoPrv As Integer
    Dim strAcmWordNum As String
    Dim intAcpPayYear As Integer
    Dim intAcpPayNo As Integer
    Dim intAcpPayNo1 As Integer
    Dim intAcpPayNoPrv As Integer
    Dim strRptStyle As String = "0"
    Dim strVisaStage As String, strPrintAddVisaFlag As String = "0"
    Dim strType As String = ""


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strRptFlag = Request.QueryString("RptFlag")
        intAcmYear = Request.QueryString("AcmYear")
        intAcmNo = Request.QueryString("AcmNo")
        intAcmNo1 = Request.QueryString("AcmNo1")
        intAcmNoPrv = Request.QueryString("AcmNoPrv")
        strAcmWordNum = Request.QueryString("AcmWordNum")
        intAcpPayYear = Request.QueryString("acpPayYear")
        intAcpPayNo = Request.QueryString("acpPayNo")
        intAcpPayNo1 = Request.QueryString("acpPayNo1")
        intAcpPayNoPrv = Request.QueryString("acpPayNoPrv")
        ' Val returns a number that is stored back as text. "1" stays "1", and a missing value
        ' becomes "0", which is the value PrintExcel tests for.
        strRptStyle = Val(Request.QueryString("rptstyle") & "")

        strVisaStage = Request.QueryString("VisaStage") & ""

        strPrintAddVisaFlag = Val(Request.QueryString("printAddvisa") & "")
        strType = Request.QueryString("type")
        PrintExcel()
    End Sub

    Private Sub PrintExcel()
        ' A non-zero AcmNoPrv takes the place of AcmNo as the second argument. With AcmNoPrv=5 and
        ' AcmNo=12 the call gets 5; with AcmNoPrv=0 it gets 12.
        Dim ds As System.Data.DataSet = BL.Act.WS.BLRptCash06.GetPrintData(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcmNo1)
        ' The same rule applies as elsewhere: a name without a dot after its first character gets
        ' ".xls".
        If strRptFlag.IndexOf(".") > 0 Then
        Else
            strRptFlag &= ".xls"
        End If
        Dim strSubjectList As String = ""
        ' Export happens only when the first table holds at least one row. Otherwise the user gets
        ' a no-data message instead of a file.
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            ' Any rptstyle other than "0" selects the True format flag.
            If strRptStyle = "0" Then
                ExcelHelper.ShowExcelObj.ShowExcel(ds, strRptFlag, strSubjectList, False)
            Else
                ExcelHelper.ShowExcelObj.ShowExcel(ds, strRptFlag, strSubjectList, True)
            End If

        Else
            ToolsFun.WebMsgFun.Show("無資料可列印")
        End If
    End Sub
End Class
