''' <summary>
''' Drives the receipt page of the running site through Browser and checks both the HTML and the
''' SQLite database. The database is queried by running the sqlite3 command-line tool. The tests
''' cover the receipt with one recorded impression, redirects for anonymous visitors and for users
''' without a submission, a banner click, clearing the profile, the error email for another user's
''' submission, and trace output. Impression checks take the row count before acting and expect the
''' newest rowid to be count + 1, which assumes rowids run from 1 without gaps. The users and
''' submissions must already exist in the database.
''' </summary>
Public Class ReceiptTests
    Private Const Receipt As String = "/CydeTec/User/MailFaxReceipt.aspx"
    ''' <summary>
    ''' Four levels above the test binaries' directory is the root, which holds src/App_Data/app.db
    ''' and the .run/mail drop folder.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))

    Private Shared Function Sql(ByVal query As String) As String
        ' sqlite3 prints one line per row with columns separated by "|", the format the expected
        ' impression strings are built in.
        Dim start As New ProcessStartInfo("sqlite3", """" & Root & "/src/App_Data/app.db"" """ & query & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using sqlite As Process = Process.Start(start)
            Return sqlite.StandardOutput.ReadToEnd().Trim()
        End Using
    End Function

    Private Shared Function LastImpression() As String
        Return Sql("SELECT rowid, UserName, Banner, Impressions, Clicks FROM AdImpressions ORDER BY rowid DESC LIMIT 1")
    End Function

    <Fact>
    Public Sub ReceiptShowsTheSubmissionAndRecordsOneImpression()
        Dim browser As New Browser
        browser.LogIn("alice")
        ' A successful login redirects straight to the receipt rather than to the dashboard.
        Assert.Equal(Receipt, browser.Location)
        ' Sql returns text, which VB converts implicitly to Integer here.
        Dim count As Integer = Sql("SELECT COUNT(*) FROM AdImpressions")
        Dim page As String = browser.Open(Receipt)
        For Each expected In {"CydeTec - Mail/Fax Submission Receipt", "1-555-0100", "alice@example.com", "P.O. Box 4410",
                          "Alice Archer<br />12 Elm Street <br />Springfield, IL 62701<br />555-0101",
                          "2019 Honda Civic<br />Touring A/S 205/55R16<br />", ">Mail/Fax<", "PROMO-7731", "Submission ID: 1",
                          "onclick=""window.print(); return false;"""}
            Assert.Contains(expected, page)
        Next
        ' If count was 7, the newest row must read 8|user|banner|1|0, meaning one impression and
        ' no click.
        Assert.Equal((count + 1) & "|alice|BFG_Banner.jpg|1|0", LastImpression())
    End Sub

    <Fact>
    Public Sub AnonymousVisitorIsSentToLogin()
        Dim browser As New Browser
        browser.Open(Receipt)
        Assert.Equal("/CydeTec/Login.aspx", browser.Location)
    End Sub

    <Fact>
    Public Sub UserWithoutSubmissionIsSentToDashboard()
        Dim browser As New Browser
        browser.LogIn("bob")
        browser.Open(Receipt)
        Assert.Equal("/CydeTec/User/dashboard.aspx", browser.Location)
    End Sub

    <Fact>
    Public Sub BannerClickIsRecordedAndLeadsToReviews()
        Dim browser As New Browser
        browser.LogIn("alice")
        browser.Open(Receipt)
        Dim count As Integer = Sql("SELECT COUNT(*) FROM AdImpressions")
        ' Sending the image button's x and y coordinates is how the server sees that button as
        ' clicked.
        browser.PostBack(Receipt, "ibtnBanner.x=1&ibtnBanner.y=1")
        Assert.Equal("http://www.tire-brand.example/tirereviews", browser.Location)
        ' The click is stored as a separate row with Impressions 0 and Clicks 1, not as an update
        ' to the impression row.
        Assert.Equal((count + 1) & "|alice|BFG_Banner.jpg|0|1", LastImpression())
    End Sub

    <Fact>
    Public Sub ReturnHomeClearsTheProfile()
        Dim browser As New Browser
        browser.LogIn("carol")
        Assert.Contains("Submission ID: 2", browser.Open(Receipt))
        browser.PostBack(Receipt, "btnReturnHome.x=1&btnReturnHome.y=1")
        ' Location is compared exactly, so the lower-case "user" in this redirect matters.
        Assert.Equal("/CydeTec/user/dashboard.aspx", browser.Location)
        ' Once the profile is cleared, the receipt finds no submission and redirects to the
        ' dashboard.
        browser.Open(Receipt)
        Assert.Equal("/CydeTec/User/dashboard.aspx", browser.Location)
    End Sub

    <Fact>
    Public Sub SubmissionOfAnotherUserFailsAndSendsErrorEmail()
        Dim browser As New Browser
        browser.LogIn("dave")
        browser.Open(Receipt)
        ' The presenter's UserID filter finds no row for another user's submission. The page then
        ' fails with status 500 and the error email should name a NullReferenceException.
        Assert.Equal(500, browser.Status)
        Dim mail As String = String.Concat(Directory.GetFiles(Root & "/.run/mail/new").Select(AddressOf File.ReadAllText))
        Assert.Contains("Subject: Error on CydeTec/User/MailFaxReceipt.aspx", mail)
        Assert.Contains("NullReferenceException", mail)
    End Sub

    <Fact>
    Public Sub LoadPageDataIsTraced()
        Dim browser As New Browser
        browser.LogIn("alice")
        ' clear=1 empties the stored traces, so the receipt request that follows is trace id 1.
        browser.Open("/Trace.axd?clear=1")
        browser.Open(Receipt)
        Assert.Contains("LoadPageData", browser.Open("/Trace.axd?id=1"))
    End Sub
End Class
