' Drives the running site over HTTP through one HttpClient whose cookie container keeps the
' session between requests, so multi-step flows such as NewVisitor, NewVisitorConfirm and
' MessageBox work across calls. Send waits on each request, then records the path of the final
' response and its status in lastUrl and lastStatus, which the tests check after each GetPage or
' Post. Post builds a form body from alternating name and value arguments. Register runs the whole
' registration flow and scrapes the new visitor's id from today's list for the tests that need
' one.
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>The screens, through the site that start.sh serves under Apache with mod_mono.</summary>
Public Class SiteTests
    ''' <summary>
    ''' The cookie container carries the session cookie, so what NewVisitor keeps in the session is
    ''' there for NewVisitorConfirm. Without SITE_URL the client targets port 8080 on the local
    ''' machine.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {
        .BaseAddress = New Uri(If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/"))}
    Private lastUrl As String
    Private lastStatus As HttpStatusCode

    Private Function Send(request As Task(Of HttpResponseMessage)) As String
        Dim response = request.Result
        ' After redirects are followed, RequestMessage is the last request sent, so lastUrl is the
        ' page the site landed on, for example "/Home/MessageBox" after saving.
        lastUrl = response.RequestMessage.RequestUri.AbsolutePath
        lastStatus = response.StatusCode
        Return response.Content.ReadAsStringAsync().Result
    End Function

    Private Function GetPage(path As String) As String
        Return Send(client.GetAsync(path))
    End Function

    Private Function Post(path As String, ParamArray fields As String()) As String
        Dim form = New Dictionary(Of String, String)
        ' fields must alternate name and value; if a name is repeated, the last value given for it
        ' is the one kept.
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Return Send(client.PostAsync(path, New FormUrlEncodedContent(form)))
    End Function

    Private Function NewVisitorForm(company As String, name As String) As String()
        ' The button value 確認 selects the confirm step. The markup in the comment is there to
        ' check encoding on the detail page, and the contact number uses only digits, brackets and
        ' a hyphen.
        Return {"button", "確認", "visitor_company", company, "visitor_name", name, "visitor_date", Date.Now.ToString("yyyy/MM/dd HH:mm"),
                "comment", "<b>memo</b>", "registant_unit", "Sales", "registant_name", "Hanako", "contact_no", "03-(1234)"}
    End Function

    ''' <summary>Registers a visitor for today through the screens and returns its id from today's list.</summary>
    Private Function Register(company As String) As Integer
        Post("Home/NewVisitor", NewVisitorForm(company, "Taro"))
        Post("Home/NewVisitorConfirm", "button", "保存")
        ' A list row such as Detail/42">…</a></td> <td>Co-… gives 42. The company is put into the
        ' pattern as it is, which works because Unique yields only letters, digits and a hyphen.
        Return CInt(Regex.Match(GetPage(""), "Detail/(\d+)"">[^<]*</a></td>\s*<td>" & company & "<").Groups(1).Value)
    End Function

    Private Shared Function Unique() As String
        ' The result is "Co-" followed by the first 12 hex characters of a new GUID.
        Return "Co-" & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    <Fact>
    Public Sub RegisteringGoesThroughConfirmAndMessageBoxToTodaysList()
        Dim company = Unique()
        Dim confirm = Post("Home/NewVisitor", NewVisitorForm(company, "Taro"))
        Assert.Equal("/Home/NewVisitorConfirm", lastUrl)
        Assert.Contains("<td>" & company & "</td>", confirm)
        Dim message = Post("Home/NewVisitorConfirm", "button", "保存")
        Assert.Equal("/Home/MessageBox", lastUrl)
        Assert.Contains("訪問者の登録が完了しました", message)
        Dim index = Post("Home/MessageBox")
        Assert.Equal("/", lastUrl)
        Assert.Contains("<td>" & company & "</td>", index)
    End Sub

    <Fact>
    Public Sub NewVisitorWithAMissingFieldShowsItsMessageAndKeepsTheOthers()
        Dim company = Unique()
        ' An empty name brings the required-field message, and the page comes back with the other
        ' entered values kept.
        Dim page = Post("Home/NewVisitor", NewVisitorForm(company, ""))
        Assert.Equal("/Home/NewVisitor", lastUrl)
        Assert.Contains("訪問者（名前）は必須項目です", page)
        Assert.Contains("value=""" & company & """", page)
        Assert.Contains("value=""03-(1234)""", page)
        ' Three fields fail at once: ㈱ is a machine-dependent character, month 13 is not a valid
        ' date, and "ext.12" contains letters and a dot.
        page = Post("Home/NewVisitor", "button", "確認", "visitor_company", "㈱" & company, "visitor_name", "Taro", "visitor_date", "2026/13/01 10:00",
                    "comment", "", "registant_unit", "Sales", "registant_name", "Hanako", "contact_no", "ext.12")
        Assert.Contains("訪問者（会社名）に機種依存文字は使えません", page)
        Assert.Contains("訪問日時は有効な日時で入力してください", page)
        Assert.Contains("コンタクト先(内線番号)は数字,(,),-のみ使えます", page)
    End Sub

    <Fact>
    Public Sub IndexListsTodayAndSearchesByDate()
        Dim id = Register(Unique())
        Dim today = Post("", "button", "本日")
        Assert.Contains("value=""" & Date.Now.ToString("yyyy/MM/dd") & """", today)
        Assert.Contains("Detail/" & id & """", today)
        ' A date 400 days back must list the search date but not the visitor registered today.
        Dim other = Post("", "button", "検索", "search_date", Date.Now.AddDays(-400).ToString("yyyy/MM/dd"))
        Assert.Contains("value=""" & Date.Now.AddDays(-400).ToString("yyyy/MM/dd") & """", other)
        Assert.DoesNotContain("Detail/" & id & """", other)
        Dim empty = Post("", "button", "検索", "search_date", "")
        Assert.Contains("日付を入力してください", empty)
        ' The value has the right form but is not a real date, so it gets the validity message
        ' rather than the empty-input one.
        Assert.Contains("有効な日付を入力してください", Post("", "button", "検索", "search_date", "2026/02/30"))
    End Sub

    <Fact>
    Public Sub DetailShowsTheVisitorAndStampsArrivalAndLeaving()
        Dim company = Unique()
        Dim id = Register(company)
        Dim detail = GetPage("Home/Detail/" & id)
        Assert.Contains("<td>" & company & "</td>", detail)
        ' The comment field is shown HTML-encoded.
        Assert.Contains("&lt;b&gt;memo&lt;/b&gt;", detail)
        Assert.Contains("<tr><th>訪問時間</th><td></td></tr>", detail)
        ' The button text selects which time is stamped; afterwards the site redirects to "/".
        Post("Home/Detail/" & id, "button", "訪問時間をセット")
        Assert.Equal("/", lastUrl)
        detail = GetPage("Home/Detail/" & id)
        Assert.Matches("<th>訪問時間</th><td>\d{4}/\d\d/\d\d \d\d:\d\d:\d\d</td>", detail)
        Assert.Contains("<tr><th>退出時間</th><td></td></tr>", detail)
        Post("Home/Detail/" & id, "button", "退出時間をセット")
        Assert.Matches("<th>退出時間</th><td>\d{4}/\d\d/\d\d \d\d:\d\d:\d\d</td>", GetPage("Home/Detail/" & id))
    End Sub

    <Fact>
    Public Sub UnknownIdLandsOnMaintenance()
        ' Id 0 matches no visitor, and both GET and POST redirect to Maintenance.
        GetPage("Home/Detail/0")
        Assert.Equal("/Home/Maintenance", lastUrl)
        Post("Home/Detail/0", "button", "訪問時間をセット")
        Assert.Equal("/Home/Maintenance", lastUrl)
    End Sub

    <Fact>
    Public Sub VisitorSearchFindsTheCompany()
        Dim company = Unique()
        Dim id = Register(company)
        Assert.DoesNotContain("<table>", GetPage("Home/Visitor"))
        ' The spaces around the company are trimmed before searching, as the value shown back has
        ' none.
        Dim found = Post("Home/Visitor", "button", "検索", "company", " " & company & " ")
        Assert.Contains("value=""" & company & """", found)
        Assert.Contains("Detail/" & id & """", found)
        Post("Home/Visitor", "button", "新規登録")
        Assert.Equal("/Home/NewVisitor", lastUrl)
    End Sub

    <Fact>
    Public Sub MaintenanceAboutAndErrorScreensOpen()
        Assert.Contains("管理者メニュー", GetPage("Home/Maintenance"))
        Assert.Contains("<h2>About</h2>", GetPage("Home/About"))
        ' Detail without an id shows the error page with status 500.
        Assert.Contains("エラーが発生しました", GetPage("Home/Detail"))
        Assert.Equal(HttpStatusCode.InternalServerError, lastStatus)
    End Sub
End Class
