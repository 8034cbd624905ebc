' Stand-in for the Crystal Reports web viewer control: a plain web control that renders nothing of its own.
Namespace CrystalDecisions.Web
    Public Class CrystalReportViewer
        Inherits System.Web.UI.WebControls.WebControl
    End Class
End Namespace
