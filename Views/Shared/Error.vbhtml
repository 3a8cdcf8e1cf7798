@ModelType System.Web.Mvc.HandleErrorInfo
@Code
    ViewData("Title") = "エラー"
End Code
<h2>エラーが発生しました</h2>
<p>@Html.ActionLink("本日の訪問者へ戻る", "Index", "Home")</p>
