@ModelType IEnumerable(Of Visitor)
@Code
    ViewData("Title") = "訪問者検索"
End Code
<h2>訪問者検索</h2>
@Using Html.BeginForm()
    @<p>
        訪問者（会社名） <input type="text" name="company" value="@ViewData("company_value")" />
        <input type="submit" name="button" value="検索" />
        <input type="submit" name="button" value="新規登録" />
    </p>
End Using
@Html.Partial("VisitorList", Model)
