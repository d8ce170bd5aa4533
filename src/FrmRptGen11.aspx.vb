' Builds the Gen11 report entirely inside Page_Load. It reads numeric range values, maps VisaStage
' to a list of page numbers, fetches a DataSet from BLRptGen11.GetPrintData, and writes it as an
' Excel workbook or shows a no-data message. "P" asks for pages 1 and 2, "PM" for 2 and 3, and
' "P1" for 3. Any other stage leaves the DataSet empty, which ends at the message.
Partial Public Class FrmRptGen11
    Inherits System.Web.UI.Page

#Region "變數"
    Dim strRptFlag As String        '報表種類
    Dim intAcmYear As Integer    '會計年度
    Dim intAcmNo, intAcmNo1, intAcmNoPrv As Integer    '類別
    Dim intAcpPayYear As Integer    '不定
    Dim intAcpPayNo, intAcpPayNoPrv As Integer   '國庫支付交易號
    Dim intAcpPayNo1 As Integer = 0   '國庫支付交易號迄
    Dim strRptStyle As String = "0"    ' 0:直式2:橫式
    Dim intPage1Qty, intPage2Qty As Integer
    Dim strVisaStage As String
#End Region

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        strRptFlag = Request.QueryString("RptFlag")
        intAcmYear = Val(Request.QueryString("acmyear") & "")   'acmYear
        intAcmNo = Val(Request.QueryString("acmno") & "")
        intAcmNo1 = Val(Request.QueryString("acmno1") & "")
        ' Unlike the neighbouring values, AcmNoPrv and acpPayNoPrv are assigned directly rather
        ' than through Val.
        intAcmNoPrv = Request.QueryString("AcmNoPrv")
        intAcpPayYear = Val(Request.QueryString("acppayyear") & "")    'acpPayYear
        intAcpPayNo = Val(Request.QueryString("acppayno") & "")   'acpPayNo
        intAcpPayNo1 = Val(Request.QueryString("acppayno1") & "")
        intAcpPayNoPrv = Request.QueryString("acpPayNoPrv")

        strRptStyle = Val(Request.QueryString("rptstyle") & "")
        intPage1Qty = Val(Request.QueryString("page1qty") & "")
        intPage2Qty = Val(Request.QueryString("page2qty") & "")
        strVisaStage = Request.QueryString("VisaStage") & ""

        ' A missing or zero page1qty defaults to 5.
        If intPage1Qty = 0 Then
            intPage1Qty = 5
        End If

        Dim listPage As List(Of String)
        ' Starting from an empty DataSet lets an unmatched stage reach the Tables.Count test with
        ' zero tables instead of Nothing.
        Dim ds As New DataSet

        ' The stage is matched exactly and case-sensitively, so "p" falls through to no data.
        If strVisaStage = "P" Then
            listPage = New List(Of String)(New String() {"1", "2"})
            ' As in the other reports, a non-zero AcmNoPrv replaces AcmNo as the start number.
            ds = BL.Act.WS.BLRptGen11.GetPrintData(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, intAcmNo1, intAcpPayNo1, listPage)
        ElseIf strVisaStage = "PM" Then
            listPage = New List(Of String)(New String() {"2", "3"})
            ds = BL.Act.WS.BLRptGen11.GetPrintData(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, intAcmNo1, intAcpPayNo1, listPage)
        ElseIf strVisaStage = "P1" Then
            listPage = New List(Of String)(New String() {"3"})
            ds = BL.Act.WS.BLRptGen11.GetPrintData(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, intAcmNo1, intAcpPayNo1, listPage)
        End If

        ' "Gen11" gives "Gen11.xls", while a name already holding a dot after its first character
        ' is kept as is.
        Dim strFileName As String = strRptFlag & IIf(strRptFlag.IndexOf(".") > 0, "", ".xls")
        Dim strPageBreakFieldName As String = "GroupNo"
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then

            If strRptStyle = "0" Then
                ' The page-break argument here is Nothing, so pages are not split by a field. The
                ' fourth argument is False for style "0".
                ExcelHelper.ShowExcelObj.ShowExcel(ds, strFileName, Nothing, False, Nothing, True, Nothing, 1, 0, "1", Nothing, True, Nothing, Nothing, Nothing)
            Else
                ExcelHelper.ShowExcelObj.ShowExcel(ds, strFileName, Nothing, True, Nothing, True, Nothing, 1, 0, "1", Nothing, True, Nothing, Nothing, Nothing)
            End If

        Else
            ToolsFun.WebMsgFun.Show("無資料可列印")
        End If
    End Sub

End Class
