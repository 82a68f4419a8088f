Imports System.Web

Namespace Passwordstate

    Public Class Audit

        ' Records one audit row for the session's user and the client's address.
        Public Shared Sub AddAuditing(ByVal Activity As String, ByVal Description As String, ByVal ListID As Integer, ByVal RecordID As Integer)
            Common.ExecuteNonQuery("INSERT INTO [Auditing] (AuditDate, Activity, Description, UserID, IPAddress, ListID, RecordID) VALUES (?, ?, ?, ?, ?, ?, ?)",
                DateTime.Now, Activity, Description, HttpContext.Current.Session("UserID"), Common.GetIPAddress(), ListID, RecordID)
        End Sub

    End Class

End Namespace
