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

        ' The dealers taking part in a promotion, for the dealer lists below.
        Private Const PromotionDealers As String = " FROM Dealers d JOIN PromotionDealers pd ON pd.DealerID = d.DealerID WHERE pd.PromotionID = @p0"
        ' Those of them in one state and city whose time in the promotion covers the purchase date.
        Private Const DealersOnPurchaseDate As String = PromotionDealers & " AND d.State = @p1 AND d.City = @p2 AND @p3 BETWEEN pd.StartDate AND pd.EndDate"

        ''' <summary>
        ''' Reads a list whose first column is the item's value and whose second is its text.
        ''' </summary>
        Private Shared Function ListItems(sql As String, ParamArray values() As Object) As List(Of MinoLix.Web.BusinessObjects.GenericListItem)
            Dim items As New List(Of MinoLix.Web.BusinessObjects.GenericListItem)
            For Each row As DataRow In Database.Query(sql, values).Rows
                items.Add(New MinoLix.Web.BusinessObjects.GenericListItem With {.Value = CStr(row(0)), .Text = CStr(row(1))})
            Next
            Return items
        End Function

        Public Sub GetDealerStates(promotionID As Integer)
            Me.view.DealerStates = ListItems("SELECT DISTINCT d.State AS Value, d.State AS Text" & PromotionDealers & " ORDER BY d.State", promotionID)
        End Sub

        Public Sub GetDealerCities(values As MinoLix.Web.BusinessObjects.Step2Values)
            Me.view.DealerCities = ListItems("SELECT DISTINCT d.City AS Value, d.City AS Text" & PromotionDealers & " AND d.State = @p1 ORDER BY d.City", values.PromotionID, values.DealerState)
        End Sub

        ''' <summary>
        ''' Lists the dealers of a city whose time in the promotion covers the purchase date.
        ''' </summary>
        Public Sub GetDealerNames(values As MinoLix.Web.BusinessObjects.Step2Values)
            Me.view.DealerNames = ListItems("SELECT DISTINCT d.DealerName AS Value, d.DealerName AS Text" & DealersOnPurchaseDate & " ORDER BY d.DealerName",
                                            values.PromotionID, values.DealerState, values.DealerCity, values.PurchaseDate.ToString("yyyy-MM-dd"))
        End Sub

        ''' <summary>
        ''' Lists the locations of one of those dealers, each shown as its street and city.
        ''' </summary>
        Public Sub GetDealerLocations(values As MinoLix.Web.BusinessObjects.Step2Values)
            Me.view.DealerLocations = ListItems("SELECT d.DealerID, d.Address || ', ' || d.City" & DealersOnPurchaseDate & " AND d.DealerName = @p4 ORDER BY d.DealerID",
                                                values.PromotionID, values.DealerState, values.DealerCity, values.PurchaseDate.ToString("yyyy-MM-dd"), values.DealerName) _
                .Select(Function(item) New MinoLix.Web.BusinessObjects.Dealer With {.DealerID = CInt(item.Value), .DealerDisplay = item.Text}).ToList()
        End Sub

        Public Sub GetDealerBrands()
            Me.view.DealerBrands = ListItems("SELECT BrandID, BrandName FROM Brands ORDER BY BrandName")
        End Sub

        Public Sub GetSoccerLeagues(promotionID As Integer)
            Me.view.SoccerLeagues = ListItems("SELECT LeagueID, LeagueName FROM SoccerLeagues WHERE PromotionID = @p0 ORDER BY LeagueName", promotionID)
        End Sub

        ''' <summary>
        ''' Lists the promotion's tire models; a model's value is its name.
        ''' </summary>
        Public Sub GetTireModels(promotionID As Integer)
            Me.view.TireModels = ListItems("SELECT ModelName AS Value, ModelName AS Text FROM TireModels WHERE PromotionID = @p0 ORDER BY ModelName", promotionID)
        End Sub

        ''' <summary>
        ''' Lists the promotion's tire models of the brand with the given name.
        ''' </summary>
        Public Sub GetTireModels(promotionID As Integer, listType As MinoLix.Web.BusinessObjects.GenericListItem.ListType, name As String)
            Me.view.TireModels = ListItems("SELECT m.ModelName AS Value, m.ModelName AS Text FROM TireModels m JOIN Brands b ON b.BrandID = m.BrandID WHERE m.PromotionID = @p0 AND b.BrandName = @p1 ORDER BY m.ModelName", promotionID, name)
        End Sub

        Public Sub GetTireSizes(promotionID As Integer, tireModel As String)
            Me.view.TireSizes = ListItems("SELECT s.TireSizeID, s.SizeName FROM TireSizes s JOIN TireModels m ON m.ModelName = s.ModelName WHERE m.PromotionID = @p0 AND m.ModelName = @p1 ORDER BY s.SizeName", promotionID, tireModel)
        End Sub

        Public Sub GetVehicleYears(promotionID As Integer)
            Me.view.VehicleYears = ListItems("SELECT DISTINCT YearID AS Value, YearID AS Text FROM Vehicles WHERE PromotionID = @p0 ORDER BY YearID DESC", promotionID)
        End Sub

        Public Sub GetVehicleMakes(promotionID As Integer, yearID As Integer)
            Me.view.VehicleMakes = ListItems("SELECT DISTINCT k.MakeID, k.MakeName FROM Vehicles v JOIN VehicleMakes k ON k.MakeID = v.MakeID WHERE v.PromotionID = @p0 AND v.YearID = @p1 ORDER BY k.MakeName", promotionID, yearID)
        End Sub

        Public Sub GetVehicleModels(promotionID As Integer, makeID As Integer, yearID As Integer)
            Me.view.VehicleModels = ListItems("SELECT VehicleID, ModelName FROM Vehicles WHERE PromotionID = @p0 AND MakeID = @p1 AND YearID = @p2 ORDER BY ModelName", promotionID, makeID, yearID)
        End Sub

        ' The cart's columns besides CartID, each named as the Step2Values property that it holds.
        Private Shared ReadOnly CartColumns() As String = {"UserID", "IdentifierID", "PromotionID", "DealerState", "DealerCity", "DealerName", "DealerID", "DealerNameOther", "InvoiceNumber", "PurchaseDate",
                                                           "TireSizeID", "TireModel", "TireModelOther", "TireSizeOther", "VehicleYearID", "VehicleMakeID", "VehicleModelID", "BrandID", "SoccerLeagueID", "SoccerRebateCode"}

        ''' <summary>
        ''' Saves the values as a new cart, or over the cart that values.CartID names when it is
        ''' above 0, and hands the cart's ID to the view. A save the database refuses leaves
        ''' SaveCartID unset.
        ''' </summary>
        Public Sub SaveData(values As MinoLix.Web.BusinessObjects.Step2Values)
            Dim sql = "INSERT OR REPLACE INTO Carts (CartID, " & String.Join(", ", CartColumns) & ") VALUES (NULLIF(@p0, 0)" &
                      String.Concat(CartColumns.Select(Function(column, index) ", @p" & (index + 1))) & "); SELECT last_insert_rowid()"
            Dim parameters = {CObj(values.CartID)}.Concat(CartColumns.Select(Function(column) CallByName(values, column, CallType.Get))).ToArray()
            Try
                Me.view.SaveCartID = CInt(Database.Query(sql, parameters).Rows(0)(0))
            Catch refused As Common.DbException
            End Try
        End Sub

        ''' <summary>
        ''' Binds the lists that the saved cart's choices belong to and hands the cart to the view.
        ''' When promotionID is above 0 and the cart was saved for another promotion, the view gets
        ''' empty values.
        ''' </summary>
        Public Sub LoadSavedData(promotionID As Integer, cartID As Integer)
            Dim values As New MinoLix.Web.BusinessObjects.Step2Values
            Dim rows = Database.Query("SELECT * FROM Carts WHERE CartID = @p0", cartID).Rows
            If rows.Count > 0 AndAlso (promotionID <= 0 OrElse CInt(rows(0)("PromotionID")) = promotionID) Then
                values.CartID = cartID
                For Each column In CartColumns
                    CallByName(values, column, CallType.Let, rows(0)(column))
                Next
                Me.GetDealerCities(values)
                Me.GetDealerNames(values)
                Me.GetDealerLocations(values)
                Me.GetTireSizes(values.PromotionID, values.TireModel)
                Me.GetVehicleMakes(values.PromotionID, values.VehicleYearID)
                Me.GetVehicleModels(values.PromotionID, values.VehicleMakeID, values.VehicleYearID)
                Me.GetDealerBrands()
                Me.GetSoccerLeagues(values.PromotionID)
            End If
            Me.view.SavedData = values
        End Sub
    End Class

End Namespace
