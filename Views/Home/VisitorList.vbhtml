@ModelType IEnumerable(Of Visitor)
@If Model IsNot Nothing Then
    @<table>
        <tr><th>訪問日時</th><th>訪問者（会社名）</th><th>訪問者（名前）</th><th>登録者</th></tr>
        @For Each v As Visitor In Model
            @<tr>
                <td>@Html.ActionLink(v.VISITOR_DATE.ToString("yyyy/MM/dd HH:mm"), "Detail", New With {.id = v.SEQ_ID})</td>
                <td>@v.VISITOR_COMPANY</td>
                <td>@v.VISITOR_NAME</td>
                <td>@v.REGISTRANT_UNIT @v.REGISTRANT_NAME</td>
            </tr>
        Next
    </table>
End If
