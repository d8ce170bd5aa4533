Imports DB.BaseSql.DAT
Imports DB.LSBAct.DAT
Imports DB.BasicData.DAT
Imports DB.ActReports.DAT
Imports ToolsFun.WebMsgFun
Imports ToolsFun.SysFun

Imports System.Web.UI.WebControls

Partial Public Class FrmRptGen01Menu
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' These fields are filled again by Page_Load on every request, from the session and the query
    ''' string, so the grid, sorting and print handlers that run later in the same postback work
    ''' with the values from the current URL.
    ''' </summary>
    Dim intDefYear, intAcmNo, intAcmNo1, intAcpPayYear, intAcpPayNo As Integer
    Dim strAcmKidNum, strAcmWordNum, strDefDepNo, strDefUserNo, strRptFlag As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session check runs before any session or query value is copied into the fields.
        DB.LSBAct.DAT.BasicData.CheckSession(Me, Session("Default_UserName"), 1)

        intDefYear = Session("Default_Year")
        ' Val gives 0 for a missing or non-numeric query value, and appending "" turns a missing
        ' string value into an empty string.
        intAcmNo = Val(Request.QueryString("acmno") & "")
        intAcmNo1 = Val(Request.QueryString("acmno1") & "")
        intAcpPayNo = Val(Request.QueryString("acppayno") & "")
        intAcpPayYear = Val(Request.QueryString("acppayyear") & "")
        strDefDepNo = Session("Default_UnitNo")
        strDefUserNo = Session("Default_UserNo")
        strAcmKidNum = Request.QueryString("acmkidNum") & ""
        strAcmWordNum = Request.QueryString("acmWordNum") & ""
        strRptFlag = Request.QueryString("rptflag") & ""
        ' When acppayyear is absent or 0, the pay year falls back to the session default year, so
        ' the pay-year filters below always get a concrete year.
        If intAcpPayYear = 0 Then intAcpPayYear = intDefYear
    End Sub

    ''' <summary>
    ''' Builds a two-branch UNION inside the derived table DS. Branch 0 lists this department's
    ''' records for the given year and kind number whose budget unit differs from the work unit.
    ''' Branch 1 is the single record named by acmWordNum, pay number and pay year from the URL.
    ''' Ordering by OrderFlag Desc puts that URL record first, and parOrderTxt is only a secondary
    ''' key. For example, "acpMoney DESC" gives "Order By OrderFlag Desc , acpMoney DESC".
    ''' </summary>
    Private Function LoadDataSet(ByVal parAcmYear As Integer, Optional ByVal parOrderTxt As String = Nothing) As DataTable
        Dim strSql As String

        ' strSql starts as Nothing, and concatenating with Nothing behaves like concatenating with
        ' an empty string.
        strSql = strSql & " Select * From ( " & vbCrLf
        strSql = strSql & " Select " & vbCrLf &
                        " Distinct M.acmYear, M.acmWordNum, BD.dptName As BgtDepName, P.acpMoney, P.acpMemo, P.acpPayNo, P.acpPayYear, P.acmNo1, 0 As OrderFlag   "
        ' The pay row is matched to PV.acmNoPrv when one is recorded, otherwise to PV.acmNo. The
        ' year filter sits in the join condition. The department name comes from the budget unit,
        ' falling back to the work unit, and the last condition keeps only rows whose budget unit
        ' is set and differs from the work unit.
        strSql = strSql & " From  " & vbCrLf &
                        "       actPayVisa PV  " & vbCrLf &
                        "       Join actPay P On PV.acmYear=" & parAcmYear & " And  P.acmYear =PV.acmYear And P.acmNo=IsNull(PV.acmNoPrv, PV.acmNo) And P.acpPayYear=PV.acpPayYear And P.acpPayNo=PV.acpPayNo " & vbCrLf &
                        "       Left Join ActMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo " & vbCrLf &
                        "       Left Join codDepartName BD On BD.dptCode=IsNull(acmBgtUnitNo, acmWorkUnitNo) " & vbCrLf &
                        " Where 1=1  And M.acmWorkUnitNo ='" & Replace(strDefDepNo, "'", "''") & "' And acmKidNum='" & Replace(strAcmKidNum, "'", "''") & "' And IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo) <> M.acmWorkUnitNo  " & vbCrLf
        ' "-1" in the pass-flag list means no filter, and a null pass flag counts as '0'.
        If DDLAcpPassFlag.SelectedValue <> "-1" Then
            strSql = strSql & "  And IsNull(P.acpPassFlag,'0')='" & Replace(DDLAcpPassFlag.SelectedValue, "'", "''") & "' " & vbCrLf
        End If
        ' The memo filter is added only for non-blank text and matches the text anywhere in
        ' acpMemo.
        If Trim(TBAcmMemo.Text) <> "" Then
            strSql = strSql & " And  P.acpMemo Like '%" & Replace(TBAcmMemo.Text, "'", "''") & "%' "
        End If
        ' UNION removes duplicates, but OrderFlag differs between the branches, so a row that
        ' meets both conditions appears twice, once with each flag.
        strSql = strSql & " Union "
        ' This branch ignores the department, kind, pass-flag and memo filters.
        strSql = strSql & " Select " & vbCrLf &
                        " Distinct M.acmYear, M.acmWordNum, BD.dptName As BgtDepName, P.acpMoney, P.acpMemo, P.acpPayNo, P.acpPayYear, P.acmNo1, 1 As OrderFlag   "
        strSql = strSql & " From  " & vbCrLf &
                        "       actPayVisa PV  " & vbCrLf &
                        "       Join actPay P On PV.acmYear=" & parAcmYear & " And  P.acmYear =PV.acmYear And P.acmNo=IsNull(PV.acmNoPrv, PV.acmNo) And P.acpPayYear=PV.acpPayYear And P.acpPayNo=PV.acpPayNo " & vbCrLf &
                        "       Left Join ActMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo " & vbCrLf &
                        "       Left Join codDepartName BD On BD.dptCode=IsNull(acmBgtUnitNo, acmWorkUnitNo) " & vbCrLf &
                        " Where 1=1  And ( M.acmWordNum='" & Replace(strAcmWordNum, "'", "''") & "' And P.acpPayNo=" & intAcpPayNo & " And P.acpPayYear =" & intAcpPayYear & ") " & vbCrLf
        ' Nothing compares equal to "" here, so a call without parOrderTxt adds no extra sort key.
        strSql = strSql & " ) DS Order By OrderFlag Desc " & If(parOrderTxt <> "", ", " & parOrderTxt, "")


        Dim dt As DataTable = ToolsFun.MsDbFun.GetDbTable(strSql, Nothing, Nothing, Nothing, -1)
        Return dt
    End Function

    Private Sub BindGrid1(Optional ByVal parOrderTxt As String = Nothing)
        ' Always queries with the session year intDefYear, not acmno or any year from the URL.
        ' Binding raises GridView1_DataBound.
        GridView1.DataSource = LoadDataSet(intDefYear, parOrderTxt)
        GridView1.DataBind()
    End Sub

    Protected Sub BtnList_Click(sender As Object, e As EventArgs) Handles BtnList.Click
        BindGrid1()
    End Sub

    ''' <summary>
    ''' Joins the cell-1 text of every checked row with ", ", for example "A1, B2", and returns ""
    ''' when no row is checked.
    ''' </summary>
    Private Function GetAllSelectData() As String
        Dim strSelected As String = ""
        Dim i As Integer
        With GridView1
            For i = 0 To .Rows.Count - 1
                Dim objCheck As CheckBox = CType(.Rows(i).FindControl("CBdgSelect"), CheckBox)
                If objCheck.Checked = True Then
                    If strSelected <> "" Then strSelected = strSelected & ", "
                    strSelected = strSelected & .Rows(i).Cells(1).Text
                End If
            Next
        End With

        Return strSelected
    End Function

    ''' <summary>
    ''' After each bind, checks the first row whose cell 1 equals acmWordNum and whose cell 3 equals
    ''' the pay number from the URL. Exit For keeps it to at most one row. A rebind recreates the
    ''' rows, so earlier user checks are lost on sorting and only this row comes back checked.
    ''' </summary>
    Private Sub GridView1_DataBound(sender As Object, e As EventArgs) Handles GridView1.DataBound
        Dim i As Integer
        With GridView1
            For i = 0 To .Rows.Count - 1
                If .Rows(i).Cells(1).Text = strAcmWordNum And .Rows(i).Cells(3).Text = intAcpPayNo Then
                    Dim objCheck As CheckBox = CType(.Rows(i).FindControl("CBdgSelect"), CheckBox)
                    objCheck.Checked = True
                    Exit For
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' The previous sort is kept in the hidden field TBOrderTxt. For example, "acpMoney ASC"
    ''' followed by a click on acpMoney gives "acpMoney DESC" with ▼, while a click on acpMemo gives
    ''' "acpMemo ASC" with ▲. The column match is a substring test.
    ''' </summary>
    Private Sub GridView1_Sorting(sender As Object, e As GridViewSortEventArgs) Handles GridView1.Sorting
        'e.SortExpression為選取Sort功能所指定的欄名
        '如果同一欄第二次按下，只用Order by可以做升降冪切換
        Dim intSort As Integer
        Dim strOrderTxt, strOrderHead As String

        If TBOrderTxt.Value = "" Then
            strOrderTxt = e.SortExpression & " ASC"
            strOrderHead = "▲"
        Else
            If TBOrderTxt.Value.IndexOf(e.SortExpression) >= 0 Then
                ' "ASC" can never be at index 0, because the column name always comes before it.
                If TBOrderTxt.Value.IndexOf("ASC") > 0 Then
                    strOrderTxt = e.SortExpression & " DESC"
                    strOrderHead = "▼"
                Else
                    strOrderTxt = e.SortExpression & " ASC"
                    strOrderHead = "▲"
                End If
            Else
                strOrderTxt = e.SortExpression & " ASC"
                strOrderHead = "▲"
            End If
        End If

        With GridView1
            ' Strips both arrows from every header, then appends the new arrow only to the headers
            ' whose SortExpression matches the clicked one.
            For intSort = 0 To .Columns.Count - 1
                .Columns(intSort).HeaderText = Replace(.Columns(intSort).HeaderText, "▼", "")
                .Columns(intSort).HeaderText = Replace(.Columns(intSort).HeaderText, "▲", "")
                If .Columns(intSort).SortExpression = e.SortExpression Then
                    .Columns(intSort).HeaderText = .Columns(intSort).HeaderText & strOrderHead
                End If
            Next
        End With
        ' Stored before rebinding, so the next click on a header can toggle the direction.
        TBOrderTxt.Value = strOrderTxt

        BindGrid1(strOrderTxt)

    End Sub

    ''' <summary>
    ''' Turns the checked rows into an SQL condition that uses the cell-1 word number and the cell-3
    ''' pay number. Cell 3 is inserted unquoted, so it must hold a number. Any rptflag other than
    ''' Gen01 or Gen03 leaves dt as Nothing, and then nothing is output.
    ''' </summary>
    Protected Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim i As Integer
        Dim strCopies, strGroupNo As String
        Dim dt As DataTable
        Dim strPrintParameters As String
        strGroupNo = ""
        strCopies = "1" '列印份數
        If strRptFlag = "Gen01" Then
            With GridView1
                For i = 0 To .Rows.Count - 1
                    Dim objCheck As CheckBox = CType(.Rows(i).FindControl("CBdgSelect"), CheckBox)
                    If objCheck.Checked = True Then
                        If strPrintParameters <> "" Then strPrintParameters = strPrintParameters & "  "
                        strPrintParameters = strPrintParameters & " Or ( acmWordNum='" & Replace(.Rows(i).Cells(1).Text, "'", "''") & "' And P.acpPayNo=" & .Rows(i).Cells(3).Text & " And P.acpPayYear =" & intAcpPayYear & ")" & vbCrLf
                    End If
                Next
            End With
            ' With no row checked, Gen01 falls back to the URL record: " And ( (acmWordNum='A' And
            ' P.acpPayNo=5 And P.acpPayYear =Y) " plus the closing " ) ". Otherwise "1=0" is a
            ' false seed, so " And (1=0 Or (...) Or (...) )" matches exactly the checked rows.
            If strPrintParameters = "" Then
                strPrintParameters = strPrintParameters & " And ( (acmWordNum='" & Replace(strAcmWordNum, "'", "''") & "' And P.acpPayNo=" & intAcpPayNo & " And P.acpPayYear =" & intAcpPayYear & ") " & vbCrLf
            Else
                strPrintParameters = " And (1=0 " & strPrintParameters
            End If

            strPrintParameters = strPrintParameters & " ) " & vbCrLf

            strGroupNo = " GroupNo"
            strCopies = "2"
            dt = CDC.GetGen01DT(intDefYear, strPrintParameters)
        ElseIf strRptFlag = "Gen03" Then
            Dim strWhere As String = ""
            With GridView1
                For i = 0 To .Rows.Count - 1
                    Dim objCheck As CheckBox = CType(.Rows(i).FindControl("CBdgSelect"), CheckBox)
                    If objCheck.Checked = True Then
                        If strWhere <> "" Then strWhere = strWhere & " Or "
                        strWhere = strWhere & "  ( acmWordNum='" & Replace(.Rows(i).Cells(1).Text, "'", "''") & "' And P.acpPayNo=" & .Rows(i).Cells(3).Text & " And P.acpPayYear =" & intAcpPayYear & ")" & vbCrLf
                    End If
                Next
            End With
            ' Unlike Gen01, Gen03 adds no condition at all when nothing is checked.
            If strWhere <> "" Then
                strWhere = " And ( " & strWhere & " ) " & vbCrLf
            End If

            strGroupNo = " GroupNo"
            strCopies = "2"
            dt = CDC.GetGen03DT(intDefYear, strWhere)
        End If

        ' The file name is the report flag plus ".xls", and the file is produced only when the
        ' query returned rows.
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                ExcelHelper.ShowExcelObj.ShowExcel(dt, strRptFlag & ".xls", strGroupNo, CBFormat.Checked, Nothing, True, Nothing, 1, 0, strCopies, Nothing, Nothing, Nothing) '列印檔案
            Else
                Show("找不到該筆資料列印。")
            End If
        End If
    End Sub

End Class
