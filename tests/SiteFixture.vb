Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports Microsoft.Data.Sqlite

''' <summary>
''' A copy of the built site served by host/start on a free loopback port, on a new database that holds the
''' tests' rows: menus of user U1 at hospital H1 (and rows the page must not show), a bill-history URL, patients.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    ''' <summary>
    ''' Each fixture gets its own folder under the temp path, which Dispose deletes.
    ''' </summary>
    Public ReadOnly Site As String = Path.Combine(Path.GetTempPath(), "crm-site-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly BaseUrl As Uri
    Private ReadOnly _host As Process

    Public Sub New()
        ' The repository root, four levels above the test assembly's folder.
        Dim root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
        Directory.CreateDirectory(Path.Combine(Site, "App_Data"))
        ' cp with -r copies the binaries, pages, html and web.config into the site folder, so a
        ' host with cp is required.
        Process.Start("cp", {"-r", root & "/src/bin", root & "/src/CRM", root & "/src/html", root & "/src/web.config", Site}).WaitForExit()
        File.Copy(root & "/src/App_Data/schema.sql", Site & "/App_Data/schema.sql")

        ' Port 0 makes the system pick a free port. The listener is stopped at once so the host
        ' can bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        BaseUrl = New Uri("http://127.0.0.1:" & port & "/")

        Dim start As New ProcessStartInfo("bash", {root & "/host/start"})
        start.Environment("PORT") = port.ToString()
        start.Environment("SITE") = Site
        _host = Process.Start(start)
        Using client As New HttpClient()
            ' Polls the sign-in page up to 120 times, one second apart. Connection failures
            ' surface from Result as AggregateException and are ignored, and after the last try
            ' construction continues anyway.
            For attempt As Integer = 1 To 120
                Try
                    If client.GetAsync(New Uri(BaseUrl, "Login.aspx")).Result.IsSuccessStatusCode Then Exit For
                Catch ex As AggregateException
                End Try
                Threading.Thread.Sleep(1000)
            Next
        End Using
        ' Fill comes after the wait; it inserts into the Hospital, Menu, UserMenu and Patient
        ' tables of App_Data/crm.db, so those tables must exist there by then.
        Fill()
    End Sub

    Private Sub Fill()
        Using con As New SqliteConnection("Data Source=" & Path.Combine(Site, "App_Data", "crm.db"))
            con.Open()
            Dim insert = Sub(sql As String, values As Object())
                             Using cmd = con.CreateCommand()
                                 cmd.CommandText = sql
                                 For i As Integer = 0 To values.Length - 1
                                     cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
                                 Next
                                 cmd.ExecuteNonQuery()
                             End Using
                         End Sub
            ' H1 gets the bill-history URL, which the ICD wise link is built from; H2 has an empty
            ' one.
            insert("INSERT INTO Hospital VALUES (@p0, @p1), (@p2, '')", {"H1", "https://bills.example/his", "H2"})
            ' Groups interleaved by id: the tabs need them ordered. Rows 5 to 9 are not U1's CRM rows at H1.
            For Each row As Object() In {
                New Object() {1, "CM", "E", "UM", "Financial", "Bills", "", "CRM_HIS_INFO_MENU"},
                New Object() {2, "CM", "E", "UM", "Clinical", "Admissions", "../html/PageLoad.html", "CRM_HIS_INFO_MENU"},
                New Object() {3, "CM", "E", "UM", "Financial", "Refunds", "Refunds.aspx", "CRM_HIS_INFO_MENU"},
                New Object() {4, "CM", "E", "UM", "Clinical", "ICD wise", "[ICDWiseDiseaseAnalysis]", "CRM_HIS_INFO_MENU"},
                New Object() {5, "CM", "E", "UM", "Other menu", "Other", "Other.aspx", "OTHER_MENU"},
                New Object() {6, "OP", "E", "UM", "Other module", "Other", "Other.aspx", "CRM_HIS_INFO_MENU"},
                New Object() {7, "CM", "D", "UM", "Disabled", "Other", "Other.aspx", "CRM_HIS_INFO_MENU"},
                New Object() {8, "CM", "E", "SM", "Other type", "Other", "Other.aspx", "CRM_HIS_INFO_MENU"},
                New Object() {9, "CM", "E", "UM", "Not granted", "Other", "Other.aspx", "CRM_HIS_INFO_MENU"}}
                insert("INSERT INTO Menu VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", row)
                ' Rows 1 to 8 are granted to U1 at H1. Each of rows 5 to 8 differs from rows 1 to
                ' 4 in only one column, so each is excluded by a single filter of GetUserMenuData.
                If CInt(row(0)) < 9 Then insert("INSERT INTO UserMenu VALUES ('H1', 'U1', @p0)", {row(0)})
            Next
            ' Row 9 is granted only to another user at H1 and to U1 at another hospital, so
            ' neither the user nor the hospital condition alone would let it through.
            insert("INSERT INTO UserMenu VALUES ('H1', 'U2', 9), ('H2', 'U1', 9)", {})
            ' P002's missing birth date and phone and P003's empty mobile drive the display rules
            ' checked by the lookup test.
            For Each row As Object() In {
                New Object() {"P001", "Mr.", "John Smith", "M", "1980-05-17", "46", "12 Main St", "0471 555", "98765"},
                New Object() {"P002", "Ms.", "Asha Rao", "F", Nothing, "30", "Lake Rd", "", "99887"},
                New Object() {"P003", "Mr.", "Ravi K", "M", "1990-01-02", "36", "Hill St", "0471 777", ""}}
                insert("INSERT INTO Patient VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)", row)
            Next
        End Using
    End Sub

    ''' <summary>A client with its own cookies (so its own session) that follows no redirect.</summary>
    Public Function NewClient() As HttpClient
        ' Without auto-redirect the tests see each 302 directly. The cookie container keeps one
        ' session per client.
        Return New HttpClient(New HttpClientHandler() With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()}) With {.BaseAddress = BaseUrl}
    End Function

    ''' <summary>A client signed in as U1 (Tester) at H1 through the sign-in stand-in.</summary>
    Public Function SignIn() As HttpClient
        Dim client As HttpClient = NewClient()
        ' Only the POST's response is needed: it sets the session cookie, and its redirect is not
        ' followed.
        client.PostAsync("Login.aspx", New FormUrlEncodedContent(New Dictionary(Of String, String) From {
            {"HoCode", "H1"}, {"UserCode", "U1"}, {"UserName", "Tester"}})).Wait()
        Return client
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Killing the whole process tree also stops the server that the start script launched,
        ' before the folder it serves is deleted.
        _host.Kill(True)
        _host.WaitForExit()
        Directory.Delete(Site, True)
    End Sub
End Class
