Imports System.Configuration
Imports System.Web

Namespace Passwordstate

    Public Class Common

        ' The colour of the page body and the dialog's title bar.
        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">" & Environment.NewLine &
                "    .BaseColor { background-color: " & HttpUtility.HtmlEncode(HttpContext.Current.Session("BaseColor")) & "; }" & Environment.NewLine &
                "</style>" & Environment.NewLine
        End Function

        Public Shared Function GetIPAddress() As String
            Return HttpContext.Current.Request.UserHostAddress
        End Function

        ' A session started on this request means the one the page was shown in has expired, so
        ' the user starts again at Path.
        Public Shared Sub QuerySessionStatus(ByVal Path As String)
            If HttpContext.Current.Session.IsNewSession Then
                HttpContext.Current.Response.Redirect(Path, True)
            End If
        End Sub

        Friend Shared Function OpenDatabase() As OleDb.OleDbConnection
            Dim MDSCon As New OleDb.OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
            MDSCon.Open()
            Return MDSCon
        End Function

        ' Runs sql with values bound in order to its "?" markers and returns the rows.
        Friend Shared Function QueryTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim DT As New DataTable
            Using MDSCon As OleDb.OleDbConnection = OpenDatabase(), cmd As OleDb.OleDbCommand = NewCommand(sql, MDSCon, values)
                Dim adapter As New OleDb.OleDbDataAdapter(cmd)
                adapter.Fill(DT)
            End Using
            Return DT
        End Function

        Friend Shared Sub ExecuteNonQuery(ByVal sql As String, ByVal ParamArray values() As Object)
            Using MDSCon As OleDb.OleDbConnection = OpenDatabase(), cmd As OleDb.OleDbCommand = NewCommand(sql, MDSCon, values)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Private Shared Function NewCommand(ByVal sql As String, ByVal MDSCon As OleDb.OleDbConnection, ByVal values() As Object) As OleDb.OleDbCommand
            Dim cmd As New OleDb.OleDbCommand(sql, MDSCon)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function

    End Class

End Namespace
