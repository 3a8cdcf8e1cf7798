@Code
    ViewData("Title") = "管理者メニュー"
End Code
<h2>管理者メニュー</h2>
<p>処理を続けられませんでした。最初からやり直してください。</p>
<p>@Html.ActionLink("本日の訪問者へ戻る", "Index", "Home")</p>
