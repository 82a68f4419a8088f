Imports System.Web
Imports System.Web.UI
Imports System.Drawing
Imports System.Configuration
Imports Telerik.Web.UI
Imports System.DirectoryServices
Imports Passwordstate

Public Class logins_loginad
    Inherits System.Web.UI.Page

    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock1 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents DialogTitleLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Logo As Global.System.Web.UI.HtmlControls.HtmlImage
    ''' <summary>
    ''' Search box used in domain mode: the user types only the account name, and the chosen
    ''' search-context item supplies the "DOMAIN\" prefix.
    ''' </summary>
    Protected WithEvents UserID As Global.Telerik.Web.UI.RadSearchBox
    Protected WithEvents ShowDomains As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Plain text box used when domains are hidden; the user types the full name, with or without a
    ''' domain.
    ''' </summary>
    Protected WithEvents UserID2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents HideDomains As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Password As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents LogonButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents StatusLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LogonButton2 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' All setup runs only on the first request. On postbacks the controls keep their state, and
    ''' only the click handlers do work.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            ' The timeout is in minutes, so 1440 keeps the session for 24 hours.
            Session.Timeout = 1440
            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            SystemSetting.CheckMaintenanceModeStatus(False)

            ' An empty BuildNo session value sends the browser to the site root before any form
            ' setup; Redirect(url) ends the response, so nothing below runs.
            If Session("BuildNo") = "" Then
                Response.Redirect("/")
            End If

            'Single Signon switch back but need to preserve orginal page that user redirected to 
            Session("InitialADAuthOkay") = False

            ' This runs before the lockout check, so a user on the wrong authentication page is
            ' moved on first; each redirect there ends the response.
            CheckCorrectAuthenticationPage()

            ' Lockout triggers when the session failure count reaches the configured attempt limit.
            ' The same check follows every failed attempt.
            If Session("LoginFailureCount") >= Session("BruteForceAttempts") Then
                System.Web.HttpContext.Current.Response.Redirect("/error/bruteforcelockout.aspx", True)
            End If

            ' ShowDomains and HideDomains are alternative containers, and exactly one of them is
            ' visible, matching whether UserID or UserID2 is the active input.
            If Session("ShowDomainsLoginScreens") = True Then
                ShowDomains.Visible = True
                HideDomains.Visible = False

                Dim DomainCookie As System.Web.HttpCookie
                Dim cookieValue As String = ""

                ' LogonButton2_Click writes this cookie with a one-month expiry, so the domain
                ' chosen last time is preselected.
                DomainCookie = Request.Cookies("PasswordstateLoginDomain")
                If Not DomainCookie Is Nothing Then
                    cookieValue = DomainCookie.Item("ADDomainNetBIOS")
                End If

                ' Item returns Nothing when the key is absent. "" is passed instead so
                ' QueryADDomains can call ToLower on it.
                If Not cookieValue Is Nothing Then
                    QueryADDomains(cookieValue)
                Else
                    QueryADDomains("")
                End If
            Else
                ShowDomains.Visible = False
                HideDomains.Visible = True
            End If

            If Session("AutoPopManualUserID") = True Then
                If Session("ShowDomainsLoginScreens") = True Then
                    Dim strIn As String = Session("UserID")
                    Dim mStrArray() As String = strIn.Split("\")
                    UserID.Text = mStrArray(1)
                Else
                    ' In non-domain mode the box is prefilled with the server's LOGON_USER value
                    ' in lower case.
                    UserID2.Text = LCase(HttpContext.Current.Request.ServerVariables("LOGON_USER")) ' For Local Authentication
                End If
                ' With the user name prefilled, focus goes straight to the password; otherwise it
                ' goes to whichever user box is visible.
                Password.Focus()
            Else
                If Session("ShowDomainsLoginScreens") = True Then
                    UserID.Focus()
                Else
                    UserID2.Focus()
                End If
            End If

            ' Titles come from session settings and are HTML-encoded before display.
            Page.Title = HttpUtility.HtmlEncode(Session("PageTitle"))
            DialogTitleLabel.Text = HttpUtility.HtmlEncode(Session("DialogTitle"))

            If Session("DialogLogoFileName").ToString <> "" Then
                Logo.Attributes("src") = "/images/logos/" + Session("DialogLogoFileName").ToString()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Adds one search-context item per domain row, then a final "Local Login Account\" item, and
    ''' selects the item matching CookieDomain without regard to case. Example: rows A, B, C with
    ''' cookie "b" select index 1. A cookie matching no row selects index 3, the local item. An
    ''' empty cookie leaves the selection untouched. If several rows match, the last one wins.
    ''' </summary>
    Sub QueryADDomains(ByVal CookieDomain As String)

        Dim countnumber As Integer = 0
        Dim DT As DataTable
        Dim DomainItem As SearchContextItem
        Dim defaultRow As Integer = 0
        Dim defaultSet As Boolean = False

        DT = Passwordstate.ActiveDirectory.QueryADDomainsSortedDefaultDomain("True")
        If DT.Rows.Count > 0 Then
            For Each row As DataRow In DT.Rows
                DomainItem = New SearchContextItem(row("ADDomainNetBIOS").ToString() & "\", row("ADDomainNetBIOS").ToString())
                UserID.SearchContext.Items.Add(DomainItem)

                If CookieDomain.ToLower() = row("ADDomainNetBIOS").ToString().ToLower() Then
                    defaultRow = countnumber
                    defaultSet = True
                End If

                ' countnumber tracks each row's item index. After the loop it equals the domain
                ' count, which is the index the local item receives next.
                countnumber = countnumber + 1
            Next
        End If
        DT.Dispose()

        ' The click handlers recognise local logins by finding "local login account" in the
        ' lower-cased combined text. They strip this prefix before authenticating.
        Dim LocalLoginItem As SearchContextItem = New SearchContextItem("Local Login Account\", "")
        UserID.SearchContext.Items.Add(LocalLoginItem)

        If CookieDomain <> "" Then
            If defaultSet Then
                UserID.SearchContext.SelectedIndex = defaultRow
            Else
                ' An unmatched, non-empty cookie selects the local item. This happens after a
                ' previous local login, whose cookie stores "Local Login Account".
                defaultRow = countnumber
                UserID.SearchContext.SelectedIndex = defaultRow
            End If
        End If
    End Sub

    ''' <summary>
    ''' Routes the browser by the session's AuthenticateUsingOption code. "1" and any unlisted value
    ''' stay on this page. Each other listed code redirects to its page with the current query
    ''' string appended, so parameters such as HandshakeRequestID survive. Passing True ends the
    ''' response, so the caller's remaining code does not run.
    ''' </summary>
    Sub CheckCorrectAuthenticationPage()
        Dim AuthenticateUsingOption As String = Session("AuthenticateUsingOption")

        Select Case AuthenticateUsingOption
            Case "1"
                ' Do Nothing Local Default Login
            Case "2" ' AD Google Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/googlead.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "3" ' AD SecureID Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/securidad.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "4" ' AD Scramble Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/scramblead.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "5" ' Local Account Google Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/google.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "6" ' Local Account SecureID Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/securid.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "7" ' Local Account Scramble Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/scramble.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "8" ' Password Login
                System.Web.HttpContext.Current.Response.Redirect("/logins/password.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "9" ' AD TempPin
                System.Web.HttpContext.Current.Response.Redirect("/logins/temppincodead.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "10" ' Local Account TempPin
                System.Web.HttpContext.Current.Response.Redirect("/logins/temppincode.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "11" ' AD AuthAnvil
                System.Web.HttpContext.Current.Response.Redirect("/logins/authanvilad.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "12" ' Local Account AuthAnvil
                System.Web.HttpContext.Current.Response.Redirect("/logins/authanvil.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "13" ' AD Duo Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/duoad.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "14" ' Local Account Duo Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/duo.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "15" ' AD SafeNet Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/safenetad.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "16" ' Local Account SafeNet Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/safenet.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "17" ' AD OTP Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/otpad.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "18" ' Local Account OTP Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/otp.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "19" ' No Logon Mode
                ' Code "19" skips login pages entirely and goes to the default page.
                System.Web.HttpContext.Current.Response.Redirect("/default.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "20" ' AD Radius Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/radiusad.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
            Case "21" ' Local Account Radius Authenticator
                System.Web.HttpContext.Current.Response.Redirect("/logins/radius.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)

        End Select
    End Sub


    ''' <summary>
    ''' Checks the session for this path and re-applies styling. It then registers a startup script
    ''' that calls clickLogonButton2(); no credentials are checked here.
    ''' </summary>
    Protected Sub LogonButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogonButton.Click
        Common.QuerySessionStatus(Me.Page.Request.Url.AbsolutePath)
        litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

        Dim myScript As String = "clickLogonButton2();"
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "CloseWindow", myScript, True)
    End Sub


    ''' <summary>
    ''' Decides between a local and a directory login from the entered name, then authenticates. On
    ''' local success it loads user details and either forces a password reset or continues to the
    ''' configured authentication options.
    ''' </summary>
    Protected Sub LogonButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogonButton2.Click
        Dim boolLocalAccount As Boolean
        Dim UserNameEntered As String

        If Session("ShowDomainsLoginScreens") = True Then
            Dim ADDomainCookie As New HttpCookie("PasswordstateLoginDomain")
            ' The stored domain is the selected item text without its backslash, e.g. "DOM\"
            ' becomes "DOM". For the local item it becomes "Local Login Account", which
            ' QueryADDomains maps back to the local entry.
            ADDomainCookie("ADDomainNetBIOS") = UserID.SearchContext.SelectedItem.Text.Replace("\", "")
            ADDomainCookie.Expires = DateTime.Now.AddMonths(1)
            Response.Cookies.Add(ADDomainCookie)
        End If

        UserNameEntered = ""
        boolLocalAccount = False


        If Session("ShowDomainsLoginScreens") = True Then
            ' In domain mode, choosing the "Local Login Account\" prefix makes this a local-account
            ' login, and the local-account branch below runs.
            UserNameEntered = LCase(UserID.SearchContext.SelectedItem.Text + UserID.Text)
            If UserNameEntered.Contains("local login account") Then
                boolLocalAccount = True
            End If
        Else
            UserNameEntered = LCase(UserID2.Text)
            If UserNameEntered.Contains("\") Or UserNameEntered.Contains("@") Then
                boolLocalAccount = False
            Else
                boolLocalAccount = True
            End If
        End If

        If boolLocalAccount = False Then
            AuthenticateAD()
        Else

            ' An empty password does nothing: no status text, no alert and no lockout check.
            If Password.Text <> "" Then
                If Session("ShowDomainsLoginScreens") = True Then
                    ' Removes the lower-cased picker prefix, e.g. "local login account\admin"
                    ' becomes "admin".
                    UserNameEntered = UserNameEntered.Replace("local login account\", "")
                End If
                UserNameEntered = UserNameEntered.ToLower().Trim()

                If Authenticate.AuthenticateUser(UserNameEntered, Password.Text, True) Then
                    'Auditing
                    Session("InitialADAuthOkay") = True
                    Session("UserID") = UserNameEntered
                    Audit.AddAuditing("Login Attempt Succeeded", "Successful Local Account login for UserID '" & Session("UserID") & "' from the IP Address '" & Common.GetIPAddress() & "'.", 0, 0)
                    Passwordstate.User.UpdateLastLoginDate(Session("UserID"))

                    'Global.asax file relies on various session variables
                    If HttpContext.Current.Session("IPAddressValid") = "True" Then
                        Authenticate.QueryADAuthenticationDetails(System.Web.HttpContext.Current.Session("UserID"), False, True)
                    Else
                        Authenticate.QueryAuthenticationDetailsNonTrustedIP(System.Web.HttpContext.Current.Session("UserID"), True, True, System.Web.HttpContext.Current.Session("DeniedIPAuthOption"))
                    End If

                    SystemSetting.QuerySystemSettings()

                    ' 90 is a positive default, so no reset is forced when forms password resets
                    ' are disabled or FormsPassReset is blank.
                    Dim ExpiryPeriodDays As Integer = 90

                    'Since V1.9 we now only check for FormsPasswordResets if the option is enabled, and where the FormsPassReset is not blank. This prevents 'new' users that have logged in according to Microsofts API, but are not setup in the database
                    If Session("DisableFormsPasswordResets") = "False" AndAlso Session("FormsPassReset") <> "" Then
                        ' Whole days from today to FormsPassReset. A date of today gives 0 and
                        ' yesterday gives -1, and both send the user to the reset page.
                        ExpiryPeriodDays = DateDiff("d", Date.Now.Date, Session("FormsPassReset"))
                    End If

                    If Session("ResetPasswordFirstLogon") = True Or ExpiryPeriodDays <= 0 Then
                        ' The relative URL resolves against this page's folder and keeps
                        ' HandshakeRequestID from the query string.
                        Response.Redirect("resetpassword.aspx?HandshakeRequestID=" & HttpContext.Current.Request.QueryString("HandshakeRequestID"))
                    Else
                        Authenticate.QueryADAuthenticationOptions()
                    End If
                Else
                    Session("Authenticated") = ""
                    Authenticate.SendFailedLoginAttemptAlert(UserNameEntered, "Local Account")

                    ' The lockout check follows the failure alert, with the same comparison as in
                    ' Page_Load.
                    If Session("LoginFailureCount") >= Session("BruteForceAttempts") Then
                        System.Web.HttpContext.Current.Response.Redirect("/error/bruteforcelockout.aspx", True)
                    End If

                    StatusLabel.Text = "Status: Incorrect UserName or Password"
                    StatusLabel.ForeColor = Color.Red
                End If
            End If

        End If
    End Sub


    Sub AuthenticateAD()
        Dim failedLogonMessage As String = ""
        Dim sql As String = ""
        Dim authenticationType As AuthenticationTypes = AuthenticationTypes.Secure
        Dim valid As Boolean = False
        Dim ADDomainLDAP As String = ""
        Dim ADDomainNetBIOS As String = ""
        Dim FQDN As String = ""
        Dim ADPath As String = ""
        Dim boolContinueAD As Boolean = True
        Dim UserNameEntered As String = ""

        If Session("ShowDomainsLoginScreens") = True Then
            UserNameEntered = LCase(UserID.SearchContext.SelectedItem.Text + UserID.Text)
        Else
            UserNameEntered = LCase(UserID2.Text)
        End If


        If UserNameEntered.Contains("@") Then
            UserNameEntered = UPNPreCheck()
            If UserNameEntered = "False" Then
                boolContinueAD = False
            End If
        End If

        If boolContinueAD = True Then

            Dim strArrayAD() As String = UserNameEntered.Split("\")
            Dim username As String = strArrayAD(1)
            ADDomainNetBIOS = strArrayAD(0)
            Dim MDSCon As OleDb.OleDbConnection
            Dim cmd As OleDb.OleDbCommand = Nothing
            Dim reader As OleDb.OleDbDataReader = Nothing

            ' The configured connection string is prefixed with an OleDb provider clause, because
            ' OleDbConnection needs one.
            MDSCon = New OleDb.OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
            Try
                MDSCon.Open()
                ' OleDb parameters are positional, so the single "?" takes the one added value,
                ' whatever name it is given.
                sql = "SELECT * FROM [ADDomains] WHERE (ADDomainNetBIOS = ?) ORDER BY DefaultDomain ASC"
                cmd = New OleDb.OleDbCommand(sql, MDSCon)
                cmd.Parameters.AddWithValue("@ADDomainNetBIOS", ADDomainNetBIOS)

                reader = cmd.ExecuteReader()

                If reader.HasRows Then
                    ' When several rows match, each row overwrites the values, so the last row in
                    ' DefaultDomain order is used.
                    Do While reader.Read()
                        ADDomainLDAP = reader("ADDomainLDAP")
                        FQDN = reader("FQDN")
                        ' An LDAP value of "False" selects an SSL bind on port 636, e.g. FQDN
                        ' "dc.example" becomes "dc.example:636".
                        If reader("LDAP").ToString = "False" Then
                            authenticationType = AuthenticationTypes.SecureSocketsLayer
                            FQDN = FQDN & ":636"
                        End If
                    Loop
                End If
            Finally
                If reader IsNot Nothing Then reader.Dispose()
                If cmd IsNot Nothing Then cmd.Dispose()
                MDSCon.Dispose()
            End Try

            ADPath = "LDAP://" & FQDN

            ' An empty ADDomainLDAP means no usable domain row. This branch only shows an error;
            ' it sends no failure alert and runs no lockout check.
            If Not ADDomainLDAP = "" Then

                Dim entry As System.DirectoryServices.DirectoryEntry
                ' The SecureSocketsLayer value goes with the ":636" port added above.
                entry = New System.DirectoryServices.DirectoryEntry(ADPath, UserNameEntered, Password.Text, authenticationType)

                Dim obj As Object
                Dim searcher As DirectorySearcher = Nothing

                Try
                    ' An empty password is refused before any bind is attempted.
                    If Password.Text = "" Then
                        valid = False
                        failedLogonMessage = "Login failed - please check user name or password"
                    Else
                        ' Reading NativeObject forces the bind. Bad credentials throw here and
                        ' fall to the Catch, which marks the login invalid.
                        obj = entry.NativeObject
                        searcher = New DirectorySearcher(entry)
                        ' Backslash, "*", parentheses and NUL are replaced by backslash-hex
                        ' escapes so they match literally. For example, "a*b" gives
                        ' "(SAMAccountName=a\2ab)". The backslash is replaced first so the later
                        ' escapes are not escaped again.
                        searcher.Filter = "(SAMAccountName=" & username.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(Chr(0), "\00") & ")"
                        searcher.PropertiesToLoad.Add("cn")
                        Dim AD As SearchResult
                        ' FindOne returns Nothing when no account matches, and that also counts as
                        ' an invalid login.
                        AD = searcher.FindOne
                        If AD Is Nothing Then
                            valid = False
                        Else
                            valid = True
                        End If
                    End If
                Catch ex As Exception
                    Session("Authenticated") = ""
                    Session("HomePage_Records") = Nothing
                    valid = False
                    failedLogonMessage = "Login failed - please check user name or password"
                Finally
                    ' The searcher and the entry are disposed whether the bind succeeded or threw.
                    If searcher IsNot Nothing Then searcher.Dispose()
                    entry.Dispose()
                End Try

                If valid Then
                    Session("InitialADAuthOkay") = True
                    Session("UserID") = UserNameEntered

                    If HttpContext.Current.Session("IPAddressValid") = "True" Then
                        Authenticate.QueryADAuthenticationDetails(System.Web.HttpContext.Current.Session("UserID"), True, True)
                    Else
                        Authenticate.QueryAuthenticationDetailsNonTrustedIP(System.Web.HttpContext.Current.Session("UserID"), True, True, System.Web.HttpContext.Current.Session("DeniedIPAuthOption"))
                    End If

                    SystemSetting.QuerySystemSettings()
                    Authenticate.QueryADAuthenticationOptions()
                Else
                    Session("Authenticated") = ""
                    Session("HomePage_Records") = Nothing
                    Authenticate.SendFailedLoginAttemptAlert(UserNameEntered, "Active Directory")

                    ' The lockout check follows the alert, the same as in the local-account path.
                    If Session("LoginFailureCount") >= Session("BruteForceAttempts") Then
                        System.Web.HttpContext.Current.Response.Redirect("/error/bruteforcelockout.aspx", True)
                    End If

                    StatusLabel.ForeColor = Color.Red
                    StatusLabel.Text = HttpUtility.HtmlEncode(failedLogonMessage)

                End If

            Else
                Session("Authenticated") = ""
                Session("HomePage_Records") = Nothing
                valid = False
                failedLogonMessage = "Login failed - error querying Active Directory"
                StatusLabel.ForeColor = Color.Red
                StatusLabel.Text = HttpUtility.HtmlEncode(failedLogonMessage)
            End If

        End If

    End Sub


    Function UPNPreCheck() As String
        Dim continueAD As String = "True"
        Dim UserNameEntered As String = ""
        Dim UserPrincipalName As String = ""

        If Session("ShowDomainsLoginScreens") = True Then
            UserNameEntered = LCase(UserID.SearchContext.SelectedItem.Text + UserID.Text)
            UserPrincipalName = LCase(UserID.Text)
        Else
            UserNameEntered = LCase(UserID2.Text)
            UserPrincipalName = LCase(UserID2.Text)
        End If

        Dim tempUserName As String = Passwordstate.User.GetUserByUserPrincipalName(UserPrincipalName)

        If tempUserName.Contains("\") Then
            UserNameEntered = tempUserName
            continueAD = UserNameEntered
        Else
            continueAD = "False"
            If tempUserName = "0" Then
                StatusLabel.Text = "Status: UserPrincipalName was not found in the database. Please try again."
                StatusLabel.ForeColor = Color.Red
            Else
                StatusLabel.Text = "Status: Duplicate UserPrincipalNames found. Please contact Administrator."
                StatusLabel.ForeColor = Color.Red
            End If
            Session("Authenticated") = ""
            Session("HomePage_Records") = Nothing
            Authenticate.SendFailedLoginAttemptAlert(UserNameEntered, "Active Directory")

            ' The lockout redirect ends the response, so a locked-out user never gets back to
            ' AuthenticateAD.
            If Session("LoginFailureCount") >= Session("BruteForceAttempts") Then
                System.Web.HttpContext.Current.Response.Redirect("/error/bruteforcelockout.aspx", True)
            End If
        End If

        Return continueAD
    End Function

End Class
