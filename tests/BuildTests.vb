''' <summary>The parts every page uses.</summary>
<Collection("site")>
Public Class BuildTests
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    <Fact>
    Public Sub PageStopsWithSignInMessageWithoutUser()
        Dim answer = New Browser(site).Get("FrmRptGen01.aspx?acmYear=113&AcmNo=2&AcpPayYear=113&AcpPayNo=1&rptflag=Gen01.xls&VisaStage=P&rptstyle=0")
        Assert.Null(answer.FileName)
        Assert.Contains("alert('請先登入系統。')", answer.Text)
    End Sub

    <Fact>
    Public Sub SetBookCodeNamesGiveIndentedLevelNames()
        Environment.SetEnvironmentVariable("ACT_DATA_DIRECTORY", site.DataFolder)
        ' Made without its constructor: a Page built outside a web host turns Mono's configuration to
        ' web mode, where this process has no settings.
        Dim page = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FrmRptGen01)), FrmRptGen01)
        Dim dt As New DataTable
        dt.Columns.Add("PrintPlanName")
        dt.Columns.Add("PrintOutlayName")
        dt.Rows.Add("1|11|111|1111", "1|11|111")
        page.SetBookPlanCodeName(dt, 113)
        page.SetBookOutlayCodeName(dt, 113)
        Assert.Equal("業務管理－　基本行政", dt.Rows(0)("PrintPlanName"))
        Assert.Equal("業務費－　辦公費－　　文具", dt.Rows(0)("PrintOutlayName"))
    End Sub
End Class
