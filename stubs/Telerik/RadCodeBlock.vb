' Stand-in for Telerik's RadCodeBlock: a plain control whose parsed children render in place.
Namespace Telerik.Web.UI

    Public Class RadCodeBlock
        Inherits Control
    End Class

End Namespace
