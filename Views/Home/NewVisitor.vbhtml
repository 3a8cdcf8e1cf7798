@Code
    ViewData("Title") = "訪問者登録"
End Code
<h2>訪問者登録</h2>
@Using Html.BeginForm()
    @<table>
        <tr><th>訪問者（会社名）</th><td><input type="text" name="visitor_company" value="@ViewData("visitor_company_value")" /></td></tr>
        <tr><th>訪問者（名前）</th><td><input type="text" name="visitor_name" value="@ViewData("visitor_name_value")" /></td></tr>
        <tr><th>訪問日時</th><td><input type="text" name="visitor_date" value="@ViewData("visitor_date_value")" /> (YYYY/MM/DD HH:MM)</td></tr>
        <tr><th>コメント</th><td><input type="text" name="comment" value="@ViewData("comment_value")" /></td></tr>
        <tr><th>登録者（部署）</th><td><input type="text" name="registant_unit" value="@ViewData("registant_unit_value")" /></td></tr>
        <tr><th>登録者（名前）</th><td><input type="text" name="registant_name" value="@ViewData("registant_name_value")" /></td></tr>
        <tr><th>コンタクト先(内線番号)</th><td><input type="text" name="contact_no" value="@ViewData("contact_no_value")" /></td></tr>
    </table>
    @<p><input type="submit" name="button" value="確認" /></p>
End Using
