''' <summary>
''' Drives the running site like a browser: keeps cookies and does not follow redirects, so a
''' test sees each one. The site's address comes from STEP2_URL (run.sh sets it).
''' </summary>
Public Class Browser
    Public Shared ReadOnly Property SiteUrl As String = If(Environment.GetEnvironmentVariable("STEP2_URL"), "http://127.0.0.1:8080")
    Public Const Step2Path As String = "/mobile/Obsalia/user/step2.aspx"

    Private ReadOnly client As New Net.Http.HttpClient(New Net.Http.HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New Net.CookieContainer()}) With {.BaseAddress = New Uri(SiteUrl)}

    ''' <summary>The last page's HTML.</summary>
    Public Property Html As String

    Public Function [Get](path As String) As Net.Http.HttpResponseMessage
        Dim response = Me.client.GetAsync(path).Result
        Me.Html = response.Content.ReadAsStringAsync().Result
        Return response
    End Function

    ''' <summary>Signs the name in through the sign-in page and opens step 2.</summary>
    Public Shared Function SignedIn(Optional name As String = "testuser") As Browser
        Dim browser As New Browser()
        Dim form As New Net.Http.FormUrlEncodedContent(New Dictionary(Of String, String) From {{"UserName", name}})
        Dim response = browser.client.PostAsync("/mobile/Obsalia/Login.aspx?ReturnUrl=" & Uri.EscapeDataString(Step2Path), form).Result
        Assert.Equal(Step2Path, response.Headers.Location.OriginalString)
        Assert.Equal(Net.HttpStatusCode.OK, browser.Get(Step2Path).StatusCode)
        Return browser
    End Function

    ''' <summary>
    ''' Posts the last page's form back to step 2 as a browser does: its hidden and text fields,
    ''' checked radio buttons and each list's selected (else first) option, with __EVENTTARGET set
    ''' to target and the given "name=value" fields put over them. The answer is the page or a
    ''' redirect.
    ''' </summary>
    Public Function PostBack(target As String, ParamArray fields() As String) As Net.Http.HttpResponseMessage
        Dim form As New Dictionary(Of String, String)
        For Each input As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Me.Html, "<input [^>]*>")
            Dim attributes = Text.RegularExpressions.Regex.Matches(input.Value, "(\w+)=""([^""]*)""").ToDictionary(Function(a) a.Groups(1).Value, Function(a) Net.WebUtility.HtmlDecode(a.Groups(2).Value))
            If attributes.ContainsKey("name") AndAlso (attributes.ContainsKey("checked") OrElse {"hidden", "text"}.Contains(attributes.GetValueOrDefault("type"))) Then
                form(attributes("name")) = If(attributes.GetValueOrDefault("value"), "")
            End If
        Next
        For Each list As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Me.Html, "<select name=""([^""]+)"".*?</select>", Text.RegularExpressions.RegexOptions.Singleline)
            Dim chosen = Text.RegularExpressions.Regex.Match(list.Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not chosen.Success Then chosen = Text.RegularExpressions.Regex.Match(list.Value, "<option value=""([^""]*)""")
            If chosen.Success Then form(list.Groups(1).Value) = Net.WebUtility.HtmlDecode(chosen.Groups(1).Value)
        Next
        form("__EVENTTARGET") = target
        For Each field In fields
            Dim parts = field.Split("="c, 2)
            form(parts(0)) = parts(1)
        Next
        Dim response = Me.client.PostAsync(Step2Path, New Net.Http.FormUrlEncodedContent(form)).Result
        Assert.Contains(response.StatusCode, {Net.HttpStatusCode.OK, Net.HttpStatusCode.Found})
        Me.Html = response.Content.ReadAsStringAsync().Result
        Return response
    End Function

    ''' <summary>The HTML of a dropdown list, or "" when the page has none.</summary>
    Private Function ListHtml(listID As String) As String
        Return Text.RegularExpressions.Regex.Match(Me.Html, "<select name=""" & listID & """.*?</select>", Text.RegularExpressions.RegexOptions.Singleline).Value
    End Function

    ''' <summary>The text of a dropdown list's selected option, else Nothing.</summary>
    Public Function Selected(listID As String) As String
        Dim chosen = Text.RegularExpressions.Regex.Match(Me.ListHtml(listID), "<option selected=""selected""[^>]*>([^<]*)</option>")
        Return If(chosen.Success, Net.WebUtility.HtmlDecode(chosen.Groups(1).Value), Nothing)
    End Function

    ''' <summary>The value of a text box.</summary>
    Public Function TextBox(id As String) As String
        Return Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Match(Me.Html, "value=""([^""]*)"" name=""" & id & """").Groups(1).Value)
    End Function

    ''' <summary>The texts of a dropdown list's options, in order.</summary>
    Public Function Options(listID As String) As List(Of String)
        Return Text.RegularExpressions.Regex.Matches(Me.ListHtml(listID), "<option[^>]*>([^<]*)</option>").Select(Function(m) Net.WebUtility.HtmlDecode(m.Groups(1).Value)).ToList()
    End Function
End Class
