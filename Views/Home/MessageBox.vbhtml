@Code
    ViewData("Title") = ViewData("MessageBoxTitle")
End Code
<h2>@ViewData("MessageBoxTitle")</h2>
<p>@ViewData("MessageBoxMessage")</p>
@Using Html.BeginForm()
    @<p><input type="submit" value="OK" /></p>
End Using
