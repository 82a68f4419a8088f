Imports System.Web
Imports Passwordstate

Public Class Global_asax
    Inherits HttpApplication

    ' Each new session starts with the settings, no failed logins, and the Windows user (when the
    ' server passed one) to fill in on the login page.
    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        SystemSetting.QuerySystemSettings()
        Session("LoginFailureCount") = 0
        Dim LogonUser As String = LCase(Request.ServerVariables("LOGON_USER"))
        Session("AutoPopManualUserID") = LogonUser <> ""
        If LogonUser <> "" Then
            Session("UserID") = LogonUser
        End If
    End Sub

End Class
