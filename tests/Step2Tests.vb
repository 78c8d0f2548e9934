''' <summary>
''' The step 2 page's jobs, through the running site.
''' </summary>
Public Class Step2Tests

    <Fact>
    Public Sub NotSignedIn_RedirectsToLogin()
        ' A fresh Browser carries no sign-in, so the request is expected to stop at a 302 whose
        ' Location names the login page, without the redirect being followed.
        Dim response = New Browser().Get(Browser.Step2Path)
        Assert.Equal(Net.HttpStatusCode.Found, response.StatusCode)
        Assert.Equal("/mobile/Obsalia/Login.aspx", response.Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub SignedIn_FirstLoad_ShowsTitleAndTheSitesActivePromotions()
        Dim page = Browser.SignedIn()
        ' The pattern allows whitespace on either side of the title text, so it checks only the
        ' words and their order.
        Assert.Matches("<title>\s*Tire Rebate Center - Vehicle and Tire Info\s*</title>", page.Html)
        ' Only the promotions of site 2 in status 1: the ended one and the other site's are left out.
        Assert.Equal({"*Choose Your Promotion", "Spring Tire Rebate", "Obsalia Soccer Rebate"}, page.Options("ddlPromotion"))
    End Sub

    <Fact>
    Public Sub PromotionChosen_LoadsItsLists_AndOnlyTheSoccerPromotionShowsTheSoccerRows()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        ' Each list starts with its starred placeholder, then the entries promotion 1 allows, in
        ' the order the page renders them.
        Assert.Equal({"*Dealer State", "MI", "OH"}, page.Options("ddlDealerState"))
        Assert.Equal({"*Year of Car", "2025", "2024", "2023"}, page.Options("ddlYear"))
        Assert.Equal({"*Tire Model Purchased", "Citywise", "Pathfinder AT", "Trail Grip"}, page.Options("ddlTireModel"))
        ' For promotion 1, neither the soccer league row nor the tire brand list appears in the
        ' markup at all.
        Assert.DoesNotContain("trSoccerLeague", page.Html)
        Assert.DoesNotContain("ddlTireBrand", page.Html)

        page.PostBack("ddlPromotion", "ddlPromotion=2")
        ' The Michigan dealer and the 2023 vehicles take part in promotion 1 only.
        Assert.Equal({"*Dealer State", "OH"}, page.Options("ddlDealerState"))
        Assert.Equal({"*Year of Car", "2025", "2024"}, page.Options("ddlYear"))
        Assert.Equal({"Soccer League", "Central Youth Soccer", "Valley Soccer Club"}, page.Options("ddlSoccerLeague"))
        Assert.Equal({"*Tire Brand", "Obsalia", "Trailstar"}, page.Options("ddlTireBrand"))
        ' Promotion 2 also renders the rebate code row.
        Assert.Contains("id=""trRebateCode""", page.Html)

        ' The placeholder chosen again stands for no promotion, whose lists are empty.
        page.PostBack("ddlPromotion", "ddlPromotion=")
        ' Posting the empty value leaves the dealer state list with only its placeholder.
        Assert.Equal({"*Dealer State"}, page.Options("ddlDealerState"))
    End Sub

    <Fact>
    Public Sub DealerStateChosen_LoadsItsCities_AndThePlaceholderEmptiesThem()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        page.PostBack("ddlDealerState", "ddlDealerState=OH")
        Assert.Equal({"*Dealer City", "Columbus", "Dayton"}, page.Options("ddlCity"))
        page.PostBack("ddlDealerState", "ddlDealerState=")
        ' Unlike the dealer state list, the city list has no options at all, placeholder included,
        ' once the state goes back to its placeholder.
        Assert.Empty(page.Options("ddlCity"))
    End Sub

    <Fact>
    Public Sub CityChosen_ListsTheDealersTakingPartOnThePurchaseDate()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        page.PostBack("ddlDealerState", "ddlDealerState=OH")
        ' The purchase date travels with the city postback; with 3/15/2026, only Quick Tire is
        ' listed for Dayton.
        page.PostBack("ddlCity", "ddlCity=Dayton", "txtPurchaseDate=3/15/2026")
        Assert.Equal({"*Dealer Name", "Quick Tire"}, page.Options("ddlDealerName"))
        ' Wheel Works took part in 2020 only.
        page.PostBack("ddlCity", "ddlCity=Columbus")
        ' Switching to Columbus first makes this Dayton postback a fresh city change, so the
        ' dealers are listed again for the 2020 date, which adds Wheel Works.
        page.PostBack("ddlCity", "ddlCity=Dayton", "txtPurchaseDate=6/1/2020")
        Assert.Equal({"*Dealer Name", "Quick Tire", "Wheel Works"}, page.Options("ddlDealerName"))
    End Sub

    <Fact>
    Public Sub CityOrDealerChosenWithoutPurchaseDate_ShowsThePurchaseDatePopup()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        page.PostBack("ddlDealerState", "ddlDealerState=OH")
        ' No purchase date is posted with the city choice, so the page answers with the Purchase
        ' Date popup instead of listing dealers.
        page.PostBack("ddlCity", "ddlCity=Dayton")
        Assert.Contains(">Purchase Date<", page.Html)
        ' The city list falls back to its placeholder as the selected option, and the dealer list
        ' stays empty.
        Assert.Contains("<option selected=""selected"" value="""">*Dealer City</option>", page.Html)
        Assert.Empty(page.Options("ddlDealerName"))

        page.PostBack("ddlCity", "ddlCity=Dayton", "txtPurchaseDate=3/15/2026")
        ' Here the date is posted empty with the dealer choice, which brings the popup back and
        ' keeps the location list from rendering.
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
        ' Tire Town has two Columbus locations, listed in this order, and neither comes
        ' preselected.
        Assert.DoesNotContain("checked", page.Html)

        page.PostBack("ddlDealerName", "ddlDealerName=Other")
        Assert.DoesNotContain("rblDealerLocation", page.Html)
        ' Choosing Other drops the location list and hides its row with inline display:none.
        Assert.Contains("id=""trDealerLocation"" style=""display:none;""", page.Html)

        page.PostBack("ddlCity", "ddlCity=Dayton")
        page.PostBack("ddlDealerName", "ddlDealerName=Quick Tire")
        ' Quick Tire has one Dayton location, value 4, and the page checks it without the user
        ' choosing it.
        Assert.Matches("value=""4"" checked=""checked"" />\s*<label[^>]*>12 Oak Ave, Dayton<", page.Html)
    End Sub

    <Fact>
    Public Sub TireBrandChosen_ListsThatBrandsModels()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=2")
        ' Brand value 2 is Trailstar, as the saved cart shows in the soccer test, and its two
        ' models follow the placeholder.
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
        ' Make value 1 picks Ford, the first make listed for 2024, whose models Escape and F-150
        ' follow.
        page.PostBack("ddlCarMake", "ddlCarMake=1")
        Assert.Equal({"*Model of Car", "Escape", "F-150"}, page.Options("ddlCarModel"))
    End Sub

    ''' <summary>A purchase date within the last year, as the page asks for it.</summary>
    Private Shared ReadOnly PurchaseDate As Date = Date.Today.AddDays(-10)

    ''' <summary>
    ''' Chooses the Spring Tire Rebate with Tire Town's second Columbus location, Pathfinder AT
    ''' 245/70R16 and a 2024 Ford F-150, up to the Next button.
    ''' </summary>
    Private Shared Sub EnterSpringRebateChoices(page As Browser)
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        page.PostBack("ddlDealerState", "ddlDealerState=OH")
        ' The date is written as M/d/yyyy in the invariant culture, so the posted text does not
        ' depend on the machine's culture; ten days back keeps it inside the one-year window
        ' whenever the tests run.
        page.PostBack("ddlCity", "ddlCity=Columbus", "txtPurchaseDate=" & PurchaseDate.ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture))
        page.PostBack("ddlDealerName", "ddlDealerName=Tire Town")
        page.PostBack("ddlTireModel", "ddlTireModel=Pathfinder AT")
        page.PostBack("ddlYear", "ddlYear=2024")
        ' Tire size, dealer location, car model and invoice number are left for the Next postback,
        ' which sends them as form fields.
        page.PostBack("ddlCarMake", "ddlCarMake=1")
    End Sub

    <Fact>
    Public Sub Next_WithMistakes_ShowsTheValidationErrorPopup_WithEachMessage()
        Dim page = Browser.SignedIn()
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        ' An empty event target with btnNext=Next posts the Next button; with only the promotion
        ' chosen and the date blank, exactly two messages are counted.
        page.PostBack("", "btnNext=Next", "txtPurchaseDate=")
        Assert.Contains(">Validation Error<", page.Html)
        Assert.Contains(">2 error(s) found.", page.Html)
        Assert.Contains("'Date of purchase' is a required entry.", page.Html)
        ' No dealer chosen, so no location listed.
        Assert.Contains("'Dealer' is a required selection.", page.Html)

        ' Each tuple pairs a bad date with its expected message: the dashed 2026-01-05 is rejected
        ' as not a valid date, three days ahead is in the future, and a year and a day back is one
        ' day past the limit.
        For Each mistake In {("2026-01-05", "'Date of purchase' is not a valid date."),
                             (Date.Today.AddDays(3).ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture), "'Date of purchase' cannot be in the future."),
                             (Date.Today.AddYears(-1).AddDays(-1).ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture), "'Date of purchase' cannot be more than one year old.")}
            ' The same page is reused, so each Next posts only a new date over the state left by
            ' earlier postbacks.
            page.PostBack("", "btnNext=Next", "txtPurchaseDate=" & mistake.Item1)
            Assert.Contains(mistake.Item2, page.Html)
        Next
    End Sub

    <Fact>
    Public Sub Next_WithGoodEntries_SavesTheCartInTheProfile_GoesToStep3_AndTheNextVisitShowsTheChoices()
        ' A user name of its own keeps this cart apart from the carts saved by other tests.
        Dim page = Browser.SignedIn("cartuser")
        EnterSpringRebateChoices(page)
        ' Location 2 is Tire Town's High St site, size 2 is 245/70R16 and car model 3 is F-150, as
        ' the reload below reads them back; a successful save answers with a 302 to step3.aspx.
        Dim response = page.PostBack("", "btnNext=Next", "rblDealerLocation=2", "ddlTireSize=2", "ddlCarModel=3", "txtInvoiceNum=INV-100")
        Assert.Equal(Net.HttpStatusCode.Found, response.StatusCode)
        Assert.EndsWith("/step3.aspx", response.Headers.Location.OriginalString)

        ' A new sign-in reads the cart from the profile.
        page = Browser.SignedIn("cartuser")
        ' The new sign-in starts a fresh page whose controls are filled from the saved cart, so
        ' each choice is read back from the rendered selections.
        Assert.Equal("Spring Tire Rebate", page.Selected("ddlPromotion"))
        ' The text box is parsed with the invariant culture and compared as a date, which matches
        ' because PurchaseDate carries no time of day.
        Assert.Equal(PurchaseDate, Date.Parse(page.TextBox("txtPurchaseDate"), Globalization.CultureInfo.InvariantCulture))
        Assert.Equal("INV-100", page.TextBox("txtInvoiceNum"))
        Assert.Equal({"OH", "Columbus", "Tire Town"}, {page.Selected("ddlDealerState"), page.Selected("ddlCity"), page.Selected("ddlDealerName")})
        Assert.Contains("value=""2"" checked=""checked""", page.Html)
        Assert.Equal({"Pathfinder AT", "245/70R16"}, {page.Selected("ddlTireModel"), page.Selected("ddlTireSize")})
        Assert.Equal({"2024", "Ford", "F-150"}, {page.Selected("ddlYear"), page.Selected("ddlCarMake"), page.Selected("ddlCarModel")})
    End Sub

    <Fact>
    Public Sub Next_WithTheSoccerPromotion_PassesItsChoicesToStep3_AndOnlyThatPromotionShowsThemAgain()
        Dim page = Browser.SignedIn("socceruser")
        page.PostBack("ddlPromotion", "ddlPromotion=2")
        page.PostBack("ddlDealerState", "ddlDealerState=OH")
        page.PostBack("ddlCity", "ddlCity=Dayton", "txtPurchaseDate=" & PurchaseDate.ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture))
        page.PostBack("ddlDealerName", "ddlDealerName=Quick Tire")
        page.PostBack("ddlTireBrand", "ddlTireBrand=2")
        page.PostBack("ddlTireModel", "ddlTireModel=Trail Grip Sport")
        page.PostBack("ddlYear", "ddlYear=2025")
        page.PostBack("ddlCarMake", "ddlCarMake=2")
        ' Size 5, car model 11, league 2 and rebate code GOAL42 are posted with Next, along with
        ' the choices made above.
        Dim response = page.PostBack("", "btnNext=Next", "ddlTireSize=5", "ddlCarModel=11", "txtInvoiceNum=S-1", "ddlSoccerLeague=2", "txtRebateCode=GOAL42")
        ' rbc carries the rebate code, slid the league value 2 and tbid the brand value 2, so the
        ' step 3 URL holds the soccer promotion's extra choices.
        Assert.EndsWith("/step3.aspx?scr=1&rbc=GOAL42&slid=2&tbid=2", response.Headers.Location.OriginalString)

        page = Browser.SignedIn("socceruser")
        ' Brand 2 reads back as Trailstar and size 5 as 275/55R20.
        Assert.Equal({"Trailstar", "Trail Grip Sport", "275/55R20"}, {page.Selected("ddlTireBrand"), page.Selected("ddlTireModel"), page.Selected("ddlTireSize")})
        Assert.Equal("Valley Soccer Club", page.Selected("ddlSoccerLeague"))
        Assert.Equal("GOAL42", page.TextBox("txtRebateCode"))

        ' The cart belongs to the soccer promotion: choosing the other one leaves its lists alone,
        ' and choosing the soccer one again shows the cart over its freshly bound lists.
        page.PostBack("ddlPromotion", "ddlPromotion=1")
        ' Promotion 1 is selected, but its dealer state stays on the placeholder because the saved
        ' cart is not applied to it.
        Assert.Equal({"Spring Tire Rebate", "*Dealer State"}, {page.Selected("ddlPromotion"), page.Selected("ddlDealerState")})
        page.PostBack("ddlPromotion", "ddlPromotion=2")
        ' Back on promotion 2, the cart's dealer state and tire model are selected again over the
        ' rebound lists.
        Assert.Equal({"OH", "Trail Grip Sport"}, {page.Selected("ddlDealerState"), page.Selected("ddlTireModel")})
    End Sub

    <Fact>
    Public Sub Next_WhenTheDatabaseRefusesTheSave_ShowsSavePageData_AndMailsTheError()
        ' A cart needs a known user; this name is signed in but has no row in Users.
        Dim page = Browser.SignedIn("stranger")
        EnterSpringRebateChoices(page)
        page.PostBack("", "btnNext=Next", "rblDealerLocation=2", "ddlTireSize=2", "ddlCarModel=3", "txtInvoiceNum=INV-300")
        ' Instead of a redirect, the refused save leaves the user on the page with the Save Page
        ' Data popup.
        Assert.Contains(">Save Page Data<", page.Html)

        ' The environment variable names the file the test reads the mail from; if it is unset,
        ' File.ReadAllText receives Nothing and throws.
        Dim mailLog = Environment.GetEnvironmentVariable("STEP2_MAIL_LOG")
        Dim mail = ""
        ' The file is read up to 50 times, 100 ms apart, about five seconds, so mail that lands
        ' after the response still counts; if the line never appears, the last text read goes to
        ' the assertion and fails it.
        For attempt = 1 To 50
            mail = IO.File.ReadAllText(mailLog)
            If mail.Contains("User: stranger") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' The mail must carry the user name followed by the exception raised when the stored
        ' procedure returned -1.
        Assert.Matches("User: stranger\s+System.Exception: Stored procedure returned -1.", mail)
    End Sub

    <Fact>
    Public Sub Back_GoesToStep1Cont()
        Dim page = Browser.SignedIn()
        ' Back needs no choices: the empty event target with btnBack=Back posts the button
        ' straight from the first load.
        Dim response = page.PostBack("", "btnBack=Back")
        Assert.Equal("/mobile/Obsalia/step1cont.aspx", response.Headers.Location.OriginalString)
    End Sub

End Class
