<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>@ViewData("Title") 訪問者管理</title>
</head>
<body>
    <div>@Util.GetSiteLabel()</div>
    <div>
        @Html.ActionLink("本日の訪問者", "Index", "Home") |
        @Html.ActionLink("検索", "Visitor", "Home") |
        @Html.ActionLink("新規登録", "NewVisitor", "Home") |
        @Html.ActionLink("About", "About", "Home")
    </div>
    @Html.ValidationSummary()
    @RenderBody()
</body>
</html>
