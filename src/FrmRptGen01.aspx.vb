Imports DB.Base.BIZ
Imports DB.LSBAct.DAT.BasicData
Imports System.Web.UI.WebControls.GridView
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports ExcelHelper
Public Class FrmRptGen01
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid
    Protected WithEvents TBAcmWordNum As System.Web.UI.WebControls.TextBox
    Protected WithEvents DDLBgtDepName As System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDLAcpPassFlag As System.Web.UI.WebControls.DropDownList
    Protected WithEvents TBAcpMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents LBMemo As System.Web.UI.WebControls.Label
    Protected WithEvents BtnList As System.Web.UI.WebControls.Button
    Protected WithEvents GridView1 As System.Web.UI.WebControls.GridView
    Protected WithEvents BtnListSubject As System.Web.UI.WebControls.Button
    Protected WithEvents GVGroupPlan As System.Web.UI.WebControls.GridView

    Protected WithEvents BtnPrint As System.Web.UI.WebControls.Button
    Protected WithEvents CBFormat As System.Web.UI.WebControls.CheckBox

    Dim strRptFlag As String
    Dim intAcmYear As Integer
    Dim intAcmNoPrv As Integer
    Dim intAcmNo1 As Integer = 0
    Dim intAcmNo2 As Integer = 0
    Dim intAcpPayYear As Integer
    Dim intAcpPayNo As Integer
    Dim intAcpPayNo1 As Integer = 0
    Dim intAcpPayNoPrv As Integer
    Dim strAcmWordNum As String
    Dim strAcmKidNum As String
    Dim strBgtDepCode As String
    Dim strWorkDepCode As String
    Dim strDefUserNo As String
    Dim strDirectPrintFlag As String
    Dim strRptStyle As String = "0"
    Dim strVisaStage As String, strPrintAddVisaFlag As String = "0"
    Dim intAcmNo As Integer = 0
    ''' <summary>
    ''' The session is checked first, then the query string is read. VisaStage chooses which status
    ''' codes are fetched, and the result is exported or a no-data message is shown.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        CheckSession(Me, Session("Default_UserName"), 1)
        strBgtDepCode = Session("Default_UnitNo")

        strDefUserNo = Session("Default_UserNo")
        strRptFlag = Request.QueryString("rptflag") & ""
        intAcmYear = Request.QueryString("acmYear")

        intAcmNoPrv = Request.QueryString("AcmNoPrv")
        intAcmNo = Request.QueryString("AcmNo")
        intAcmNo1 = Val(Request.QueryString("acmno1") & "")
        intAcpPayYear = Request.QueryString("AcpPayYear")
        intAcpPayNo = Request.QueryString("AcpPayNo")
        intAcpPayNo1 = Request.QueryString("AcpPayNo1")
        intAcpPayNoPrv = Request.QueryString("acpPayNoPrv")

        strAcmKidNum = Request.QueryString("acmkidNum") & ""

        strAcmWordNum = Request.QueryString("acmWordNum") & ""

        strDirectPrintFlag = Request.QueryString("directprint")
        strRptStyle = Val(Request.QueryString("rptstyle") & "")

        strVisaStage = Request.QueryString("VisaStage") & ""

        strPrintAddVisaFlag = Val(Request.QueryString("printAddvisa") & "")
        ' When AcpPayYear is 0, it falls back to the accounting year. For example, acmYear=112
        ' with no AcpPayYear sends 112 as the pay year.
        If intAcpPayYear = 0 Then intAcpPayYear = intAcmYear
        Dim ds As New System.Data.DataSet
        ' The last argument is a list of codes chosen by VisaStage: "P" gives {"1","2"}, "PM"
        ' gives {"2","3"} and "P1" gives {"3"}. Any other value leaves ds as the new empty DataSet
        ' with no tables, so the no-data branch below runs. As in the other report, a non-zero
        ' AcmNoPrv replaces AcmNo.
        If strVisaStage = "P" Then
            ds = BL.Act.WS.BLRptGen01.GetPrintData(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, intAcmNo1, intAcpPayNo1, New List(Of String)(New String() {"1", "2"}))
        ElseIf strVisaStage = "PM" Then
            ds = BL.Act.WS.BLRptGen01.GetPrintData(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, intAcmNo1, intAcpPayNo1, New List(Of String)(New String() {"2", "3"}))
        ElseIf strVisaStage = "P1" Then
            ds = BL.Act.WS.BLRptGen01.GetPrintData(intAcmYear, If(intAcmNoPrv = 0, intAcmNo, intAcmNoPrv), intAcpPayYear, intAcpPayNo, intAcpPayNoPrv, intAcmNo1, intAcpPayNo1, New List(Of String)(New String() {"3"}))
        End If
        Dim strRptFlag1 As String = strRptFlag
        ' The extension is added to a copy, so strRptFlag itself keeps the name exactly as it was
        ' passed in.
        strRptFlag1 &= IIf(strRptFlag1.IndexOf(".") > 0, "", ".xls")

        Dim strSubjectList As String = ""
        Dim strGroupByColumn As String = "GroupNo"

        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            ' The loop scans the rows and sets strSubjectList to "1" at the first row whose
            ' acpEtcPayment evaluates to 1, then stops.
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                If Val(ds.Tables(0).Rows(i)("acpEtcPayment") & "") = "1" Then
                    strSubjectList = "1"
                    Exit For
                End If
            Next

            If strRptStyle = "0" Then
                ' "GroupNo" is passed as the third argument. rptstyle "0" picks False and any
                ' other value picks True.
                ExcelHelper.ShowExcelObj.ShowExcel(ds, strRptFlag1, strGroupByColumn, False)
            Else
                ExcelHelper.ShowExcelObj.ShowExcel(ds, strRptFlag1, strGroupByColumn, True)
            End If

        Else
            ToolsFun.WebMsgFun.Show("無資料可列印")
        End If
    End Sub

    ''' <summary>
    ''' Plan codes for code version PK_Year are loaded once. Each row's PrintPlanName is resolved
    ''' through them with "|" as the separator, ranks 3 to 4 are kept and joined by "－", and
    ''' setLevel indents each level. The same table is returned, typed as Object.
    ''' </summary>
    Public Function SetBookPlanCodeName(ByVal DetailDT As DataTable, Optional ByVal PK_Year As Integer = 0) As Object
        Dim rowsCount As Integer
        Dim dsPlanCodeName As New System.Data.DataSet
        dsPlanCodeName.Tables.Add(ToolsFun.MsDbFun.GetDbTable("SELECT plnPlanCode as Code, plnPlanName FROM codPlanCode WHERE codCodeVer=" & PK_Year & " ORDER BY 1"))

        For rowsCount = 0 To DetailDT.Rows.Count - 1
            DetailDT.Rows(rowsCount)("PrintPlanName") = setLevel(ToolsFun.StrFun.GetNameRanks(ToolsFun.StrFun.GetNameRowsAry(dsPlanCodeName, "|", DetailDT.Rows(rowsCount)("PrintPlanName") & ""), "3~4", "－"), "－", "　")
        Next
        Return DetailDT
    End Function

    ''' <summary>
    ''' This mirrors SetBookPlanCodeName but uses outlay codes and keeps ranks 1 to 3 of
    ''' PrintOutlayName.
    ''' </summary>
    Public Function SetBookOutlayCodeName(ByVal DetailDT As DataTable, Optional ByVal PK_Year As Integer = 0) As Object
        Dim rowsCount As Integer
        Dim dsOutlayCodeName As New System.Data.DataSet
        dsOutlayCodeName.Tables.Add(ToolsFun.MsDbFun.GetDbTable("SELECT oulOutlayCode as Code, oulOutlayName FROM codOutlayCode WHERE codCodeVer=" & PK_Year & " ORDER BY 1"))

        For rowsCount = 0 To DetailDT.Rows.Count - 1
            DetailDT.Rows(rowsCount)("PrintOutlayName") = setLevel(ToolsFun.StrFun.GetNameRanks(ToolsFun.StrFun.GetNameRowsAry(dsOutlayCodeName, "|", DetailDT.Rows(rowsCount)("PrintOutlayName") & ""), "1~3", "－"), "－", "　")
        Next
        Return DetailDT
    End Function

    Function setLevel(ByVal oName As String, ByVal oStr As String, Optional ByVal levStr As String = "　", Optional ByVal levStart As Integer = 1) As String
        Dim ary As String() = Split(oName, oStr)
        If ary.Length = 1 Then Return oName
        Dim strTmp As String = ""
        For j As Integer = 0 To ary.Length - 1
            strTmp &= ary(j) & IIf(j < ary.Length - 1, oStr & StrDup(j + levStart, levStr), "")
        Next
        Return strTmp
    End Function
End Class
