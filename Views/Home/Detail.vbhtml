@Code
    ViewData("Title") = "訪問者詳細"
End Code
<h2>訪問者詳細</h2>
<table>
    <tr><th>番号</th><td>@ViewData("seq_id")</td></tr>
    <tr><th>訪問者（会社名）</th><td>@Html.Raw(ViewData("visitor_company"))</td></tr>
    <tr><th>訪問者（名前）</th><td>@Html.Raw(ViewData("visitor_name"))</td></tr>
    <tr><th>訪問日時</th><td>@ViewData("visitor_date")</td></tr>
    <tr><th>コメント</th><td>@Html.Raw(ViewData("comment"))</td></tr>
    <tr><th>訪問時間</th><td>@ViewData("start_date")</td></tr>
    <tr><th>退出時間</th><td>@ViewData("end_date")</td></tr>
    <tr><th>登録者（部署）</th><td>@Html.Raw(ViewData("registant_unit"))</td></tr>
    <tr><th>登録者（名前）</th><td>@Html.Raw(ViewData("registant_name"))</td></tr>
    <tr><th>コンタクト先(内線番号)</th><td>@Html.Raw(ViewData("contact_no"))</td></tr>
    <tr><th>登録日時</th><td>@ViewData("create_date")</td></tr>
</table>
@Using Html.BeginForm()
    @<p>
        <input type="submit" name="button" value="訪問時間をセット" />
        <input type="submit" name="button" value="退出時間をセット" />
        <input type="submit" name="button" value="戻る" />
    </p>
End Using
