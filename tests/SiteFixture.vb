Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

''' <summary>
''' Starts the site through stubs/start.sh on a free port, with its own data file made from the
''' schema and tests/data.sql, and ends it when the tests are done.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    Public ReadOnly BaseUrl As String
    ''' <summary>
    ''' Each fixture gets a fresh temp folder, so each test run has its own act.db; Dispose deletes
    ''' the folder.
    ''' </summary>
    Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "actreports-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly host As Process

    Public Shared ReadOnly Property RepoRoot As String
        Get
            Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
            ' Climbs from the test binaries' folder until it finds stubs/start.sh; finding that
            ' file is the only way out of the loop.
            Do Until File.Exists(Path.Combine(folder, "stubs", "start.sh"))
                ' BaseDirectory ends with a slash, and GetDirectoryName of "a/b/" gives "a/b"
                ' itself, so the slash is trimmed first or the loop would never climb.
                folder = Path.GetDirectoryName(folder.TrimEnd("/"c))
            Loop
            Return folder
        End Get
    End Property

    Public Sub New()
        Directory.CreateDirectory(DataFolder)
        Dim db As String = Path.Combine(DataFolder, "act.db")
        ' The schema runs before the data, since data.sql fills the tables that schema.sql makes;
        ' a failing sqlite3 run throws through Run.
        For Each sqlFile As String In {Path.Combine(RepoRoot, "src", "App_Data", "schema.sql"), Path.Combine(RepoRoot, "tests", "data.sql")}
            Run("sqlite3", """" & db & """ "".read " & sqlFile & """")
        Next
        ' Port 0 lets the system pick a free port, and the listener is stopped at once so that
        ' start.sh can bind it.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' The trailing slash makes relative paths such as FrmRptGen01.aspx resolve inside the
        ' application folder; without it, Uri would replace the last path segment.
        BaseUrl = "http://127.0.0.1:" & port & "/UI.ActReports.Web/"
        host = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(RepoRoot, "stubs", "start.sh") & """ " & port & " """ & DataFolder & """") With {.UseShellExecute = False})
        Dim deadline As Date = Now.AddMinutes(3)
        Do
            Threading.Thread.Sleep(1000)
            Try
                ' Polls once a second. SignIn.axd without ReturnUrl writes "signed in", so that
                ' text shows the site answers. Connection errors are swallowed only until the
                ' three-minute deadline; after that the WebException escapes and the fixture
                ' fails.
                If New Browser(Me).Get("SignIn.axd").Text = "signed in" Then Exit Do
            Catch ex As WebException When Now < deadline
            End Try
        Loop
    End Sub

    Private Shared Sub Run(ByVal command As String, ByVal arguments As String)
        Using p As Process = Process.Start(New ProcessStartInfo(command, arguments) With {.UseShellExecute = False})
            p.WaitForExit()
            ' A non-zero exit code throws, naming the command and its arguments.
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(command & " " & arguments & " failed")
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops the host with SIGTERM and waits up to 30 seconds before deleting the folder that
        ' holds the data file it had open.
        Run("kill", "-TERM " & host.Id)
        host.WaitForExit(30000)
        Directory.Delete(DataFolder, True)
    End Sub
End Class

''' <summary>
''' xUnit builds one SiteFixture for all classes marked Collection("site") and disposes it after the
''' last of them; tests in one collection do not run in parallel.
''' </summary>
<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class

''' <summary>One user's browser: keeps the session cookie, posts forms back with their hidden fields.</summary>
Public Class Browser
    Private ReadOnly site As SiteFixture
    ''' <summary>
    ''' Kept across requests so the session cookie from SignIn.axd goes with every later request of
    ''' this browser.
    ''' </summary>
    Private ReadOnly cookies As New CookieContainer

    Public Class Answer
        Public Bytes As Byte()
        Public FileName As String
        Public Url As String

        Public ReadOnly Property Text As String
            Get
                ' Decodes the bytes as UTF-8 whatever the response was, so the text means
                ' something only for pages.
                Return Encoding.UTF8.GetString(Bytes)
            End Get
        End Property

        ''' <summary>The sheets of an .xls answer, each as rows of cell texts, the header row first.</summary>
        Public Function Sheets() As List(Of List(Of String()))
            ' HSSFWorkbook reads only the older binary .xls format.
            Dim workbook As New HSSFWorkbook(New MemoryStream(Bytes))
            Dim result As New List(Of List(Of String()))
            For s As Integer = 0 To workbook.NumberOfSheets - 1
                Dim rows As New List(Of String())
                Dim sheet As ISheet = workbook.GetSheetAt(s)
                For r As Integer = 0 To sheet.LastRowNum
                    Dim row As IRow = sheet.GetRow(r)
                    ' LastCellNum is one past the last cell index, so the array holds every cell
                    ' up to the last one; absent cells read as empty text.
                    Dim cells(row.LastCellNum - 1) As String
                    For c As Integer = 0 To cells.Length - 1
                        cells(c) = If(row.GetCell(c) Is Nothing, "", row.GetCell(c).ToString())
                    Next
                    rows.Add(cells)
                Next
                result.Add(rows)
            Next
            Return result
        End Function

        ''' <summary>The values of column name in the rows of the first sheet.</summary>
        Public Function Column(ByVal name As String, Optional ByVal sheet As Integer = 0) As String()
            Dim rows As List(Of String()) = Sheets()(sheet)
            ' A header that is not found gives -1, and r(-1) then throws, failing the test. Rows
            ' shorter than the header give empty text.
            Dim index As Integer = Array.IndexOf(rows(0), name)
            Return rows.Skip(1).Select(Function(r) If(index < r.Length, r(index), "")).ToArray()
        End Function
    End Class

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    ''' <summary>Signs in through the sign-in stand-in as a user of unit D01 in year 113.</summary>
    Public Shared Function SignedIn(ByVal site As SiteFixture) As Browser
        Dim browser As New Browser(site)
        ' With no ReturnUrl, the handler stores the four session values and answers "signed in".
        browser.Get("SignIn.axd?Default_UserName=tester&Default_UserNo=U01&Default_UnitNo=D01&Default_Year=113")
        Return browser
    End Function

    Public Function [Get](ByVal url As String) As Answer
        Return Send(url, Nothing)
    End Function

    ''' <summary>Posts page's form back with its hidden fields and the given fields (a button's name for a click).</summary>
    Public Function Post(ByVal page As Answer, ByVal fields As IDictionary(Of String, String)) As Answer
        Dim values As New Dictionary(Of String, String)
        ' Expects the attribute order in which ASP.NET renders hidden fields. Values are
        ' HTML-decoded, so __VIEWSTATE and the like go back as they were before rendering; the
        ' given fields are set afterwards and so win over a hidden field of the same name.
        For Each m As Match In Regex.Matches(page.Text, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            values(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For Each field In fields
            values(field.Key) = field.Value
        Next
        Dim body As String = String.Join("&", values.Select(Function(v) Uri.EscapeDataString(v.Key) & "=" & Uri.EscapeDataString(v.Value)))
        ' The form action is relative to the page, so it is decoded and then resolved against
        ' page.Url.
        Dim action As String = WebUtility.HtmlDecode(Regex.Match(page.Text, "<form method=""post"" action=""([^""]*)""").Groups(1).Value)
        Return Send(New Uri(New Uri(page.Url), action).ToString(), body)
    End Function

    Private Function Send(ByVal url As String, ByVal body As String) As Answer
        ' A relative url resolves under BaseUrl, while an absolute one passes through New Uri
        ' unchanged.
        Dim request As HttpWebRequest = CType(WebRequest.Create(New Uri(New Uri(site.BaseUrl), url)), HttpWebRequest)
        request.CookieContainer = cookies
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Dim data As Byte() = Encoding.UTF8.GetBytes(body)
            Using stream As Stream = request.GetRequestStream()
                stream.Write(data, 0, data.Length)
            End Using
        End If
        ' HttpWebRequest follows redirects, so ResponseUri is the final address, and an error
        ' status throws WebException.
        Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse), stream As Stream = response.GetResponseStream(), buffer As New MemoryStream
            stream.CopyTo(buffer)
            Dim disposition As String = response.Headers("Content-Disposition")
            ' Takes everything after "filename=" (9 characters): "attachment; filename=Gen01.xls"
            ' gives "Gen01.xls". A response without the header gives Nothing, which the tests
            ' check for pages.
            Return New Answer With {.Bytes = buffer.ToArray(), .Url = response.ResponseUri.ToString(),
                                    .FileName = If(disposition Is Nothing, Nothing, disposition.Substring(disposition.IndexOf("filename=") + 9))}
        End Using
    End Function
End Class
