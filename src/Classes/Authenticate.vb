Imports System.Security.Cryptography
Imports System.Text
Imports System.Web

Namespace Passwordstate

    Public Class Authenticate

        ' True when an account of that name and kind exists and the password matches its stored
        ' hash: SHA-256 of the salt followed by the password, as lowercase hex.
        Public Shared Function AuthenticateUser(ByVal UserID As String, ByVal Password As String, ByVal LocalAccount As Boolean) As Boolean
            Dim DT As DataTable = Common.QueryTable("SELECT PasswordSalt, PasswordHash FROM [Users] WHERE UserID = ? AND LocalAccount = ?", UserID, LocalAccount)
            For Each row As DataRow In DT.Rows
                Using sha As SHA256 = SHA256.Create()
                    Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(row("PasswordSalt").ToString() & Password))
                    If String.Equals(BitConverter.ToString(hash).Replace("-", ""), row("PasswordHash").ToString(), StringComparison.OrdinalIgnoreCase) Then
                        Return True
                    End If
                End Using
            Next
            Return False
        End Function

        ' Loads the user's forms password reset details into the session: FormsPassReset (the date
        ' a reset falls due, "" when none) and ResetPasswordFirstLogon. Forms password resets are
        ' for local accounts; a directory account changes its password in the directory.
        Public Shared Sub QueryADAuthenticationDetails(ByVal UserID As String, ByVal ADAccount As Boolean, ByVal LoadPasswordResets As Boolean)
            Dim Session As SessionState.HttpSessionState = HttpContext.Current.Session
            Session("FormsPassReset") = ""
            Session("ResetPasswordFirstLogon") = False
            If LoadPasswordResets AndAlso Not ADAccount Then
                Dim DT As DataTable = Common.QueryTable("SELECT FormsPassReset, ResetPasswordFirstLogon FROM [Users] WHERE UserID = ?", UserID)
                If DT.Rows.Count > 0 Then
                    Session("FormsPassReset") = DT.Rows(0)("FormsPassReset").ToString()
                    Session("ResetPasswordFirstLogon") = DT.Rows(0)("ResetPasswordFirstLogon")
                End If
            End If
        End Sub

        ' For a client address the settings don't trust. DeniedIPAuthOption "1" refuses the login
        ' (audited when AuditDenied); any other value lets it go on as from a trusted address.
        Public Shared Sub QueryAuthenticationDetailsNonTrustedIP(ByVal UserID As String, ByVal AuditDenied As Boolean, ByVal LoadPasswordResets As Boolean, ByVal DeniedIPAuthOption As String)
            If DeniedIPAuthOption = "1" Then
                HttpContext.Current.Session("Authenticated") = ""
                If AuditDenied Then
                    Audit.AddAuditing("Login Attempt Denied", "Login for UserID '" & UserID & "' denied from the untrusted IP Address '" & Common.GetIPAddress() & "'.", 0, 0)
                End If
                HttpContext.Current.Response.Redirect("/error/ipaddressdenied.aspx", True)
            End If
            QueryADAuthenticationDetails(UserID, UserID.Contains("\"), LoadPasswordResets)
        End Sub

        ' The end of a successful login: the session is authenticated and the browser goes on to
        ' the home page.
        Public Shared Sub QueryADAuthenticationOptions()
            HttpContext.Current.Session("Authenticated") = "True"
            HttpContext.Current.Response.Redirect("/default.aspx?" + HttpContext.Current.Request.QueryString.ToString(), True)
        End Sub

        ' Counts the failure in the session and records it in the audit table.
        Public Shared Sub SendFailedLoginAttemptAlert(ByVal UserID As String, ByVal AccountType As String)
            HttpContext.Current.Session("LoginFailureCount") = HttpContext.Current.Session("LoginFailureCount") + 1
            Audit.AddAuditing("Failed Login Attempt", "Failed " & AccountType & " login attempt for UserID '" & UserID & "' from the IP Address '" & Common.GetIPAddress() & "'.", 0, 0)
        End Sub

    End Class

End Namespace
