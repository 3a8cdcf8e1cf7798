Imports System.Web
Imports System.Web.SessionState

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A real HttpContext with a new, empty session, as Util's calls find under the site.</summary>
Module TestSession
    Function Start() As HttpSessionState
        Dim context = New HttpContext(New HttpRequest("", "http://127.0.0.1/", ""), New HttpResponse(New IO.StringWriter()))
        SessionStateUtility.AddHttpSessionStateToContext(context, New HttpSessionStateContainer("test", New SessionStateItemCollection(),
            New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        HttpContext.Current = context
        Return context.Session
    End Function

    ''' <summary>The key that setup.sh writes, as Web.config names it.</summary>
    Public Const RegKey As String = "SOFTWARE\priralin.jp\VisitorManagementSystem"
End Module
