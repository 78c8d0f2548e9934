' Runs the second step of a signed-in user's submission: the user picks a promotion, purchase
' date, dealer, invoice, tire and vehicle, and the page saves them and moves on to step3.aspx. The
' page is the view for two presenters created in Init. It calls presenter methods, and the
' presenters answer by assigning the write-only view properties; the list setters among them each
' rebind one control. Selections cascade: promotion loads dealer states, vehicle years and tire
' models; state loads cities; city loads dealer names; dealer name loads locations; tire model
' loads sizes; year loads makes; make loads models. User, cart, identifier and promotion IDs sit
' in ViewState to survive postbacks, and on Next the cart and promotion go into the user profile,
' which later first visits use to restore saved selections.
Imports System.Text
Imports System.Web.UI.WebControls

''' <summary>
''' Page Class for Tire Information Page
''' </summary>
Public Class mobile_Obsalia_user_step2
    Inherits MinoLix.Web.UI.BasePage
    Implements MinoLix.Web.Views.IMembershipView, MinoLix.Web.Views.IStep2View

    ''' <summary>
    ''' Most DropDownLists below come with a RequiredFieldValidator and a ValidatorCalloutExtender
    ''' that shows its message. The HtmlTableRow fields are whole rows that the promotion handlers
    ''' show or hide together.
    ''' </summary>
    Protected WithEvents ddlPromotion As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rfvPromotion As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vcePromotion As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents txtPurchaseDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents rfvPurchaseDate As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vcePurchaseDate As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents btnCalander As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents tbwPurchaseDate As Global.AjaxControlToolkit.TextBoxWatermarkExtender
    Protected WithEvents cePurchaseDate As Global.AjaxControlToolkit.CalendarExtender
    Protected WithEvents ddlDealerState As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rfvDealerState As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceDealerState As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents ddlCity As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rfvCity As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceCity As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents ddlDealerName As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rfvDealerName As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceDealerName As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents rblDealerLocation As Global.System.Web.UI.WebControls.RadioButtonList
    ''' <summary>
    ''' Row around the dealer location list. DealerLocations reveals it by clearing its display
    ''' style, and hides it again when the only location is an entry starting with "other".
    ''' </summary>
    Protected WithEvents trDealerLocation As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents txtInvoiceNum As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tbwInvoiceNumber As Global.AjaxControlToolkit.TextBoxWatermarkExtender
    Protected WithEvents rfvInvoiceNumber As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceInvoiceNumber As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents ddlSoccerLeague As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents trSoccerLeague As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents txtRebateCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tbwRebateCode As Global.AjaxControlToolkit.TextBoxWatermarkExtender
    Protected WithEvents trRebateHelp As Global.System.Web.UI.HtmlControls.HtmlTableRow
    ''' <summary>
    ''' Shown and hidden together with the soccer league, rebate code and brand rows in both
    ''' LoadPageData and the promotion handler.
    ''' </summary>
    Protected WithEvents tblSoccer As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents trRebateCode As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents ddlTireBrand As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rfvTireBrand As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceTireBrand As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents trTireBrand As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents ddlTireModel As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rfvTireModel As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceTireModel As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents trTireModel As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents ddlTireSize As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rfvTireSize As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceTireSize As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents ddlYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rfvYear As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceYear As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents ddlCarMake As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rfvCarMake As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceCarMake As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents ddlCarModel As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rfvCarModel As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceCarModel As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents btnBack As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnNext As Global.System.Web.UI.WebControls.Button
    Protected WithEvents upStep2 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents uprStep2 As Global.System.Web.UI.UpdateProgress
    ''' <summary>
    ''' Every error this page reports (validation, failed save, bad purchase date) appears here as
    ''' an OK dialog with a critical icon.
    ''' </summary>
    Protected WithEvents ModalPopup As Global.GenericPopupMobile

#Region "IMembershipView"
    ''' <summary>
    ''' Created in Init with this page as its view. Load and LoadPageData ask it for the signed-in
    ''' user's information.
    ''' </summary>
    Private membershipPresenter As MinoLix.Web.Presenters.MembershipPresenter
    Public WriteOnly Property IsExistingUser() As Boolean Implements MinoLix.Web.Views.IMembershipView.IsExistingUser
        Set(value As Boolean)
            Me._isExistingUser = value
        End Set
    End Property

    Private _isExistingUser As Boolean
    Public WriteOnly Property LoginUserInformation() As MinoLix.Web.BusinessObjects.UserInformation Implements MinoLix.Web.Views.IMembershipView.LoginUserInformation
        Set(value As MinoLix.Web.BusinessObjects.UserInformation)
            ' A Nothing value is ignored, so any UserID already held in ViewState stays in place.
            If value IsNot Nothing Then
                Me.UserID = value.UserID
            End If
        End Set
    End Property
    Public WriteOnly Property LoginResult() As MinoLix.Web.BusinessObjects.UserLogin Implements MinoLix.Web.Views.IMembershipView.LoginResult
        Set(value As MinoLix.Web.BusinessObjects.UserLogin)

        End Set
    End Property
    Private _userID As String
    ''' <summary>
    ''' I obtain the user ID from ViewState instead of the Session State in order to make the 
    ''' User ID non-changeable.
    ''' </summary>
    Public Property UserID() As String
        Get
            ' In Visual Basic a Nothing string also equals "", so both an unset field and an empty
            ' ID fall through to ViewState. The field only caches the value for the rest of this
            ' request, while ViewState carries it across postbacks.
            If _userID = "" Then
                _userID = ViewState("UserID")
            End If
            Return _userID
        End Get
        Set(ByVal value As String)
            Me._userID = value
            ViewState("UserID") = value
        End Set
    End Property
    Private _cartID As Integer

