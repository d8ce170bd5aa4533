Imports System.IO
Imports System.Text.RegularExpressions
Imports NPOI.HSSF.UserModel

''' <summary>The batch menu lists the unit's payments, sorts them and prints the ticked ones.</summary>
<Collection("site")>
Public Class Gen01MenuTests
    ''' <summary>
    ''' Case 2, payment 1 of year 113 under word S1; the Gen03 test swaps only rptflag.
    ''' </summary>
    Private Const MenuUrl As String = "FrmRptGen01Menu.aspx?acmno=2&acmno1=0&acppayno=1&acppayyear=113&acmkidNum=Study&acmWordNum=S1&rptflag=Gen01"
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    ''' <summary>The grid's rows as "word/payNo/money", with "*" before a ticked one.</summary>
    Private Shared Function Rows(ByVal page As Browser.Answer) As String()
        ' Matches only rows whose cells are bare td tags, so header cells are skipped. The groups
        ' are the tick cell, the word, the payment number and the money, with the third cell
        ' passed over, giving for example "*S1/1/600".
        Return Regex.Matches(page.Text, "<tr>\s*<td>(.*?)</td><td>(.*?)</td><td>.*?</td><td>(.*?)</td><td>(.*?)</td>", RegexOptions.Singleline).Cast(Of Match) _
            .Select(Function(m) If(m.Groups(1).Value.Contains("checked"), "*", "") & m.Groups(2).Value & "/" & m.Groups(3).Value & "/" & m.Groups(4).Value).ToArray()
    End Function

    ''' <summary>The names of the rows' tick boxes, in the grid's order.</summary>
    Private Shared Function CheckBoxNames(ByVal page As Browser.Answer) As String()
        ' ASP.NET gives the grid's tick boxes names that come in row order, so boxes(i) ticks the
        ' row at Rows(page)(i).
        Return Regex.Matches(page.Text, "name=""(GridView1\$ctl\d+\$CBdgSelect)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Private Function Listed(ByVal user As Browser, ByVal passFlag As String, ByVal memo As String) As Browser.Answer
        ' Each call loads the menu afresh before listing, so no sort or tick from an earlier post
        ' carries over.
        Return user.Post(user.Get(MenuUrl), New Dictionary(Of String, String) From {{"DDLAcpPassFlag", passFlag}, {"TBAcmMemo", memo}, {"BtnList", "查詢"}})
    End Function

    <Fact>
    Public Sub ListKeepsThePassFlagAndMemoAndTicksTheCurrentPayment()
        Dim page = Listed(Browser.SignedIn(site), "0", "學分費")
        Assert.Equal({"*S1/1/600", "S1/2/400", "S1-1/1/500"}, Rows(page))
    End Sub

    <Fact>
    Public Sub HeaderClickSortsAndASecondClickTurnsTheOrder()
        Dim user = Browser.SignedIn(site)
        ' These postback fields imitate a click on the money header link. With flag -1 all four
        ' payments are listed; the ticked one stays first while the others go 400, 500, 600 and
        ' then reverse on the second click.
        Dim page = user.Post(Listed(user, "-1", ""), New Dictionary(Of String, String) From {{"__EVENTTARGET", "GridView1"}, {"__EVENTARGUMENT", "Sort$acpMoney"}})
        Assert.Equal({"*S1/1/600", "S1/2/400", "S1-1/1/500", "S1/1/600"}, Rows(page))
        Assert.Contains("金額▲", page.Text)
        page = user.Post(page, New Dictionary(Of String, String) From {{"__EVENTTARGET", "GridView1"}, {"__EVENTARGUMENT", "Sort$acpMoney"}})
        Assert.Equal({"*S1/1/600", "S1/1/600", "S1-1/1/500", "S1/2/400"}, Rows(page))
        Assert.Contains("金額▼", page.Text)
    End Sub

    <Fact>
    Public Sub PrintGivesTheTickedPaymentsLinesAVoucherEach()
        Dim user = Browser.SignedIn(site)
        Dim page = Listed(user, "0", "")
        Dim boxes = CheckBoxNames(page)
        Assert.Equal({"*S1/1/600", "S1/2/400", "S1-1/1/500"}, Rows(page))
        ' Ticks only the second and third rows. The current payment, shown ticked, is left out of
        ' the post and so is not printed.
        Dim report = user.Post(page, New Dictionary(Of String, String) From {{boxes(1), "on"}, {boxes(2), "on"}, {"CBFormat", "on"}, {"BtnPrint", "列印"}})
        Assert.Equal("Gen01.xls", report.FileName)
        Assert.Equal({"S1", "S1-1"}, report.Column("acmWordNum"))
        Assert.Equal({"400", "500"}, report.Column("Money"))
        ' Each ticked payment is its own voucher, and the sheet breaks after row 1, where the
        ' first voucher's line ends below the header.
        Assert.Equal({"1", "2"}, report.Column("GroupNo"))
        Dim sheet = New HSSFWorkbook(New MemoryStream(report.Bytes)).GetSheetAt(0)
        Assert.True(sheet.PrintSetup.Landscape)
        Assert.Equal(2S, sheet.PrintSetup.Copies)
        Assert.Equal({1}, sheet.RowBreaks)
    End Sub

    <Fact>
    Public Sub Gen03PrintSumsTheTickedPaymentsPerPlanCode()
        Dim user = Browser.SignedIn(site)
        Dim page = user.Post(user.Get(MenuUrl.Replace("rptflag=Gen01", "rptflag=Gen03")), New Dictionary(Of String, String) From {{"DDLAcpPassFlag", "0"}, {"BtnList", "查詢"}})
        Dim boxes = CheckBoxNames(page)
        ' The first two rows are ticked. The first payment gives a P1 and a P2 row in group 1, and
        ' the second gives a P1 row in group 2.
        Dim report = user.Post(page, New Dictionary(Of String, String) From {{boxes(0), "on"}, {boxes(1), "on"}, {"BtnPrint", "列印"}})
        Assert.Equal("Gen03.xls", report.FileName)
        Assert.Equal({"P1", "P2", "P1"}, report.Column("acvPlanCode"))
        Assert.Equal({"400", "180", "400"}, report.Column("Money"))
        Assert.Equal({"1", "1", "2"}, report.Column("GroupNo"))
    End Sub

    <Fact>
    Public Sub MenuStopsWithoutUser()
        ' A browser that never signed in gets the sign-in alert instead of the menu.
        Assert.Contains("alert('請先登入系統。')", New Browser(site).Get(MenuUrl).Text)
    End Sub
End Class
