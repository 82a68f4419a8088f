' The site started as start.sh starts it, on a free loopback port with its own App_Data, and a
' browser session that drives the login page over HTTP as the page's own script does.
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' A fresh random directory under the temp path, given to start.sh as the site's data root; the
    ''' site's App_Data, and so its database.db and directory.txt, sit under it, and Dispose deletes
    ''' it recursively.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Url As String
    Private ReadOnly Server As Process

    Public Sub New()
        ' Binding to port 0 lets the OS pick a free loopback port; the listener is stopped at once
        ' so the server can bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Url = "http://127.0.0.1:" & port & "/logins/loginad.aspx"
        Dim repo As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binaries' directory, one parent at a time, until it reaches the
        ' directory that holds start.sh.
        Do Until File.Exists(Path.Combine(repo, "start.sh"))
            repo = Path.GetDirectoryName(repo.TrimEnd("/"c))
        Loop
        Server = Process.Start(New ProcessStartInfo("bash", String.Format("""{0}/start.sh"" {1} ""{2}""", repo, port, Root)) With {.UseShellExecute = False})
        Using client As New HttpClient()
            ' Polls once a second for up to 120 tries and stops at the first reply that isn't 502
            ' Bad Gateway; failed connections surface from .Result as AggregateException and just
            ' lead to the next try.
            For attempt As Integer = 1 To 120
                Threading.Thread.Sleep(1000)
                Try
                    If client.GetAsync(Url).Result.StatusCode <> HttpStatusCode.BadGateway Then Exit For
                Catch ex As AggregateException
                End Try
            Next
        End Using
    End Sub

    Public Sub Sql(ByVal text As String, ByVal ParamArray values() As Object)
        Using connection As New SqliteConnection("Data Source=" & Path.Combine(Root, "App_Data", "database.db")), command As New SqliteCommand(text, connection)
            connection.Open()
            For Each value As Object In values
                ' Parameters are unnamed, so they bind to the ? placeholders in order: the first
                ' value fills the first ?.
                command.Parameters.AddWithValue(Nothing, value)
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Scalar(ByVal text As String) As Object
        Using connection As New SqliteConnection("Data Source=" & Path.Combine(Root, "App_Data", "database.db")), command As New SqliteCommand(text, connection)
            connection.Open()
            Return command.ExecuteScalar()
        End Using
    End Function

    ' Empties the tables and the directory, then stores one settings row.
    Public Sub Reset(Optional ByVal domainMode As Boolean = False, Optional ByVal bruteForceAttempts As Integer = 3)
        Sql("DELETE FROM SystemSettings; DELETE FROM ADDomains; DELETE FROM Users; DELETE FROM Auditing")
        ' The two ? placeholders take domainMode as ShowDomainsLoginScreens and bruteForceAttempts
        ' as BruteForceAttempts.
        Sql("INSERT INTO SystemSettings (BuildNo, PageTitle, DialogTitle, DialogLogoFileName, BaseColor, ShowDomainsLoginScreens, BruteForceAttempts) VALUES ('9001', 'Vault & Co', 'Sign <in>', 'acme.png', '#123456', ?, ?)", domainMode, bruteForceAttempts)
        File.WriteAllText(Path.Combine(Root, "App_Data", "directory.txt"), "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sends kill to the bash process, waits for the kill command and then for the server to
        ' exit, and only then removes Root.
        Process.Start("kill", Server.Id.ToString()).WaitForExit()
        Server.WaitForExit()
        Directory.Delete(Root, True)
    End Sub
End Class

Public Class Browser
    Private ReadOnly Site As Site
    Private ReadOnly Client As HttpClient
    ''' <summary>
    ''' Shared with the handler, so cookies set by Open are sent again by each Click.
    ''' </summary>
    Public ReadOnly Cookies As New CookieContainer
    ''' <summary>
    ''' Hidden form fields from the last Open, updated by hiddenField entries of each reply and
    ''' posted back by Click; entries are overwritten, never removed.
    ''' </summary>
    Public ReadOnly Fields As New Dictionary(Of String, String)
    Public Html As String
    Public Location As String
    Private Address As String
    ''' <summary>
    ''' Entries from the last Click only, each as {type, id, content}.
    ''' </summary>
    Public Delta As New List(Of String())

    Public Sub New(ByVal site As Site)
        Me.Site = site
        ' Redirects are not followed, so Open reports the 3xx status and Location for the test to
        ' check.
        Client = New HttpClient(New HttpClientHandler() With {.CookieContainer = Cookies, .AllowAutoRedirect = False})
    End Sub

    Public Function Open(Optional ByVal query As String = "") As HttpStatusCode
        Address = Site.Url & query
        Dim response As HttpResponseMessage = Client.GetAsync(Address).Result
        Location = If(response.Headers.Location Is Nothing, Nothing, response.Headers.Location.OriginalString)
        Html = response.Content.ReadAsStringAsync().Result
        ' Matches only hidden inputs whose attributes come in exactly this order: type, name, id,
        ' value.
        For Each input As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
            Fields(input.Groups(1).Value) = WebUtility.HtmlDecode(input.Groups(2).Value)
        Next
        Return response.StatusCode
    End Function

    ' One async postback of the button, as the page's script and ASP.NET AJAX send it.
    Public Sub Click(ByVal button As String)
        ' The copy keeps the AJAX-only keys set below out of Fields.
        Dim form As New Dictionary(Of String, String)(Fields)
        form("RadScriptManager1") = "StatusLabelPanel|" & button
        form("__EVENTTARGET") = button
        form("__ASYNCPOST") = "true"
        Dim request As New HttpRequestMessage(HttpMethod.Post, Address) With {.Content = New FormUrlEncodedContent(form)}
        request.Headers.Add("X-MicrosoftAjax", "Delta=true")
        Dim text As String = Client.SendAsync(request).Result.Content.ReadAsStringAsync().Result
        Delta.Clear()
        Dim at As Integer = 0
        Do While at < text.Length
            ' Each record is length|type|id|content|. The split is capped at 4 parts, so content
            ' may contain |. For "5|updatePanel|P|hello|", at moves by 1+11+1+3 to 16, content is
            ' the 5 characters "hello", and at ends at 22, the text's length.
            Dim parts As String() = text.Substring(at).Split(New Char() {"|"c}, 4)
            Dim length As Integer = Integer.Parse(parts(0))
            at += parts(0).Length + parts(1).Length + parts(2).Length + 3
            Delta.Add(New String() {parts(1), parts(2), text.Substring(at, length)})
            If parts(1) = "hiddenField" Then Fields(parts(2)) = text.Substring(at, length)
            at += length + 1
        Loop
    End Sub

    ' Step one, then step two when step one's reply starts it, as clickLogonButton2() does.
    Public Sub Logon(ByVal user As String, ByVal password As String, Optional ByVal context As Integer = 0)
        ' A page with a ShowDomains element names its user box UserID; otherwise the box is
        ' UserID2.
        Fields(If(Html.Contains("id=""ShowDomains"""), "UserID", "UserID2")) = user
        Fields("UserID$Context") = context.ToString()
        Fields("Password") = password
        Click("LogonButton")
        ' Delta is replaced by the second Click, so Redirect and Status then reflect step two.
        If Delta.Any(Function(d) d(0) = "scriptStartupBlock" AndAlso d(2).Contains("clickLogonButton2();")) Then Click("LogonButton2")
    End Sub

    Public ReadOnly Property Redirect As String
        Get
            Dim found As String() = Delta.FirstOrDefault(Function(d) d(0) = "pageRedirect")
            ' Nothing when the last reply had no pageRedirect record; otherwise the URL with its
            ' escapes undone.
            Return If(found Is Nothing, Nothing, Uri.UnescapeDataString(found(2)))
        End Get
    End Property

    Public ReadOnly Property Status As String
        Get
            ' Throws InvalidOperationException if the last reply did not update StatusLabelPanel.
            Return Delta.First(Function(d) d(0) = "updatePanel" AndAlso d(1) = "StatusLabelPanel")(2)
        End Get
    End Property
End Class
