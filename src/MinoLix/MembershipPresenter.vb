Namespace MinoLix.Web.Presenters

    ''' <summary>
    ''' Looks up the signed-in user for a page that implements IMembershipView.
    ''' </summary>
    Public Class MembershipPresenter
        Private ReadOnly view As MinoLix.Web.Views.IMembershipView

        Public Sub New(view As MinoLix.Web.Views.IMembershipView)
            Me.view = view
        End Sub

        ''' <summary>
        ''' Finds the login name in the users table and hands the user's ID to the view.
        ''' </summary>
        Public Sub GetExistingUserInformation(login As MinoLix.Web.BusinessObjects.UserLogin)
            Dim rows = Database.Query("SELECT UserID FROM Users WHERE LoginName = @p0", login.LoginName).Rows
            Me.view.IsExistingUser = rows.Count > 0
            If rows.Count > 0 Then
                Me.view.LoginUserInformation = New MinoLix.Web.BusinessObjects.UserInformation With {.UserID = CInt(rows(0)("UserID"))}
            End If
            Me.view.LoginResult = login
        End Sub
    End Class

End Namespace
