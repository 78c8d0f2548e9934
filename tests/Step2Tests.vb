''' <summary>
''' The step 2 page's jobs, through the running site.
''' </summary>
Public Class Step2Tests

    <Fact>
    Public Sub NotSignedIn_RedirectsToLogin()
        Dim response = New Browser().Get(Browser.Step2Path)
        Assert.Equal(Net.HttpStatusCode.Found, response.StatusCode)
        Assert.Equal("/mobile/Obsalia/Login.aspx", response.Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub SignedIn_FirstLoad_ShowsTitleAndTheSitesActivePromotions()
        Dim page = Browser.SignedIn()
        Assert.Matches("<title>\s*Tire Rebate Center - Vehicle and Tire Info\s*</title>", page.Html)
        ' Only the promotions of site 2 in status 1: the ended one and the other site's are left out.
        Assert.Equal({"*Choose Your Promotion", "Spring Tire Rebate", "Obsalia Soccer Rebate"}, page.Options("ddlPromotion"))
    End Sub

    <Fact>
    Public Sub PromotionChosen_LoadsItsLists_AndOnlyTheSoccerPromotionShowsTheSoccerRows()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        Assert.Equal({"*Dealer State", "MI", "OH"}, page.Options("ddlDealerState"))
        Assert.Equal({"*Year of Car", "2025", "2024", "2023"}, page.Options("ddlYear"))
        Assert.Equal({"*Tire Model Purchased", "Citywise", "Pathfinder AT", "Trail Grip"}, page.Options("ddlTireModel"))
        Assert.DoesNotContain("trSoccerLeague", page.Html)
        Assert.DoesNotContain("ddlTireBrand", page.Html)

        page.PostBack("ddlPromotion", "ddlPromotion=2")
        ' The Michigan dealer and the 2023 vehicles take part in promotion 1 only.
        Assert.Equal({"*Dealer State", "OH"}, page.Options("ddlDealerState"))
        Assert.Equal({"*Year of Car", "2025", "2024"}, page.Options("ddlYear"))
        Assert.Equal({"Soccer League", "Central Youth Soccer", "Valley Soccer Club"}, page.Options("ddlSoccerLeague"))
        Assert.Equal({"*Tire Brand", "Obsalia", "Trailstar"}, page.Options("ddlTireBrand"))
        Assert.Contains("id=""trRebateCode""", page.Html)
    End Sub

    <Fact>
    Public Sub DealerStateChosen_LoadsItsCities_AndThePlaceholderEmptiesThem()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        page.PostBack("ddlDealerState", "ddlDealerState=OH")
        Assert.Equal({"*Dealer City", "Columbus", "Dayton"}, page.Options("ddlCity"))
        page.PostBack("ddlDealerState", "ddlDealerState=")
        Assert.Empty(page.Options("ddlCity"))
    End Sub

    <Fact>
    Public Sub CityChosen_ListsTheDealersTakingPartOnThePurchaseDate()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        page.PostBack("ddlDealerState", "ddlDealerState=OH")
        page.PostBack("ddlCity", "ddlCity=Dayton", "txtPurchaseDate=3/15/2026")
        Assert.Equal({"*Dealer Name", "Quick Tire"}, page.Options("ddlDealerName"))
        ' Wheel Works took part in 2020 only.
        page.PostBack("ddlCity", "ddlCity=Columbus")
        page.PostBack("ddlCity", "ddlCity=Dayton", "txtPurchaseDate=6/1/2020")
        Assert.Equal({"*Dealer Name", "Quick Tire", "Wheel Works"}, page.Options("ddlDealerName"))
    End Sub

    <Fact>
    Public Sub CityOrDealerChosenWithoutPurchaseDate_ShowsThePurchaseDatePopup()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        page.PostBack("ddlDealerState", "ddlDealerState=OH")
        page.PostBack("ddlCity", "ddlCity=Dayton")
        Assert.Contains(">Purchase Date<", page.Html)
        Assert.Contains("<option selected=""selected"" value="""">*Dealer City</option>", page.Html)
        Assert.Empty(page.Options("ddlDealerName"))

        page.PostBack("ddlCity", "ddlCity=Dayton", "txtPurchaseDate=3/15/2026")
        page.PostBack("ddlDealerName", "ddlDealerName=Quick Tire", "txtPurchaseDate=")
        Assert.Contains(">Purchase Date<", page.Html)
        Assert.DoesNotContain("rblDealerLocation", page.Html)
    End Sub

    <Fact>
    Public Sub DealerNameChosen_ListsItsLocations_PreselectingASingleOne_AndHidingOneReadingOther()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        page.PostBack("ddlDealerState", "ddlDealerState=OH")
        page.PostBack("ddlCity", "ddlCity=Columbus", "txtPurchaseDate=3/15/2026")
        page.PostBack("ddlDealerName", "ddlDealerName=Tire Town")
        Assert.Matches("(?s)>100 Main St, Columbus<.*>250 High St, Columbus<", page.Html)
        Assert.DoesNotContain("checked", page.Html)

        page.PostBack("ddlDealerName", "ddlDealerName=Other")
        Assert.DoesNotContain("rblDealerLocation", page.Html)
        Assert.Contains("id=""trDealerLocation"" style=""display:none;""", page.Html)

        page.PostBack("ddlCity", "ddlCity=Dayton")
        page.PostBack("ddlDealerName", "ddlDealerName=Quick Tire")
        Assert.Matches("value=""4"" checked=""checked"" />\s*<label[^>]*>12 Oak Ave, Dayton<", page.Html)
    End Sub

    <Fact>
    Public Sub TireBrandChosen_ListsThatBrandsModels()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=2")
        page.PostBack("ddlTireBrand", "ddlTireBrand=2")
        Assert.Equal({"*Tire Model Purchased", "Trail Grip", "Trail Grip Sport"}, page.Options("ddlTireModel"))
    End Sub

    <Fact>
    Public Sub TireModelChosen_ListsItsSizes()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        page.PostBack("ddlTireModel", "ddlTireModel=Pathfinder AT")
        Assert.Equal({"*Tire Size Purchased", "225/65R17", "245/70R16"}, page.Options("ddlTireSize"))
    End Sub

    <Fact>
    Public Sub VehicleYearChosen_ListsMakes_AndMakeChosen_ListsModels()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        page.PostBack("ddlYear", "ddlYear=2024")
        Assert.Equal({"*Make of Car(e.g. Ford)", "Ford", "Honda"}, page.Options("ddlCarMake"))
        page.PostBack("ddlCarMake", "ddlCarMake=1")
        Assert.Equal({"*Model of Car", "Escape", "F-150"}, page.Options("ddlCarModel"))
    End Sub

End Class
