Imports DB.LSBAct.DAT
Imports DB.ActReports.DAT
Imports DB.BasicData.DAT
Imports ToolsFun.WebMsgFun
Imports ToolsFun.SysFun
Imports System.Web.UI.WebControls


Partial Public Class FrmRptGen03
    Inherits System.Web.UI.Page
    Dim intAcmYear, intAcmNo, intAcmNo1, intAcmNoPrv, intAcpPayYear, intAcpPayNo As Integer, intAcpPayNo1 As Integer = 0, intAcpPayNoPrv As Integer
    Dim strRptStyle As String = "0"
    Dim strRptFlag As String
    Dim intPage1Qty, intPage2Qty As Integer
    Dim strVisaStage As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' GetFileName keeps only the last path segment, so "x/Gen03" becomes "Gen03", which later
        ' becomes the output file name.
        strRptFlag = System.IO.Path.GetFileName(Request.QueryString("RptFlag"))
        intAcmYear = Val(Request.QueryString("acmyear") & "")
        intAcmNo = Val(Request.QueryString("acmno") & "")
        intAcmNo1 = Val(Request.QueryString("acmno1") & "")
        ' Assigned without Val, so a missing value becomes 0 but non-numeric text throws a
        ' conversion error. intAcpPayNoPrv behaves the same way.
        intAcmNoPrv = Request.QueryString("AcmNoPrv")
        intAcpPayYear = Val(Request.QueryString("acppayyear") & "")
        intAcpPayNo = Val(Request.QueryString("acppayno") & "")
        intAcpPayNo1 = Val(Request.QueryString("acppayno1") & "")
        intAcpPayNoPrv = Request.QueryString("acpPayNoPrv")
        ' Val makes a missing style "0", which selects the first ShowExcel branch below.
        strRptStyle = Val(Request.QueryString("rptstyle") & "")
        intPage1Qty = Val(Request.QueryString("page1qty") & "")
        intPage2Qty = Val(Request.QueryString("page2qty") & "")
        strVisaStage = Request.QueryString("VisaStage") & ""
        Dim strIsPlanCode301 = Request.QueryString("isPlanCode301") & ""
        If String.IsNullOrEmpty(strIsPlanCode301) Then
            strIsPlanCode301 = "1"
        End If
        If intPage1Qty = 0 Then intPage1Qty = 5

        Dim dsPrint = New DataSet
        ' VisaStage selects the stage codes: P sends 1 and 2, PM sends 2 and 3, P1 sends 3.
        ' AcmNoPrv is used when it is nonzero, otherwise acmno. Any other stage keeps the empty
        ' DataSet, which ends at the no-data message.
        If strVisaStage = "P" Then
            dsPrint = BL.Act.WS.BLRptGen03.GetPrintData(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, intAcmNo1, intAcpPayNo1, New Generic.List(Of String)({"1", "2"}))
        ElseIf strVisaStage = "PM" Then
            dsPrint = BL.Act.WS.BLRptGen03.GetPrintData(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, intAcmNo1, intAcpPayNo1, New Generic.List(Of String)({"2", "3"}))
        ElseIf strVisaStage = "P1" Then
            dsPrint = BL.Act.WS.BLRptGen03.GetPrintData(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, intAcmNo1, intAcpPayNo1, New Generic.List(Of String)({"3"}))
        End If
        ' Adds ".xls" only when the name has no dot after its first character, so "Gen03" becomes
        ' "Gen03.xls" while "Gen03.xlsx" stays unchanged.
        Dim strFileName As String = strRptFlag & IIf(strRptFlag.IndexOf(".") > 0, "", ".xls")
        Dim strGroupNo As String = "GroupNo"

        If dsPrint.Tables.Count > 0 AndAlso dsPrint.Tables(0).Rows.Count > 0 Then
            ' Style "0" passes False as the fourth argument and any other style passes True. All
            ' other arguments are the same.
            If strRptStyle = "0" Then
                ExcelHelper.ShowExcelObj.ShowExcel(dsPrint, strFileName, Nothing, False, Nothing, True, Nothing, 1, 0, "1", Nothing, True, Nothing, Nothing, Nothing) '列印檔案
            Else
                ExcelHelper.ShowExcelObj.ShowExcel(dsPrint, strFileName, Nothing, True, Nothing, True, Nothing, 1, 0, "1", Nothing, True, Nothing, Nothing, Nothing) '列印檔案
            End If

        Else
            Show("無資料可列印")
        End If
    End Sub



End Class
