' Runs an ASP.NET MVC visitor register: a day's visit list, one visit's details with start and end
' timestamps, a search by company, and a two-step registration (input, then confirm) that saves a
' new visit. Each action opens its own VisitorDBDataContext from Util.GetConnectionString and
' either queries the Visitor table or calls a data-context procedure. Registration carries the
' entered values between requests in the session key "VisitorData": NewVisitor refills the form
' from it, NewVisitorConfirm requires it, and a successful save removes it. The completion text
' reaches MessageBox through two other session keys. Unknown buttons, missing records, missing
' session data and caught database errors redirect to Maintenance, which clears the whole session.
Imports System.Web.Mvc
Imports System.Web

<HandleError()> _
Public Class HomeController
    Inherits System.Web.Mvc.Controller

    ''' <summary>
    ''' Lists today's visits, filtering on a half-open range from midnight of the day up to but not
    ''' including midnight of the next day, so a visit at 23:59 is listed and one at 00:00 the next
    ''' day is not.
    ''' </summary>
    Function Index() As ActionResult

        Dim search_date As Date = Date.Now
        ' The formatted day goes to the view so the date field shows which day is listed.
        ViewData("search_date_value") = search_date.ToString("yyyy/MM/dd")
        '訪問者を抽出
        Dim conStr = Util.GetConnectionString()
        Dim db = New VisitorDBDataContext(conStr)
        ' The query is deferred and runs when the view enumerates it, in ascending visit time.
        Dim result = From t In db.GetTable(Of Visitor)() _
                    Where _
                    t.VISITOR_DATE >= search_date.ToString("yyyy/MM/dd 00:00:00") AndAlso _
                    t.VISITOR_DATE < search_date.AddDays(1).ToString("yyyy/MM/dd 00:00:00")
                    Order By t.VISITOR_DATE
        Return View(result)
    End Function

    ''' <summary>
    ''' The pressed button picks the day: "本日" means today, "検索" means the entered date after
    ''' validation; any other button value leaves search_date at the default Date value and that day
    ''' is queried.
    ''' </summary>
    <HttpPost()> _
    Function Index(ByVal collection As FormCollection) As ActionResult

        Dim search_date As Date
        If collection("button") = "本日" Then
            'ボタンが本日だった場合
            search_date = Date.Now
        ElseIf collection("button") = "検索" Then
            'ボタンが検索だったのとき

            '日付が正しくセットされているかをチェック
            If collection("search_date") = "" Then
                ModelState.AddModelError("", "日付を入力してください")
            End If
            ' An empty field also fails IsDate, so empty input produces both messages.
            If Not IsDate(collection("search_date")) Then
                ModelState.AddModelError("", "有効な日付を入力してください")
            End If
            If Not ModelState.IsValid Then
                ' Returns the view with no model and no search_date_value; the ModelState errors
                ' carry the messages.
                Return View()
            End If

            ' IsDate has already accepted the text, so this parse is expected to succeed.
            search_date = Date.Parse(collection("search_date"))

        End If

        ViewData("search_date_value") = search_date.ToString("yyyy/MM/dd")
        '訪問者を抽出
        Dim conStr = Util.GetConnectionString()
        Dim db = New VisitorDBDataContext(conStr)
        Dim result = From t In db.GetTable(Of Visitor)() _
                    Where _
                     t.VISITOR_DATE >= search_date.ToString("yyyy/MM/dd 00:00:00") AndAlso _
                     t.VISITOR_DATE < search_date.AddDays(1).ToString("yyyy/MM/dd 00:00:00")
                    Order By t.VISITOR_DATE
        Return View(result)
    End Function

    ''' <summary>
    ''' Shows one visit by SEQ_ID, copying its columns into ViewData: text passes through
    ''' Util.GetHtmlEncode, dates are formatted to seconds, and an unset START_DATE or END_DATE
    ''' shows as an empty string.
    ''' </summary>
    Function Detail(ByVal id As Integer) As ActionResult

        Dim conStr = Util.GetConnectionString()
        Dim db = New VisitorDBDataContext(conStr)
        Dim table = db.GetTable(Of Visitor)()
        Dim query = From t In table _
                    Where _
                        t.SEQ_ID = id

        ' Count runs its own query; First below runs another, so the record is read in a second
        ' round trip.
        If query.Count = 0 Then
            'リストにないidから来た場合は管理者メニューにリダイレクト
            Return RedirectToAction("Maintenance", "Home")
        End If
        '表示するレコード
        Dim record = (From t In query Select t).First
        ViewData("seq_id") = record.SEQ_ID
        ViewData("visitor_company") = Util.GetHtmlEncode(record.VISITOR_COMPANY)
        ViewData("visitor_name") = Util.GetHtmlEncode(record.VISITOR_NAME)
        ViewData("visitor_date") = record.VISITOR_DATE.ToString("yyyy/MM/dd HH:mm:ss")
        ViewData("comment") = Util.GetHtmlEncode(record.COMMENT)
        ' START_DATE and END_DATE are nullable and are filled by the setStartDate and setEndDate
        ' calls in the POST Detail action.
        If Not record.START_DATE.HasValue Then
            ViewData("start_date") = ""
        Else
            ViewData("start_date") = record.START_DATE.Value.ToString("yyyy/MM/dd HH:mm:ss")
        End If
        If Not record.END_DATE.HasValue Then
            ViewData("end_date") = ""
        Else
            ViewData("end_date") = record.END_DATE.Value.ToString("yyyy/MM/dd HH:mm:ss")
        End If
        ViewData("registant_unit") = Util.GetHtmlEncode(record.REGISTRANT_UNIT)
        ViewData("registant_name") = Util.GetHtmlEncode(record.REGISTRANT_NAME)
        ViewData("contact_no") = Util.GetHtmlEncode(record.CONTACT_NO)
        ViewData("create_date") = record.CREATE_DATE.ToString("yyyy/MM/dd HH:mm:ss")

        Return View()
    End Function

    ''' <summary>
    ''' Handles the detail page buttons: "戻る" returns to the list, while the two timestamp buttons
    ''' first check the id exists and then call setStartDate or setEndDate with only the id.
    ''' </summary>
    <HttpPost()> _
    Function Detail(ByVal id As Integer, ByVal collection As FormCollection) As ActionResult

        If collection("button") = "戻る" Then
            Return RedirectToAction("Index", "Home")
        ElseIf collection("button") = "訪問時間をセット" Then
            Dim conStr = Util.GetConnectionString()
            Dim db = New VisitorDBDataContext(conStr)
            Dim table = db.GetTable(Of Visitor)()
            Dim query = From t In table _
                        Where _
                            t.SEQ_ID = id

            If query.Count = 0 Then
                'リストにないidから来た場合は管理者メニューにリダイレクト
                Return RedirectToAction("Maintenance", "Home")
            End If

            Try
                ' Any exception from the procedure call or SubmitChanges sends the user to
                ' Maintenance instead of the list.
                db.setStartDate(id)
                db.SubmitChanges()
            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try

            Return RedirectToAction("Index", "Home")
        ElseIf collection("button") = "退出時間をセット" Then
            Dim conStr = Util.GetConnectionString()
            Dim db = New VisitorDBDataContext(conStr)
            Dim table = db.GetTable(Of Visitor)()
            Dim query = From t In table _
                        Where _
                            t.SEQ_ID = id

            If query.Count = 0 Then
                'リストにないidから来た場合は管理者メニューにリダイレクト
                Return RedirectToAction("Maintenance", "Home")
            End If

            Try
                db.setEndDate(id)
                db.SubmitChanges()
            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try

            Return RedirectToAction("Index", "Home")
        Else
            ' A button value other than the three known ones goes to Maintenance.
            Return RedirectToAction("Maintenance", "Home")
        End If

    End Function

    ''' <summary>
    ''' Removing VisitorData here means a registration started later begins with an empty form.
    ''' </summary>
    Function Visitor() As ActionResult
        'この画面に遷移時はセッションは全部削除
        Session("VisitorData") = Nothing
        '　初期状態では検索結果を非表示
        Return View()
    End Function

    <HttpPost()> _
    Function Visitor(ByVal collection As FormCollection) As ActionResult

        If collection("button") = "新規登録" Then
            Return RedirectToAction("NewVisitor", "Home")
        ElseIf collection("button") = "検索" Then

            ' The trimmed value is written back into the form collection, so the echoed field and
            ' the query both use it.
            collection("company") = collection("company").Trim

            '値を保持
            ViewData("company_value") = collection("company")

            '訪問者を抽出
            Dim conStr = Util.GetConnectionString()
            Dim db = New VisitorDBDataContext(conStr)
            ' The company must match exactly; for example " ABC " becomes "ABC" and matches only
            ' rows whose VISITOR_COMPANY is exactly "ABC".
            Dim result = From t In db.GetTable(Of Visitor)() _
                        Where _
                        t.VISITOR_COMPANY = collection("company")

            '検索結果を表示
            Return View(result)
        Else
            Return RedirectToAction("Maintenance", "Home")
        End If
    End Function


    ''' <summary>
    ''' Refills the input form from the session object, which is present after "戻る" on the confirm
    ''' page or after a failed validation.
    ''' </summary>
    Function NewVisitor() As ActionResult

        '確認画面からの戻りの場合で、セッションが残っている場合、セッションに保存したデータをViewに渡す（再入力してもらう）
        Dim data As VisitorData = TryCast(Session("VisitorData"), VisitorData)
        If data IsNot Nothing Then
            ViewData("visitor_company_value") = data.VisitorCompany
            ViewData("visitor_name_value") = data.VisitorName
            ViewData("visitor_date_value") = data.VisitorDate
            ViewData("comment_value") = data.Comment
            ViewData("registant_unit_value") = data.RegistantUnit
            ViewData("registant_name_value") = data.RegistantName
            ViewData("contact_no_value") = data.ContactNo
        End If

        Return View()
    End Function

    <HttpPost()> _
    Function NewVisitor(ByVal collection As FormCollection) As ActionResult

        ' Trims every field, stores the values in the session, validates, then either redisplays
        ' the form with errors or redirects to the confirm page.
        If collection("button") = "確認" Then
            'ユーザーが入力した情報の全てのテキストの前後の空白文字をトリムする
            collection("visitor_company") = collection("visitor_company").Trim
            collection("visitor_name") = collection("visitor_name").Trim
            collection("visitor_date") = collection("visitor_date").Trim
            collection("comment") = collection("comment").Trim
            collection("registant_unit") = collection("registant_unit").Trim
            collection("registant_name") = collection("registant_name").Trim
            collection("contact_no") = collection("contact_no").Trim

            'ユーザーが入力した情報をクラスに保存（そのデータをセッションキーで保存）
            Dim data = New VisitorData
            data.VisitorCompany = collection("visitor_company")
            data.VisitorName = collection("visitor_name")
            data.VisitorDate = collection("visitor_date")
            data.Comment = collection("comment")
            data.RegistantUnit = collection("registant_unit")
            data.RegistantName = collection("registant_name")
            data.ContactNo = collection("contact_no")
            ' The data is stored before validation, so even invalid input is refilled when the
            ' form is shown again.
            Session("VisitorData") = data

            '入力検証（値の中身はクラスにアクセスする）

            If data.VisitorCompany = "" Then
                ModelState.AddModelError("", "訪問者（会社名）は必須項目です")
            End If
            If Util.IncludeSpecialCharacter(data.VisitorCompany) Then
                ModelState.AddModelError("", "訪問者（会社名）に機種依存文字は使えません")
            End If

            If data.VisitorName = "" Then
                ModelState.AddModelError("", "訪問者（名前）は必須項目です")
            End If
            If Util.IncludeSpecialCharacter(data.VisitorName) Then
                ModelState.AddModelError("", "訪問者（名前）に機種依存文字は使えません")
            End If

            ' An empty date also fails Date.Parse below, so it collects more than one message.
            If data.VisitorDate = "" Then
                ModelState.AddModelError("", "訪問日時は必須項目です")
            End If
            If Not Util.IsYYYYMMDDHHMM(data.VisitorDate) Then
                ModelState.AddModelError("", "訪問日時はYYYY/MM/DD HH:MMの形式で入力してください")
            End If
            ' Parsing is checked on its own, so any text Date.Parse rejects gets this message
            ' whatever the shape check returned.
            Dim dateValidity As Boolean = True
            Dim dateValue As DateTime
            Try
                dateValue = Date.Parse(data.VisitorDate)
            Catch ex As Exception
                dateValidity = False
            End Try
            If Not dateValidity Then
                ModelState.AddModelError("", "訪問日時は有効な日時で入力してください")
            End If

            ' The comment is optional; only its characters are checked.
            If Util.IncludeSpecialCharacter(data.Comment) Then
                ModelState.AddModelError("", "コメントに機種依存文字は使えません")
            End If

            If data.RegistantUnit = "" Then
                ModelState.AddModelError("", "登録者（部署）は必須項目です")
            End If
            If Util.IncludeSpecialCharacter(data.RegistantUnit) Then
                ModelState.AddModelError("", "登録者（部署）に機種依存文字は使えません")
            End If

            If data.RegistantName = "" Then
                ModelState.AddModelError("", "登録者（名前）は必須項目です")
            End If
            If Util.IncludeSpecialCharacter(data.RegistantName) Then
                ModelState.AddModelError("", "登録者（名前）に機種依存文字は使えません")
            End If

            ' The empty Then branch makes the contact number optional: the error is added only
            ' when it is non-empty and Util.IsContactNo returns False.
            If data.ContactNo = "" OrElse _
                Util.IsContactNo(data.ContactNo) Then
            Else
                ModelState.AddModelError("", "コンタクト先(内線番号)は数字,(,),-のみ使えます")
            End If

            'エラーがある場合は登録画面に戻る
            If Not ModelState.IsValid Then
                ' Calling the GET action directly refills the form from the session data just
                ' stored, and the ModelState errors appear in the same response.
                Return NewVisitor()
            End If

            '確認画面にリダイレクト
            Return RedirectToAction("NewVisitorConfirm", "Home")

        Else
            '考えられないパターン
            Return RedirectToAction("Maintenance", "Home")
        End If
    End Function

    ''' <summary>
    ''' Shows the stored values for confirmation; reaching this page without session data redirects
    ''' to Maintenance.
    ''' </summary>
    Function NewVisitorConfirm() As ActionResult
        Dim data As VisitorData = TryCast(Session("VisitorData"), VisitorData)

        If data Is Nothing Then
            '通常ありえないパターン。入力検証して確認画面にきているはず。
            Return RedirectToAction("Maintenance", "Home")
        End If

        ViewData("visitor_company") = data.VisitorCompany
        ViewData("visitor_name") = data.VisitorName
        ViewData("visitor_date") = data.VisitorDate
        ViewData("comment") = data.Comment
        ViewData("registant_unit") = data.RegistantUnit
        ViewData("registant_name") = data.RegistantName
        ViewData("contact_no") = data.ContactNo

        Return View()
    End Function

    <HttpPost()> _
    Function NewVisitorConfirm(ByVal collection As FormCollection) As ActionResult

        ' The session check comes before the button check, so both buttons require the stored
        ' data.
        Dim data As VisitorData = TryCast(Session("VisitorData"), VisitorData)

        If data Is Nothing Then
            '通常ありえないパターン。
            Return RedirectToAction("Maintenance", "Home")
        End If

        ' Going back keeps the session data, so NewVisitor refills the form.
        If collection("button") = "戻る" Then
            '入力画面に戻る
            Return RedirectToAction("NewVisitor", "Home")

        ElseIf collection("button") = "保存" Then
            'データベースに保存

            Dim conStr = Util.GetConnectionString()
            Dim db = New VisitorDBDataContext(conStr)

            Try
                'seqId以外のパラメータを渡してSPを実行して登録　SEQ_ID列は自動で行われる
                db.InsertVisitor(data.VisitorCompany, data.VisitorName, Date.Parse(data.VisitorDate), data.Comment, data.RegistantName, data.RegistantUnit, data.ContactNo)
                ' The visit date was validated as parseable before the redirect here, so
                ' Date.Parse receives the same checked text.
                db.SubmitChanges()
            Catch ex As Exception
                Return RedirectToAction("Maintenance", "Home")
            End Try

            ' The session data is removed only after a successful save; a failure goes to
            ' Maintenance, which clears the session anyway.
            Session("VisitorData") = Nothing
            ' MessageBox reads these two keys to show the result.
            Session("MessageBoxTitle") = "登録完了"
            Session("MessageBoxMessage") = "訪問者の登録が完了しました"
            Return RedirectToAction("MessageBox", "Home")

        Else
            '考えられないパターン
            Return RedirectToAction("Maintenance", "Home")
        End If

    End Function

    ''' <summary>
    ''' Clears every session key, including VisitorData and the message keys, which is why all error
    ''' paths can land here without leaving a registration half done.
    ''' </summary>
    Function Maintenance() As ActionResult
        'この画面に遷移時はセッションは全部削除
        Session.Clear()
        Return View()
    End Function

    ''' <summary>
    ''' Copies the message keys into ViewData; if they are absent, the view receives Nothing for
    ''' both.
    ''' </summary>
    Function MessageBox() As ActionResult
        ViewData("MessageBoxTitle") = Session("MessageBoxTitle")
        ViewData("MessageBoxMessage") = Session("MessageBoxMessage")
        Return View()
    End Function

    <HttpPost()> _
    Function MessageBox(ByVal collection As FormCollection) As ActionResult
        ' Clearing the keys before returning to the list keeps a later MessageBox visit from
        ' showing the old message.
        Session("MessageBoxTitle") = Nothing
        Session("MessageBoxMessage") = Nothing
        Return RedirectToAction("Index", "Home")
    End Function

    Function About() As ActionResult
        Return View()
    End Function
End Class
