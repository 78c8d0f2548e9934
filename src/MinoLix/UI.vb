Namespace MinoLix.Web.UI

    ''' <summary>
    ''' Base class of the site's pages.
    ''' </summary>
    Public Class BasePage
        Inherits System.Web.UI.Page
    End Class

    ''' <summary>
    ''' The user's profile: the cart and promotion of the submission in progress. ASP.NET builds the
    ''' profile class from this one (profile inherits in Web.config).
    ''' </summary>
    Public Class ProfileCommon
        Inherits System.Web.Profile.ProfileBase

        Public Property CartID As Integer
            Get
                Return CInt(Me.GetPropertyValue("CartID"))
            End Get
            Set(value As Integer)
                Me.SetPropertyValue("CartID", value)
            End Set
        End Property

        Public Property PromotionID As Integer
            Get
                Return CInt(Me.GetPropertyValue("PromotionID"))
            End Get
            Set(value As Integer)
                Me.SetPropertyValue("PromotionID", value)
            End Set
        End Property

        Public Property SubmissionID As Integer
            Get
                Return CInt(Me.GetPropertyValue("SubmissionID"))
            End Get
            Set(value As Integer)
                Me.SetPropertyValue("SubmissionID", value)
            End Set
        End Property
    End Class

End Namespace
