Imports System.IO
Imports System.Net

''' <summary>
''' xUnit gives every class in the "Site" collection one shared Site instance and runs those tests
''' one after another, which is why each test starts with Site.Reset.
''' </summary>
<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class

<Collection("Site")>
Public Class LoginTests
    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' The hash is built as Authenticate.AuthenticateUser checks it: SHA-256 of the salt "s4lt"
    ''' followed by the password. BitConverter gives uppercase hex, which still matches because that
    ''' comparison ignores case. A formsPassReset date makes the account due for a forms password
    ''' reset.
    ''' </summary>
    Private Sub AddLocalAccount(ByVal userID As String, ByVal password As String, Optional ByVal formsPassReset As Object = Nothing)
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Dim hash As String = BitConverter.ToString(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes("s4lt" & password))).Replace("-", "")
            Site.Sql("INSERT INTO Users (UserID, LocalAccount, PasswordSalt, PasswordHash, FormsPassReset) VALUES (?, 1, 's4lt', ?, ?)", userID, hash, formsPassReset)
        End Using
    End Sub

    ''' <summary>
    ''' The stub directory splits each line into at most three fields at spaces, so alice's password
    ''' is "Wonder 1", space included. The first field must equal the host of the LDAP path for the
    ''' account to be found.
    ''' </summary>
    Private Sub AddDomainsAndDirectory()
        Site.Sql("INSERT INTO ADDomains VALUES ('CORP', 'DC=corp,DC=local', 'corp.local', 1, 0), ('ACME', 'DC=acme,DC=local', 'acme.local', 0, 1)")
        File.WriteAllText(Path.Combine(Site.Root, "App_Data", "directory.txt"), "corp.local CORP\alice Wonder 1" & vbLf & "acme.local ACME\carol Pass2" & vbLf)
    End Sub

    <Fact>
    Public Sub OpensLoginPage()
        Site.Reset(domainMode:=True)
        AddDomainsAndDirectory()
        Dim browser As New Browser(Site)
        ' The cookie names CORP in lower case and still selects it.
        browser.Cookies.Add(New Uri(Site.Url), New Cookie("PasswordstateLoginDomain", "ADDomainNetBIOS=corp"))
        Assert.Equal(HttpStatusCode.OK, browser.Open())
        Assert.Matches("<title>\s*Vault &amp; Co\s*</title>", browser.Html)
        Assert.Contains("<span id=""DialogTitleLabel"">Sign &lt;in&gt;</span>", browser.Html)
        Assert.Contains("src=""/images/logos/acme.png""", browser.Html)
        Assert.Contains(".BaseColor { background-color: #123456; }", browser.Html)
        ' The options are ACME, CORP and then the local option, so CORP is index 1 and the local
        ' option is index 2.
        Assert.Matches("<option value=""0"">\s*ACME\\\s*</option><option value=""1"" selected=""selected"">\s*CORP\\\s*</option><option value=""2"">\s*Local Login Account\\", browser.Html)
        Assert.DoesNotContain("id=""UserID2""", browser.Html)

        ' A domain that is not in the list falls back to the local option.
        browser.Cookies.Add(New Uri(Site.Url), New Cookie("PasswordstateLoginDomain", "ADDomainNetBIOS=Elsewhere"))
        browser.Open()
        Assert.Matches("<option value=""2"" selected=""selected"">\s*Local Login Account", browser.Html)

        ' With domain lists turned off, no chooser is rendered and a plain second UserID field
        ' appears instead. A new Browser is needed because settings are loaded into the session
        ' when it starts.
        Site.Sql("UPDATE SystemSettings SET ShowDomainsLoginScreens = 0")
        browser = New Browser(Site)
        browser.Open()
        Assert.Contains("id=""UserID2""", browser.Html)
        Assert.DoesNotContain("<select", browser.Html)
    End Sub

    <Fact>
    Public Sub RedirectsAwayFromLoginPage()
        Site.Reset()
        ' With no settings row, the session holds no settings and the login page sends the browser
        ' to the site root.
        Site.Sql("DELETE FROM SystemSettings")
        Dim browser As New Browser(Site)
        browser.Open()
        Assert.Equal("/", browser.Location)

        Site.Reset()
        Site.Sql("UPDATE SystemSettings SET AuthenticateUsingOption = '13'")
        browser = New Browser(Site)
        ' Option "13" sends the browser to the Duo page, and the query string goes with it.
        browser.Open("?a=1")
        Assert.Equal("/logins/duoad.aspx?a=1", browser.Location)

        ' The same session sees this change because CheckMaintenanceModeStatus reads the table on
        ' each request instead of using the session copy.
        Site.Sql("UPDATE SystemSettings SET MaintenanceMode = 1")
        browser.Open()
        Assert.Equal("/error/maintenancemode.aspx", browser.Location)
    End Sub

    <Fact>
    Public Sub StepOneStartsStepTwoUnlessTheSessionExpired()
        Site.Reset()
        Dim browser As New Browser(Site)
        browser.Open()
        browser.Fields("Password") = "x"
        browser.Click("LogonButton")
        ' Step one answers the async postback with a startup script that triggers step two.
        Assert.Contains(browser.Delta, Function(d) d(0) = "scriptStartupBlock" AndAlso d(2).Contains("clickLogonButton2();"))

        Dim expired As New Browser(Site)
        expired.Open()
        ' Expiring the session cookie makes the next request start a new session, so
        ' Common.QuerySessionStatus sends it back to the login page.
        expired.Cookies.GetCookies(New Uri(Site.Url))("ASP.NET_SessionId").Expired = True
        expired.Click("LogonButton")
        Assert.Equal("/logins/loginad.aspx", expired.Redirect)
    End Sub

    <Fact>
    Public Sub LocalAccountLogsIn()
        Site.Reset()
        AddLocalAccount("bob", "Secret1")
        AddLocalAccount("dave", "Secret2", Date.Today)
        Dim browser As New Browser(Site)
        browser.Open("?HandshakeRequestID=7")
        ' The user name is trimmed and lowercased, as the audit text shows ('bob'), and
        ' HandshakeRequestID is carried through to the home page.
        browser.Logon(" Bob ", "Secret1")
        Assert.Equal("/default.aspx?HandshakeRequestID=7", browser.Redirect)
        Assert.Equal("Successful Local Account login for UserID 'bob' from the IP Address '127.0.0.1'.", Site.Scalar("SELECT Description FROM Auditing WHERE Activity = 'Login Attempt Succeeded'"))
        Assert.NotNull(Site.Scalar("SELECT LastLoginDate FROM Users WHERE UserID = 'bob'"))

        browser = New Browser(Site)
        browser.Open("?HandshakeRequestID=7&b=2")
        browser.Logon("dave", "Secret2")
        ' dave's FormsPassReset is today, so the login ends at the reset page. Only
        ' HandshakeRequestID is carried there; b=2 is dropped.
        Assert.Equal("/logins/resetpassword.aspx?HandshakeRequestID=7", browser.Redirect)
    End Sub

    <Fact>
    Public Sub LocalLoginFailsAndLocksOut()
        Site.Reset(bruteForceAttempts:=2)
        AddLocalAccount("bob", "Secret1")
        Dim browser As New Browser(Site)
        browser.Open()
        ' The password is case-sensitive even though the hex hash comparison is not.
        browser.Logon("bob", "secret1")
        Assert.Matches("<span id=""StatusLabel"" style=""[^""]*color:Red;[^""]*"">Status: Incorrect UserName or Password</span>", browser.Status)
        Assert.Equal("Failed Local Account login attempt for UserID 'bob' from the IP Address '127.0.0.1'.", Site.Scalar("SELECT Description FROM Auditing"))

        ' An empty password adds no audit row, and the failure count is raised in the same call as
        ' the audit row, so the count stays at 1.
        browser.Logon("bob", "")
        Assert.Equal(1L, Site.Scalar("SELECT COUNT(*) FROM Auditing"))

        ' This is the second counted failure, which reaches bruteForceAttempts:=2 and ends at the
        ' lockout page. From then on, even opening the page redirects there.
        browser.Logon("bob", "wrong")
        Assert.Equal("/error/bruteforcelockout.aspx", browser.Redirect)
        browser.Logon("bob", "wrong again")
        Assert.Equal("/error/bruteforcelockout.aspx", browser.Redirect)
        browser.Open()
        Assert.Equal("/error/bruteforcelockout.aspx", browser.Location)
    End Sub

    <Fact>
    Public Sub UntrustedAddressFollowsDeniedOption()
        Site.Reset()
        Site.Sql("UPDATE SystemSettings SET TrustedIPAddresses = '10.1.2.3', DeniedIPAuthOption = '1'")
        AddLocalAccount("bob", "Secret1")
        Dim browser As New Browser(Site)
        browser.Open()
        browser.Logon("bob", "Secret1")
        Assert.Equal("/error/ipaddressdenied.aspx", browser.Redirect)
    End Sub

    <Fact>
    Public Sub DirectoryAccountLogsInAndDomainIsRemembered()
        Site.Reset(domainMode:=True)
        AddDomainsAndDirectory()
        AddLocalAccount("bob", "Secret1")
        Dim browser As New Browser(Site)
        browser.Open()
        ' Context 1 is CORP. The cookie then remembers the domain by its NetBIOS name for about 30
        ' days, and the test allows 27 to 32.
        browser.Logon("alice", "Wonder 1", context:=1)
        Assert.Equal("/default.aspx?", browser.Redirect)
        Dim cookie As Cookie = browser.Cookies.GetCookies(New Uri(Site.Url))("PasswordstateLoginDomain")
        Assert.Equal("ADDomainNetBIOS=CORP", cookie.Value)
        Assert.InRange(cookie.Expires, Date.Now.AddDays(27), Date.Now.AddDays(32))
        browser.Open()
        Assert.Contains("<option value=""1"" selected=""selected"">", browser.Html)

        ' Context 0 is ACME and context 2 is the local option, so one session can sign in with
        ' each kind of account in turn.
        browser.Logon("carol", "Pass2", context:=0)
        Assert.Equal("/default.aspx?", browser.Redirect)
        browser.Open()
        browser.Logon("bob", "Secret1", context:=2)
        Assert.Equal("/default.aspx?", browser.Redirect)

        Site.Sql("UPDATE SystemSettings SET ShowDomainsLoginScreens = 0")
        browser = New Browser(Site)
        browser.Open()
        ' Without the domain chooser, the domain is typed before a backslash, and the stub
        ' directory matches the name regardless of case.
        browser.Logon("CORP\Alice", "Wonder 1")
        Assert.Equal("/default.aspx?", browser.Redirect)
    End Sub

    <Fact>
    Public Sub DirectoryLoginFailures()
        Site.Reset()
        AddDomainsAndDirectory()
        Dim browser As New Browser(Site)
        browser.Open()
        browser.Logon("corp\alice", "Wonder")
        Assert.Matches("color:Red;.*>Login failed - please check user name or password<", browser.Status)
        ' Unlike a local account, an empty password for a directory account is counted and
        ' audited, which gives two rows.
        browser.Logon("corp\alice", "")
        Assert.Contains(">Login failed - please check user name or password<", browser.Status)
        Assert.Equal(2L, Site.Scalar("SELECT COUNT(*) FROM Auditing WHERE Description LIKE 'Failed Active Directory login attempt%'"))
        ' No directory line has that domain's host, so the failure is reported as a query error
        ' and adds no audit row.
        browser.Logon("nowhere\alice", "Wonder 1")
        Assert.Contains(">Login failed - error querying Active Directory<", browser.Status)
        Assert.Equal(2L, Site.Scalar("SELECT COUNT(*) FROM Auditing"))
        browser.Logon("corp\alice", "Wonder")
        Assert.Equal("/error/bruteforcelockout.aspx", browser.Redirect)
        browser.Logon("corp\alice", "Wonder")
        Assert.Equal("/error/bruteforcelockout.aspx", browser.Redirect)
    End Sub

    <Fact>
    Public Sub UserPrincipalNameLogsIn()
        Site.Reset()
        AddDomainsAndDirectory()
        Site.Sql("INSERT INTO Users (UserID, UserPrincipalName) VALUES ('corp\alice', 'Alice@corp.local'), ('corp\x', 'twin@corp.local'), ('acme\x', 'twin@corp.local')")
        Dim browser As New Browser(Site)
        browser.Open()
        browser.Logon("nobody@corp.local", "Wonder 1")
        Assert.Contains(">Status: UserPrincipalName was not found in the database. Please try again.<", browser.Status)
        browser.Logon("twin@corp.local", "Wonder 1")
        Assert.Contains(">Status: Duplicate UserPrincipalNames found. Please contact Administrator.<", browser.Status)
        browser.Logon("alice@corp.local", "Wonder 1")
        Assert.Equal("/default.aspx?", browser.Redirect)
    End Sub
End Class
