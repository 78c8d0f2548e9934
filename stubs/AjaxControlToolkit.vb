' Stand-in for the AjaxControlToolkit extenders, which no package registry here serves. Only the
' members that the step 2 page and its markup use. The watermark puts its text into the target
' box's placeholder; the callout and calendar extenders add nothing on screen.
Namespace AjaxControlToolkit

    Public MustInherit Class ExtenderStandIn
        Inherits System.Web.UI.Control

        Public Property TargetControlID As String
        Public Property Enabled As Boolean = True

        Protected Overrides Sub Render(writer As System.Web.UI.HtmlTextWriter)
        End Sub
    End Class

    Public Class ValidatorCalloutExtender
        Inherits ExtenderStandIn
    End Class

    Public Class CalendarExtender
        Inherits ExtenderStandIn

        Public Property PopupButtonID As String
        Public Property Format As String
    End Class

    Public Class TextBoxWatermarkExtender
        Inherits ExtenderStandIn

        Public Property WatermarkText As String

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            If Me.Enabled Then
                DirectCast(Me.NamingContainer.FindControl(Me.TargetControlID), System.Web.UI.WebControls.WebControl).Attributes("placeholder") = Me.WatermarkText
            End If
        End Sub
    End Class

End Namespace
