Namespace MinoLix.Web.BusinessObjects

    ''' <summary>
    ''' A registered user of the site.
    ''' </summary>
    Public Class UserInformation
        Public Property UserID As Integer
    End Class

    ''' <summary>
    ''' A login name and how far it has been verified.
    ''' </summary>
    Public Class UserLogin
        Public Enum Status
            VerifiedUser
        End Enum

        Public Property LoginName As String
        Public Property LoginStatus As Status
    End Class

    ''' <summary>
    ''' One entry of a dropdown list: the value posted back and the text shown.
    ''' </summary>
    Public Class GenericListItem
        Public Enum ListType
            Brand
        End Enum

        Public Property Value As String
        Public Property Text As String
    End Class

    ''' <summary>
    ''' A dealer location: its ID and the text shown for it.
    ''' </summary>
    Public Class Dealer
        Public Property DealerID As Integer
        Public Property DealerDisplay As String
    End Class

    ''' <summary>
    ''' A rebate promotion the user can submit for.
    ''' </summary>
    Public Class Promotion
        Public Property Value As Integer
        Public Property Text As String
    End Class

    ''' <summary>
    ''' The choices made on step 2, as saved in the user's cart.
    ''' </summary>
    Public Class Step2Values
        Public Property CartID As Integer
        Public Property UserID As String
        Public Property IdentifierID As Integer
        Public Property PromotionID As Integer
        Public Property DealerState As String
        Public Property DealerCity As String
        Public Property DealerName As String
        Public Property DealerID As Integer
        Public Property DealerNameOther As String
        Public Property InvoiceNumber As String
        Public Property PurchaseDate As Date
        Public Property TireSizeID As Integer
        Public Property TireModel As String
        Public Property TireModelOther As String
        Public Property TireSizeOther As String
        Public Property VehicleYearID As Integer
        Public Property VehicleMakeID As Integer
        Public Property VehicleModelID As Integer
        Public Property BrandID As Integer
        Public Property SoccerLeagueID As Integer
        Public Property SoccerRebateCode As String
    End Class

End Namespace