#Region "Properties"
    ''' <summary> 
    ''' Cart id of the logged in purchaser.  
    ''' If the id is not set it will be retrieved from ViewState.
    ''' </summary>
    Public Shadows Property CartID() As Integer
        Get
            ' Comparing an Integer with Nothing tests for 0, so a stored cart ID of 0 looks the
            ' same as an unset one and is re-read on every get. A missing ViewState entry converts
            ' to 0.
            If Me._cartID = Nothing Then
                Me._cartID = ViewState("CartID")
            End If

            Return Me._cartID
        End Get
        Set(ByVal value As Integer)
            Me._cartID = value
            ViewState("CartID") = value
        End Set
    End Property
    Private _uniqueIdentifierID As Integer
    Public Property UniqueIdentifierID() As Integer
        Get
            ' Same 0-means-unset rule as CartID. The value comes from the LoginUserUID setter and
            ' ends up in the saved record as IdentifierID.
            If Me._uniqueIdentifierID = Nothing Then
                Me._uniqueIdentifierID = ViewState("UniqueIdentifierID")
            End If

            Return Me._uniqueIdentifierID
        End Get
        Set(ByVal value As Integer)
            Me._uniqueIdentifierID = value
            ViewState("UniqueIdentifierID") = value
        End Set
    End Property
    Private _promotionID As Integer
    Public Property PromotionID() As Integer
        Get
            ' Recomputed on every get rather than cached: start at 0, take the ViewState value if
            ' one was saved, then let a real promotion choice in the list override it. Example:
            ' ViewState holds 7 and the user has picked an item with value 9, so 9 is returned;
            ' with the placeholder at index 0 selected, 7 is returned.
            Me._promotionID = Nothing
            If Me.ViewState("PromotionID") IsNot Nothing Then
                Me._promotionID = CInt(Me.ViewState("PromotionID"))
            End If
            If Me.ddlPromotion.SelectedItem IsNot Nothing AndAlso Me.ddlPromotion.SelectedIndex > 0 Then
                Me._promotionID = Me.ddlPromotion.SelectedValue
            End If
            Return Me._promotionID
        End Get
        Set(ByVal value As Integer)
            Me._promotionID = value
            ' Setting only writes ViewState and does not move the list selection, which is why
            ' DisplaySavedSelections also sets ddlPromotion.SelectedValue.
            Me.ViewState("PromotionID") = value
        End Set
    End Property
#End Region
#End Region

