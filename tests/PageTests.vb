Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Drives the pages that ./run serves as a browser does: each postback sends the page's hidden
''' fields back with the typed values and the pressed button's name.
''' </summary>
Public Class PageTests
    ''' <summary>
    ''' The tests drive a site already running on localhost:8080 through one shared client. Submit
    ''' GETs the page first and hands its HTML to PostBack, which copies each matched hidden field
    ''' and then appends the given name and value pairs before posting. A test that needs a second
    ''' postback passes the HTML of the first answer straight to PostBack, so the state the page
    ''' kept from the first request goes with the second.
    ''' </summary>
    Private Shared ReadOnly Client As New HttpClient With {.BaseAddress = New Uri("http://localhost:8080/")}

    Private Shared Async Function PostBack(page As String, html As String, ParamArray fields As String()) As Task(Of String)
        Dim form As New List(Of KeyValuePair(Of String, String))
        ' The pattern matches only hidden inputs whose attributes come in the order type, name,
        ' id, value, in double quotes. HtmlDecode turns the entities the page wrote back into the
        ' raw value.
        For Each hidden As Match In Regex.Matches(html, "type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
            form.Add(New KeyValuePair(Of String, String)(hidden.Groups(1).Value, WebUtility.HtmlDecode(hidden.Groups(2).Value)))
        Next
        ' The fields alternate between names and values, so an odd count makes fields(i + 1) run
        ' past the end.
        For i = 0 To fields.Length - 1 Step 2
            form.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Dim answer = Await Client.PostAsync(page, New FormUrlEncodedContent(form))
        Return Await answer.Content.ReadAsStringAsync()
    End Function

    Private Shared Async Function Submit(page As String, ParamArray fields As String()) As Task(Of String)
        Return Await PostBack(page, Await Client.GetStringAsync(page), fields)
    End Function

    <Theory>
    <InlineData("2", "12.566370614359")>
    <InlineData("", "<b>0</b>")>
    Public Async Function CalculateShowsTheCircleArea(radius As String, area As String) As Task
        Dim html = Await Submit("SystemClass.aspx", "txtRadius", radius, "butCalculate", "Calculate area")
        Assert.Contains("The circle's area is: <b>", html)
        Assert.Contains(area, html)
    End Function

    <Fact>
    Public Async Function CalculateTellsARadiusThatIsNoNumber() As Task
        Dim html = Await Submit("SystemClass.aspx", "txtRadius", "two", "butCalculate", "Calculate area")
        Assert.Contains("The radius must be a number.", html)
    End Function

    <Fact>
    Public Async Function SortShowsTheWordsInOrder() As Task
        Dim html = Await Submit("SystemClass.aspx", "txtSort", "pear apple fig", "butSort", "Sort")
        Assert.Contains("Sorted string: <b>apple fig pear</b>", html)
    End Function

    <Fact>
    Public Async Function LookUpListsTheAuthorsBooks() As Task
        Dim html = Await Submit("WebForm1.aspx", "txtFirstName", "Ada", "txtLastName", "Harrow", "butLookUp", "Look up")
        Assert.Contains("<option value=""BK1001"">Rivers of the North</option>", html)
        Assert.Contains("<option value=""BK1002"">Salt and Stone</option>", html)
    End Function

    <Fact>
    Public Async Function LookUpOfAnUnknownAuthorListsNoBooks() As Task
        Dim html = Await Submit("WebForm1.aspx", "txtFirstName", "Ada", "txtLastName", "Pike", "butLookUp", "Look up")
        ' The list must have no options, though whitespace may sit between the tags.
        Assert.Matches("<select name=""drpTitles"" id=""drpTitles"">\s*</select>", html)
    End Function

    <Fact>
    Public Async Function SecondLookUpListsOnlyTheSecondAuthorsBooks() As Task
        Dim first = Await Submit("WebForm1.aspx", "txtFirstName", "Ada", "txtLastName", "Harrow", "butLookUp", "Look up")
        ' The first lookup's page goes in here, so the absence of BK1001 shows that the list is
        ' refilled, not added to.
        Dim html = Await PostBack("WebForm1.aspx", first, "txtFirstName", "Tom", "txtLastName", "Pike", "butLookUp", "Look up")
        Assert.DoesNotContain("BK1001", html)
        Assert.Contains("<option value=""BK1003"">The Quiet Harbour</option>", html)
    End Function
End Class
