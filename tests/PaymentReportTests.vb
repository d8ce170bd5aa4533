''' <summary>The payment reports through BL.Act.WS, read back from the .xls.</summary>
<Collection("site")>
Public Class PaymentReportTests
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    ''' <summary>A report page with the keys the menu sends; more adds keys or replaces them.</summary>
    Friend Shared Function Report(ByVal site As SiteFixture, ByVal page As String, ByVal acmNo As Integer, ByVal payNo As Integer, ByVal more As String) As Browser.Answer
        ' The keys the menu sends for year 113, with every page quantity and flag at 0.
        Dim keys As String = "acmYear=113&acmNo=" & acmNo & "&acmno1=0&acmNoPrv=0&acppayyear=113&acppayno=" & payNo &
                             "&acppayno1=0&page1qty=0&page2qty=0&rptstyle=0&AcpPayNoPrv=0&printaddvisa=0"
        For Each pair As String In more.Split("&"c)
            ' Drops each default key that more names, so only more's value is sent:
            ' more="rptstyle=2" removes "&rptstyle=0". The match is case-sensitive, so acmno=
            ' would not remove acmNo=, and both would be sent.
            keys = Text.RegularExpressions.Regex.Replace(keys, "(^|&)" & pair.Split("="c)(0) & "=[^&]*", "")
        Next
        ' Uses a new signed-in browser on each call, so no session state passes between reports.
        Return Browser.SignedIn(site).Get(page & "?" & keys & "&" & more)
    End Function

    Private Shared Function Sorted(ByVal values As String()) As String()
        ' Orders values as text, for tests that do not fix the row order.
        Return values.OrderBy(Function(v) v).ToArray()
    End Function

    <Fact>
    Public Sub Gen01GivesThePaymentsVisaLinesAVoucherEach()
        Dim answer = Report(site, "FrmRptGen01.aspx", 2, 0, "acmwordnum=S1&rptflag=Gen01&VisaStage=P")
        Assert.Equal("Gen01.xls", answer.FileName)
        ' Case 2 across all payments gives four visa lines, three in voucher 1 and one in voucher
        ' 2. An rptflag without .xls still names the file Gen01.xls.
        Assert.Equal({"1", "1", "1", "2"}, answer.Column("GroupNo"))
        Assert.Equal({"100", "180", "300", "400"}, Sorted(answer.Column("Money")))
        Assert.Contains("文具", answer.Column("oulOutlayName"))
        ' The page break falls after sheet row 3, the last of voucher 1's three lines below the
        ' header.
        Assert.Equal({3}, New NPOI.HSSF.UserModel.HSSFWorkbook(New IO.MemoryStream(answer.Bytes)).GetSheetAt(0).RowBreaks)
    End Sub

    <Fact>
    Public Sub StagesTakeTheirKindsOfLines()
        Assert.Equal({"1", "2", "2"}, Sorted(Report(site, "FrmRptGen01.aspx", 2, 1, "rptflag=Gen01.xls&VisaStage=P").Column("VisaKind")))
        Assert.Equal({"2", "2", "3"}, Sorted(Report(site, "FrmRptGen01.aspx", 2, 1, "rptflag=Gen01.xls&VisaStage=PM").Column("VisaKind")))
        ' Stage P takes visa kinds 1 and 2, stage PM takes kinds 2 and 3, and stage P1 takes only
        ' kind 3.
        Assert.Equal({"3"}, Report(site, "FrmRptGen01.aspx", 2, 1, "rptflag=Gen01.xls&VisaStage=P1").Column("VisaKind"))
    End Sub

    <Fact>
    Public Sub Gen03SumsPerPlanCode()
        Dim answer = Report(site, "FrmRptGen03.aspx", 2, 1, "rptflag=Gen03.xls&VisaStage=P")
        Assert.Equal({"P1", "P2"}, answer.Column("acvPlanCode"))
        Assert.Equal({"400", "180"}, answer.Column("Money"))
    End Sub

    <Fact>
    Public Sub Gen031SumsPerBudgetUnitAndOutlayCode()
        Dim answer = Report(site, "FrmRptGen031.aspx", 2, 1, "rptflag=Gen031.xls&VisaStage=PM")
        Assert.Equal("Gen031.xls", answer.FileName)
        Assert.Equal({"會計室", "會計室", "會計室"}, answer.Column("BgtUnitName"))
        Assert.Equal({"111", "112", "211"}, answer.Column("acvOutlayCode"))
        ' Stage PM sums per budget unit and outlay code, here three codes of one unit.
        Assert.Equal({"300", "180", "70"}, answer.Column("Money"))
    End Sub

    <Fact>
    Public Sub Gen11SumsPerOutlayCode()
        Dim answer = Report(site, "FrmRptGen11.aspx", 2, 1, "rptflag=Gen11&VisaStage=P")
        Assert.Equal("Gen11.xls", answer.FileName)
        Assert.Equal({"文具", "郵資"}, answer.Column("oulOutlayName"))
        Assert.Equal({"400", "180"}, answer.Column("Money"))
    End Sub

    <Fact>
    Public Sub Gen02ListsTheBatchesWithRunningTotalAndTheKeptMemo()
        ' Gen02 answers without sign-in and takes its keys from the colon-separated strMainCode.
        Dim answer = New Browser(site).Get("FrmRptGen02.aspx?strMainCode=113:2:0:113:2:S1&acpPayNoPrv=0&acpPayNo1=0")
        Assert.Equal("Gen02.xls", answer.FileName)
        Assert.Equal({"600", "400"}, answer.Column("acpMoney"))
        ' TotalMoney runs on: 600, then 600 + 400 = 1000. The memo shows on the first batch only.
        Assert.Equal({"600", "1000"}, answer.Column("TotalMoney"))
        Assert.Equal({"分兩期付款", ""}, answer.Column("備註"))
        ' With 1 in place of 2 in strMainCode's fifth field, only the first batch is listed.
        Assert.Equal({"600"}, New Browser(site).Get("FrmRptGen02.aspx?strMainCode=113:2:0:113:1:S1&acpPayNoPrv=0&acpPayNo1=0").Column("TotalMoney"))
    End Sub

    <Fact>
    Public Sub Cash06ListsTheCasePayments()
        Dim answer = Report(site, "FrmRptCash06.aspx", 2, 1, "rptflag=Cash06")
        Assert.Equal("Cash06.xls", answer.FileName)
        Assert.Equal({"學分費第一期", "學分費第二期"}, answer.Column("acpMemo"))
    End Sub

    <Fact>
    Public Sub OtherStageHasNoData()
        Dim answer = Report(site, "FrmRptGen03.aspx", 2, 1, "rptflag=Gen03.xls&VisaStage=M")
        ' Stage M has no payment lines for Gen03, so no file comes back, only the no-data alert.
        Assert.Null(answer.FileName)
        Assert.Contains("alert('無資料可列印')", answer.Text)
    End Sub
End Class
