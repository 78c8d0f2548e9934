Namespace MinoLix.Web.Views

    ''' <summary>
    ''' A page that shows who the signed-in user is.
    ''' </summary>
    Public Interface IMembershipView
        ''' <summary>
        ''' Set on every lookup to whether some Users row has the login name; LoginUserInformation
        ''' arrives only when one does, and LoginResult is set last either way.
        ''' </summary>
        WriteOnly Property IsExistingUser As Boolean
        WriteOnly Property LoginUserInformation As MinoLix.Web.BusinessObjects.UserInformation
        WriteOnly Property LoginResult As MinoLix.Web.BusinessObjects.UserLogin
    End Interface

    ''' <summary>
    ''' The step 2 page: the lists it shows and the cart it saves.
    ''' </summary>
    Public Interface IStep2View
        ''' <summary>
        ''' Each list arrives in its query's ORDER BY order, so a page can bind it as given.
        ''' </summary>
        WriteOnly Property Promotions As List(Of MinoLix.Web.BusinessObjects.Promotion)
        WriteOnly Property DealerStates As List(Of MinoLix.Web.BusinessObjects.GenericListItem)
        WriteOnly Property DealerCities As List(Of MinoLix.Web.BusinessObjects.GenericListItem)
        WriteOnly Property DealerNames As List(Of MinoLix.Web.BusinessObjects.GenericListItem)
        ''' <summary>
        ''' Unlike its neighbours, this list holds Dealer items, each built from a location's
        ''' DealerID and its address and city text.
        ''' </summary>
        WriteOnly Property DealerLocations As List(Of MinoLix.Web.BusinessObjects.Dealer)
        WriteOnly Property DealerBrands As List(Of MinoLix.Web.BusinessObjects.GenericListItem)
        WriteOnly Property SoccerLeagues As List(Of MinoLix.Web.BusinessObjects.GenericListItem)
        ''' <summary>
        ''' Both GetTireModels overloads set this: one with all of the promotion's models, the other
        ''' with one brand's models.
        ''' </summary>
        WriteOnly Property TireModels As List(Of MinoLix.Web.BusinessObjects.GenericListItem)
        WriteOnly Property TireSizes As List(Of MinoLix.Web.BusinessObjects.GenericListItem)
        WriteOnly Property TireModel As String
        WriteOnly Property VehicleYears As List(Of MinoLix.Web.BusinessObjects.GenericListItem)
        WriteOnly Property VehicleMakes As List(Of MinoLix.Web.BusinessObjects.GenericListItem)
        WriteOnly Property VehicleModels As List(Of MinoLix.Web.BusinessObjects.GenericListItem)
        ''' <summary>
        ''' Left unchanged when the user ID matches no Users row.
        ''' </summary>
        WriteOnly Property LoginUserUID As Integer
        WriteOnly Property SaveCartID As Integer
        ''' <summary>
        ''' LoadSavedData sets this only after binding the cart's lists, so those lists are in place
        ''' before the values chosen in them arrive.
        ''' </summary>
        WriteOnly Property SavedData As MinoLix.Web.BusinessObjects.Step2Values
    End Interface

End Namespace