#Region "Page Property Accessors"
    Protected ReadOnly Property Profile() As ProfileCommon
        Get
            ' Typed access to the ASP.NET profile. btnNext_Click writes CartID, PromotionID and
            ' SubmissionID here, and LoadPageData and the promotion handler read CartID back.
            Return DirectCast(Context.Profile, ProfileCommon)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As System.Web.HttpApplication
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Starts at -1 on every request, because each request gets a new page instance, and changes
    ''' only through the SaveCartID setter. btnNext_Click treats a value still at -1 after
    ''' SavePageData as a failed save.
    ''' </summary>
    Private _saveCartID As Integer = -1

#Region "Page Event Handlers"
    ''' <summary>
    ''' Both presenters are built in Init so they exist before Load and before the control event
    ''' handlers, all of which call them.
    ''' </summary>
    Protected Sub User_Step2_Init(sender As Object, e As EventArgs) Handles Me.Init
        'Active this Presenter class for only this view-page
        Me.membershipPresenter = New MinoLix.Web.Presenters.MembershipPresenter(Me)
        Me.step2Presenter = New MinoLix.Web.Presenters.Step2Presenter(Me)
    End Sub
    Protected Sub User_Step2_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The configured site name is URL-decoded before the fixed suffix is appended, so the
        ' setting may be stored in encoded form.
        Page.Title = Server.UrlDecode(Configuration.ConfigurationManager.AppSettings("WebSiteName")) & "Vehicle and Tire Info"
        If Request.IsAuthenticated Then

            ' The adr query value is acted on only when present: "1" stores "True" in
            ' Session("useroverridden") and any other value stores "False". Without the parameter
            ' the session value is left as it was.
            If Not String.IsNullOrEmpty(Request.QueryString("adr")) Then
                Session("useroverridden") = If(Request.QueryString("adr") = "1", "True", "False")
            End If

            ' Lists are bound only on the first request. On postbacks the cascade handlers rebuild
            ' just the lists that depend on the changed selection.
            If Not Page.IsPostBack Then
                Me.LoadPageData()

                Dim userLogin = New MinoLix.Web.BusinessObjects.UserLogin
                userLogin.LoginName = Page.User.Identity.Name
                userLogin.LoginStatus = MinoLix.Web.BusinessObjects.UserLogin.Status.VerifiedUser

                ' The membership lookup runs before GetUniqueIdentifierID because the latter is
                ' passed Me.UserID. On a first request that is empty until a UserInformation is
                ' assigned through LoginUserInformation.
                Me.membershipPresenter.GetExistingUserInformation(userLogin)
                Me.step2Presenter.GetUniqueIdentifierID(Me.UserID)
            End If
        Else
            ' Redirect with endResponse False does not stop the thread, so CompleteRequest is
            ' called to skip the rest of the pipeline. The remainder of this Load handler,
            ' including the CSS lines below, still runs.
            Web.HttpContext.Current.Response.Redirect("/mobile/Obsalia/Login.aspx", False)
            Web.HttpContext.Current.ApplicationInstance.CompleteRequest()
        End If

        ' Runs during Load on every request, and Load comes before the SelectedIndexChanged
        ' handlers. A list emptied by a cascade handler later in the same postback therefore keeps
        ' the class computed here. Index 0 holds the placeholder after each list setter, so
        ' anything above it counts as a real choice.
        ddlPromotion.CssClass = IIf(ddlPromotion.SelectedIndex > 0, "baseControl selectedCSS", "baseControl requiredCSS")
        ddlDealerState.CssClass = IIf(ddlDealerState.SelectedIndex > 0, "baseControl selectedCSS", "baseControl requiredCSS")
        ddlCity.CssClass = IIf(ddlCity.SelectedIndex > 0, "baseControl selectedCSS", "baseControl requiredCSS")
        ddlDealerName.CssClass = IIf(ddlDealerName.SelectedIndex > 0, "baseControl selectedCSS", "baseControl requiredCSS")
        ddlSoccerLeague.CssClass = IIf(ddlSoccerLeague.SelectedIndex > 0, "baseControl selectedCSS", "baseControl requiredCSS")
        ddlTireBrand.CssClass = IIf(ddlTireBrand.SelectedIndex > 0, "baseControl selectedCSS", "baseControl requiredCSS")
        ddlTireModel.CssClass = IIf(ddlTireModel.SelectedIndex > 0, "baseControl selectedCSS", "baseControl requiredCSS")
        ddlTireSize.CssClass = IIf(ddlTireSize.SelectedIndex > 0, "baseControl selectedCSS", "baseControl requiredCSS")
        ddlYear.CssClass = IIf(ddlYear.SelectedIndex > 0, "baseControl selectedCSS", "baseControl requiredCSS")
        ddlCarMake.CssClass = IIf(ddlCarMake.SelectedIndex > 0, "baseControl selectedCSS", "baseControl requiredCSS")
        ddlCarModel.CssClass = IIf(ddlCarModel.SelectedIndex > 0, "baseControl selectedCSS", "baseControl requiredCSS")

    End Sub
    Protected Sub btnBack_Click(sender As Object, e As EventArgs)
        ' Response.Redirect with one argument ends the response at once, so nothing placed after
        ' it would run.
        Response.Redirect("../step1cont.aspx")
    End Sub
    Protected Sub btnNext_Click(sender As Object, e As EventArgs)
        'Save the page data.  The data will be used in the final step of the submission.
        If Me.ValidatePageData Then
            Me.SavePageData()

            ' The failure is both mailed through SendErrorEmail and shown to the user. The profile
            ' is left untouched and no redirect happens, so the user stays on this step.
            If Me._saveCartID = -1 Then
                'Show error message.  Do not allow them to continue.
                Dim excp As New Exception("Stored procedure returned -1.")
                Diagnostics.CurrentContext.SendErrorEmail(excp)

                ModalPopup.ShowPopup(GenericPopupMobile.PopUpButton.OK, GenericPopupMobile.PopUpIcon.Critical, "Save Page Data", "An error occurred while attempting to save the page data.", String.Empty, String.Empty)
            Else

                '' Save this data into the profile
                profile.CartID = Me._saveCartID
                ' The profile keeps the promotion exactly as chosen in the list and resets
                ' SubmissionID to 0. Save runs before the redirect so these values persist for
                ' step3.aspx and later visits.
                profile.PromotionID = Me.ddlPromotion.SelectedValue
                profile.SubmissionID = 0
                profile.Save()

                ' A promotion whose text contains both tested words (compared in lower case) sends
                ' the rebate code, league and brand on to step3.aspx in the query string. Only the
                ' rebate code, the one free-text value, is URL-encoded.
                If Me.ddlPromotion.SelectedItem.Text.ToLower.Contains("obsalia") AndAlso Me.ddlPromotion.SelectedItem.Text.ToLower().Contains("soccer") Then
                    ' Example: rebate code "AB 12", league value 4 and brand value 2 give
                    ' step3.aspx?scr=1&rbc=AB+12&slid=4&tbid=2.
                    Me.Response.Redirect("step3.aspx?scr=1&rbc=" & Server.UrlEncode(Me.txtRebateCode.Text.Trim()) & "&slid=" & Me.ddlSoccerLeague.SelectedValue & "&tbid=" & Me.ddlTireBrand.SelectedValue)
                    Web.HttpContext.Current.ApplicationInstance.CompleteRequest()
                Else
                    Me.Response.Redirect("step3.aspx")
                    Web.HttpContext.Current.ApplicationInstance.CompleteRequest()
                End If
            End If
        End If
    End Sub
    'DropDowns requiring additional field population
    Protected Sub ddlDealerState_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlDealerState.SelectedIndexChanged
        ' Changing the state invalidates everything below it, so the city, dealer name and
        ' location choices are cleared before new cities are requested. Picking the placeholder
        ' leaves all three empty.
        Me.ddlCity.Items.Clear()
        Me.ddlDealerName.Items.Clear()
        Me.rblDealerLocation.Items.Clear()

        If Me.ddlDealerState.SelectedIndex > 0 Then
            'Load cities in the state selected above
            Me.LoadDealerCities()
        End If
    End Sub
    Protected Sub ddlCity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlCity.SelectedIndexChanged
        Me.ddlDealerName.Items.Clear()
        Me.rblDealerLocation.Items.Clear()

        ' Dealer names also depend on the purchase date, which LoadDealerNames checks before
        ' calling the presenter.
        If Me.ddlCity.SelectedIndex > 0 Then
            'Load dealer who sponsored the Promotion and has location in the selected city.
            Me.LoadDealerNames()
        End If
    End Sub
    Protected Sub ddlDealerName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlDealerName.SelectedIndexChanged
        Me.rblDealerLocation.Items.Clear()

        If Me.ddlDealerName.SelectedIndex > 0 Then
            'Load the locations of the selected dealer in the selected city.
            Me.LoadDealerLocations()
        End If
    End Sub
    Protected Sub ddlTireModel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlTireModel.SelectedIndexChanged
        ' Sizes depend only on the selected model within the current promotion, so the old sizes
        ' are dropped first.
        Me.ddlTireSize.Items.Clear()

        If Me.ddlTireModel.SelectedIndex > 0 Then
            'Load tire sizes based on the tire model chosen
            Me.LoadTireSizes()
        End If
    End Sub
    Protected Sub ddlYear_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlYear.SelectedIndexChanged
        ' The year drives both lower vehicle lists, so make and model are cleared. TryParse keeps
        ' the placeholder or any non-numeric value from reaching LoadVehicleMakeData.
        Me.ddlCarMake.Items.Clear()
        Me.ddlCarModel.Items.Clear()

        Dim yearID As Integer
        If Me.ddlYear.SelectedIndex > 0 AndAlso Integer.TryParse(Me.ddlYear.SelectedValue, yearID) Then
            Me.LoadVehicleMakeData(yearID)
        End If

    End Sub
    Protected Sub ddlCarMake_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlCarMake.SelectedIndexChanged
        Me.ddlCarModel.Items.Clear()

        Dim makeID As Integer
        If Me.ddlCarMake.SelectedIndex > 0 AndAlso Integer.TryParse(Me.ddlCarMake.SelectedValue, makeID) Then
            ' The year is read with Integer.Parse, so this relies on a numeric year still being
            ' selected in ddlYear.
            Me.LoadVehicleModelData(Me.PromotionID, makeID, Integer.Parse(ddlYear.SelectedValue))
        End If
    End Sub
    'Event Handler for ddlPromotion_OnSelectedIndexChanged, loads the Step2 data
    Protected Sub ddlPromotion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlPromotion.SelectedIndexChanged
        ' Passing a property ByRef makes Visual Basic copy the result back through the setter, so
        ' the parsed ID is written to ViewState. Choosing the placeholder fails the parse and
        ' stores 0.
        Integer.TryParse(Me.ddlPromotion.SelectedValue, Me.PromotionID)
        Me.step2Presenter.GetDealerStates(Me.PromotionID)
        Me.step2Presenter.GetVehicleYears(Me.PromotionID)

        ' This skin check needs both words in the promotion text. LoadPageData tests for "soccer"
        ' alone.
        If Me.ddlPromotion.SelectedItem.Text.ToLower.Contains("obsalia") AndAlso Me.ddlPromotion.SelectedItem.Text.ToLower().Contains("soccer") Then

            Me.step2Presenter.GetSoccerLeagues(Me.PromotionID)
            Me.step2Presenter.GetDealerBrands()
            Me.step2Presenter.GetTireModels(Me.PromotionID)

            ' Both the display style and Visible are set. Visible decides whether the row is
            ' rendered at all, and the inline style decides whether a rendered row is shown.
            Me.trSoccerLeague.Style("display") = String.Empty
            Me.trRebateCode.Style("display") = String.Empty
            Me.trTireBrand.Style("display") = String.Empty
            Me.trSoccerLeague.Visible = True
            Me.ddlSoccerLeague.Visible = True
            Me.tblSoccer.Visible = True
            Me.trRebateCode.Visible = True
            Me.txtRebateCode.Visible = True
            Me.trTireBrand.Visible = True

        Else
            Me.trSoccerLeague.Style("display") = "none"
            Me.trRebateCode.Style("display") = "none"
            Me.trTireBrand.Style("display") = "none"
            Me.trSoccerLeague.Visible = False
            Me.ddlSoccerLeague.Visible = False
            Me.tblSoccer.Visible = False
            Me.trRebateCode.Visible = False
            Me.txtRebateCode.Visible = False
            Me.trTireBrand.Visible = False

            ' Other promotions get the tire model list for the promotion without a brand filter.
            Me.step2Presenter.GetTireModels(Me.PromotionID)

        End If

        ' Saved selections are reloaded only when the profile already holds a cart and a real
        ' promotion is chosen, after the lists above are bound so that they keep the saved choices.
        If Me.Profile.CartID > 0 AndAlso Me.PromotionID > 0 Then
            Me.step2Presenter.LoadSavedData(Me.PromotionID, Me.Profile.CartID)
        End If

    End Sub
    Protected Sub ddlTireBrand_SelectedIndexChanged(sender As Object, e As EventArgs)

        ' Filters the tire models by the brand's display text, not by its value.
        Me.step2Presenter.GetTireModels(Me.PromotionID, MinoLix.Web.BusinessObjects.GenericListItem.ListType.Brand, Me.ddlTireBrand.SelectedItem.Text)

    End Sub
#End Region

#Region "DropDown Data Loading"
    'Presenter class.  Instantiated in the page's Init event
    Private step2Presenter As MinoLix.Web.Presenters.Step2Presenter
    ''' <summary>
    ''' Presenter callback. It rebinds the city list from GenericListItem Value/Text pairs and puts
    ''' an empty-valued placeholder first, selected, so SelectedIndex &gt; 0 checks and a required
    ''' validator with the default empty InitialValue both treat it as no choice.
    ''' </summary>
    Public WriteOnly Property DealerCities() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements MinoLix.Web.Views.IStep2View.DealerCities
        Set(value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))
            Me.ddlCity.Items.Clear()

            Me.ddlCity.DataSource = value
            Me.ddlCity.DataValueField = "Value"
            Me.ddlCity.DataTextField = "Text"
            Me.ddlCity.DataBind()

            Me.ddlCity.Items.Insert(0, New ListItem("*Dealer City", String.Empty))
            Me.ddlCity.SelectedIndex = 0
        End Set
    End Property
    Public WriteOnly Property DealerLocations() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.Dealer) Implements MinoLix.Web.Views.IStep2View.DealerLocations
        Set(value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.Dealer))
            ' Bound to DealerID and DealerDisplay with no placeholder, so nothing is selected
            ' until the user picks a location, except in the single-location case below.
            Me.rblDealerLocation.Items.Clear()

            Me.rblDealerLocation.DataSource = value
            Me.rblDealerLocation.DataValueField = "DealerID"
            Me.rblDealerLocation.DataTextField = "DealerDisplay"
            Me.rblDealerLocation.DataBind()
            Me.rblDealerLocation.Visible = True

            ' The row is unhidden only when there is at least one location. An empty list leaves
            ' the row's display style as it was.
            If value.Count > 0 Then
                Me.trDealerLocation.Style("display") = String.Empty
            End If

            ' A single location is selected automatically so validation passes. When that entry's
            ' text starts with "other" in any case, the list and row are also hidden, yet the
            ' selection stays and SavePageData still reads its DealerID.
            If value.Count = 1 Then
                Me.rblDealerLocation.Items(0).Selected = True
                If Me.rblDealerLocation.Items(0).Text.ToLower().StartsWith("other") Then
                    Me.rblDealerLocation.Visible = False
                    Me.trDealerLocation.Style("display") = "none"
                End If
            End If

        End Set
    End Property
    ''' <summary>
    ''' Same binding pattern as the city list. The placeholder's empty value is what
    ''' ddlDealerName_SelectedIndexChanged checks through SelectedIndex &gt; 0 before loading
    ''' locations.
    ''' </summary>
    Public WriteOnly Property DealerNames() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements MinoLix.Web.Views.IStep2View.DealerNames
        Set(value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))
            Me.ddlDealerName.Items.Clear()

            Me.ddlDealerName.DataSource = value
            Me.ddlDealerName.DataValueField = "Value"
            Me.ddlDealerName.DataTextField = "Text"
            Me.ddlDealerName.DataBind()

            Me.ddlDealerName.Items.Insert(0, New ListItem("*Dealer Name", String.Empty))
            Me.ddlDealerName.SelectedIndex = 0
        End Set
    End Property
    Public WriteOnly Property DealerStates() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements MinoLix.Web.Views.IStep2View.DealerStates
        Set(value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))
            Me.ddlDealerState.Items.Clear()

            Me.ddlDealerState.DataSource = value
            Me.ddlDealerState.DataValueField = "Value"
            Me.ddlDealerState.DataTextField = "Text"
            Me.ddlDealerState.DataBind()

            Me.ddlDealerState.Items.Insert(0, New ListItem("*Dealer State", String.Empty))
            Me.ddlDealerState.SelectedIndex = 0
        End Set
    End Property
    ''' <summary>
    ''' The identifier returned for the user is kept in ViewState through UniqueIdentifierID and
    ''' later copied into the saved record.
    ''' </summary>
    Public WriteOnly Property LoginUserUID() As Integer Implements MinoLix.Web.Views.IStep2View.LoginUserUID
        Set(value As Integer)
            Me.UniqueIdentifierID = value
        End Set
    End Property
    Public WriteOnly Property SaveCartID() As Integer Implements MinoLix.Web.Views.IStep2View.SaveCartID
        Set(value As Integer)
            Me._saveCartID = value
        End Set
    End Property
    Public WriteOnly Property SavedData As MinoLix.Web.BusinessObjects.Step2Values Implements MinoLix.Web.Views.IStep2View.SavedData
        Set(value As MinoLix.Web.BusinessObjects.Step2Values)
            ' Saved data is applied only when it names both a cart and a dealer. Anything else
            ' leaves the freshly bound lists on their placeholders.
            If value.CartID > 0 AndAlso value.DealerID > 0 Then
                Me.DisplaySavedSelections(value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Promotion objects are bound by their Value and Text properties. Resetting to the
    ''' empty-valued placeholder makes PromotionID fall back to ViewState until a real promotion is
    ''' picked.
    ''' </summary>
    Public WriteOnly Property Promotions() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.Promotion) Implements MinoLix.Web.Views.IStep2View.Promotions
        Set(value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.Promotion))
            Me.ddlPromotion.Items.Clear()

            Me.ddlPromotion.DataSource = value
            Me.ddlPromotion.DataValueField = "Value"
            Me.ddlPromotion.DataTextField = "Text"
            Me.ddlPromotion.DataBind()

            Me.ddlPromotion.Items.Insert(0, New ListItem("*Choose Your Promotion", String.Empty))
            Me.ddlPromotion.SelectedIndex = 0

        End Set
    End Property
    Public WriteOnly Property TireModels() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements MinoLix.Web.Views.IStep2View.TireModels
        Set(value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))
            Me.ddlTireModel.Items.Clear()

            Me.ddlTireModel.DataSource = value
            Me.ddlTireModel.DataValueField = "Value"
            Me.ddlTireModel.DataTextField = "Text"
            Me.ddlTireModel.DataBind()

            Me.ddlTireModel.Items.Insert(0, New ListItem("*Tire Model Purchased", String.Empty))
            Me.ddlTireModel.SelectedIndex = 0
        End Set
    End Property
    Public WriteOnly Property TireSizes() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements MinoLix.Web.Views.IStep2View.TireSizes
        Set(value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))
            Me.ddlTireSize.Items.Clear()

            Me.ddlTireSize.DataSource = value
            Me.ddlTireSize.DataValueField = "Value"
            Me.ddlTireSize.DataTextField = "Text"
            Me.ddlTireSize.DataBind()

            Me.ddlTireSize.Items.Insert(0, New ListItem("*Tire Size Purchased", String.Empty))
            Me.ddlTireSize.SelectedIndex = 0

        End Set
    End Property

    ''' <summary>
    ''' The make list is rebuilt from scratch each time. The model list is cleared separately by the
    ''' year and make handlers.
    ''' </summary>
    Public WriteOnly Property VehicleMakes() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements MinoLix.Web.Views.IStep2View.VehicleMakes
        Set(value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))
            Me.ddlCarMake.Items.Clear()

            Me.ddlCarMake.DataSource = value
            Me.ddlCarMake.DataValueField = "Value"
            Me.ddlCarMake.DataTextField = "Text"
            Me.ddlCarMake.DataBind()

            Me.ddlCarMake.Items.Insert(0, New ListItem("*Make of Car(e.g. Ford)", String.Empty))
            Me.ddlCarMake.SelectedIndex = 0
        End Set
    End Property
    Public WriteOnly Property VehicleModels() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements MinoLix.Web.Views.IStep2View.VehicleModels
        Set(value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))
            Me.ddlCarModel.Items.Clear()

            Me.ddlCarModel.DataSource = value
            Me.ddlCarModel.DataValueField = "Value"
            Me.ddlCarModel.DataTextField = "Text"
            Me.ddlCarModel.DataBind()

            Me.ddlCarModel.Items.Insert(0, New ListItem("*Model of Car", String.Empty))
            Me.ddlCarModel.SelectedIndex = 0

        End Set
    End Property
    Public WriteOnly Property VehicleYears() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements MinoLix.Web.Views.IStep2View.VehicleYears
        Set(value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))
            Me.ddlYear.Items.Clear()

            Me.ddlYear.DataSource = value
            Me.ddlYear.DataValueField = "Value"
            Me.ddlYear.DataTextField = "Text"
            Me.ddlYear.DataBind()

            Me.ddlYear.Items.Insert(0, New ListItem("*Year of Car", String.Empty))
            Me.ddlYear.SelectedIndex = 0
        End Set
    End Property
    Public WriteOnly Property SoccerLeagues() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements MinoLix.Web.Views.IStep2View.SoccerLeagues
        Set(value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))
            Me.ddlSoccerLeague.Items.Clear()

            Me.ddlSoccerLeague.DataSource = value
            Me.ddlSoccerLeague.DataValueField = "Value"
            Me.ddlSoccerLeague.DataTextField = "Text"
            Me.ddlSoccerLeague.DataBind()

            ' The league and brand placeholders use "-1" instead of an empty value. SavePageData
            ' relies on that marker to skip the league and to fall back to brand ID 1.
            Me.ddlSoccerLeague.Items.Insert(0, New ListItem("Soccer League", "-1"))


            ' This setter makes the list visible, so callers that want it hidden must set Visible
            ' after calling the presenter, as LoadPageData does.
            Me.ddlSoccerLeague.Visible = True

        End Set
    End Property
    Public WriteOnly Property DealerBrands() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements MinoLix.Web.Views.IStep2View.DealerBrands
        Set(value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))
            Me.ddlTireBrand.Items.Clear()

            Me.ddlTireBrand.DataSource = value
            Me.ddlTireBrand.DataValueField = "Value"
            Me.ddlTireBrand.DataTextField = "Text"
            Me.ddlTireBrand.DataBind()

            Me.ddlTireBrand.Items.Insert(0, New ListItem("*Tire Brand", "-1"))
            Me.ddlTireBrand.SelectedIndex = 0

            ' Like the league list, the brand list is made visible on every bind, whatever
            ' promotion is selected.
            Me.ddlTireBrand.Visible = True


        End Set
    End Property
    Public WriteOnly Property TireModel As String Implements MinoLix.Web.Views.IStep2View.TireModel
        Set(value As String)
            Me.ddlTireSize.DataSource = value
            Me.ddlTireModel.DataBind()
        End Set
    End Property
