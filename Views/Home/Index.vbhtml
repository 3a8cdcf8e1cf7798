@ModelType IEnumerable(Of Visitor)
@Code
    ViewData("Title") = "本日の訪問者"
End Code
<h2>訪問者一覧</h2>
@Using Html.BeginForm()
    @<p>
        <input type="text" name="search_date" value="@ViewData("search_date_value")" />
        <input type="submit" name="button" value="検索" />
        <input type="submit" name="button" value="本日" />
    </p>
End Using
@Html.Partial("VisitorList", Model)
