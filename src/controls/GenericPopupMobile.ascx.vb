''' <summary>
''' A popup panel that shows a title and a message until the user closes it with OK.
''' </summary>
Public Class GenericPopupMobile
    Inherits System.Web.UI.UserControl

    Public Enum PopUpButton
        OK
    End Enum

    Public Enum PopUpIcon
        Critical
    End Enum

    Protected WithEvents pnlPopup As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnOK As Global.System.Web.UI.WebControls.Button

    ''' <summary>
    ''' Shows the popup. The message may hold HTML line breaks. The last two arguments are not used
    ''' by this popup, which closes only through its OK button.
    ''' </summary>
    Public Sub ShowPopup(ByVal button As PopUpButton, ByVal icon As PopUpIcon, ByVal title As String, ByVal message As String, ByVal okArgument As String, ByVal cancelArgument As String)
        Me.pnlPopup.CssClass = "popup " & icon.ToString().ToLower()
        Me.lblTitle.Text = title
        Me.lblMessage.Text = message
        Me.btnOK.Text = button.ToString()
        Me.pnlPopup.Visible = True
    End Sub

    Protected Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.pnlPopup.Visible = False
    End Sub

End Class
