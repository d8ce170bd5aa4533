''' <summary>The case and voucher reports through DB.ActReports.DAT.CDC, read back from the .xls.</summary>
<Collection("site")>
Public Class CaseReportTests
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    Private Function Report(ByVal page As String, ByVal acmNo As Integer, ByVal payNo As Integer, ByVal more As String) As Browser.Answer
        ' Goes through PaymentReportTests.Report, so a newly signed-in browser fetches each report
        ' with the menu's default keys, and the keys in more replace those of the same name.
        Return PaymentReportTests.Report(site, page, acmNo, payNo, more)
    End Function

    <Fact>
    Public Sub Prod01GivesTheCaseHeadAndProductLinesOrThePaymentsAndProd04ItsOwnName()
        Dim answer = Report("FrmRptProd01.aspx", 4, 0, "acmwordnum=R4&rptflag=Prod01.xls")
        Assert.Equal("Prod01.xls", answer.FileName)
        ' Sheet 0 holds the case head and sheet 1 its five product lines; the word number R4 comes
        ' from the acmwordnum key, which the defaults lack.
        Assert.Equal({"R4"}, answer.Column("acmWordNum", 0))
        Assert.Equal(5, answer.Column("acdProdName", 1).Length)
        ' The same page names its file after rptflag. For case 2, payment 1 it gives that
        ' payment's lines under apdProdName instead.
        Assert.Equal("Prod04.xls", Report("FrmRptProd01.aspx", 4, 0, "rptflag=Prod04.xls").FileName)
        Assert.Equal({"冷氣維修", "濾網"}, Report("FrmRptProd01.aspx", 2, 1, "rptflag=Prod01").Column("apdProdName"))
    End Sub

    <Fact>
    Public Sub Prod03NumbersPagesByPageQuantities()
        ' With page quantities at 0, all five lines stay in group 1; with two lines per page they
        ' fall into groups 1,1,2,2,3.
        Dim answer = Report("FrmRptProd03.aspx", 4, 0, "rptflag=Prod03.xls").Column("GroupNo")
        Assert.Equal({"1", "1", "1", "1", "1"}, answer)
        answer = Report("FrmRptProd03.aspx", 4, 0, "page1qty=2&page2qty=2&rptflag=Prod03.xls").Column("GroupNo")
        Assert.Equal({"1", "1", "2", "2", "3"}, answer)
    End Sub

    <Fact>
    Public Sub Case01CutsOutlayCodesToTheLevelAndSumsThem()
        ' An empty OulLevel keeps the full outlay codes. Level 2 keeps their first two digits, so
        ' 111 and 112 both become 11, and summing then joins those two lines into one row.
        Dim answer = Report("FrmRptCase01.aspx", 1, 0, "rptflag=Case01&OulLevel=&IsSumOul=False")
        Assert.Equal("Case01.xls", answer.FileName)
        Assert.Equal({"111", "112", "211"}, answer.Column("acvOutlayCode"))
        answer = Report("FrmRptCase01.aspx", 1, 0, "rptflag=Case01&OulLevel=2&IsSumOul=False")
        Assert.Equal({"11", "11", "21"}, answer.Column("acvOutlayCode"))
        answer = Report("FrmRptCase01.aspx", 1, 0, "rptflag=Case01&OulLevel=2&IsSumOul=True")
        Assert.Equal({"辦公費", "資訊設備"}, answer.Column("oulOutlayName"))
        Assert.Equal({"150", "200"}, answer.Column("Money"))
    End Sub

    <Fact>
    Public Sub Case02TakesTheCaseOrThePaymentLinesByStage()
        ' Stage M reads case 4's five case lines, and stage P reads the two lines of case 2,
        ' payment 1.
        Assert.Equal(5, Report("FrmRptCase02.aspx", 4, 0, "rptflag=Case02.xls&VisaStage=M").Column("acdProdName").Length)
        Assert.Equal({"冷氣維修", "濾網"}, Report("FrmRptCase02.aspx", 2, 1, "rptflag=Case02.xls&VisaStage=P").Column("apdProdName"))
    End Sub

    <Fact>
    Public Sub Gen06FindsTheAutomaticAdvancePaymentOrSaysThereIsNone()
        Dim answer = Report("FrmRptGen06.aspx", 6, 0, "rptflag=Gen06.xls")
        Assert.Equal("Gen06.xls", answer.FileName)
        Assert.Equal({"1000", "2000"}, answer.Column("Money"))
        ' Case 2, payment 2 has no automatic advance payment, so the page answers with the
        ' not-found alert and no file.
        Assert.Contains("alert('找不到該筆資料列印。')", Report("FrmRptGen06.aspx", 2, 2, "rptflag=Gen06.xls").Text)
    End Sub

    <Fact>
    Public Sub Gen08PrintAddVisaKeepsThisCaseOrTakesTheFamily()
        Dim answer = Report("FrmRptGen08.aspx", 2, 1, "acmwordnum=S1&rptflag=Gen08.xls&VisaStage=P")
        Assert.Equal("Gen08.xls", answer.FileName)
        ' Without printaddvisa, the related case S1-1 joins S1 and starts its own group;
        ' printaddvisa=1 keeps only S1's three lines.
        Assert.Equal({"S1", "S1", "S1", "S1-1"}, answer.Column("acmWordNum"))
        Assert.Equal({"1", "1", "1", "2"}, answer.Column("GroupNo"))
        answer = Report("FrmRptGen08.aspx", 2, 1, "acmwordnum=S1&rptflag=Gen08.xls&VisaStage=P&printaddvisa=1")
        Assert.Equal({"S1", "S1", "S1"}, answer.Column("acmWordNum"))
    End Sub

    <Fact>
    Public Sub Gen09GivesATableAVoucher()
        Dim answer = Report("FrmRptGen09.aspx", 2, 0, "acmwordnum=S1&rptflag=Gen09.xls&VisaStage=P&printaddvisa=1")
        ' The file name differs from rptflag, and the asserted money lies on the second sheet.
        Assert.Equal("Gen09_2.xls", answer.FileName)
        Assert.Equal({"400"}, answer.Column("Money", 1))
    End Sub

    <Fact>
    Public Sub Gen10TypeSelectsTheFeeKind()
        Dim answer = Report("FrmRptGen10.aspx", 6, 3, "acmwordnum=F6&rptflag=Gen10-1.xls&VisaStage=P&type=1")
        Assert.Equal("Gen10-1.xls", answer.FileName)
        Assert.Equal({"1000", "2000"}, answer.Column("Money"))
        ' type=2 finds nothing for case 6, payment 3 and gives the no-data alert.
        Assert.Contains("alert('無資料可列印')", Report("FrmRptGen10.aspx", 6, 3, "acmwordnum=F6&rptflag=Gen10-2.xls&VisaStage=P&type=2").Text)
    End Sub

    <Fact>
    Public Sub Gen21GivesTheCaseDocuments()
        Dim answer = Report("FrmRptGen21.aspx", 1, 0, "rptflag=Gen21.xls")
        Assert.Equal("Gen21.xls", answer.FileName)
        Assert.Equal({"採購簽呈"}, answer.Column("amdSubject"))
    End Sub
End Class
