Namespace MinoLix.Web.Presenters

    ''' <summary>
    ''' Fills the step 2 page's lists and saves and restores its cart.
    ''' </summary>
    Public Class Step2Presenter
        Private ReadOnly view As MinoLix.Web.Views.IStep2View

        Public Sub New(view As MinoLix.Web.Views.IStep2View)
            Me.view = view
        End Sub

        ''' <summary>
        ''' Hands the user's unique identifier to the view.
        ''' </summary>
        Public Sub GetUniqueIdentifierID(userID As String)
            Dim rows = Database.Query("SELECT UniqueIdentifierID FROM Users WHERE UserID = @p0", userID).Rows
            If rows.Count > 0 Then
                Me.view.LoginUserUID = CInt(rows(0)("UniqueIdentifierID"))
            End If
        End Sub

        ''' <summary>
        ''' Lists the promotions of one site that have the given status.
        ''' </summary>
        Public Sub GetPromotions(siteID As Integer, statusID As Integer)
            Dim promotions As New List(Of MinoLix.Web.BusinessObjects.Promotion)
            For Each row As DataRow In Database.Query("SELECT PromotionID, PromotionName FROM Promotions WHERE SiteID = @p0 AND StatusID = @p1 ORDER BY PromotionID", siteID, statusID).Rows
                promotions.Add(New MinoLix.Web.BusinessObjects.Promotion With {.Value = CInt(row("PromotionID")), .Text = CStr(row("PromotionName"))})
            Next
            Me.view.Promotions = promotions
        End Sub

        ' The lists, the save and the restore below do not read the database yet: they leave the
        ' view as it is.
        Public Sub GetDealerStates(promotionID As Integer)
        End Sub

        Public Sub GetDealerCities(values As MinoLix.Web.BusinessObjects.Step2Values)
        End Sub

        Public Sub GetDealerNames(values As MinoLix.Web.BusinessObjects.Step2Values)
        End Sub

        Public Sub GetDealerLocations(values As MinoLix.Web.BusinessObjects.Step2Values)
        End Sub

        Public Sub GetDealerBrands()
        End Sub

        Public Sub GetSoccerLeagues(promotionID As Integer)
        End Sub

        Public Sub GetTireModels(promotionID As Integer)
        End Sub

        Public Sub GetTireModels(promotionID As Integer, listType As MinoLix.Web.BusinessObjects.GenericListItem.ListType, name As String)
        End Sub

        Public Sub GetTireSizes(promotionID As Integer, tireModel As String)
        End Sub

        Public Sub GetVehicleYears(promotionID As Integer)
        End Sub

        Public Sub GetVehicleMakes(promotionID As Integer, yearID As Integer)
        End Sub

        Public Sub GetVehicleModels(promotionID As Integer, makeID As Integer, yearID As Integer)
        End Sub

        Public Sub SaveData(values As MinoLix.Web.BusinessObjects.Step2Values)
        End Sub

        Public Sub LoadSavedData(promotionID As Integer, cartID As Integer)
        End Sub
    End Class

End Namespace
