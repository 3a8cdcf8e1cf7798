@Code
    ViewData("Title") = "About"
End Code
<h2>About</h2>
<p>受付で訪問者を登録し、訪問時間と退出時間を記録します。</p>
<p>@Html.ActionLink("本日の訪問者へ戻る", "Index", "Home")</p>
