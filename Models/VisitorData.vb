''' <summary>
''' 新規登録画面で入力された値（確認画面まではセッションに保存する）
''' </summary>
Public Class VisitorData
    Public Property VisitorCompany As String
    Public Property VisitorName As String
    ''' <summary>
    ''' VisitorDate is held as the entered text rather than a Date, so it can store a value that
    ''' fails validation.
    ''' </summary>
    Public Property VisitorDate As String
    Public Property Comment As String
    Public Property RegistantUnit As String
    Public Property RegistantName As String
    Public Property ContactNo As String
End Class
