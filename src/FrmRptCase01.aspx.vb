Option Compare Text
Public Class FrmRptCase01
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Dim strRptFlag As String
    Dim intAcmYear As Integer
    Dim intAcmNo As Integer
    Dim intAcmNo1 As Integer
    Dim strAcmWordNum As String
    Dim bolDownLoadFlag As Boolean = False
    Dim intPage1Qty As Integer
    Dim intPage2Qty As Integer
    Dim strRptStyle As String = "0"
    Dim OulLevel As Integer = 99
    Dim IsSumOul As Boolean = False

    ''' <summary>
    ''' Query-string values are copied into the fields and the export runs at once. page1qty,
    ''' page2qty and OulLevel go through Val, so a missing or non-numeric value becomes 0. OulLevel
    ''' therefore does not keep its declared 99 when the parameter is absent.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strRptFlag = Request.QueryString("RptFlag")
        intAcmYear = Request.QueryString("AcmYear")
        intAcmNo = Request.QueryString("AcmNo")
        intAcmNo1 = Request.QueryString("AcmNo1")
        strAcmWordNum = Request.QueryString("AcmWordNum")


        intPage1Qty = Val(Request.QueryString("page1qty") & "")

        intPage2Qty = Val(Request.QueryString("page2qty") & "")
        strRptStyle = Request.QueryString("rptstyle")
        OulLevel = Val(Request.QueryString("OulLevel") & "")

        ' Option Compare Text makes this comparison case-insensitive, so "TRUE" or "True" also
        ' turn IsSumOul on. Any other value leaves it False.
        IsSumOul = (Request.QueryString("IsSumOul") & "" = "true")

        ActCDCCase01()
    End Sub

    Private Sub ActCDCCase01()
        Dim TmpDT As DataTable = DB.ActReports.DAT.CDC.GetCase01DT(intAcmYear, _
       intAcmNo, Nothing, strAcmWordNum, -1, Nothing, Nothing, Nothing, intAcmNo1, _
       intPage1Qty, intPage2Qty, strRptStyle, Nothing, Nothing, Nothing, Nothing, OulLevel, IsSumOul)

        ' ".xls" is added only when no dot appears after the first character. For example,
        ' "Case01" becomes "Case01.xls", while "Case01.csv" stays as it is.
        If strRptFlag.IndexOf(".") > 0 Then
        Else
            strRptFlag &= ".xls"
        End If

        Dim strSubjectList As String = ""
        ' The subject list is passed empty. CBool turns the rptstyle text into the format switch,
        ' so "0" gives False and a non-zero number gives True.
        ExcelHelper.ShowExcelObj.ShowExcel(TmpDT, strRptFlag, strSubjectList, CBool(strRptStyle))
    End Sub

End Class
