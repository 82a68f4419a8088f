' Stand-in for Telerik's RadScriptManager: ASP.NET's own ScriptManager does its work.
Namespace Telerik.Web.UI

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

End Namespace
