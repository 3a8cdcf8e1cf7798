' Gathers shared web helpers that read configuration, registry values and a lookup XML file, plus
' regex input checks. GetAppSetting picks a per-environment value from the diffConfig section
' named by GetEnvironment, falling back to appSettings, and GetConnectionString and GetDataXML use
' it to find their sources. The connection string is assembled from HKEY_LOCAL_MACHINE values,
' with the password decrypted by Crypt.DecryptTripleDES. Every cached method needs a current
' HttpContext with session state, and a cached value lasts for the rest of that user's session.
Imports System.Text.RegularExpressions
Imports System.Web.Mvc

Public Class Util
    ''' <summary>
    ''' DB接続値は web.config に入れておくことは上司の意向で出来ない。
    ''' 但し、HKCUにも 入れる事は禁止。
    ''' よって、Windowsレジストリを利用し、DB接続値を保持する。
    ''' </summary>
    ''' <returns>DB接続文字列</returns>
    Public Shared Function GetConnectionString() As String
        ' The string is built once per session, so registry changes are not seen until a new
        ' session starts.
        If System.Web.HttpContext.Current.Session("SessionDBConnectionString") IsNot Nothing Then
            Return CStr(System.Web.HttpContext.Current.Session("SessionDBConnectionString"))
        End If
        Dim RegKey As String = GetAppSetting("DBConnectionRegKey")
        Dim EncryptedPassword, DBServer, DBPort, DBName, DBUser, DecryptedPassword, DBEncryptedSeedKey As String
        DBServer = getRegValue(RegKey, "DBServer")
        DBPort = getRegValue(RegKey, "DBPort")
        DBName = getRegValue(RegKey, "DBName")
        DBUser = getRegValue(RegKey, "DBUser")
        DBEncryptedSeedKey = getRegValue(RegKey, "DBEncryptedSeedKey")
        EncryptedPassword = getRegValue(RegKey, "DBEncryptedPassword")
        ' The seed key stored beside the password is the sKey for DecryptTripleDES, so the stored
        ' password must have been made by EncryptTripleDES with that same key text.
        DecryptedPassword = Crypt.DecryptTripleDES(DBEncryptedSeedKey, EncryptedPassword)
        ' A blank DBPort leaves Data Source as the server alone; e.g. server db1 with port 1433
        ' gives Data Source=db1,1433.
        System.Web.HttpContext.Current.Session("SessionDBConnectionString") = _
            "Data Source=" & DBServer & CStr(IIf(DBPort = "", "", "," & DBPort)) & ";" & _
            "Initial Catalog=" & DBName & ";" & _
            "User ID=" & DBUser & ";" & _
            "Password=" & DecryptedPassword & ";"
        Return "Data Source=" & DBServer & CStr(IIf(DBPort = "", "", "," & DBPort)) & ";" & _
            "Initial Catalog=" & DBName & ";" & _
            "User ID=" & DBUser & ";" & _
            "Password=" & DecryptedPassword & ";"
    End Function
    ''' <summary>
    ''' レジストリ値を取得する
    ''' </summary>
    ''' <returns>レジストリ値</returns>
    ''' <remarks>レジストリは Win7 x64 の場合、32bitと64bitの例の仕方に要注意。</remarks>
    Public Shared Function getRegValue(ByVal RegKeyPath As String, ByVal Value As String) As String
        Dim regKey As Microsoft.Win32.RegistryKey
        ' Opens read-only under HKEY_LOCAL_MACHINE; a missing key returns an empty string instead
        ' of raising an error.
        regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegKeyPath, False)
        If regKey Is Nothing Then
            Return ""
        End If
        ' A missing value also yields an empty string, and non-string values such as DWORDs come
        ' back through ToString.
        Dim regValue As String = regKey.GetValue(Value, "").ToString()
        regKey.Close()
        Return regValue
    End Function

    Public Shared Function GetDataName(keyNo As String, Code As String) As String
        Dim DataName As String = ""
        Dim xmlElementData As XElement = Util.GetDataXML()

        ' Both attributes are compared as text, so keyNo must match Value1 exactly; an element
        ' lacking Value1 or Value2 throws when the query is enumerated.
        Dim qry As IEnumerable(Of XElement) = From xml As XElement In xmlElementData.Descendants("WebFormData") _
                                            Where xml.Attribute("Value1").Value() = keyNo _
                                            And xml.Attribute("Value2").Value() = Code

        ' When several elements match, the last one's JPNAME is returned; no match returns an
        ' empty string.
        For Each xml As XElement In qry
            DataName = xml.Attribute("JPNAME")
        Next

        Return DataName
    End Function

    Public Shared Function GetDataXML() As XElement
        ' Despite the key name, the parsed XElement itself is cached, so the file is read once per
        ' session and later edits to it are not picked up.
        If System.Web.HttpContext.Current.Session("SessionDataXmlPath") IsNot Nothing Then
            Return CType(System.Web.HttpContext.Current.Session("SessionDataXmlPath"), XElement)
        End If
        Dim DBPath As String = GetAppSetting("DataXmlPath")
        ' The configured value is resolved to a physical file path by Server.MapPath before
        ' loading.
        Dim DataXmlPath As String = System.Web.HttpContext.Current.Server.MapPath(DBPath)
        Dim xmlElementData As XElement = XElement.Load(DataXmlPath)
        System.Web.HttpContext.Current.Session("SessionDataXmlPath") = xmlElementData
        Return xmlElementData
    End Function

    ''' <summary>
    ''' Items are appended to the caller's list, so calling twice with one list duplicates the
    ''' entries.
    ''' </summary>
    Public Shared Sub AddListItem(ByRef ctrl As List(Of SelectListItem), ByVal KeyNo As Integer)
        Dim xmlElementData As XElement = Util.GetDataXML()
        Dim Value2 As String
        Dim JPName As String

        ' Value1 is parsed as a number here but compared as text in GetDataName, so 1.0 matches
        ' KeyNo 1 here but not there; a non-numeric Value1 or SortNo throws during the loop.
        Dim qry As IEnumerable(Of XElement) = From xml As XElement In xmlElementData.Descendants("WebFormData") _
                                        Where CType(xml.Attribute("Value1").Value, Double) = KeyNo _
                                        Order By CType(xml.Attribute("SortNo").Value, Integer)

        ' Items arrive in ascending SortNo order, with Value2 as the submitted value and JPNAME as
        ' the displayed text.
        For Each xml As XElement In qry
            Value2 = xml.Attribute("Value2")
            JPName = xml.Attribute("JPNAME")
            ctrl.Add(New SelectListItem With {
                     .Text = JPName,
                     .Value = Value2
                     })
        Next
    End Sub

    Public Shared Function GetSiteLabel() As String
        If System.Web.HttpContext.Current.Session("SiteLabel") IsNot Nothing Then
            Return CType(System.Web.HttpContext.Current.Session("SiteLabel"), String)
        End If
        Dim Environment As String = GetEnvironment()
        ' Production shows no label, so SiteLabel is empty on PROD and the environment name, e.g.
        ' TEST, elsewhere.
        If Environment = "PROD" Then
            Environment = ""
        End If
        System.Web.HttpContext.Current.Session("SiteLabel") = Environment
        Return Environment
    End Function

    Public Shared Function GetEnvironment() As String
        If System.Web.HttpContext.Current.Session("Environment") IsNot Nothing Then
            Return CType(System.Web.HttpContext.Current.Session("Environment"), String)
        End If
        Dim Environment As String = getRegValue("SOFTWARE\priralin.jp\ENV", "Label") ' DEV, TEST, PROD
        ' A missing key or empty Label value is treated as PROD, so a server without the key uses
        ' production settings.
        If Environment = "" Then
            Environment = "PROD"
        End If
        System.Web.HttpContext.Current.Session("Environment") = Environment
        Return Environment
    End Function

    Public Shared Function GetAppSetting(ByVal Key As String) As String
        ' Each setting is cached under Label plus its key, e.g. LabelDataXmlPath, sharing the
        ' session with the SiteLabel and Environment entries.
        If System.Web.HttpContext.Current.Session("Label" & Key) IsNot Nothing Then
            Return CType(System.Web.HttpContext.Current.Session("Label" & Key), String)
        End If
        Dim Environment As String = GetEnvironment()
        Dim staticValue As String = System.Configuration.ConfigurationManager.AppSettings(Key)
        Dim diffValue As String = ""
        'ハッシュテーブルの取得
        Dim ht As Hashtable = _
            TryCast(System.Configuration.ConfigurationManager.GetSection("diffConfig/" & Environment), Hashtable)
        '設定情報の取得
        diffValue = ht(Key)
        ' The environment section value wins; an empty or missing entry falls back to appSettings.
        ' The section diffConfig/ plus the environment, e.g. diffConfig/TEST, must exist as a
        ' Hashtable, since otherwise ht is Nothing and the lookup throws.
        If diffValue <> "" Then
            System.Web.HttpContext.Current.Session("Label" & Key) = diffValue
            Return diffValue
        Else
            System.Web.HttpContext.Current.Session("Label" & Key) = staticValue
            Return staticValue
        End If
    End Function

#Region "Validations"
    Public Shared Function IsNumeric(ByVal value As String) As Boolean
        ' The * quantifier accepts an empty string, so this returns True for "", as does
        ' IsAlphaNumeric.
        Dim matcher As Regex = New Regex("^[0-9]*$")
        Return matcher.IsMatch(value)
    End Function

    Public Shared Function IsAlphaNumeric(ByVal value As String) As Boolean
        Dim matcher As Regex = New Regex("^[0-9a-zA-Z]*$")
        Return matcher.IsMatch(value)
    End Function

    Public Shared Function IsMail(ByVal value As String) As Boolean
        Dim matcher As Regex = New Regex("^[a-zA-Z_0-9]+([-+.][a-zA-Z_0-9]+)*@[a-zA-Z_0-9]+([-.][a-zA-Z_0-9]+)*\.[a-zA-Z_0-9]+([-.][a-zA-Z_0-9]+)*$")
        Return matcher.IsMatch(value)
    End Function

    Public Shared Function IsKatakana(ByVal value As String) As Boolean
        ' Requires one or more full-width katakana from ァ through ヶ or the ー mark, so hiragana and
        ' half-width katakana fail.
        Dim matcher As Regex = New Regex("^[ァ-ヶ|ー]+$")
        Return matcher.IsMatch(value)
    End Function

    Public Shared Function IsContactNo(ByVal value As String) As Boolean
        ' Accepts digits, hyphens and parentheses in any order, at least one, e.g. 03-1234-5678 or
        ' (03)1234-5678.
        Dim matcher As Regex = New Regex("^[0-9-()]+$")
        Return matcher.IsMatch(value)
    End Function

    Public Shared Function IsYYYYMMDDHHMM(ByVal value As String) As Boolean
        ' Checks only the shape yyyy/MM/dd HH:mm with two-digit fields; values such as month 13 or
        ' hour 25 still pass.
        Dim matcher As Regex = New Regex("^[0-9]{4}[/]{1}[0-9]{2}[/]{1}[0-9]{2}[ ]{1}[0-9]{2}[:]{1}[0-9]{2}$")
        Return matcher.IsMatch(value)
    End Function

    Public Shared Function IncludeSpecialCharacter(ByVal value As String) As Boolean
        ' The pattern has no anchors, so a single listed character anywhere makes this True.
        Dim matcher As Regex = New Regex("[①②③④⑤⑥⑦⑧⑨⑩⑪⑫⑬⑭⑮⑯⑰⑱⑲⑳ⅠⅡⅢⅣⅤ≡∑∫∮√⊥∠∟⊿∵∩∪№㏍℡㊤㊥㊦㊧㊨㈱㈲㈹㍾㍽㍼㍻㍉㎜㎝㎞㎎㎏㏄㍉㌔㌢㍍㌘㌧㌃㌶㍑㍗㌍㌦㌣㌫㍊㌻ⅠⅡⅢⅣⅤⅥⅦⅧⅨⅩ]+")
        Return matcher.IsMatch(value)
    End Function

    Public Shared Function IncludeHarfCharacter(ByVal value As String) As Boolean
        ' True if any ASCII printable character from space to ~, or any half-width katakana from ｡
        ' to ﾟ, appears anywhere.
        Dim matcher As Regex = New Regex("[ -~｡-ﾟ]+")
        Return matcher.IsMatch(value)
    End Function

    Public Shared Function IncludeZenAlphabet(ByVal value As String) As Boolean
        ' Unanchored, so one full-width letter anywhere is enough.
        Dim matcher As Regex = New Regex("[ａ-ｚＡ-Ｚ]+")
        Return matcher.IsMatch(value)
    End Function

    Public Shared Function IncludeZenNumeric(ByVal value As String) As Boolean
        ' Unanchored, so one full-width digit anywhere is enough.
        Dim matcher As Regex = New Regex("[０-９]+")
        Return matcher.IsMatch(value)
    End Function

    Public Shared Function GetHtmlEncode(ByVal value As String) As String
        Return System.Web.HttpUtility.HtmlEncode(value)
    End Function

    Public Shared Function GetHtmlDecode(ByVal value As String) As String
        Return System.Web.HttpUtility.HtmlDecode(value)
    End Function

    Public Shared Function ValidatePassword(pwd As String) As Boolean
        Dim allRegex As New Regex("^[a-z|A-Z|0-9]{6,20}$")
        Dim numRegex As New Regex("[0-9]")
        Dim lowerRegex As New Regex("[a-z]")
        Dim upperRegex As New Regex("[A-Z]")

        ' The whole string must be 6 to 20 characters from the class and also contain a digit, a
        ' lowercase and an uppercase letter; e.g. Abc123 passes, abc123 fails for lack of
        ' uppercase.
        If allRegex.IsMatch(pwd) Then
            If numRegex.IsMatch(pwd) And lowerRegex.IsMatch(pwd) And upperRegex.IsMatch(pwd) Then
                Return True
            End If
        End If
        Return False
    End Function

#End Region
End Class
