Imports System.Text.RegularExpressions

''' <summary>The report menu lists the forms of a case and opens the chosen one.</summary>
<Collection("site")>
Public Class MenuTests
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    Private Shared Function Forms(ByVal page As Browser.Answer) As String()
        ' Reads the radio buttons' values in page order, so each asserted array also fixes the
        ' order the menu shows.
        Return Regex.Matches(page.Text, "name=""RBRptList"" value=""([^""]+)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub StageMListsTheCaseForms()
        Dim page = Browser.SignedIn(site).Get("FrmRptMenu.aspx?acmWordNum=A1&visastage=M&acmno=1")
        Assert.Equal({"Case01.xls", "Gen21.xls"}, Forms(page))
        Assert.Contains(">經費動支申請</label>", page.Text)
        ' The no-forms label is absent when forms are listed.
        Assert.DoesNotContain("id=""LBMsg""", page.Text)
    End Sub

    <Fact>
    Public Sub StagePListsThePaymentFormsAndGen03ForTwoPlans()
        Dim page = Browser.SignedIn(site).Get("FrmRptMenu.aspx?acmWordNum=S1&visastage=P&acmno=2&acpPayYear=113&acpPayNo=1")
        Assert.Equal({"Gen06.xls", "Gen01.xls", "Gen08.xls", "Gen031.xls", "Gen02.xls", "Gen03.xls"}, Forms(page))
    End Sub

    <Fact>
    Public Sub StagePMReadsTheFormNameAndTransferLines()
        Dim page = Browser.SignedIn(site).Get("FrmRptMenu.aspx?acmWordNum=S1&visastage=PM&acmno=2&acpPayYear=113&acpPayNo=1")
        ' Stage PM shows Case02 where stage P shows Gen06, and puts Gen01 first.
        Assert.Equal({"Gen01.xls", "Case02.xls", "Gen08.xls", "Gen031.xls", "Gen02.xls", "Gen03.xls"}, Forms(page))
    End Sub

    <Fact>
    Public Sub StageWithoutFormsShowsTheMessage()
        Dim page = Browser.SignedIn(site).Get("FrmRptMenu.aspx?acmWordNum=A1&visastage=M2&acmno=1")
        Assert.Empty(Forms(page))
        Assert.Contains("id=""LBMsg"">", page.Text)
        ' With no forms, the menu shows the label and leaves out the btnSetmark button.
        Assert.DoesNotContain("name=""btnSetmark""", page.Text)
    End Sub

    <Fact>
    Public Sub StageMWithSubCasesShowsOnlyTheSubCaseMessage()
        Dim page = Browser.SignedIn(site).Get("FrmRptMenu.aspx?acmWordNum=Q8&visastage=M&acmno=8")
        Assert.Empty(Forms(page))
        ' At stage M, case Q8 shows only LBMsg1 and no forms, while stage M1 with acmno1=1 lists
        ' Case01.
        Assert.Contains("id=""LBMsg1"">", page.Text)
        Assert.DoesNotContain("id=""LBMsg"">", page.Text)
        Assert.Equal({"Case01.xls"}, Forms(Browser.SignedIn(site).Get("FrmRptMenu.aspx?acmWordNum=Q8&visastage=M1&acmno=8&acmno1=1")))
    End Sub

    <Fact>
    Public Sub ListOfAddedOtherCaseSendsPrintThisDataOnlyAndTheOutlayLevel()
        Dim user = Browser.SignedIn(site)
        Dim page = user.Get("FrmRptMenu.aspx?acmWordNum=O7&visastage=M&acmno=7")
        ' Case O7 offers CBPrintThisDataOnly with Case01 already ticked; case A1 lacks the box.
        Assert.Contains("name=""CBPrintThisDataOnly""", page.Text)
        Assert.Contains("value=""Case01.xls"" checked=""checked""", page.Text)
        page = user.Post(page, New Dictionary(Of String, String) From {{"RBRptList", "Case01.xls"}, {"CBPrintThisDataOnly", "on"}, {"rblOulLevel", "2"}, {"chkIsSumOul", "on"}, {"BtnList", "預覽"}})
        ' The preview address carries the tick as printaddvisa=1 and the level and sum choices as
        ' OulLevel=2 and IsSumOul=True; the closing quote pins them to the end of the attribute.
        Assert.Contains("&rptstyle=0&AcpPayNoPrv=0&printaddvisa=1&rptflag=Case01.xls&OulLevel=2&IsSumOul=True""", page.Text)
        Assert.DoesNotContain("name=""CBPrintThisDataOnly""", user.Get("FrmRptMenu.aspx?acmWordNum=A1&visastage=M&acmno=1").Text)
    End Sub

    <Fact>
    Public Sub PrintWithExcelPutsTheFormAddressInTheFrame()
        Dim user = Browser.SignedIn(site)
        Dim page = user.Get("FrmRptMenu.aspx?acmWordNum=S1&visastage=P&acmno=2&acpPayYear=113&acpPayNo=1")
        page = user.Post(page, New Dictionary(Of String, String) From {{"RBRptList", "Gen01.xls"}, {"CBExcel", "on"}, {"BtnPrint", "列印"}})
        ' The src attribute is HTML-encoded, so &amp; is decoded before comparing. Ticking CBExcel
        ' sends rptstyle=2.
        Dim src = Net.WebUtility.HtmlDecode(Regex.Match(page.Text, "<iframe[^>]* src=""([^""]*)""").Groups(1).Value)
        Assert.Equal("../UI.ActReports.Web/FrmRptGen01.aspx?acmYear=113&acmNo=2&acmno1=0&acmNoPrv=0&acppayyear=113&acppayno=1&acppayno1=0&page1qty=0&page2qty=0&acmwordnum=S1&rptstyle=2&AcpPayNoPrv=0&printaddvisa=0&rptflag=Gen01.xls&VisaStage=P", src)
        ' src is relative to the page, so it is resolved against page.Url rather than BaseUrl.
        Dim report = user.Get(New Uri(New Uri(page.Url), src).ToString())
        Assert.Equal("Gen01.xls", report.FileName)
    End Sub
End Class