#End Region

#Region "Local Interface Methods"
    'Return true if successful, false otherwise.
    ''' <summary>
    ''' Validates the user input fields for any data entry errors.
    ''' The number of errors, if any, is incremented as they are discovered.
    ''' Error messages associated with each error are appended to the error message 
    ''' string at the point of discovery.
    ''' Total number of errors and error messages are displayed to the user 
    ''' when user clicks the Next button.
    ''' </summary>
    ''' <returns>True if all validations pass, False otherwise.</returns>
    Protected Function ValidatePageData() As Boolean

        ' Only the purchase date and the dealer location are checked in this method. Errors are
        ' counted so the popup can report how many there are.
        Dim errorCount As Integer = 0

        Dim purchaseDate As Date

        ' The builder starts with the text that follows the count, and the count is prefixed when
        ' the popup is shown. With two problems the message begins "2 error(s) found.".
        Dim errorBuilder As New StringBuilder(" error(s) found.<br />Please correct the following item(s) and try again:<br /><hr />")

        'Required:
        If String.IsNullOrEmpty(Me.txtPurchaseDate.Text) Then
            errorBuilder.Append("'Date of purchase'").Append(" is a required entry.<br />")
            errorCount += 1

        ElseIf Date.TryParseExact(Me.txtPurchaseDate.Text, "M/d/yyyy", Nothing, Globalization.DateTimeStyles.None, purchaseDate) Then
            'Purchase date validations:
            'Cannot be in the future.
            If Date.Compare(purchaseDate, Date.Today) > 0 Then
                ' Dates reaching here matched M/d/yyyy exactly, with '/' taken as the current
                ' culture's date separator because no provider is given. Both sides are midnight
                ' dates, so a purchase made today passes.
                errorBuilder.Append("'Date of purchase' cannot be in the future.")
                errorCount += 1
            End If

            'Cannot be older than one year
            If Date.Compare(purchaseDate, Date.Today.AddYears(-1)) < 0 Then
                ' The boundary itself passes: a date exactly one year before today compares equal,
                ' and only strictly earlier dates are rejected.
                errorBuilder.Append("'Date of purchase' cannot be more than one year old.")
                errorCount += 1
            End If

        Else
            'Not a valid date.
            errorBuilder.Append("'Date of purchase'").Append(" is not a valid date. Valid format is MM/DD/YYYY.<br />")
            errorCount += 1
        End If

        ' With no location selected, a list of at most one entry means the dealer was never
        ' reached down the cascade, while more entries mean the user still has to choose among
        ' them. Either case adds one error.
        If Me.rblDealerLocation.SelectedIndex = -1 Then
            If Me.rblDealerLocation.Items.Count <= 1 Then
                errorBuilder.Append("'Dealer'").Append(" is a required selection.<br />")
            Else
                errorBuilder.Append("There are multiple locations for this dealer. Please choose the location of the dealer where your tire purchase was made.")
            End If
            errorCount += 1
        End If


        'If errorCount is > 0, display the error message to the user and return false.
        'Otherwise, return true so that the calling function can save the data.
        Dim retValue As Boolean


        If errorCount > 0 Then
            ModalPopup.ShowPopup(GenericPopupMobile.PopUpButton.OK, GenericPopupMobile.PopUpIcon.Critical, "Validation Error", errorCount.ToString() & errorBuilder.ToString, String.Empty, String.Empty)
            retValue = False
        Else
            retValue = True
        End If

        Return retValue

    End Function
    Protected Sub LoadPageData()
        ' Called on the first request. It binds the promotion list, fetches the user and
        ' identifier, restores saved selections when the profile already holds a cart, then shows
        ' or hides the soccer controls.
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "LoadPageData", String.Empty)

        Dim userLogin = New MinoLix.Web.BusinessObjects.UserLogin
        userLogin.LoginName = Page.User.Identity.Name
        userLogin.LoginStatus = MinoLix.Web.BusinessObjects.UserLogin.Status.VerifiedUser

        Me.membershipPresenter.GetExistingUserInformation(userLogin)

        ' The Promotions setter leaves the list on its placeholder, so PromotionID reads only
        ' ViewState until something selects a real promotion.
        Me.step2Presenter.GetPromotions(2, 1)
        Me.step2Presenter.GetUniqueIdentifierID(Me.UserID)
        ' A cart ID in the profile marks earlier saved selections. It is copied to ViewState
        ' through CartID, and the presenter is asked for the saved data. When that data has a cart
        ' and a dealer, DisplaySavedSelections reselects the promotion before the soccer check
        ' below reads it.
        If Me.Profile.CartID > 0 Then
            Me.CartID = Me.Profile.CartID
            Me.step2Presenter.LoadSavedData(Me.PromotionID, Me.Profile.CartID)

        End If
        ' Tests for "soccer" only, against whatever promotion is selected after the restore. With
        ' nothing restored the placeholder is selected, so the other branch runs.
        If Me.ddlPromotion.SelectedItem.Text.ToLower().Contains("soccer") Then
            Me.step2Presenter.GetSoccerLeagues(Me.PromotionID)
            Me.trRebateCode.Visible = True
            Me.txtRebateCode.Visible = True
            Me.tblSoccer.Visible = True

            Me.trTireBrand.Visible = True
            Me.ddlTireBrand.Visible = True
            ' The brand validator and its callout are enabled only while the brand row is shown,
            ' so a hidden brand list is not required.
            Me.rfvTireBrand.Enabled = True

            Me.trSoccerLeague.Visible = True
            Me.ddlSoccerLeague.Visible = True
            Me.vceTireBrand.Enabled = True

        Else
            ' The league and brand lists are still bound here. Their setters make them visible, so
            ' the Visible = False lines must come after these calls.
            Me.step2Presenter.GetSoccerLeagues(Me.PromotionID)
            Me.step2Presenter.GetDealerBrands()
            Me.trRebateCode.Visible = False
            Me.txtRebateCode.Visible = False
            Me.tblSoccer.Visible = False

            Me.trTireBrand.Visible = False
            Me.ddlTireBrand.Visible = False
            Me.rfvTireBrand.Enabled = False

            Me.trSoccerLeague.Visible = False
            Me.ddlSoccerLeague.Visible = False
            Me.vceTireBrand.Enabled = False

        End If

    End Sub
    Protected Sub SavePageData()
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "SavePageData", String.Empty)

        ' Builds one Step2Values record from the current selections and hands it to the presenter.
        ' The save result can only reach btnNext_Click through the SaveCartID setter.
        Dim selectionData = New MinoLix.Web.BusinessObjects.Step2Values

        selectionData.CartID = Me.Profile.CartID
        selectionData.UserID = Me.UserID
        selectionData.IdentifierID = Me.UniqueIdentifierID
        ' Every list read with Integer.Parse here must hold a real selection, because the empty
        ' placeholder values make Integer.Parse throw.
        selectionData.PromotionID = Integer.Parse(Me.ddlPromotion.SelectedValue)

        selectionData.DealerState = Me.ddlDealerState.SelectedValue
        selectionData.DealerCity = Me.ddlCity.SelectedValue
        selectionData.DealerName = Me.ddlDealerName.SelectedValue
        selectionData.DealerID = Integer.Parse(Me.rblDealerLocation.SelectedValue)
        selectionData.DealerNameOther = String.Empty
        selectionData.InvoiceNumber = Me.txtInvoiceNum.Text.Trim()
        ' Parsed with the current culture rather than the exact M/d/yyyy pattern used in
        ' validation.
        selectionData.PurchaseDate = Date.Parse(Me.txtPurchaseDate.Text.Trim())
        selectionData.TireSizeID = Integer.Parse(Me.ddlTireSize.SelectedValue)
        ' Both the model value and the display texts of model and size are stored.
        ' DisplaySavedSelections later finds the model and size by these texts.
        selectionData.TireModel = Me.ddlTireModel.SelectedValue
        selectionData.TireModelOther = Me.ddlTireModel.SelectedItem.Text
        selectionData.TireSizeOther = Me.ddlTireSize.SelectedItem.Text
        selectionData.VehicleYearID = Integer.Parse(Me.ddlYear.SelectedValue)
        selectionData.VehicleMakeID = Integer.Parse(Me.ddlCarMake.SelectedValue)
        selectionData.VehicleModelID = Integer.Parse(Me.ddlCarModel.SelectedValue)

        ' "-1" is the brand placeholder, so an unchosen or hidden brand list saves brand ID 1.
        If Me.ddlTireBrand.SelectedValue = "-1" Then
            selectionData.BrandID = 1
        Else
            selectionData.BrandID = Integer.Parse(Me.ddlTireBrand.SelectedValue)

        End If

        'only add leagueid / rebate code if alternate skin
        If Me.ddlSoccerLeague.SelectedValue <> "-1" Then
            ' The league ID is set only when a league is chosen; otherwise the record keeps its
            ' default. The rebate code is stored either way.
            selectionData.SoccerLeagueID = Integer.Parse(Me.ddlSoccerLeague.SelectedValue)
        End If
        selectionData.SoccerRebateCode = Me.txtRebateCode.Text

        Me.step2Presenter.SaveData(selectionData)
    End Sub
    Protected Sub DisplaySavedSelections(ByVal selections As MinoLix.Web.BusinessObjects.Step2Values)
        'Promotion and purchase date
        Me.PromotionID = selections.PromotionID
        ' The promotion is selected in the list as well as written to ViewState, so the text
        ' checks below read the restored promotion.
        Me.ddlPromotion.SelectedValue = selections.PromotionID
        Me.txtPurchaseDate.Text = selections.PurchaseDate.ToShortDateString()
        Me.txtInvoiceNum.Text = selections.InvoiceNumber
        'Dealer Location
        Me.step2Presenter.GetDealerStates(Me.PromotionID)
        ' The state list was just rebound by GetDealerStates. The city, dealer name and location
        ' values are set on whatever those lists currently hold.
        Me.ddlDealerState.SelectedValue = selections.DealerState
        Me.ddlCity.SelectedValue = selections.DealerCity
        Me.ddlDealerName.SelectedValue = selections.DealerName
        Me.rblDealerLocation.SelectedValue = selections.DealerID

        If Me.ddlPromotion.SelectedItem.Text.ToLower.Contains("obsalia") AndAlso Me.ddlPromotion.SelectedItem.Text.ToLower().Contains("soccer") Then
            ' The brand must be selected first because GetTireModels then filters the model list
            ' by the selected brand's text.
            Me.ddlTireBrand.SelectedValue = selections.BrandID
            Me.step2Presenter.GetTireModels(Me.PromotionID, MinoLix.Web.BusinessObjects.GenericListItem.ListType.Brand, Me.ddlTireBrand.SelectedItem.Text)
        Else
            Me.step2Presenter.GetTireModels(Me.PromotionID)
        End If

        Me.step2Presenter.GetVehicleYears(Me.PromotionID)

        ' Model and size are matched by display text rather than value. The current selection is
        ' cleared first because a DropDownList raises an error when more than one item is marked
        ' Selected.
        Dim tireModelSelection As ListItem = Me.ddlTireModel.Items.FindByText(selections.TireModelOther)
        If tireModelSelection IsNot Nothing Then
            If Me.ddlTireModel.SelectedIndex >= 0 Then
                Me.ddlTireModel.Items(Me.ddlTireModel.SelectedIndex).Selected = False
            End If
            tireModelSelection.Selected = True
        End If


        Dim tireSizeSelection As ListItem = Me.ddlTireSize.Items.FindByText(selections.TireSizeOther)
        If tireSizeSelection IsNot Nothing Then
            If Me.ddlTireSize.SelectedIndex >= 0 Then
                Me.ddlTireSize.Items(Me.ddlTireSize.SelectedIndex).Selected = False
            End If
            tireSizeSelection.Selected = True
        End If

        ' Year, make and model are selected by value. This method does not reload the make or
        ' model lists.
        Me.ddlYear.SelectedValue = selections.VehicleYearID
        Me.ddlCarMake.SelectedValue = selections.VehicleMakeID.ToString()
        Me.ddlCarModel.SelectedValue = selections.VehicleModelID.ToString()

        ' For soccer promotions with a saved league, the tire model is also set by value after the
        ' text-based match above.
        If Me.ddlPromotion.SelectedItem.Text.ToLower().Contains("soccer") And selections.SoccerLeagueID > 0 Then

            Me.ddlSoccerLeague.SelectedValue = selections.SoccerLeagueID
            Me.ddlTireModel.SelectedValue = selections.TireModel
        End If
        Me.txtRebateCode.Text = selections.SoccerRebateCode


    End Sub
    Protected Sub LoadDealerCities() 'State selected by user.
        ' Cities are requested by state and promotion only; the purchase date is not needed at
        ' this level.
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "LoadDealerCities", String.Empty)
        Dim dealerData = New MinoLix.Web.BusinessObjects.Step2Values
        dealerData.DealerState = Me.ddlDealerState.SelectedValue
        dealerData.PromotionID = Me.PromotionID

        Me.step2Presenter.GetDealerCities(dealerData)
    End Sub
    Protected Sub LoadDealerNames()  'Dealer names located in the city selected by the user.
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "LoadDealerNames", String.Empty)
        Dim purchaseDate As Date

        ' Dealer names are filtered by purchase date too, so a missing or unparsable date stops
        ' the cascade here: the city goes back to its placeholder and the user is told to fix the
        ' date. Date.TryParse follows the current culture and is looser than the exact format
        ' checked on Next.
        If (Date.TryParse(Me.txtPurchaseDate.Text, purchaseDate)) Then
            Dim dealerData = New MinoLix.Web.BusinessObjects.Step2Values
            dealerData.DealerState = Me.ddlDealerState.SelectedValue
            dealerData.DealerCity = Me.ddlCity.SelectedValue
            dealerData.PromotionID = Me.PromotionID
            dealerData.PurchaseDate = purchaseDate

            Me.step2Presenter.GetDealerNames(dealerData)
        Else
            Me.ddlCity.SelectedIndex = 0
            'Show error message.
            ModalPopup.ShowPopup(GenericPopupMobile.PopUpButton.OK, GenericPopupMobile.PopUpIcon.Critical, "Purchase Date", "Missing or invalid 'Date of purchase'.", String.Empty, String.Empty)
        End If

    End Sub
    Protected Sub LoadDealerLocations() 'Several dealers may own the same outlet name in the same city.
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "LoadDealerLocations", String.Empty)
        Dim purchaseDate As Date

        ' Same date requirement as LoadDealerNames, but a bad date leaves the dealer name
        ' selection in place.
        If (Date.TryParse(Me.txtPurchaseDate.Text, purchaseDate)) Then
            Dim dealerData = New MinoLix.Web.BusinessObjects.Step2Values
            dealerData.DealerState = Me.ddlDealerState.SelectedValue
            dealerData.DealerCity = Me.ddlCity.SelectedValue
            dealerData.DealerName = Me.ddlDealerName.SelectedValue
            dealerData.PromotionID = Me.PromotionID
            dealerData.PurchaseDate = purchaseDate

            Me.step2Presenter.GetDealerLocations(dealerData)
        Else
            'Show error message.
            ModalPopup.ShowPopup(GenericPopupMobile.PopUpButton.OK, GenericPopupMobile.PopUpIcon.Critical, "Purchase Date", "Missing or invalid 'Date of purchase'.", String.Empty, String.Empty)
        End If

    End Sub
    Protected Sub LoadTireSizes()
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "LoadTireSizes", String.Empty)
        ' The selected tire model is passed as its list value, a string, together with the current
        ' PromotionID.
        Me.step2Presenter.GetTireSizes(Me.PromotionID, Me.ddlTireModel.SelectedValue)
    End Sub
    Protected Sub LoadVehicleMakeData(ByVal yearID As Integer)
        Dim logData As String = "yearID=" & yearID.ToString()
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "LoadVehicleMakeData", logData)

        Me.step2Presenter.GetVehicleMakes(Me.PromotionID, yearID)

    End Sub
    Protected Sub LoadVehicleModelData(ByVal promotionID As Integer, ByVal makeID As Integer, ByVal yearID As Integer)
        ' Trace data is built as name=value pairs joined by semicolons, for example
        ' promotionID=3;makeID=12;yearID=5.
        Dim logData As String = "promotionID=" & promotionID.ToString()
        logData &= ";makeID=" & makeID.ToString()
        logData &= ";yearID=" & yearID.ToString()
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "LoadVehicleModelData", logData)

        Me.step2Presenter.GetVehicleModels(promotionID, makeID, yearID)
    End Sub

#End Region

End Class
