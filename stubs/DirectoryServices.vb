' Stand-in for Active Directory (System.DirectoryServices), a sign-in service not rebuilt here.
' The directory's accounts come from a plain file that web.config names (appSettings
' DirectoryAccountsFile), one account a line: the domain's FQDN, DOMAIN\user and the password,
' separated by spaces.
Imports System.Collections.Specialized
Imports System.Configuration
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web.Hosting

Namespace System.DirectoryServices

    Public Enum AuthenticationTypes
        Secure = 1
        SecureSocketsLayer = 2
    End Enum

    Public Class DirectoryEntry
        Inherits ComponentModel.Component

        Friend ReadOnly Host As String
        Private ReadOnly UserName As String
        Private ReadOnly Password As String

        Public Sub New(ByVal path As String, ByVal username As String, ByVal password As String, ByVal authenticationType As AuthenticationTypes)
            Host = Regex.Match(path, "^LDAP://([^:/]*)").Groups(1).Value
            Me.UserName = username
            Me.Password = password
        End Sub

        ' The accounts of this entry's domain, each as DOMAIN\user and password.
        Friend Function Accounts() As List(Of String())
            Dim found As New List(Of String())
            For Each line As String In File.ReadAllLines(HostingEnvironment.MapPath(ConfigurationManager.AppSettings("DirectoryAccountsFile")))
                Dim fields As String() = line.Split(New Char() {" "c}, 3)
                If fields.Length = 3 AndAlso String.Equals(fields(0), Host, StringComparison.OrdinalIgnoreCase) Then
                    found.Add(New String() {fields(1), fields(2)})
                End If
            Next
            Return found
        End Function

        ' Reading it binds with the entry's credentials; a refused bind throws.
        Public ReadOnly Property NativeObject As Object
            Get
                For Each account As String() In Accounts()
                    If String.Equals(account(0), UserName, StringComparison.OrdinalIgnoreCase) AndAlso account(1) = Password Then
                        Return Me
                    End If
                Next
                Throw New UnauthorizedAccessException("The user name or password is incorrect.")
            End Get
        End Property
    End Class

    Public Class SearchResult
    End Class

    Public Class DirectorySearcher
        Inherits ComponentModel.Component

        Private ReadOnly Entry As DirectoryEntry

        Public Property Filter As String
        Public ReadOnly Property PropertiesToLoad As New StringCollection

        Public Sub New(ByVal searchRoot As DirectoryEntry)
            Entry = searchRoot
        End Sub

        ' Finds the account whose user name is the filter's SAMAccountName value, with its \XX
        ' escapes read back.
        Public Function FindOne() As SearchResult
            Dim escaped As String = Regex.Match(Filter, "\(SAMAccountName=(.*)\)$", RegexOptions.IgnoreCase).Groups(1).Value
            Dim name As String = Regex.Replace(escaped, "\\([0-9a-fA-F]{2})", Function(m) ChrW(Convert.ToInt32(m.Groups(1).Value, 16)))
            For Each account As String() In Entry.Accounts()
                If String.Equals(account(0).Substring(account(0).IndexOf("\") + 1), name, StringComparison.OrdinalIgnoreCase) Then
                    Return New SearchResult()
                End If
            Next
            Return Nothing
        End Function
    End Class

End Namespace
