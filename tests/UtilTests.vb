' Unit tests for Util and Crypt that run in-process. Tests that read code lists or the environment
' first start a new session with TestSession.Start and put their values in it. The pure input
' checks and the Crypt tests use no session. Codes is parsed into an XElement and stored under
' SessionDataXmlPath for the lookup and list tests.
Imports System.Web.Mvc

Public Class UtilTests
    ''' <summary>
    ''' Value1 "1" has two entries whose order in the XML is the reverse of their SortNo, so a
    ''' result in SortNo order shows that sorting took place.
    ''' </summary>
    Private Const Codes As String =
        "<WebFormDataList>" &
        "<WebFormData Value1=""1"" Value2=""02"" JPNAME=""来客"" SortNo=""2"" />" &
        "<WebFormData Value1=""1"" Value2=""01"" JPNAME=""業者"" SortNo=""1"" />" &
        "<WebFormData Value1=""2"" Value2=""01"" JPNAME=""本社"" SortNo=""1"" />" &
        "</WebFormDataList>"

    <Fact>
    Public Sub GetDataNameMatchesBothValuesAsStrings()
        TestSession.Start()("SessionDataXmlPath") = XElement.Parse(Codes)
        Assert.Equal("業者", Util.GetDataName("1", "01"))
        Assert.Equal("本社", Util.GetDataName("2", "01"))
        ' "1" does not match "01", so values are compared as strings, and a missing entry gives ""
        ' rather than an error.
        Assert.Equal("", Util.GetDataName("1", "1"))
        Assert.Equal("", Util.GetDataName("3", "01"))
    End Sub

    <Fact>
    Public Sub AddListItemAppendsInSortNoOrder()
        TestSession.Start()("SessionDataXmlPath") = XElement.Parse(Codes)
        Dim items = New List(Of SelectListItem) From {New SelectListItem With {.Text = "", .Value = ""}}
        ' Only the entries with Value1 "1" are appended after the existing blank item: "01"
        ' (SortNo 1) comes before "02" (SortNo 2).
        Util.AddListItem(items, 1)
        Assert.Equal({"", "01", "02"}, items.Select(Function(i) i.Value))
        Assert.Equal("業者", items(1).Text)
    End Sub

    <Fact>
    Public Sub GetSiteLabelIsEmptyForProdAndTheLabelOtherwise()
        TestSession.Start()
        ' A fresh session has no Environment entry; GetEnvironment then gives PROD, and the label
        ' for PROD is empty.
        Assert.Equal("", Util.GetSiteLabel()) ' setup.sh writes ENV Label PROD
        Assert.Equal("PROD", Util.GetEnvironment())
        ' A value set in the session overrides the environment, and a non-PROD environment is
        ' shown as its own label.
        TestSession.Start()("Environment") = "TEST"
        Assert.Equal("TEST", Util.GetSiteLabel())
    End Sub

    <Fact>
    Public Sub InputChecks()
        Assert.True(Util.IsYYYYMMDDHHMM("2026/12/24 09:05"))
        ' A one-digit hour fails, so each field must have exactly two digits.
        Assert.False(Util.IsYYYYMMDDHHMM("2026/12/24 9:05"))
        Assert.False(Util.IsYYYYMMDDHHMM("2026-12-24 09:05"))
        Assert.True(Util.IsContactNo("03-(1234)-5678"))
        Assert.False(Util.IsContactNo("内線12"))
        ' An empty string is not accepted as a contact number.
        Assert.False(Util.IsContactNo(""))
        Assert.True(Util.IncludeSpecialCharacter("株式会社①"))
        Assert.True(Util.IncludeSpecialCharacter("㈱山田"))
        Assert.False(Util.IncludeSpecialCharacter("株式会社山田"))
        Assert.True(Util.IsNumeric("0123"))
        Assert.False(Util.IsNumeric("12a"))
        Assert.True(Util.IsAlphaNumeric("abc123"))
        Assert.False(Util.IsAlphaNumeric("abc-123"))
        Assert.True(Util.IsMail("taro.yamada@example.co.jp"))
        Assert.False(Util.IsMail("taro@example"))
        Assert.True(Util.IsKatakana("ヤマダタロー"))
        Assert.False(Util.IsKatakana("やまだ"))
        Assert.True(Util.IncludeHarfCharacter("山田ﾀﾛｳ"))
        Assert.False(Util.IncludeHarfCharacter("山田太郎"))
        Assert.True(Util.IncludeZenAlphabet("山田Ａ"))
        Assert.False(Util.IncludeZenAlphabet("山田A"))
        Assert.True(Util.IncludeZenNumeric("内線１２"))
        Assert.False(Util.IncludeZenNumeric("内線12"))
    End Sub

    <Fact>
    Public Sub HtmlEncodeAndDecode()
        Assert.Equal("&lt;b&gt;A&amp;B&lt;/b&gt;", Util.GetHtmlEncode("<b>A&B</b>"))
        Assert.Equal("<b>A&B</b>", Util.GetHtmlDecode("&lt;b&gt;A&amp;B&lt;/b&gt;"))
    End Sub

    <Fact>
    Public Sub ValidatePasswordNeedsDigitLowerUpperAndSixToTwenty()
        Assert.True(Util.ValidatePassword("abcDE1"))
        Assert.False(Util.ValidatePassword("abcDEF"))
        Assert.False(Util.ValidatePassword("abcde1"))
        Assert.False(Util.ValidatePassword("ABCDE1"))
        ' These four cases fail in turn: five characters is too short, 21 characters is too long,
        ' and "!" is outside the allowed characters.
        Assert.False(Util.ValidatePassword("abcD1"))
        Assert.False(Util.ValidatePassword("abcDE1abcDE1abcDE1abc"))
        Assert.False(Util.ValidatePassword("abcDE1!"))
    End Sub
