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

End Class
