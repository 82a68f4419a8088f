Imports System.Web

Namespace Passwordstate

    Public Class SystemSetting

        ' Loads the settings row into the session, each column under its own name. IPAddressValid
        ' is "True" when TrustedIPAddresses is empty or lists the client's address.
        Public Shared Sub QuerySystemSettings()
            Dim Session As SessionState.HttpSessionState = HttpContext.Current.Session
            Dim DT As DataTable = Common.QueryTable("SELECT * FROM [SystemSettings]")
            If DT.Rows.Count > 0 Then
                For Each column As DataColumn In DT.Columns
                    Session(column.ColumnName) = DT.Rows(0)(column)
                Next
                Dim trusted As String = DT.Rows(0)("TrustedIPAddresses").ToString()
                Dim addresses As String() = trusted.Replace(" ", "").Split(","c)
                Session("IPAddressValid") = (trusted.Trim() = "" OrElse Array.IndexOf(addresses, Common.GetIPAddress()) >= 0).ToString()
            End If
            DT.Dispose()
        End Sub

        ' In maintenance mode every page but the maintenance page itself sends the user there.
        Public Shared Sub CheckMaintenanceModeStatus(ByVal MaintenancePage As Boolean)
            Dim DT As DataTable = Common.QueryTable("SELECT MaintenanceMode FROM [SystemSettings]")
            If Not MaintenancePage AndAlso DT.Rows.Count > 0 AndAlso DT.Rows(0)("MaintenanceMode") = True Then
                HttpContext.Current.Response.Redirect("/error/maintenancemode.aspx", True)
            End If
            DT.Dispose()
        End Sub

    End Class

End Namespace
