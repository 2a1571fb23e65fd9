' Stand-in for the ComponentArt.Web.UI.Calendar control (a commercial date-picker library that is
' not available here). The report pages only declare it beside their date text boxes, so it is a
' plain control that renders nothing of its own.
Namespace ComponentArt.Web.UI
    Public Class Calendar
        Inherits System.Web.UI.WebControls.WebControl
    End Class
End Namespace
