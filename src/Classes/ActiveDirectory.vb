Namespace Passwordstate

    Public Class ActiveDirectory

        ' The domains sorted by name, those whose DefaultDomain is the given value first.
        Public Shared Function QueryADDomainsSortedDefaultDomain(ByVal DefaultDomain As String) As DataTable
            Return Common.QueryTable("SELECT * FROM [ADDomains] ORDER BY CASE WHEN DefaultDomain = ? THEN 0 ELSE 1 END, ADDomainNetBIOS", CBool(DefaultDomain))
        End Function

    End Class

End Namespace
