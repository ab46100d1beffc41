' Stand-in for the commercial Telerik.Web.UI control suite, which no registry here serves: only the
' three controls the error page uses, each handing its work on to the framework control it inherits.

''' <summary>The page's script manager: ScriptManager renders the AJAX client scripts.</summary>
Public Class RadScriptManager
    Inherits System.Web.UI.ScriptManager
End Class

''' <summary>A panel rendered as a div with the width, height and CssClass that the page sets.</summary>
Public Class RadAjaxPanel
    Inherits System.Web.UI.WebControls.Panel
End Class

''' <summary>A container that renders its children as they stand.</summary>
Public Class RadCodeBlock
    Inherits System.Web.UI.Control
End Class
