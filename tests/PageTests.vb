' Talks HTTP to the site that start.sh started, on the rows of tests/testdata.sql.
Public Class PageTests

    Private Const Site As String = "http://127.0.0.1:8080/"
    ''' <summary>
    ''' Kept with its leading slash for ReturnUrl and Location comparisons; requests through the
    ''' client strip it with Substring(1).
    ''' </summary>
    Private Const Page As String = "/NS_InfusionTransfusionSummaryPrint.aspx"

    Private Shared Function NewClient(ByVal FollowRedirects As Boolean) As HttpClient
        ' Each client has its own cookie container, so the session cookie set at sign-in is
        ' carried on and kept apart from other tests.
        Dim Handler As New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = FollowRedirects}
        Return New HttpClient(Handler) With {.BaseAddress = New Uri(Site)}
    End Function

    ' Signs in through the sign-in stand-in, which sends the browser on to the page with this query.
    Private Shared Function SignedInPage(ByVal Query As String) As String
        ' With redirects followed, the final response is the page itself; path and query are
        ' escaped into one ReturnUrl value so the query isn't read as the sign-in's own.
        Return NewClient(True).GetStringAsync("SignIn.axd?UserName=nurse&ReturnUrl=" & Uri.EscapeDataString(Page & Query)).Result
    End Function

    Private Shared Function LogFile() As String
        Dim Dir As String = AppContext.BaseDirectory
        ' Walks up from the test output folder to the one whose src holds Web.config; the log path
        ' is built from it.
        While Not File.Exists(Path.Combine(Dir, "src", "Web.config"))
            Dir = Path.GetDirectoryName(Dir)
        End While
        Return Path.Combine(Dir, "src", "App_Data", "ErrorLog.txt")
    End Function

    Private Shared Function LogText() As String
        ' A missing log reads as empty, so the before/after slice also works on the first run.
        Return If(File.Exists(LogFile()), File.ReadAllText(LogFile()), "")
    End Function

    <Fact>
    Public Sub AdmissionShowsHospitalPatientAndItsOwnEntries()
        Dim Html As String = SignedInPage("?IpNo=T-IP2&Pt_No=T-PT1")
        Assert.Contains("Demo Hospital</h1>", Html)
        Assert.Contains("1 Main Street, Central District, Demo City<br/>Phone : 000 000 0000, Email : info@hospital.example", Html)
        Assert.Contains("<strong>T-PT1</strong>", Html)
        Assert.Contains("<strong> F/30 Years, 0 Months, 0 Days</strong>", Html)
        Assert.Contains("<strong>Mary O&#39;brien &lt;Test&gt;</strong>", Html)
        Assert.Contains("<strong>20/11/2026 09:05:00 AM</strong>", Html)
        Assert.Contains("<strong>North Side ,Demo City </strong>", Html)
        Assert.Contains("<strong>C-7</strong>", Html)
        ' Cells are matched as exact markup, so column order, padding and HTML encoding are
        ' checked together; the second entry's empty end cell shows a missing end time.
        Assert.Contains(">20/11/2026</td><td  style='padding-left: 5px;'>Normal Saline 500ml</td><td style='padding-left: 5px;' >Dr.Rao &amp; Co</td><td style='padding-left: 5px;' >09:15</td><td style='padding-left: 5px;' >11:45</td><td style='padding-left: 5px;' >Nurse Bea</td>", Html)
        Assert.Contains(">21/11/2026</td><td  style='padding-left: 5px;'>Packed Red Cells</td><td style='padding-left: 5px;' >Dr.Rao</td><td style='padding-left: 5px;' >14:30</td><td style='padding-left: 5px;' ></td>", Html)
        ' An entry from another admission of the same patient must not appear.
        Assert.DoesNotContain("Old Saline", Html)
    End Sub

    <Fact>
    Public Sub PatientNumberTakesTheNewestAdmission()
        ' Without IpNo the page takes the patient's newest admission, so that admission's bed and
        ' entries must show, not the older one's.
        Dim Html As String = SignedInPage("?PT_NO=T-PT1")
        Assert.Contains("<strong>T-PT1</strong>", Html)
        Assert.Contains("<strong>C-7</strong>", Html)
        Assert.Contains("Packed Red Cells", Html)
        Assert.DoesNotContain("Old Saline", Html)
    End Sub

    <Fact>
    Public Sub CloseIsHiddenOnlyWhenOpenedFromThePatientRecord()
        ' Only CallFrom=PR hides the Close image.
        Assert.Contains("alt=""Close"" style=""display:none;""", SignedInPage("?PT_NO=T-PT1&CallFrom=PR"))
        Assert.DoesNotContain("display:none", SignedInPage("?PT_NO=T-PT1&CallFrom=IP"))
    End Sub

    <Fact>
    Public Sub NoSessionGoesToSignInAndBack()
        Dim Client As HttpClient = NewClient(False)
        ' Redirects are not followed here, so the 302 and its Location can be checked step by
        ' step.
        Dim Response As HttpResponseMessage = Client.GetAsync(Page.Substring(1) & "?PT_NO=T-PT1").Result
        Assert.Equal(HttpStatusCode.Found, Response.StatusCode)
        Dim SignIn As String = Response.Headers.Location.OriginalString
        Assert.Equal("/SignIn.axd?ReturnUrl=%2fNS_InfusionTransfusionSummaryPrint.aspx%3fPT_NO%3dT-PT1", SignIn)
        ' Adds the user name to the sign-in address, which stores it in the session and redirects
        ' back to the page.
        Response = Client.GetAsync(SignIn.Substring(1) & "&UserName=nurse").Result
        Assert.Equal(Page & "?PT_NO=T-PT1", Response.Headers.Location.OriginalString)
        Assert.Contains("Packed Red Cells", Client.GetStringAsync(Response.Headers.Location.OriginalString.Substring(1)).Result)
    End Sub

    <Fact>
    Public Sub FaultsAreLoggedAndThePageStillRenders()
        Dim Before As String = LogText()
        ' T-NONE matches no admission, so reading row 0 fails; the entry block renders empty and
        ' the exception is logged.
        Dim Html As String = SignedInPage("?PT_NO=T-NONE")
        Assert.Contains("<div id=""Div_Entry""></div>", Html)
        ' Only text appended during this request is searched, so earlier log entries cannot
        ' satisfy the check.
        Assert.Contains("LoadInfusionTransfusionInfo, Exception Name: There is no row at position 0.", LogText().Substring(Before.Length))

        Before = LogText()
        ' With only IpNo, loading patient info fails and is logged, yet the entries still render.
        Html = SignedInPage("?IpNo=T-IP2")
        Assert.Contains("<div id=""divIPPatientInfo""></div>", Html)
        Assert.Contains("Packed Red Cells", Html)
        Assert.Contains("Method : LoadInPatientInfo , Exception: ", LogText().Substring(Before.Length))
    End Sub

End Class
