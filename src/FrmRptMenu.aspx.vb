' Builds a menu of printable report sheets for one expense record and, on request, points a frame
' URL at the report page the user picks. Page_Load reads the record keys from the query string
' into fields on every request. On the first load it runs one stage query chosen by visastage.
' CreateRptDT turns the first returned row's kind, flags and counts into file-name and title rows,
' which are bound to RBRptList. The list and print buttons call PrintRpt, which walks the selected
' items and writes strFrameSrc from those same fields, so it depends on Page_Load having refilled
' them earlier in the same postback.
Imports System.Data.SqlClient
Imports ToolsFun.MsDbFun
Imports DB.SystemData.DAT
Public Class FrmRptMenu
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Word number of the record, taken from the acmWordNum query value; it is matched as a SQL
    ''' string literal in most stage queries and passed on unencoded in the report query strings.
    ''' </summary>
    Private strAcmWordNum As String
    ''' <summary>
    ''' Year taken from the Default_Year session value; every stage query and report query string
    ''' uses it as acmYear.
    ''' </summary>
    Private intDefYear As Integer
    Private intAcmNo As Integer
    ''' <summary>
    ''' Numeric keys parsed from the query string with Val, so a missing or non-numeric value ends
    ''' up as 0 rather than raising an error.
    ''' </summary>
    Private intAcmNo1 As Integer = 0
    Private intAcmNo2 As Integer = 0
    Private intAcpPayYear As Integer = 0
    Private intAcpPayNo As Integer = 0
    Private intAcpPayNo1 As Integer = 0
    ''' <summary>
    ''' Page counts are only forwarded to the report pages; nothing on this page reads them.
    ''' </summary>
    Private intPage1Qty As Integer
    Private intPage2Qty As Integer
    Private intAcmNoPrv As Integer
    Private intAcpPayNoPrv As Integer
    ''' <summary>
    ''' Stage code (M, M1, M2, P, P1, PA, PM). It picks the query in Page_Load and the rule set in
    ''' CreateRptDT, and is appended as VisaStage for most reports.
    ''' </summary>
    Private strVisaStage As String
    ''' <summary>
    ''' Output of PrintRpt: the relative URL of the chosen report page; it stays Nothing until a
    ''' print or list button has run.
    ''' </summary>
    Public strFrameSrc As String
    ''' <summary>
    ''' Folder segment used in report URLs; when it equals this page's own namespace, PrintRpt uses
    ''' fixed folders for the travel reports.
    ''' </summary>
    Private strRptProject As String = String.Empty

    ''' <summary>
    ''' Runs before the button handlers on every request. The fields are rebuilt here each time
    ''' because they are not kept between requests. The list binding and the setmark string happen
    ''' only on the first load.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Appending "" turns a missing query value (Nothing) into an empty string, so later
        ' Replace calls and comparisons do not hit a null reference.
        strAcmWordNum = Request.QueryString("acmWordNum") & ""
        ' Val reads leading digits and yields 0 for an empty string, e.g. "12" gives 12 and ""
        ' gives 0. The Double result is converted to Integer on assignment.
        intAcmNo = Val(Request.QueryString("acmno") & "")
        intAcmNo1 = Val(Request.QueryString("acmno1") & "")
        intAcmNo2 = Val(Request.QueryString("acmno2") & "")
        intAcpPayYear = Val(Request.QueryString("acpPayYear") & "")
        intAcpPayNo = Val(Request.QueryString("acpPayNo") & "")
        intAcpPayNo1 = Val(Request.QueryString("acpPayNo1") & "")
        intAcmNoPrv = Val(Request.QueryString("acmNoPrv") & "")
        intAcpPayNoPrv = Val(Request.QueryString("acpPayNoPrv") & "")
        intPage1Qty = Val(Request.QueryString("page1qty") & "")
        intPage2Qty = Val(Request.QueryString("page2qty") & "")
        ' The session object is converted to Integer on assignment; a missing session entry
        ' becomes 0.
        intDefYear = Session("Default_Year")
        strVisaStage = Request.QueryString("visastage")

        ' The rptProject value is URL-decoded before it is used as a path segment in strFrameSrc.
        strRptProject = Server.UrlDecode(Request.QueryString("rptProject"))
        ' With no rptProject value, this falls back to the namespace of the code-behind class. At
        ' run time the page object's type derives from FrmRptMenu, so BaseType points back to this
        ' class.
        strRptProject = If(Not String.IsNullOrEmpty(strRptProject), strRptProject, Me.GetType().BaseType.Namespace)

        If Not IsPostBack Then
            ' The word number is HTML-encoded before display because it comes straight from the
            ' query string.
            LBAacmWordNum.Text = Microsoft.Security.Application.AntiXss.HtmlEncode(strAcmWordNum)
            ' Must run before the list is built: it sets whether CBPrintThisDataOnly is visible,
            ' and PrintRpt later reads that checkbox.
            ChkAcmWordNum()
            Dim dtStage As DataTable
            ' Each stage runs its own query, but every query passes through CreateRptDT, so the
            ' bound table always has rptTitleName and rptFileName columns. Codes not listed here
            ' leave dtStage unassigned.
            Select Case strVisaStage
                Case "M"
                    dtStage = GetMStageDT()
                Case "M1"
                    dtStage = GetM1StageDT()
                ' M2 has no statement of its own, so dtStage stays Nothing for that stage.
                Case "M2"
                Case "P"
                    dtStage = GetPStageDT()
                Case "P1"
                    dtStage = GetP1StageDT()
                Case "PA"
                    dtStage = GetPAStageDT()
                Case "PM"
                    dtStage = GetPMStageDT()
            End Select

            With RBRptList
                ' In stage M, if any actMain1 row already exists under this word number, the list
                ' is not bound at all and LBMsg1 is shown instead. btnSetmark then keeps whatever
                ' visibility the markup gives it.
                If strVisaStage = "M" AndAlso ChkAcmWordNumInM1() > 0 Then
                    LBMsg1.Visible = True
                Else
                    .DataSource = dtStage
                    .DataTextField = "rptTitleName"
                    .DataValueField = "rptFileName"
                    .DataBind()

                    ' An empty report table hides the set-mark button and shows LBMsg. Otherwise
                    ' the button is shown and the message hidden.
                    If .Items.Count = 0 Then
                        LBMsg.Visible = True
                        btnSetmark.Visible = False
                    Else
                        btnSetmark.Visible = True
                        LBMsg.Visible = False
                        ' When exactly one sheet is offered, it is preselected so the user can
                        ' print without choosing.
                        If .Items.Count = 1 Then .Items(0).Selected = True

                    End If
                End If
            End With

            ' Same key set that PrintRpt builds, minus rptstyle and printaddvisa. It is stored in
            ' a text box so client-side code for btnSetmark can read it.
            Dim setmarkString As String = "acmYear=" & intDefYear & "&acmNo=" & intAcmNo & "&acmno1=" & intAcmNo1 & "&acmNoPrv=" & intAcmNoPrv & "&acppayyear=" & intAcpPayYear & "&acppayno=" & intAcpPayNo & "&acppayno1=" & intAcpPayNo1 & "&page1qty=" & intPage1Qty & "&page2qty=" & intPage2Qty & "&acmwordnum=" & strAcmWordNum & "&AcpPayNoPrv=" & intAcpPayNoPrv
            txtbtnSetmarkpara.Text = setmarkString

        End If

    End Sub

    ''' <summary>
    ''' Returns how many actMain1 rows in the default year belong to an actMain record whose root
    ''' word number matches strAcmWordNum. The root is the top word number, else the source word
    ''' number, else its own word number. Parents of kind TCase or TOther are excluded.
    ''' </summary>
    Private Function ChkAcmWordNumInM1() As Integer
        Dim strSql As String
        Dim rstQty As Integer = 0
        Dim cmdTimeOut As Integer = -1

        ' Doubling single quotes keeps the word number inside the SQL string literal. The nested
        ' IsNull picks the first non-null of the top, source and own word numbers.
        strSql = " Select Count(*) From actMain1 M1  " & vbCrLf &
                 "       Where  M1.acmYear=" & intDefYear & vbCrLf &
                 "           And M1.acmNo In (" & vbCrLf &
                 "               Select acmNo From actMain M Where M.acmYear=M1.acmYear And M.acmKidNum not in ('TCase','TOther') " & vbCrLf &
                 "                        And IsNull(IsNull(M.acmTopWordNum, M.acmSourWordNum), M.acmWordNum)='" & strAcmWordNum.Replace("'", "''") & "'" & vbCrLf &
                 "               )"
        ' GetDbVal returns the single Count(*) value; -1 is the timeout value used by every query
        ' on this page.
        rstQty = GetDbVal(strSql, Nothing, Nothing, Nothing, cmdTimeOut)

        Return rstQty
    End Function

    ''' <summary>
    ''' Controls the "print this data only" checkbox from the first actMain row carrying this word
    ''' number, in any year since the query has no year filter.
    ''' </summary>
    Private Sub ChkAcmWordNum()
        Dim strSql As String
        Dim dt As DataTable
        Dim cmdTimeOut As Integer = -1

        ' No year filter here, unlike the stage queries, so a word number reused across years
        ' makes Rows(0) whichever row the database returns first.
        strSql = " Select * From actMain M Where M.acmWordNum='" & strAcmWordNum.Replace("'", "''") & "'"
        dt = GetDbTable(strSql, Nothing, Nothing, Nothing, cmdTimeOut)

        If dt.Rows.Count > 0 Then
            ' Exact, case-insensitive match on "other" (not a prefix test, unlike CreateRptDT),
            ' plus a non-empty top or source word number. DBNull & "" becomes "", so a null
            ' reference field counts as empty.
            If LCase(dt.Rows(0)("acmKidNum") & "") = LCase("Other") AndAlso (dt.Rows(0)("acmTopWordNum") & "" <> "" OrElse dt.Rows(0)("acmSourWordNum") & "" <> "") Then
                CBPrintThisDataOnly.Visible = True
            Else
                ' Hiding alone would leave a previous check state in place. Unchecking makes
                ' PrintRpt send printaddvisa=0 whenever the box is not offered.
                With CBPrintThisDataOnly
                    .Visible = False
                    .Checked = False
                End With
            End If
        Else
            With CBPrintThisDataOnly
                .Visible = False
                .Checked = False
            End With
        End If
    End Sub

    ''' <summary>
    ''' Stage M query over actMain for the default year and word number. It supplies the kind, level
    ''' kind, prepay flag, form name, a document flag and a product-detail count to CreateRptDT.
    ''' </summary>
    Private Function GetMStageDT() As DataTable
        '轉入審核 - 不應該從 P 表抓資料，使用 M、MD 表
        Dim strSql As String
        Dim dtM, dt As DataTable
        Dim cmdTimeOut As Integer = -1

        ' actMainDocFlag is '1' when a header actMainDoc row exists (acmNo1 null or 0). ProdData
        ' counts the actDtlProd rows for the record. The level kind is aliased to the column name
        ' that CreateRptDT tests for the Case01 sheet.
        strSql = " Select Distinct IsNull(M.acmAutoPrePayFlag, '0') As acmAutoPrePayFlag " & vbCrLf &
                 "           , M.AcmKidNum, IsNull(M.acmProdLevelKind,'0') As 簽文期標 " & vbCrLf &
                 "           , (Case When IsNull(MD.acmNo,0)=0 Then '0' Else '1' End) As actMainDocFlag " & vbCrLf &
                 "           , (Select Count(*) From actDtlProd PD Where PD.acmYear=M.acmYear And PD.acmNo=M.acmNo ) As ProdData " & vbCrLf &
                 "           , M.acmProdVisaKind " & vbCrLf &
                 "           , ISNULL(M.acmFormName,'') AS acmFormName " & vbCrLf &
                 "                   From actMain M " & vbCrLf &
                 "               Left Join actMainDoc MD On M.acmYear=MD.acmYear And M.acmNo=MD.acmNo And IsNull(MD.acmNo1,0)=0 " & vbCrLf &
                 "                               Where M.acmYear =" & intDefYear & " And M.acmWordNum='" & strAcmWordNum.Replace("'", "''") & "'"

        ' Only the first row of this result matters downstream, because CreateRptDT reads Rows(0)
        ' alone.
        dtM = GetDbTable(strSql, Nothing, Nothing, Nothing, cmdTimeOut)
        dt = CreateRptDT(dtM)
        Return dt
    End Function

    ''' <summary>
    ''' Stage M1 query over actMain1 rows for one acmNo1, matched through the parent actMain's root
    ''' word number as in ChkAcmWordNumInM1. It returns the same kinds of columns as GetMStageDT.
    ''' </summary>
    Private Function GetM1StageDT() As DataTable
        '轉入審核 - 不應該從 P 表抓資料，使用 M、MD 表
        Dim strSql As String
        Dim dtM, dt As DataTable
        Dim cmdTimeOut As Integer = -1

        'Prod03.xls列印，要由使用者從有表頭訊息的人來判斷，不從服務愛台判斷  2013.01.24
        strSql = " Select Distinct " & vbCrLf &
                 "                   IsNull(M1.acmAutoPrePayFlag, '0') As acmAutoPrePayFlag " & vbCrLf &
                 "           , ISNULL(M1.AcmKidNum, M.AcmKidNum) AS AcmKidNum, IsNull(M1.acmProdLevelKind,'0') As 簽文期標 " & vbCrLf &
                 "               , M1.AcmKidNum, (Case When IsNull(MD.acmNo,0)=0 Then '0' Else '1' End) As actMainDocFlag " & vbCrLf &
                 "           , (Select Count(*) From actDtlProd PD Where PD.acmYear=M1.acmYear And PD.acmNo=M1.acmNo And PD.acmNo1=M1.acmNo1 ) As ProdData " & vbCrLf &
                 "           , M1.acmProdVisaKind " & vbCrLf &
                 "           , ISNULL(M1.acmFormName,'') AS acmFormName " & vbCrLf &
                 "       From actMain1 M1 " & vbCrLf &
                 "               Left Join actMain M On M.acmYear=M1.acmYear And M.acmNo=M1.acmNo " & vbCrLf &
                 "               Left Join actMainDoc MD On M.acmYear=MD.acmYear And M.acmNo=MD.acmNo And IsNull(MD.acmNo1,0)=0 " & vbCrLf &
                 "                               Where M1.acmYear =" & intDefYear & vbCrLf &
                 "                   And IsNull(IsNull(M.acmTopWordNum, M.acmSourWordNum),M.acmWordNum)='" & strAcmWordNum.Replace("'", "''") & "'" & vbCrLf &
                 "                   And M1.acmNo1=" & intAcmNo1

        ' The result goes through the same CreateRptDT rules as stage M, since both codes share
        ' the M/M1 cases there.
        dtM = GetDbTable(strSql, Nothing, Nothing, Nothing, cmdTimeOut)
        dt = CreateRptDT(dtM)
        Return dt
    End Function

    ''' <summary>
    ''' Stage PA query over one actPay row, identified by year, word number, payment year and
    ''' payment number. It yields only kind, counts and prepay flags, with no ProdData, level kind
    ''' or form name. Because CreateRptDT has no PA case, this stage can list at most Gen06 and one
    ''' of Gen03/Gen11.
    ''' </summary>
    Private Function GetPAStageDT() As DataTable
        Dim strSql As String = ""
        Dim dtP, dt As DataTable
        Dim cmdTimeOut As Integer = -1

        ' Each count subquery looks at actPayVisa rows for the same payment, matching the record
        ' through acmNoPrv when set, else acmNo. acvPrePayFlag is the maximum flag, so any '1' row
        ' makes it '1'.
        strSql = " Select Distinct AcmKidNum, acmProdKind " & vbCrLf &
                 "           , ( Select count(Distinct acvPlanCode) From actPayVisa PVD   " & vbCrLf &
                 "                       Where PVD.acmYear=P.acmYear And IsNull(PVD.acmNoPrv, PVD.acmNo) =P.acmNo  " & vbCrLf &
                 "                           And PVD.acpPayYear = P.acpPayYear And PVD.acpPayNo=P.acpPayNo ) As PlanCodeCnt " & vbCrLf &
                 "           -- 2014.05.06：Add：計算用途別個數 " & vbCrLf &
                 "           , ( Select count(Distinct acvOutlayCode) From actPayVisa PVD   " & vbCrLf &
                 "                       Where PVD.acmYear=P.acmYear And IsNull(PVD.acmNoPrv, PVD.acmNo) =P.acmNo  " & vbCrLf &
                 "                           And PVD.acpPayYear = P.acpPayYear And PVD.acpPayNo=P.acpPayNo ) As OutlayCodeCnt " & vbCrLf &
                 "           , ( Select count(Distinct acvPlanCateCode) From actPayVisa PVD   " & vbCrLf &
                 "                       Where PVD.acmYear=P.acmYear And IsNull(PVD.acmNoPrv, PVD.acmNo) =P.acmNo  " & vbCrLf &
                 "                           And PVD.acpPayYear = P.acpPayYear And PVD.acpPayNo=P.acpPayNo ) As PlanCateCnt " & vbCrLf &
                 "           , (Case When IsNull(MD.acmNo,0)=0 Then '0' Else '1' End) As actMainDocFlag " & vbCrLf &
                 "           , IsNull(acpAutoPrePayFlag,'0') As acmAutoPrePayFlag " & vbCrLf &
                 "           , ( Select Max(IsNull(acvPrePayFlag, '0')) From actPayVisa PVD Where PVD.acmYear=P.acmYear And IsNull(PVD.acmNoPrv, PVD.acmNo)=P.acmNo And PVD.acpPayYear =P.acpPayYear And PVD.acpPayNo=P.acpPayNo) As acvPrePayFlag " & vbCrLf &
                 "               From actPay P " & vbCrLf &
                 "           Left Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo " & vbCrLf &
                 "           Left Join actMainDoc MD On M.acmYear=MD.acmYear And M.acmNo=MD.acmNo And IsNull(MD.acmNo1,0)=0 " & vbCrLf &
                 "       Where P.acmYear =" & intDefYear & " And acmWordNum='" & strAcmWordNum.Replace("'", "''") & "' " & vbCrLf &
                 "               And P.acpPayYear=" & intAcpPayYear & " And P.acpPayNo=" & intAcpPayNo

        dtP = GetDbTable(strSql, Nothing, Nothing, Nothing, cmdTimeOut)
        dt = CreateRptDT(dtP)
        Return dt
    End Function

    ''' <summary>
    ''' Stage P query over one actPay row. It adds a product-detail count and acmActKind, which
    ''' decide the Gen01/Gen02 and form-name sheets in CreateRptDT.
    ''' </summary>
    Private Function GetPStageDT() As DataTable
        Dim strSql As String
        Dim dtP, dt As DataTable
        Dim cmdTimeOut As Integer = -1

        ' Plan, outlay and plan-category counts follow the same pattern as GetPAStageDT.
        ' OutlayCodeNum adds the distinct outlay codes found in actPayVisa and in actPayVisa1 for
        ' the same predecessor payment, with a null predecessor treated as 0.
        strSql = " Select Distinct AcmKidNum, acmProdKind " & vbCrLf &
                 "           , ( Select count(Distinct acvPlanCode) From actPayVisa PVD   " & vbCrLf &
                 "                       Where PVD.acmYear=P.acmYear And IsNull(PVD.acmNoPrv, PVD.acmNo) =P.acmNo  " & vbCrLf &
                 "                           And PVD.acpPayYear = P.acpPayYear And PVD.acpPayNo=P.acpPayNo ) As PlanCodeCnt " & vbCrLf &
                 "           -- 2014.05.06：Add：計算用途別個數 " & vbCrLf &
                 "           , ( Select count(Distinct acvOutlayCode) From actPayVisa PVD   " & vbCrLf &
                 "                       Where PVD.acmYear=P.acmYear And IsNull(PVD.acmNoPrv, PVD.acmNo) =P.acmNo  " & vbCrLf &
                 "                           And PVD.acpPayYear = P.acpPayYear And PVD.acpPayNo=P.acpPayNo ) As OutlayCodeCnt " & vbCrLf &
                 "           ,(  " & vbCrLf &
                 "				(  " & vbCrLf &
                 "					SELECT COUNT(DISTINCT acvOutlayCode) FROM actPayVisa WHERE acmYear=P.acmYear AND ISNULL(acmNoPrv, acmNo)=P.acmNo AND acpPayYear= P.acpPayYear AND ISNULL(acpPayNoPrv, 0)=ISNULL(P.acpPayNoPrv, 0)  " & vbCrLf &
                 "				)  " & vbCrLf &
                 "               +(  " & vbCrLf &
                 "					SELECT COUNT(DISTINCT acvOutlayCode) FROM actPayVisa1 WHERE acmYear=P.acmYear AND ISNULL(acmNoPrv, acmNo)=P.acmNo AND acpPayYear= P.acpPayYear AND ISNULL(acpPayNoPrv, 0)=ISNULL(P.acpPayNoPrv, 0)  " & vbCrLf &
                 "				)  " & vbCrLf &
                 "		    ) AS OutlayCodeNum  " & vbCrLf &
                 "           -- 2014.12.23：Add：計算用途別個數 " & vbCrLf &
                 "           , ( Select count(Distinct acvPlanCateCode) From actPayVisa PVD   " & vbCrLf &
                 "                       Where PVD.acmYear=P.acmYear And IsNull(PVD.acmNoPrv, PVD.acmNo) =P.acmNo  " & vbCrLf &
                 "                           And PVD.acpPayYear = P.acpPayYear And PVD.acpPayNo=P.acpPayNo ) As PlanCateCnt " & vbCrLf &
                 "           , (Case When IsNull(MD.acmNo,0)=0 Then '0' Else '1' End) As actMainDocFlag " & vbCrLf &
                 "           , IsNull(P.acpAutoPrePayFlag,'0') As acmAutoPrePayFlag " & vbCrLf &
                 "           , ( Select Max(IsNull(acvPrePayFlag, '0')) From actPayVisa PVD Where PVD.acmYear=P.acmYear And IsNull(PVD.acmNoPrv, PVD.acmNo)=P.acmNo And PVD.acpPayYear =P.acpPayYear And PVD.acpPayNo=P.acpPayNo) As acvPrePayFlag " & vbCrLf &
                 "           ,( Select Count(acpPayNo1) From actPayDtlProd PP Where PP.acmYear = P.acmYear And PP.acmNo = P.acmNo And PP.acpPayYear = P.acpPayYear And PP.acpPayNo = P.acpPayNo And PP.acpPayNo1=0) As ProdData " & vbCrLf &
                 "           ,M.acmActKind " & vbCrLf &
                 "               From actPay P " & vbCrLf &
                 "           Left Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo " & vbCrLf &
                 "           Left Join actMainDoc MD On M.acmYear=MD.acmYear And M.acmNo=MD.acmNo And IsNull(MD.acmNo1,0)=0 " & vbCrLf &
                 "       Where P.acmYear =" & intDefYear & " And acmWordNum='" & strAcmWordNum.Replace("'", "''") & "' " & vbCrLf &
                 "               And P.acpPayYear=" & intAcpPayYear & " And P.acpPayNo=" & intAcpPayNo

        ' ProdData here counts actPayDtlProd rows with acpPayNo1 = 0, i.e. detail rows attached to
        ' the main payment rather than to an actPay1 sub-payment.
        dtP = GetDbTable(strSql, Nothing, Nothing, Nothing, cmdTimeOut)
        dt = CreateRptDT(dtP)
        Return dt
    End Function

    ''' <summary>
    ''' Stage P1 query over one actPay1 row (payment year, number and acpPayNo1). All counts come
    ''' from actPayVisa1 and actPayDtlProd restricted to that acpPayNo1.
    ''' </summary>
    Private Function GetP1StageDT() As DataTable
        Dim strSql As String
        Dim dtP, dt As DataTable

        ' No prepay flag columns are selected, so the Gen06 test in CreateRptDT is never true for
        ' stage P1. No acmActKind is selected either.
        strSql = " Select Distinct AcmKidNum, acmProdKind " & vbCrLf &
                 "           , ( Select count(Distinct acvPlanCode) From actPayVisa1 PV1D   " & vbCrLf &
                 "                       Where PV1D.acmYear=P1.acmYear And IsNull(PV1D.acmNoPrv, PV1D.acmNo) =P1.acmNo  " & vbCrLf &
                 "                         And PV1D.acpPayYear = P1.acpPayYear And PV1D.acpPayNo=P1.acpPayNo And PV1D.acpPayNo1=P1.acpPayNo1  " & vbCrLf &
                 "              ) As PlanCodeCnt " & vbCrLf &
                 "           -- 2014.05.06：Add：計算用途別個數 " & vbCrLf &
                 "           , ( Select count(Distinct acvOutlayCode) From actPayVisa1 PV1D   " & vbCrLf &
                 "                       Where PV1D.acmYear=P1.acmYear And IsNull(PV1D.acmNoPrv, PV1D.acmNo) =P1.acmNo  " & vbCrLf &
                 "                         And PV1D.acpPayYear = P1.acpPayYear And PV1D.acpPayNo=P1.acpPayNo And PV1D.acpPayNo1=P1.acpPayNo1  " & vbCrLf &
                 "              ) As OutlayCodeCnt " & vbCrLf &
                 "           , ( Select count(Distinct acvPlanCateCode) From actPayVisa1 PV1D   " & vbCrLf &
                 "                       Where PV1D.acmYear=P1.acmYear And IsNull(PV1D.acmNoPrv, PV1D.acmNo) =P1.acmNo  " & vbCrLf &
                 "                         And PV1D.acpPayYear = P1.acpPayYear And PV1D.acpPayNo=P1.acpPayNo And PV1D.acpPayNo1=P1.acpPayNo1  " & vbCrLf &
                 "              ) As PlanCateCnt " & vbCrLf &
                 "           , ( Select Count(acpPayNo1) From actPayDtlProd PP Where PP.acmYear=P1.acmYear And PP.acmNo=P1.acmNo " & vbCrLf &
                 "                                   And PP.acpPayYear =P1.acpPayYear And PP.acpPayNo=P1.acpPayNo And PP.acpPayNo1=P1.acpPayNo1 " & vbCrLf &
                 "               ) As ProdData " & vbCrLf &
                 "       From actPay1 P1 " & vbCrLf &
                 "           Left Join actMain M On M.acmYear=P1.acmYear And M.acmNo=P1.acmNo " & vbCrLf &
                 "       Where P1.acmYear =" & intDefYear & " And M.acmWordNum='" & strAcmWordNum.Replace("'", "''") & "' " & vbCrLf &
                 "               And P1.acpPayYear=" & intAcpPayYear & " And P1.acpPayNo=" & intAcpPayNo & vbCrLf &
                 "               And P1.acpPayNo1=" & intAcpPayNo1

        ' The timeout is passed as the literal -1 here instead of through a local, with the same
        ' value.
        dtP = GetDbTable(strSql, Nothing, Nothing, Nothing, -1)
        dt = CreateRptDT(dtP)
        Return dt
    End Function

    ''' <summary>
    ''' Stage PM query. A derived table D1 unions actual payments (actPay and actPayVisa) with
    ''' actPay1 and actPayVisa1 rows. It is then grouped per record, effective payment year and
    ''' predecessor payment, and MAX collapses each group's text columns into one row.
    ''' </summary>
    Private Function GetPMStageDT() As DataTable
        Dim strSql As String
        Dim dtM, dt As DataTable
        Dim cmdTimeOut As Integer = -1

        ' FirstAcpPayNoPrvMoney sums acvMoney plus acvAdjustMoney, with nulls as 0, over both
        ' payment tables for the requested predecessor. For example, 1000 + 200 in actPayVisa and
        ' 500 + 0 in actPayVisa1 give 1700. PlanCodeCnt and OutlayCodeCnt add the distinct counts
        ' of the two visa tables, so a code present in both counts twice.
        strSql = "SELECT DISTINCT MAX(D1.acmKidNum) AS acmKidNum,MAX(D1.acmProdKind) AS acmProdKind " & vbCrLf &
                 "       ,MAX(D1.actMainDocFlag) AS actMainDocFlag " & vbCrLf &
                 "       ,MAX(ISNULL(acvPrePayFlag,'0')) AS acvPrePayFlag " & vbCrLf &
                 "       ,MAX(D1.acmMoney) AS acmMoney " & vbCrLf &
                 "       ,(SELECT ISNULL(SUM(ISNULL(acvMoney,0)+ISNULL(acvAdjustMoney,0)),0) " & vbCrLf &
                 "		 FROM actPay P LEFT JOIN actPayVisa PV ON P.acmYear=PV.acmYear AND P.acmNo=PV.acmNo AND P.acpPayYear=PV.acpPayYear AND P.acpPayNo=PV.acpPayNo " & vbCrLf &
                 "		 LEFT JOIN actMain M ON P.acmYear=M.acmYear AND P.acmNo=M.acmNo " & vbCrLf &
                 "		 WHERE M.acmYear=" & intDefYear & " AND M.acmNo=" & intAcmNo & " AND P.acpPayYear=" & intAcpPayYear & " AND ISNULL(P.acpPayNoPrv, 0)=" & intAcpPayNoPrv & vbCrLf &
                 "        ) " & vbCrLf &
                 "       +(SELECT ISNULL(SUM(ISNULL(acvMoney,0)+ISNULL(acvAdjustMoney,0)),0) " & vbCrLf &
                 "		 FROM actPay1 P LEFT JOIN actPayVisa1 PV ON P.acmYear=PV.acmYear AND P.acmNo=PV.acmNo AND P.acpPayYear=PV.acpPayYear AND P.acpPayNo=PV.acpPayNo AND P.acpPayNo1=PV.acpPayNo1 " & vbCrLf &
                 "		 LEFT JOIN actMain M ON P.acmYear=M.acmYear AND P.acmNo=M.acmNo " & vbCrLf &
                 "		 WHERE M.acmYear=" & intDefYear & " AND M.acmNo=" & intAcmNo & " AND P.acpPayYear=" & intAcpPayYear & " AND ISNULL(P.acpPayNoPrv, 0)=" & intAcpPayNoPrv & vbCrLf &
                 "        ) AS FirstAcpPayNoPrvMoney " & vbCrLf &
                 "       ,((SELECT COUNT(DISTINCT acvPlanCode) FROM actPayVisa WHERE acmYear=D1.acmYear AND ISNULL(acmNoPrv, acmNo)=D1.acmNo AND acpPayYear=ISNULL(D1.acpPayYear1, D1.acpPayYear) AND ISNULL(acpPayNoPrv, 0)=ISNULL(D1.acpPayNoPrv, 0)) " & vbCrLf &
                 "        +(SELECT COUNT(DISTINCT acvPlanCode) FROM actPayVisa1 WHERE acmYear=D1.acmYear AND ISNULL(acmNoPrv, acmNo)=D1.acmNo AND acpPayYear=ISNULL(D1.acpPayYear1, D1.acpPayYear) AND ISNULL(acpPayNoPrv, 0)=ISNULL(D1.acpPayNoPrv, 0))) AS PlanCodeCnt " & vbCrLf &
                 "       ,MAX(acmActKind) AS acmActKind " & vbCrLf &
                 "       ,((SELECT COUNT(DISTINCT acvOutlayCode) FROM actPayVisa WHERE acmYear=D1.acmYear AND ISNULL(acmNoPrv, acmNo)=D1.acmNo AND acpPayYear=ISNULL(D1.acpPayYear1, D1.acpPayYear) AND ISNULL(acpPayNoPrv, 0)=ISNULL(D1.acpPayNoPrv, 0)) " & vbCrLf &
                 "        +(SELECT COUNT(DISTINCT acvOutlayCode) FROM actPayVisa1 WHERE acmYear=D1.acmYear AND ISNULL(acmNoPrv, acmNo)=D1.acmNo AND acpPayYear=ISNULL(D1.acpPayYear1, D1.acpPayYear) AND ISNULL(acpPayNoPrv, 0)=ISNULL(D1.acpPayNoPrv, 0))) AS OutlayCodeCnt " & vbCrLf &
                 "--1031212 判斷是否要秀出用途別科目附表 " & vbCrLf &
                 "        ,(SELECT ISNULL(MAX(Num),0) OutlayCodeNum FROM (SELECT acvPlanCode,COUNT(Num) as Num FROM (     " & vbCrLf &
                 "               SELECT acvPlanCode,acvOutlayCode as Num From actPayVisa WHERE acmYear=D1.acmYear AND ISNULL(acmNoPrv, acmNo)=D1.acmNo AND acpPayYear=ISNULL(D1.acpPayYear1, D1.acpPayYear) AND ISNULL(acpPayNoPrv, 0)=ISNULL(D1.acpPayNoPrv, 0) GROUP BY acvPlanCode,acvOutlayCode " & vbCrLf &
                 "               UNION   " & vbCrLf &
                 "               SELECT acvPlanCode,acvOutlayCode as Num From actPayVisa1 WHERE acmYear=D1.acmYear AND ISNULL(acmNoPrv, acmNo)=D1.acmNo AND acpPayYear=ISNULL(D1.acpPayYear1, D1.acpPayYear) AND ISNULL(acpPayNoPrv, 0)=ISNULL(D1.acpPayNoPrv, 0) GROUP BY acvPlanCode,acvOutlayCode " & vbCrLf &
                 "        )as tb1 GROUP BY acvPlanCode )as tb )as OutlayCodeNum   " & vbCrLf &
                 "        ,MAX(D1.acmFormName) AS acmFormName " & vbCrLf &
                 "FROM " & vbCrLf &
                 "( " & vbCrLf &
                 "	--實支 " & vbCrLf &
                 "	SELECT M.acmKidNum,M.acmWordNum,M.acmProdKind,M.acmMoney " & vbCrLf &
                 "		   ,P.acmYear,P.acmNo,P.acpPayYear, P.acpPayYear AS acpPayYear1, P.acpPayNo,0 AS acpPayNo1 " & vbCrLf &
                 "		   ,P.acpPayMonth,P.acpPayDay,P.acpPayKind " & vbCrLf &
                 "		   ,P.acmNo1,PV.acmNoPrv " & vbCrLf &
                 "		   ,PV.acvPlanCode,PV.acvOutlayYear,PV.acvOutlayCode,PV.acvPlanCateCode " & vbCrLf &
                 "		   ,(CASE WHEN ISNULL(MD.acmNo,0)=0 THEN '0' ELSE '1' END) AS actMainDocFlag " & vbCrLf &
                 "          ,P.acpAutoPrePayFlag,PV.acvPrePayFlag " & vbCrLf &
                 "		   ,PV.acvMoney,PV.acvAdjustMoney,P.acpPayNoPrv " & vbCrLf &
                 "          ,(SELECT COUNT(*) FROM actPayVisa WHERE acmYear=PV.acmYear AND acmNo=PV.acmNo AND acpPayYear=PV.acpPayYear AND acpPayNo=PV.acpPayNo) AS PlanCodeCnt " & vbCrLf &
                 "          ,M.acmActKind " & vbCrLf &
                 "          ,ISNULL(M.acmFormName,'') AS acmFormName " & vbCrLf &
                 "	FROM actPay P LEFT JOIN actPayVisa PV " & vbCrLf &
                 "	  ON P.acmYear=PV.acmYear AND P.acmNo=PV.acmNo AND P.acpPayYear=PV.acpPayYear AND P.acpPayNo=PV.acpPayNo " & vbCrLf &
                 "	LEFT JOIN actMain M ON P.acmYear=M.acmYear AND P.acmNo=M.acmNo " & vbCrLf &
                 "	LEFT JOIN actMainDoc MD On M.acmYear=MD.acmYear And M.acmNo=MD.acmNo And IsNull(MD.acmNo1,0)=0 " & vbCrLf &
                 "	WHERE 1=1 AND ISNULL(PV.acvPrePayFlag,'0')='0' " & vbCrLf &
                 "      AND P.acmYear=" & intDefYear & " AND P.acmNo=" & intAcmNo & " AND P.acpPayYear=" & intAcpPayYear
        ' Appended before UNION ALL, so these optional filters apply only to the actual-payment
        ' half. A value of 0 means no filter on the predecessor or payment number.
        If intAcpPayNoPrv > 0 Then strSql = strSql & " AND ISNULL(P.acpPayNoPrv, 0)=" & intAcpPayNoPrv
        If intAcpPayNo > 0 Then strSql = strSql & " And P.acpPayNo=" & intAcpPayNo

        ' The actPay1 half always filters on the predecessor, treating null as 0, and matches the
        ' payment year through acpPayYear1 when present. Constant columns stand in for fields
        ' actPay1 lacks; acpAutoPrePayFlag is '1' on these rows.
        strSql = strSql & "	UNION ALL " & vbCrLf &
                 "	----轉正 " & vbCrLf &
                 "	SELECT M.acmKidNum,M.acmWordNum,M.acmProdKind,M.acmMoney " & vbCrLf &
                 "		   ,P1.acmYear,P1.acmNo,P1.acpPayYear, P1.acpPayYear1, P1.acpPayNo,P1.acpPayNo1 " & vbCrLf &
                 "		   ,P1.acpPayMonth,P1.acpPayDay,0 AS acpPayKind " & vbCrLf &
                 "		   ,0 AS acmNo1,PV1.acmNoPrv " & vbCrLf &
                 "		   ,PV1.acvPlanCode,PV1.acvOutlayYear,PV1.acvOutlayCode,PV1.acvPlanCateCode " & vbCrLf &
                 "          ,(CASE WHEN ISNULL(MD.acmNo,0)=0 THEN '0' ELSE '1' END) AS actMainDocFlag " & vbCrLf &
                 "          ,'1' AS acpAutoPrePayFlag,PV1.acvPrePayFlag " & vbCrLf &
                 "		   ,PV1.acvMoney,PV1.acvAdjustMoney,P1.acpPayNoPrv " & vbCrLf &
                 "           ,(SELECT COUNT(*) FROM actPayVisa1 WHERE acmYear=PV1.acmYear AND acmNo=PV1.acmNo AND acpPayYear=PV1.acpPayYear AND acpPayNo=PV1.acpPayNo AND acpPayNo1=PV1.acpPayNo1) AS PlanCodeCnt " & vbCrLf &
                 "         ,M.acmActKind " & vbCrLf &
                 "         ,ISNULL(M.acmFormName,'') AS acmFormName " & vbCrLf &
                 "	FROM actPay1 P1 LEFT JOIN actPayVisa1 PV1 " & vbCrLf &
                 "	  ON P1.acmYear=PV1.acmYear AND P1.acmNo=PV1.acmNo AND P1.acpPayYear=PV1.acpPayYear AND P1.acpPayNo=PV1.acpPayNo AND P1.acpPayNo1=PV1.acpPayNo1 " & vbCrLf &
                 "	LEFT JOIN actMain M ON P1.acmYear=M.acmYear AND P1.acmNo=M.acmNo " & vbCrLf &
                 "	LEFT JOIN actMainDoc MD On M.acmYear=MD.acmYear And M.acmNo=MD.acmNo And IsNull(MD.acmNo1,0)=0 " & vbCrLf &
                 "	WHERE P1.acmYear=" & intDefYear & " AND P1.acmNo=" & intAcmNo & " AND ISNULL(P1.acpPayYear1, P1.acpPayYear)=" & intAcpPayYear & " AND ISNULL(P1.acpPayNoPrv, 0)=" & intAcpPayNoPrv & vbCrLf &
                 ") D1 " & vbCrLf &
                 "GROUP BY acmYear,acmNo,ISNULL(acpPayYear1, acpPayYear),acpPayNoPrv " & vbCrLf

        ' With no predecessor filter on the first half, the grouping can return several rows.
        ' CreateRptDT still looks at Rows(0) only.
        dtM = GetDbTable(strSql, Nothing, Nothing, Nothing, cmdTimeOut)
        dt = CreateRptDT(dtM)
        Return dt
    End Function

    ''' <summary>
    ''' Turns the first row of a stage query into the list of offered sheets. Each RptDTAddRow call
    ''' appends a file name and a title, in the order the rules below fire. Every test first checks
    ''' Columns.Contains, because each stage query returns a different column set.
    ''' </summary>
    Private Function CreateRptDT(parDT As DataTable) As DataTable
        Dim dt As DataTable

        ' Same three-column shape as the parameterless overload; rptFilePath is never filled by
        ' RptDTAddRow.
        dt = New DataTable
        With dt
            .Columns.Add("rptTitleName")
            .Columns.Add("rptFileName")
            .Columns.Add("rptFilePath")
        End With

        With parDT
            ' An empty query result leaves the table with no rows, which makes Page_Load show
            ' LBMsg and hide btnSetmark.
            If .Rows.Count > 0 Then

                ' Product branch: the kind starts with "prod" (case-insensitive), or the record
                ' has product detail rows. For example, kind "Meal1" with ProdData 2 lands here
                ' even though it is not a Prod kind.
                If (parDT.Columns.Contains("AcmKidNum") AndAlso Left(LCase(parDT.Rows(0)("AcmKidNum") & ""), LCase("Prod").Length) = LCase("Prod")) OrElse (parDT.Columns.Contains("ProdData") AndAlso Val(parDT.Rows(0)("ProdData") & "") > 0) Then
                    Select Case strVisaStage
                        Case "M", "M1"
                            ' Prefix test for "meal"; inside this branch it can only match when
                            ' ProdData is above 0. The example kind "Meal1" therefore gets the
                            ' Prod03 sheet.
                            If parDT.Columns.Contains("AcmKidNum") AndAlso Left(LCase(parDT.Rows(0)("AcmKidNum") & ""), LCase("Meal").Length) = LCase("Meal") Then
                                RptDTAddRow(dt, "Prod03.xls", "餐點申請單")
                            Else
                                ' The form name picks one of three sheets by exact text match; any
                                ' other value, including an empty one, adds nothing. Prod04 shares
                                ' its report page with Prod01 in PrintRpt.
                                If parDT.Columns.Contains("acmFormName") Then
                                    Dim strFormName As String = ""
                                    strFormName = parDT.Rows(0).Item("acmFormName") & ""
                                    If strFormName = "請購單" Then
                                        RptDTAddRow(dt, "Prod01.xls", "請購單")
                                    ElseIf strFormName = "請修單" Then
                                        RptDTAddRow(dt, "Case02.xls", "請修單")
                                    ElseIf strFormName = "費用申請單" Then
                                        RptDTAddRow(dt, "Prod04.xls", "費用申請單")
                                    End If
                                End If
                            End If
                        ' For payment stages, a form sheet is added only in PM with product
                        ' details. P and P1 add nothing in this branch.
                        Case "P", "P1", "PM"
                            If parDT.Columns.Contains("ProdData") AndAlso Val(parDT.Rows(0)("ProdData") & "") > 0 Then
                                If strVisaStage = "PM" AndAlso parDT.Columns.Contains("acmFormName") Then
                                    Dim strFormName As String = ""
                                    strFormName = parDT.Rows(0).Item("acmFormName") & ""
                                    If strFormName = "請購單" Then
                                        RptDTAddRow(dt, "Prod01.xls", "請購單")
                                    ElseIf strFormName = "請修單" Then
                                        RptDTAddRow(dt, "Case02.xls", "請修單")
                                    ElseIf strFormName = "費用申請單" Then
                                        RptDTAddRow(dt, "Prod04.xls", "費用申請單")
                                    End If
                                End If
                            End If
                    End Select
                    ' The level-kind column exists only in the M and M1 queries. A value above 0
                    ' adds Case01 after any form sheet, e.g. kind Prod2, level 1, form Prod01's
                    ' title gives Prod01 then Case01.
                    If parDT.Columns.Contains("簽文期標") AndAlso Val(parDT.Rows(0)("簽文期標") & "") > 0 Then RptDTAddRow(dt, "Case01.xls", "經費動支申請")
                ElseIf (parDT.Columns.Contains("AcmKidNum") AndAlso Left(LCase(parDT.Rows(0)("AcmKidNum") & ""), LCase("Case").Length) = LCase("Case")) OrElse (parDT.Columns.Contains("ProdData") AndAlso Val(parDT.Rows(0)("ProdData") & "") > 0) Then
                    Select Case strVisaStage
                        Case "M", "M1"
                            RptDTAddRow(dt, "Case01.xls", "經費動支申請")
                            If parDT.Columns.Contains("acmFormName") Then
                                Dim strFormName As String = ""
                                strFormName = parDT.Rows(0).Item("acmFormName") & ""
                                If strFormName = "請購單" Then
                                    RptDTAddRow(dt, "Prod01.xls", "請購單")
                                ElseIf strFormName = "請修單" Then
                                    RptDTAddRow(dt, "Case02.xls", "請修單")
                                ElseIf strFormName = "費用申請單" Then
                                    RptDTAddRow(dt, "Prod04.xls", "費用申請單")
                                End If
                            End If
                        Case "P", "P1", "PM"
                            If parDT.Columns.Contains("ProdData") AndAlso Val(parDT.Rows(0)("ProdData") & "") > 0 Then
                                If strVisaStage = "PM" AndAlso parDT.Columns.Contains("acmFormName") Then
                                    Dim strFormName As String = ""
                                    strFormName = parDT.Rows(0).Item("acmFormName") & ""
                                    If strFormName = "請購單" Then
                                        RptDTAddRow(dt, "Prod01.xls", "請購單")
                                    ElseIf strFormName = "請修單" Then
                                        RptDTAddRow(dt, "Case02.xls", "請修單")
                                    ElseIf strFormName = "費用申請單" Then
                                        RptDTAddRow(dt, "Prod04.xls", "費用申請單")
                                    End If
                                End If
                            End If
                    End Select
                Else
                    ' Any other kind: M and M1 get the same sheets as the Case branch, and the
                    ' payment stages get none from this block.
                    Select Case strVisaStage
                        Case "M", "M1"
                            RptDTAddRow(dt, "Case01.xls", "經費動支申請")
                            If parDT.Columns.Contains("acmFormName") Then
                                Dim strFormName As String = ""
                                strFormName = parDT.Rows(0).Item("acmFormName") & ""
                                If strFormName = "請購單" Then
                                    RptDTAddRow(dt, "Prod01.xls", "請購單")
                                ElseIf strFormName = "請修單" Then
                                    RptDTAddRow(dt, "Case02.xls", "請修單")
                                ElseIf strFormName = "費用申請單" Then
                                    RptDTAddRow(dt, "Prod04.xls", "費用申請單")
                                End If
                            End If
                        Case "P", "P1"

                    End Select
                End If

                '=== 各報表案件只印付款冊報表 ===
                '經查 內收支4(暨國內出差旅費報告) 非屬用印文編印管理系統應印之業務
                If parDT.Columns.Contains("acmProdVisaKind") AndAlso parDT.Rows(0)("acmProdVisaKind").ToString = "1" Then
                End If
                ' AndAlso binds tighter than OrElse, so either flag column being present and equal
                ' to "1" adds Gen06. Stage P1 has neither column.
                If parDT.Columns.Contains("acmAutoPrePayFlag") AndAlso parDT.Rows(0)("acmAutoPrePayFlag") & "" = "1" OrElse parDT.Columns.Contains("acvPrePayFlag") AndAlso parDT.Rows(0)("acvPrePayFlag") & "" = "1" Then RptDTAddRow(dt, "Gen06.xls", "暫付款申請單") '一萬元以上借據
                ' Stage-specific sheets. M adds the document and dispatch sheets; P and PM add the
                ' voucher, allocation and instalment sheets; P1 adds its two fixed sheets.
                Select Case strVisaStage
                    Case "M"
                        ' Dispatch sheet for kinds exactly STrl or Travel (case-insensitive),
                        ' unlike the prefix tests above.
                        If parDT.Columns.Contains("actMainDocFlag") AndAlso parDT.Rows(0)("actMainDocFlag") & "" = "1" Then RptDTAddRow(dt, "Gen21.xls", "公文簽呈")
                        If parDT.Columns.Contains("AcmKidNum") AndAlso (LCase(parDT.Rows(0)("AcmKidNum") & "") = LCase("STrl") OrElse LCase(parDT.Rows(0)("AcmKidNum") & "") = LCase("Travel")) Then RptDTAddRow(dt, "GetTrlProd.xls", "出差派遣單")
                    Case "P", "PM"
                        ' acmActKind "1" skips the Gen01 voucher and the PM form sheet. The same
                        ' value also skips Gen02 below and, in PM, adds TrlPay2.
                        If parDT.Columns.Contains("acmActKind") AndAlso LCase(parDT.Rows(0)("acmActKind") & "") = "1" Then
                        Else
                            RptDTAddRow(dt, "Gen01.xls", "憑證黏存單")
                            If strVisaStage = "PM" AndAlso parDT.Columns.Contains("acmFormName") Then
                                Dim strFormName As String = ""
                                strFormName = parDT.Rows(0).Item("acmFormName") & ""
                                If strFormName = "請購單" Then
                                    RptDTAddRow(dt, "Prod01.xls", "請購單")
                                ElseIf strFormName = "請修單" Then
                                    RptDTAddRow(dt, "Case02.xls", "請修單")
                                ElseIf strFormName = "費用申請單" Then
                                    RptDTAddRow(dt, "Prod04.xls", "費用申請單")
                                End If
                            End If
                        End If

                        ' Prefix test for "other", so any kind beginning with it qualifies. The
                        ' document sheet then needs actMainDocFlag "1", which only the P and PM
                        ' queries supply among the payment stages.
                        If parDT.Columns.Contains("AcmKidNum") AndAlso Left(LCase(parDT.Rows(0)("AcmKidNum") & ""), LCase("Other").Length) = LCase("Other") Then  '其他-10, 其他-11, 其他-14, 其他-15
                            If parDT.Columns.Contains("actMainDocFlag") AndAlso parDT.Rows(0)("actMainDocFlag") & "" = "1" Then RptDTAddRow(dt, "Gen21.xls", "公文簽呈")
                        End If

                        ' Exact kind match picks one extra combined voucher sheet. For example,
                        ' stage P with kind Taxi, acmActKind 0, no prepay flag and all counts at 1
                        ' gives Gen01, Gen09, Gen031, Gen02.
                        If parDT.Columns.Contains("AcmKidNum") Then
                            Select Case LCase(parDT.Rows(0)("AcmKidNum") & "")
                                Case LCase("Study") : RptDTAddRow(dt, "Gen08.xls", "憑證黏存單暨職員進修學分補助申請單")
                                Case LCase("Taxi") : RptDTAddRow(dt, "Gen09.xls", "憑證黏存單暨計程車費申請單")
                                Case LCase("Fee1") : RptDTAddRow(dt, "Gen10-1.xls", "憑證黏存單暨健檢費申請單")
                                Case LCase("Fee2") : RptDTAddRow(dt, "Gen10-2.xls", "憑證黏存單暨直接核銷申請單")
                                Case LCase("Trl1") : RptDTAddRow(dt, "TrlPay1.xls", "憑證黏存單暨國內出差旅費報告表")
                            End Select
                        End If
                        '--- 050113 : 國外出差旅費明細表出國 ---
                        If strVisaStage = "PM" Then
                            ' Inside the P/PM case but reached only for PM; acmActKind "1" adds
                            ' the TrlPay2 overseas sheet.
                            If parDT.Columns.Contains("acmActKind") Then
                                Select Case LCase(parDT.Rows(0)("acmActKind") & "")
                                    Case "1" : RptDTAddRow(dt, "TrlPay2.xls", "憑證黏存單暨國外差旅費報告表")
                                End Select
                            End If
                        End If
                        ' Exact kind STrl adds GetExtraTrl, which PrintRpt resolves through
                        ' actPayDtlExtraTrl.
                        If parDT.Columns.Contains("AcmKidNum") AndAlso LCase(parDT.Rows(0)("AcmKidNum") & "") = LCase("STrl") Then RptDTAddRow(dt, "GetExtraTrl.xls", "誤餐夜點費證明冊")
                        ' Gen031 is added unconditionally for stages P and PM.
                        RptDTAddRow(dt, "Gen031.xls", "支出機關分攤表")
                        If parDT.Columns.Contains("acmActKind") AndAlso LCase(parDT.Rows(0)("acmActKind") & "") = "1" Then
                        Else
                            RptDTAddRow(dt, "Gen02.xls", "分批(期)付款表")
                        End If
                    ' P1 gets Gen01 and Gen031 with no condition on kind or flags.
                    Case "P1"
                        ' strVisaStage = "P1" 採購人員請領 購買設備時，應檢附請購單及請修單，故不需要勾請領購買設備用
                        RptDTAddRow(dt, "Gen01.xls", "憑證黏存單")

                        RptDTAddRow(dt, "Gen031.xls", "支出機關分攤表")

                End Select

                ' Allocation sheets apply when more than one plan code or plan category, or two or
                ' more outlay codes, were counted. The M and M1 queries have none of these
                ' columns, so they never reach this.
                If parDT.Columns.Contains("PlanCodeCnt") AndAlso Val(parDT.Rows(0)("PlanCodeCnt") & "") > 1 OrElse parDT.Columns.Contains("PlanCateCnt") AndAlso Val(parDT.Rows(0)("PlanCateCnt") & "") > 1 OrElse parDT.Columns.Contains("OutlayCodeCnt") AndAlso Val(parDT.Rows(0)("OutlayCodeCnt") & "") >= 2 Then
                    ' PlanCodeCnt is read without a Contains check; every query that can pass the
                    ' test above selects it. More than one plan code gives Gen03; otherwise, e.g.
                    ' plan 1 with outlay 3, Gen11.
                    If Val(parDT.Rows(0)("PlanCodeCnt") & "") > 1 Then
                        RptDTAddRow(dt, "Gen03.xls", "支出科目分攤表")
                    Else
                        RptDTAddRow(dt, "Gen11.xls", "用途別科目附表")
                    End If
                End If
            End If
        End With
        Return dt
    End Function

    ''' <summary>
    ''' Alternative rule set with the same output shape as CreateRptDT. It has no form-name, meal,
    ''' level-kind or acmActKind rules, and its Gen03 test ignores outlay counts.
    ''' </summary>
    Private Function CreateRptDTV1(parDT As DataTable) As DataTable
        Dim dt As DataTable

        dt = New DataTable
        With dt
            .Columns.Add("rptTitleName")
            .Columns.Add("rptFileName")
            .Columns.Add("rptFilePath")
        End With

        With parDT
            If .Rows.Count > 0 Then

                ' Unlike CreateRptDT, only the kind prefix decides the product branch; ProdData
                ' matters only for P and P1 within it.
                If parDT.Columns.Contains("AcmKidNum") AndAlso Left(LCase(parDT.Rows(0)("AcmKidNum") & ""), LCase("Prod").Length) = LCase("Prod") Then
                    Select Case strVisaStage
                        Case "M", "M1"
                            RptDTAddRow(dt, "Prod01.xls", "請購(修)單")
                        Case "P", "P1"
                            If parDT.Columns.Contains("ProdData") AndAlso Val(parDT.Rows(0)("ProdData") & "") > 0 Then
                                RptDTAddRow(dt, "Prod01.xls", "請購(修)單")
                            End If
                    End Select
                ElseIf parDT.Columns.Contains("AcmKidNum") AndAlso Left(LCase(parDT.Rows(0)("AcmKidNum") & ""), LCase("Case").Length) = LCase("Case") Then
                    Select Case strVisaStage
                        Case "M", "M1"
                            RptDTAddRow(dt, "Case01.xls", "經費動支申請")
                        Case "P", "P1"
                            If parDT.Columns.Contains("ProdData") AndAlso Val(parDT.Rows(0)("ProdData") & "") > 0 Then
                                RptDTAddRow(dt, "Prod01.xls", "請購(修)單")
                            End If
                    End Select
                End If

                ' Same prepay test as CreateRptDT, with a different title for Gen06.
                If parDT.Columns.Contains("acmAutoPrePayFlag") AndAlso parDT.Rows(0)("acmAutoPrePayFlag") & "" = "1" OrElse parDT.Columns.Contains("acvPrePayFlag") AndAlso parDT.Rows(0)("acvPrePayFlag") & "" = "1" Then RptDTAddRow(dt, "Gen06.xls", "一萬元以上借據")
                Select Case strVisaStage
                    Case "M"
                        If parDT.Columns.Contains("actMainDocFlag") AndAlso parDT.Rows(0)("actMainDocFlag") & "" = "1" Then RptDTAddRow(dt, "Gen21.xls", "公文簽呈")
                        If parDT.Columns.Contains("AcmKidNum") AndAlso (LCase(parDT.Rows(0)("AcmKidNum") & "") = LCase("STrl") OrElse LCase(parDT.Rows(0)("AcmKidNum") & "") = LCase("Travel")) Then RptDTAddRow(dt, "GetTrlProd.xls", "出差派遣單")
                    Case "P"
                        RptDTAddRow(dt, "Gen01.xls", "憑證黏存單")

                        If parDT.Columns.Contains("AcmKidNum") AndAlso Left(LCase(parDT.Rows(0)("AcmKidNum") & ""), LCase("Other").Length) = LCase("Other") Then '其他-10, 其他-11, 其他-14, 其他-15
                            If parDT.Columns.Contains("actMainDocFlag") AndAlso parDT.Rows(0)("actMainDocFlag") & "" = "1" Then RptDTAddRow(dt, "Gen21.xls", "公文簽呈")
                        End If

                        If parDT.Columns.Contains("AcmKidNum") AndAlso LCase(parDT.Rows(0)("AcmKidNum") & "") = LCase("STrl") Then RptDTAddRow(dt, "GetExtraTrl.xls", "誤餐夜點費證明冊")

                        RptDTAddRow(dt, "Gen031.xls", "支出機關分攤表")

                        RptDTAddRow(dt, "Gen02.xls", "分批(期)付款表")


                    Case "P1"
                        ' strVisaStage = "P1" 採購人員請領 購買設備時，應檢附請購單及請修單，故不需要勾請領購買設備用
                        RptDTAddRow(dt, "Gen01.xls", "憑證黏存單")

                        RptDTAddRow(dt, "Gen031.xls", "支出機關分攤表")

                End Select

                ' Gen03 only; there is no Gen11 fallback here. Precedence again groups each
                ' Contains check with its own comparison.
                If parDT.Columns.Contains("PlanCodeCnt") AndAlso (Val(parDT.Rows(0)("PlanCodeCnt") & "") > 1) OrElse parDT.Columns.Contains("PlanCateCnt") AndAlso Val(parDT.Rows(0)("PlanCateCnt") & "") > 1 Then RptDTAddRow(dt, "Gen03.xls", "支出科目分攤表")
            End If
        End With
        Return dt
    End Function

    ''' <summary>
    ''' Builds an empty table with the report-list columns; it returns the same shape as the
    ''' one-argument overload when that gets no rows.
    ''' </summary>
    Private Function CreateRptDT() As DataTable
        Dim dt As DataTable

        dt = New DataTable
        With dt
            .Columns.Add("rptTitleName")
            .Columns.Add("rptFileName")
            .Columns.Add("rptFilePath")
        End With

        Return dt
    End Function

    ''' <summary>
    ''' Appends one offered sheet: parVal becomes the list item's value and parTxt its visible text.
    ''' rptFilePath stays empty.
    ''' </summary>
    Private Sub RptDTAddRow(ByRef parDT As DataTable, parVal As String, parTxt As String)
        Dim dr As DataRow

        dr = parDT.NewRow
        dr("rptFileName") = parVal
        dr("rptTitleName") = parTxt
        parDT.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Adds a prebuilt row; DataTable.Rows.Add throws if that row was created by a different table.
    ''' </summary>
    Private Sub RptDTAddRow(ByRef parDT As DataTable, parRow As DataRow)
        parDT.Rows.Add(parRow)
    End Sub

    ''' <summary>
    ''' List button: passes style "0" to the same URL builder as the print button.
    ''' </summary>
    Protected Sub BtnList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnList.Click
        PrintRpt("0")
    End Sub

    ''' <summary>
    ''' Print button: style "2" when CBExcel is checked, else "1".
    ''' </summary>
    Protected Sub BtnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        Dim strStyleFlag As String

        If CBExcel.Checked Then
            strStyleFlag = "2"
        Else
            strStyleFlag = "1"
        End If
        PrintRpt(strStyleFlag)

    End Sub

    ''' <summary>
    ''' Writes strFrameSrc for the selected list entries. It relies on the fields that Page_Load
    ''' refilled from the query string earlier in this postback.
    ''' </summary>
    Private Sub PrintRpt(parStyleFlag As String)
        Dim intRpt As Integer
        Dim strQS As String

        ' Base query string shared by most reports. printaddvisa is "1" only when the conditional
        ' checkbox is checked, and ChkAcmWordNum unchecks it whenever it is hidden.
        strQS = "acmYear=" & intDefYear & "&acmNo=" & intAcmNo & "&acmno1=" & intAcmNo1 & "&acmNoPrv=" & intAcmNoPrv & "&acppayyear=" & intAcpPayYear & "&acppayno=" & intAcpPayNo & "&acppayno1=" & intAcpPayNo1 & "&page1qty=" & intPage1Qty & "&page2qty=" & intPage2Qty & "&acmwordnum=" & strAcmWordNum & "&rptstyle=" & parStyleFlag & "&AcpPayNoPrv=" & intAcpPayNoPrv & "&printaddvisa=" & IIf(CBPrintThisDataOnly.Checked, "1", "0")

        ' Every selected item appends its own parameters to strQS and overwrites strFrameSrc, so
        ' with several selections the last one decides the URL.
        For intRpt = 0 To RBRptList.Items.Count - 1
            If RBRptList.Items(intRpt).Selected = True Then
                ' Mapping from sheet file name to report page. Most pages receive rptflag set to
                ' the file name, and many also receive the stage.
                Select Case RBRptList.Items(intRpt).Value
                    Case "Prod01.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptProd01.aspx?", strQS)
                    Case "Prod02.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptProd02.aspx?", strQS)
                    Case "Prod03.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptProd03.aspx?", strQS)
                    Case "Gen01.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value & "&VisaStage=" & strVisaStage : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptGen01.aspx?", strQS)
                    ' Gen02 gets no rptflag. Instead a colon-joined strMainCode of year, acmNo,
                    ' acmNo1, year, payment number and word number is appended.
                    Case "Gen02.xls" : strQS = strQS & "&strMainCode=" & intDefYear & ":" & intAcmNo & ":" & intAcmNo1 & ":" & intDefYear & ":" & intAcpPayNo & ":" & strAcmWordNum : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptGen02.aspx?", strQS)
                    Case "Gen03.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value & "&VisaStage=" & strVisaStage : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptGen03.aspx?", strQS)
                    Case "Gen06.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value & "&VisaStage=" & strVisaStage : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptGen06.aspx?", strQS)
                    Case "Gen11.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value & "&VisaStage=" & strVisaStage : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptGen11.aspx?", strQS)
                    Case "Gen21.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptGen21.aspx?", strQS)
                    Case "Gen031.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value & "&VisaStage=" & strVisaStage : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptGen031.aspx?", strQS)
                    Case "Gen08.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value & "&VisaStage=" & strVisaStage : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptGen08.aspx?", strQS)
                    Case "Gen09.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value & "&VisaStage=" & strVisaStage : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptGen09.aspx?", strQS)
                    ' Gen10-1 and Gen10-2 share one page and differ only by the type value added
                    ' after the query string.
                    Case "Gen10-1.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value & "&VisaStage=" & strVisaStage : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptGen10.aspx?", strQS) & "&type=1"
                    Case "Gen10-2.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value & "&VisaStage=" & strVisaStage : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptGen10.aspx?", strQS) & "&type=2"
                    ' Replaces strQS entirely rather than appending: the dispatch report needs
                    ' only the travel key of the record.
                    Case "GetTrlProd.xls"
                        Dim strSql As String
                        Dim dt As DataTable
                        Dim cmdTimeOut As Integer = -1

                        ' Takes the first actMainTrl row for the record; with several rows, the
                        ' database's first row wins.
                        strSql = " Select " & vbCrLf &
                                 "        MT.acmYear, MT.acmTrlNo " & vbCrLf &
                                 "   From actMainTrl MT " & vbCrLf &
                                 "   Where MT.acmYear=" & intDefYear & " And MT.acmNo=" & intAcmNo

                        dt = GetDbTable(strSql, Nothing, Nothing, Nothing, cmdTimeOut)
                        If dt.Rows.Count > 0 Then
                            strQS = "strMainCode=" & dt.Rows(0)("acmYear") & ":" & dt.Rows(0)("acmTrlNo")
                        Else
                            ' With no travel row, 0:0 is sent, so the report page receives a key
                            ' rather than an empty value.
                            strQS = "strMainCode=0:0"
                        End If

                        '單一視窗則報表列印為另開視窗
                        If String.Compare(strRptProject, Me.GetType().BaseType.Namespace, True) = 0 Then
                            ' Used when strRptProject is this page's own namespace, compared
                            ' case-insensitively, which is also the fallback when no rptProject
                            ' was given.
                            strFrameSrc = "../NF.Web/RptGetTrlProd.aspx?" & strQS
                        Else
                            strFrameSrc = String.Concat("../", strRptProject, "/RptGetTrlProd.aspx?", strQS)
                        End If
                    ' Same pattern as GetTrlProd, keyed by the payment: the first
                    ' actPayDtlExtraTrl row's year and number become y and n.
                    Case "GetExtraTrl.xls"
                        Dim strSql As String
                        Dim dt As DataTable
                        Dim cmdTimeOut As Integer = -1

                        strSql = " Select " & vbCrLf &
                                 "        ET.acmYear, ET.acpExtNo " & vbCrLf &
                                 "   From actPayDtlExtraTrl ET " & vbCrLf &
                                 "   Where ET.acmYear=" & intDefYear & " And ET.acmNo=" & intAcmNo & " And ET.acpPayYear=" & intAcpPayYear & " And ET.acpPayNo=" & intAcpPayNo

                        dt = GetDbTable(strSql, Nothing, Nothing, Nothing, cmdTimeOut)
                        If dt.Rows.Count > 0 Then
                            strQS = "y=" & dt.Rows(0)("acmYear") & "&n=" & dt.Rows(0)("acpExtNo")
                        Else
                            strQS = "y=0&n=0"
                        End If

                        '單一視窗則報表列印為另開視窗
                        If String.Compare(strRptProject, Me.GetType().BaseType.Namespace, True) = 0 Then
                            strFrameSrc = "../NF.Web/RptGetExtraTrl.aspx?" & strQS
                        Else
                            strFrameSrc = String.Concat("../", strRptProject, "/RptGetExtraTrl.aspx?", strQS)
                        End If
                    ' Single-line If/Else. With the own-namespace project, the travel report
                    ' folder is fixed; otherwise the rptProject folder is used. acpTrlKind 1 here
                    ' and 2 for TrlPay2.
                    Case "TrlPay1.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value & "&VisaStage=" & strVisaStage : If String.Compare(strRptProject, Me.GetType().BaseType.Namespace, True) = 0 Then strFrameSrc = "../UI.TravelRpt.Web/FrmRptPayTrl.aspx?" & strQS & "&type=1&acpTrlKind=1" Else strFrameSrc = String.Concat("../", strRptProject, "/FrmRptPayTrl.aspx?", strQS) & "&type=1&acpTrlKind=1"
                    Case "TrlPay2.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value & "&VisaStage=" & strVisaStage : If String.Compare(strRptProject, Me.GetType().BaseType.Namespace, True) = 0 Then strFrameSrc = "../UI.TravelRpt.Web/FrmRptPayTrl.aspx?" & strQS & "&type=1&acpTrlKind=2" Else strFrameSrc = String.Concat("../", strRptProject, "/FrmRptPayTrl.aspx?", strQS) & "&type=1&acpTrlKind=2"
                    ' Case01 also carries the chosen level from rblOulLevel and the checkbox
                    ' state. String.Format writes the Boolean as True or False.
                    Case "Case01.xls"
                        strQS += String.Format("&rptflag={0}&OulLevel={1}&IsSumOul={2}",
                                               RBRptList.Items(intRpt).Value,
                                               rblOulLevel.SelectedValue,
                                               chkIsSumOul.Checked)
                        strFrameSrc = String.Concat("../", strRptProject, "/FrmRptCase01.aspx?", strQS)
                    Case "Cash06.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptCash06.aspx?", strQS)
                    Case "Case02.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value & "&VisaStage=" & strVisaStage : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptCase02.aspx?", strQS)  '請修單如申請單
                    ' Prod04 opens the Prod01 report page; only the rptflag value, Prod04.xls,
                    ' tells the two apart.
                    Case "Prod04.xls" : strQS = strQS & "&rptflag=" & RBRptList.Items(intRpt).Value : strFrameSrc = String.Concat("../", strRptProject, "/FrmRptProd01.aspx?", strQS)  '費用申請單(類請購單)
                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' Has no body, so a call returns Nothing.
    ''' </summary>
    Private Function GetActMainDocData() As DataTable
    End Function

End Class