End Class

Public Class CryptTests
    <Fact>
    Public Sub TripleDesRoundTripsAndAgreesWithTheStoredPasswordScheme()
        Assert.Equal("qKTogz8+o0U=", Crypt.EncryptTripleDES("seed", "secret")) ' openssl des-ede-ecb, key MD5(seed)
        Assert.Equal("secret", Crypt.DecryptTripleDES("seed", "qKTogz8+o0U="))
        ' A 17-byte text spans three 8-byte blocks, so the round trip also covers padding over
        ' several blocks.
        Assert.Equal("VmsPass1 long one", Crypt.DecryptTripleDES("other", Crypt.EncryptTripleDES("other", "VmsPass1 long one")))
        ' Decrypting with the wrong seed gives a different key, so it throws; ThrowsAny accepts
        ' any exception type.
        Assert.ThrowsAny(Of Exception)(Function() Crypt.DecryptTripleDES("wrong", "qKTogz8+o0U="))
    End Sub

    <Fact>
    Public Sub CreateKeyGivesTwoHexCharactersPerByte()
        ' 16 random bytes give 32 uppercase hex characters, and two calls should not produce the
        ' same key.
        Assert.Matches("^[0-9A-F]{32}$", Crypt.CreateKey(16))
        Assert.NotEqual(Crypt.CreateKey(16), Crypt.CreateKey(16))
    End Sub

    <Fact>
    Public Sub HashesAreBase64OfTheUtf8Digest()
        ' The digest lengths show in the Base64 output: 16 bytes give 24 characters, 20 bytes give
        ' 28, and 32 bytes give 44.
        Assert.Equal("kAFQmDzST7DWlj99KOF/cg==", Crypt.EncryptMD5("abc"))
        Assert.Equal("qZk+NkcGgWq6PiVxeFDCbJzQ2J0=", Crypt.EncryptSHA1("abc"))
        Assert.Equal("ungWv48Bz+pBQUDeXa4iI7ADYaOWF3qctBD/YfIAFa0=", Crypt.EncryptSHA256("abc"))
    End Sub
End Class
