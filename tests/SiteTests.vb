' Drives the running site (./test.sh starts it and loads tests/data.sql) over HTTP, as a browser does.
Public Class SiteTests
    ''' <summary>
    ''' Every request targets this one page; query strings are appended to it and relative form
    ''' actions resolve against it.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:8080/Default.aspx"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own client and its own
    ''' cookies, which the client keeps between requests by default.
    ''' </summary>
    Private ReadOnly Client As New HttpClient()

    Private Function Fetch(request As HttpRequestMessage) As String
        ' Blocking on Result keeps each test synchronous, and a non-OK status fails the test
        ' before the body is read.
        Dim response = Client.SendAsync(request).Result
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        ' Every response must carry exactly this P3P header; GetValues throws when the header is
        ' absent, which also fails the test.
        Assert.Equal("CP=""IDC DSP COR CURa ADMa OUR IND PHY ONL COM STA""", String.Join("", response.Headers.GetValues("P3P")))
        Return response.Content.ReadAsStringAsync().Result
    End Function

    Private Function Browse(query As String) As String
        Return Fetch(New HttpRequestMessage(HttpMethod.Get, Site & query))
    End Function

    ' Posts the form back to its action with the page's own state and the session cookie, as a browser does.
    Private Function PostBack(page As String, fields As Dictionary(Of String, String)) As String
        For Each name In {"__VIEWSTATE", "__EVENTVALIDATION"}
            ' The page's hidden state is copied into the posted fields, replacing any caller
            ' value; a missing field posts an empty value.
            fields(name) = WebUtility.HtmlDecode(Regex.Match(page, "id=""" & name & """ value=""([^""]*)""").Groups(1).Value)
        Next
        ' The action is HTML-decoded and resolved against Site, so any query string it carries,
        ' such as chosen IDC ids, is kept on the postback.
        Dim action = New Uri(New Uri(Site), WebUtility.HtmlDecode(Regex.Match(page, "<form [^>]*action=""([^""]*)""").Groups(1).Value))
        Return Fetch(New HttpRequestMessage(HttpMethod.Post, action) With {.Content = New FormUrlEncodedContent(fields)})
    End Function

    ' The form's fields as a browser sends them, with the Search button when it is pressed.
    Private Shared Function Form(words As String, year As String, yearButton As String, orderButton As String, pressed As Boolean) As Dictionary(Of String, String)
        ' The year and order entries are radio-group names whose value is the id of the chosen
        ' button.
        Dim fields As New Dictionary(Of String, String) From {
            {"DropDownList1", "title"}, {"TextBox1", words}, {"year", yearButton}, {"TextBox2", year}, {"order", orderButton}}
        ' Without Button1 the postback is raised by __EVENTTARGET instead, as the paging tests set
        ' it.
        If pressed Then fields("Button1") = "Search"
        Return fields
    End Function

    Private Function Search(words As String, year As String, yearButton As String, orderButton As String) As String
        ' A fresh GET supplies valid view state before Search is pressed.
        Return PostBack(Browse(""), Form(words, year, yearButton, orderButton, True))
    End Function

    ' The ids of the listed items, from their links.
    Private Shared Function Listed(page As String) As String
        ' Ids come back in page order; a page with no item links gives "".
        Return String.Join(" ", Regex.Matches(page, "href='\w+/(\d+)'").Select(Function(m) m.Groups(1).Value))
    End Function

    Private Shared Function PageTotal(page As String) As String
        Return Regex.Match(page, "<span id=""ListView1_Label1"">([^<]*)</span>").Groups(1).Value
    End Function

    <Fact>
    Public Sub BrowseListsTheFirstTenWithPagerAndTotal()
        Dim page = Browse("")
        Assert.Equal("1 2 3 4 5 6 7 8 9 10", Listed(page))
        Assert.Contains("ListView1$DataPager1$ctl00$ctl01", page)
        ' 25 items at ten per page.
        Assert.Equal("&nbsp; of 25", PageTotal(page))
        Assert.DoesNotContain("CheckBox1", page)
    End Sub

    <Fact>
    Public Sub ChosenItemsAreListedAndNarrowedByProject()
        Dim page = Browse("?IDC=3.7.11")
        Assert.Equal("3 7 11", Listed(page))
        ' A list of chosen items has no total label.
        Assert.Equal("", PageTotal(page))
        Assert.Contains("id=""CheckBox1""", page)
        Assert.Equal("3 7", Listed(Browse("?IDC=3.7.11&PROJECT=a@b")))
    End Sub

    <Fact>
    Public Sub ChosenItemsStayChosenWhenSearchedAndPaged()
        ' The search for "chart" lists odd ids, so of the chosen 3, 7 and 12 only 3 and 7 remain.
        Assert.Equal("3 7", Listed(PostBack(Browse("?IDC=3.7.12"), Form("chart", "", "RadioButton1", "RadioButton3", True))))
        ' The returned page is discarded; the request still goes through this test's client before
        ' the paging postback.
        Search("map", "", "RadioButton1", "RadioButton3")
        Dim pageTwo = Form("", "", "RadioButton1", "RadioButton3", False)
        pageTwo("__EVENTTARGET") = "ListView1$DataPager1$ctl00$ctl01"
        ' Twelve chosen ids at ten per page leave 11 and 12 for page two.
        Assert.Equal("11 12", Listed(PostBack(Browse("?IDC=1.2.3.4.5.6.7.8.9.10.11.12"), pageTwo)))
    End Sub

    <Fact>
    Public Sub ChosenItemsMatchingAnyWordAreListed()
        ' "@" separates words here; chosen items matching either word are kept.
        Assert.Equal("12 25", Listed(Browse("?IDC=3.7.12.25&searchString=map@brien")))
    End Sub

    <Fact>
    Public Sub JunkBetweenIdsIsDropped()
        Assert.Equal("2 4", Listed(Browse("?IDC=2.x4")))
    End Sub

    <Fact>
    Public Sub UserAreasAreListedById()
        Assert.Equal("1 2", Listed(Browse("?ID=1.2")))
    End Sub

    <Fact>
    Public Sub UserAreasOfOneCollectionAreOnlyTheUsersOwn()
        Assert.Equal("1", Listed(Browse("?ID=1.2&User=alice&Collection=c1")))
    End Sub

    <Fact>
    Public Sub SearchMatchesAllWordsAfterTheYearNewestFirst()
        ' All words must match, and RadioButton4 lists the newest first.
        Assert.Equal("24 22 20", Listed(Search("old@map", "1900", "RadioButton2", "RadioButton4")))
    End Sub

    <Fact>
    Public Sub EmptySearchWithNonNumericYearListsEveryItemInOrder()
        ' "abc" does not filter by year, so all 25 are listed from 25 down.
        Assert.Equal("25 24 23 22 21 20 19 18 17 16", Listed(Search("", "abc", "RadioButton1", "RadioButton4")))
    End Sub

    <Fact>
    Public Sub SearchPagesKeepTheSearch()
        Dim page = Search("chart", "", "RadioButton1", "RadioButton3")
        Assert.Equal("1 3 5 7 9 11 13 15 17 19", Listed(page))
        ' The odd ids 1 to 25 make 13 matches.
        Assert.Equal("&nbsp; of 13", PageTotal(page))
        Dim pageTwo = Form("chart", "", "RadioButton1", "RadioButton3", False)
        pageTwo("__EVENTTARGET") = "ListView1$DataPager1$ctl00$ctl01"
        ' Posting from the search result carries its state, so page two keeps "chart".
        page = PostBack(page, pageTwo)
        Assert.Equal("21 23 25", Listed(page))
    End Sub

    <Fact>
    Public Sub SearchWithAQuoteListsItsMatches()
        ' The apostrophe must pass through the search and still match item 25.
        Assert.Equal("25", Listed(Search("O'Brien", "", "RadioButton1", "RadioButton3")))
    End Sub
End Class
