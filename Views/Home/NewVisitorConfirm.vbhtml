@Code
    ViewData("Title") = "訪問者登録確認"
End Code
<h2>訪問者登録確認</h2>
<table>
    <tr><th>訪問者（会社名）</th><td>@ViewData("visitor_company")</td></tr>
    <tr><th>訪問者（名前）</th><td>@ViewData("visitor_name")</td></tr>
    <tr><th>訪問日時</th><td>@ViewData("visitor_date")</td></tr>
    <tr><th>コメント</th><td>@ViewData("comment")</td></tr>
    <tr><th>登録者（部署）</th><td>@ViewData("registant_unit")</td></tr>
    <tr><th>登録者（名前）</th><td>@ViewData("registant_name")</td></tr>
    <tr><th>コンタクト先(内線番号)</th><td>@ViewData("contact_no")</td></tr>
</table>
@Using Html.BeginForm()
    @<p>
        <input type="submit" name="button" value="保存" />
        <input type="submit" name="button" value="戻る" />
    </p>
End Using
