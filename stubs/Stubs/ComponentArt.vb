' Stand-in for the ComponentArt date-picker control: a plain control that renders nothing.
Namespace ComponentArt.Web.UI

    Public Class Calendar
        Inherits WebControl

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub

    End Class

End Namespace
