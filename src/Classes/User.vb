Namespace Passwordstate

    Public Class User

        Public Shared Sub UpdateLastLoginDate(ByVal UserID As String)
            Common.ExecuteNonQuery("UPDATE [Users] SET LastLoginDate = ? WHERE UserID = ?", DateTime.Now, UserID)
        End Sub

        ' The domain\user of the one user with that UserPrincipalName; "0" when there is none, and
        ' the number of users when there are several.
        Public Shared Function GetUserByUserPrincipalName(ByVal UserPrincipalName As String) As String
            Dim DT As DataTable = Common.QueryTable("SELECT UserID FROM [Users] WHERE UserPrincipalName = ?", UserPrincipalName)
            If DT.Rows.Count = 1 Then
                Return DT.Rows(0)("UserID").ToString()
            End If
            Return DT.Rows.Count.ToString()
        End Function

    End Class

End Namespace
