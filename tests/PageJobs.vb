Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The jobs of CRM/CRMHISInformation.aspx (../shared/JOBS.md), each through the served site.</summary>
Public Class PageJobs
    Implements IClassFixture(Of SiteFixture)

    ''' <summary>
    ''' Relative to BaseUrl, which every client from NewClient carries as its base address; LookUp
    ''' appends the page method's name to it.
    ''' </summary>
    Private Const PageUrl As String = "CRM/CRMHISInformation.aspx"
    Private ReadOnly _site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        _site = site
    End Sub

    <Fact>
    Public Sub OpenThePage_SignedOutGoesToSignIn_SignedInGetsATabPerGroupOfTheUsersMenu()
        ' A client with fresh cookies has no UserCode in its session, so CheckCRMSession
        ' redirects. NewClient follows no redirect, which is why the 302 and its Location are
        ' visible here.
        Dim signedOut As HttpResponseMessage = _site.NewClient().GetAsync(PageUrl).Result
        Assert.Equal(HttpStatusCode.Found, signedOut.StatusCode)
        Assert.Equal("/Login.aspx", signedOut.Headers.Location.OriginalString)

        Dim page As String = _site.SignIn().GetStringAsync(PageUrl).Result
        ' Tabs are read in page order. Fill inserts Financial first (id 1), yet Clinical must
        ' precede it because GetUserMenuData orders by MENUGROUP. Only the groups of rows 1 to 4
        ' appear, after the MenuAll tab.
        Dim tabs = Regex.Matches(page, "data-menugroup='([^']*)'").Select(Function(m) m.Groups(1).Value)
        Assert.Equal({"MenuAll", "Clinical", "Financial"}, tabs)
        Assert.Contains("setSelected();", page)
        ' No patient has been looked up in this session yet, so no current patient is set.
        Assert.DoesNotContain("setCurrentPatient('", page)
    End Sub

    <Fact>
    Public Sub ShowAMenuGroup_GivesItsLinks_MenuAllGivesEveryGroup_AGroupWithNoRowsIsLogged()
        Dim client As HttpClient = _site.SignIn()
        Dim page As String = client.GetStringAsync(PageUrl).Result

        ' Admissions keeps its MenuUrl as stored. The ICD wise row, whose MenuUrl is a bracketed
        ' name, becomes a link built from H1's bill-history URL plus the session's user code and
        ' name (U1, Tester). Refunds belongs to Financial, so it must be absent.
        Dim clinical As String = PostBack(client, page, "btnTempLoadMenu", "Clinical")
        Assert.Contains("<a href='../html/PageLoad.html' class='CrmSubHead' >&nbsp;&nbsp;Admissions</a>", clinical)
        Assert.Contains("<a href='https://bills.example/his/IcdBasedReport.aspx?Pfrom=CRM&uId=U1&uName=Tester' class='CrmSubHead' >", clinical)
        Assert.Contains("Selected Patient", clinical)
        Assert.DoesNotContain("Refunds", clinical)
        Assert.Contains("setSelected();", clinical)

        ' MenuAll renders each group under an h3 heading; Bills, stored with an empty MenuUrl,
        ' gets '#'.
        Dim all As String = PostBack(client, page, "btnTempLoadMenu", "MenuAll")
        Assert.Contains("&nbsp;Clinical</h3>", all)
        Assert.Contains("<a href='#' class='CrmSubHead' >&nbsp;&nbsp;Bills</a>", all)
        Assert.Contains("<a href='Refunds.aspx' class='CrmSubHead' >&nbsp;&nbsp;Refunds</a>", all)

        ' Disabled is the group only of row 7, whose status D is filtered out. The page must still
        ' answer 200 and run setSelected, and it writes a line naming LoadSelectedMenu to
        ' ErrorLog.txt in App_Data, AddToLogFile's defaults.
        Dim empty As String = PostBack(client, page, "btnTempLoadMenu", "Disabled")
        Assert.Contains("setSelected();", empty)
        Assert.Contains("Method : LoadSelectedMenu", File.ReadAllText(Path.Combine(_site.Site, "App_Data", "ErrorLog.txt")))
    End Sub

    <Fact>
    Public Sub LookUpAPatient_ShowsTheFieldsByThePageRules_AnUnknownNumberGivesAnEmptyPanel()
        Dim client As HttpClient = _site.SignIn()
        ' The padded, lower-case number finds P001 because PatientNumberConvert trims and
        ' upper-cases it. The name joins title and name, M shows as Male, the stored 1980-05-17
        ' shows as 17/05/1980, and phone and mobile are joined with "Mob:".
        Dim both As JsonElement = LookUp(client, " p001 ")
        Assert.Equal("P001", both.GetProperty("PtId").GetString())
        Assert.Equal("Mr. John Smith", both.GetProperty("PtName").GetString())
        Assert.Equal("Male", both.GetProperty("PtGender").GetString())
        Assert.Equal("17/05/1980", both.GetProperty("PtDob").GetString())
        Assert.Equal("46", both.GetProperty("PtAge").GetString())
        Assert.Equal("12 Main St", both.GetProperty("PtAddress").GetString())
        Assert.Equal("0471 555 Mob:98765", both.GetProperty("PtMobile").GetString())

        ' P002 has no birth date and no phone, so its date is empty and its mobile stands alone;
        ' P003 has no mobile, so only its phone shows.
        Dim mobileOnly As JsonElement = LookUp(client, "P002")
        Assert.Equal("Female", mobileOnly.GetProperty("PtGender").GetString())
        Assert.Equal("", mobileOnly.GetProperty("PtDob").GetString())
        Assert.Equal("99887", mobileOnly.GetProperty("PtMobile").GetString())
        Assert.Equal("0471 777", LookUp(client, "P003").GetProperty("PtMobile").GetString())

        ' A number with no patient gives a CrmPatientInfo whose properties keep their "" defaults;
        ' a number containing quotes must match nothing as well.
        Assert.Equal("", LookUp(client, "P999").GetProperty("PtId").GetString())
        Assert.Equal("", LookUp(client, "P001' OR '1'='1").GetProperty("PtId").GetString())
    End Sub

    <Fact>
    Public Sub ClearThePatient_TheNextVisitShowsNone()
        Dim client As HttpClient = _site.SignIn()
        ' The lookup leaves P001 in the session, so the next full load sets it as the current
        ' patient.
        LookUp(client, "P001")
        Dim page As String = client.GetStringAsync(PageUrl).Result
        Assert.Contains("setCurrentPatient('P001');", page)
        Assert.Contains("setSelected();", page)

        PostBack(client, page, "btnHidClear")
        Assert.DoesNotContain("setCurrentPatient('", client.GetStringAsync(PageUrl).Result)
    End Sub

    <Fact>
    Public Sub CloseAReport_ShowsTheSessionsPatientAgain()
        Dim client As HttpClient = _site.SignIn()
        LookUp(client, "P002")
        Dim page As String = client.GetStringAsync(PageUrl).Result
        ' The bthHidGetPatient postback must emit the session's patient again, not only on a full
        ' load.
        Assert.Contains("setCurrentPatient('P002');", PostBack(client, page, "bthHidGetPatient"))
    End Sub

    ''' <summary>The page method getPatientInformation, POSTed as JSON the way the page's script does.</summary>
    Private Function LookUp(ByVal client As HttpClient, ByVal ptno As String) As JsonElement
        ' A page method binds JSON properties to parameters by name, so the anonymous object's
        ' property must be called ptno.
        Dim body As New StringContent(JsonSerializer.Serialize(New With {ptno}), Encoding.UTF8, "application/json")
        Dim reply As String = client.PostAsync(PageUrl & "/getPatientInformation", body).Result.Content.ReadAsStringAsync().Result
        ' The reply wraps the return value in "d", and that value is itself a JSON string of
        ' CrmPatientInfo, so it is parsed twice.
        Return JsonDocument.Parse(JsonDocument.Parse(reply).RootElement.GetProperty("d").GetString()).RootElement
    End Function

    ''' <summary>
    ''' A postback of one of the page's hidden buttons, with the form of <paramref name="page"/>; with a menu group,
    ''' the UpdatePanel's async postback of btnTempLoadMenu that a tab click makes.
    ''' </summary>
    Private Function PostBack(ByVal client As HttpClient, ByVal page As String, ByVal button As String, Optional ByVal menuGroup As String = Nothing) As String
        ' Controls inside the master page's content placeholder are named with this prefix;
        ' setting __EVENTTARGET to it raises that button's event.
        Dim target As String = "ctl00$ContentPlaceHolder1$" & button
        Dim form As New Dictionary(Of String, String) From {{"__EVENTTARGET", target}, {"__EVENTARGUMENT", ""}}
        ' View state and event validation are copied from the page being posted back. The pattern
        ' expects name, id and value in that attribute order.
        For Each field As Match In Regex.Matches(page, "name=""(__VIEWSTATE|__EVENTVALIDATION)"" id=""\w+"" value=""([^""]*)""")
            form(field.Groups(1).Value) = field.Groups(2).Value
        Next
        Dim request As New HttpRequestMessage(HttpMethod.Post, PageUrl)
        ' A tab's postback carries its group in hdnReportID. The ScriptManager field names the
        ' panel and the trigger separated by |. __ASYNCPOST and the X-MicrosoftAjax header make
        ' the reply a partial-render delta, not a full page.
        If menuGroup IsNot Nothing Then
            form("ctl00$ContentPlaceHolder1$hdnReportID") = menuGroup
            form("ctl00$ScriptManager1") = "ctl00$ContentPlaceHolder1$UpdatePanel1|" & target
            form("__ASYNCPOST") = "true"
            request.Headers.Add("X-MicrosoftAjax", "Delta=true")
        End If
        request.Content = New FormUrlEncodedContent(form)
        Dim response As HttpResponseMessage = client.SendAsync(request).Result
        ' Every postback must answer 200; a redirect here would mean the session was lost.
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync().Result
    End Function
End Class
