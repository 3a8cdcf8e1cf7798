Imports System.Text
Imports System.Security.Cryptography
Public Class Crypt
    ''' <summary>
    '''  3DES暗号化
    ''' </summary>
    Public Shared Function EncryptTripleDES(sKey As String, sIn As String) As String
        '3DES暗号プロバイダの作成
        Dim des As New TripleDESCryptoServiceProvider()
        'MD5ハッシュ値の作成（3DESの鍵長は16byteなので）
        Dim md5service As New MD5CryptoServiceProvider()
        '鍵の設定
        des.Key = md5service.ComputeHash(ASCIIEncoding.ASCII.GetBytes(sKey))
        'ECBモード
        des.Mode = CipherMode.ECB
        ''''ENCRYPTION''''
        Dim encryptor As ICryptoTransform = des.CreateEncryptor()
        ' Text is read as ASCII, so any character outside 0-127 becomes '?' and cannot be
        ' recovered by DecryptTripleDES.
        Dim in_bytes As Byte() = ASCIIEncoding.ASCII.GetBytes(sIn)
        ' TransformFinalBlock applies the provider's default padding, so output is whole 8-byte
        ' blocks; e.g. 5 input bytes give 8 cipher bytes and 12 Base64 characters.
        Return Convert.ToBase64String(encryptor.TransformFinalBlock(in_bytes, 0, in_bytes.Length))
    End Function

    ''' <summary>
    ''' 3DES暗号復号
    ''' </summary>
    Public Shared Function DecryptTripleDES(sKey As String, sOut As String) As String
        '3DES暗号プロバイダの作成
        Dim des As New TripleDESCryptoServiceProvider()
        'MD5ハッシュ値の作成（3DESの鍵長は16byteなので）
        Dim md5service As New MD5CryptoServiceProvider()
        '鍵の設定
        des.Key = md5service.ComputeHash(ASCIIEncoding.ASCII.GetBytes(sKey))
        'ECBモード
        des.Mode = CipherMode.ECB
        ''''DECRYPTION''''
        Dim decryptor As ICryptoTransform = des.CreateDecryptor()
        ' sOut must be Base64 text from EncryptTripleDES; malformed Base64 throws FormatException
        ' here.
        Dim out_bytes As Byte() = Convert.FromBase64String(sOut)
        Return ASCIIEncoding.ASCII.GetString(decryptor.TransformFinalBlock(out_bytes, 0, out_bytes.Length))
    End Function

    'こっちはキーの作成、ハッシュ化などの処理
    Public Shared Function CreateKey(bytes As Integer) As String
        ' bytes is the count of random bytes, and the hex result is twice that long; e.g. 24 gives
        ' 48 characters, and 0 gives an empty string.
        Dim rngProv As New RNGCryptoServiceProvider()
        Dim value As Byte()
        value = New Byte(bytes - 1) {}
        rngProv.GetBytes(value)

        Return BytesToHexString(value)
    End Function

    Private Shared Function BytesToHexString(bytes As Byte()) As String
        ' 64 is only a starting capacity, filled exactly by 32 input bytes; the builder grows for
        ' longer input.
        Dim hexString As New StringBuilder(64)
        For counter As Integer = 0 To bytes.Length - 1
            ' X2 writes two uppercase hex digits per byte and keeps the leading zero, e.g. 10
            ' becomes 0A.
            hexString.Append(String.Format("{0:X2}", bytes(counter)))
        Next
        Return hexString.ToString()
    End Function
    ''' <summary>
    ''' The 16-byte MD5 digest always encodes to 24 Base64 characters; EncryptSHA1 gives 20 bytes as
    ''' 28 characters and EncryptSHA256 32 bytes as 44.
    ''' </summary>
    Public Shared Function EncryptMD5(PlainText As String) As String
        Dim cipherBytes As Byte()
        Dim plainBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(PlainText)

        ' MD5暗号化クラスのインスタンスを作成
        Dim md5service As New MD5CryptoServiceProvider()

        ' ソースをハッシュ値に変換
        cipherBytes = md5service.ComputeHash(plainBytes)

        ' Base64で文字列に変換
        Return Convert.ToBase64String(cipherBytes)
    End Function

    Public Shared Function EncryptSHA1(PlainText As String) As String
        Dim cipherBytes As Byte()
        Dim plainBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(PlainText)

        ' SHA1ハッシュクラスのインスタンスを作成
        Dim sha1service As New SHA1CryptoServiceProvider()

        ' ソースをハッシュ値に変換
        cipherBytes = sha1service.ComputeHash(plainBytes)

        ' Base64で文字列に変換
        Return Convert.ToBase64String(cipherBytes)
    End Function

    Public Shared Function EncryptSHA256(PlainText As String) As String
        Dim cipherBytes As Byte()
        Dim plainBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(PlainText)

        ' SHA256ハッシュクラスのインスタンスを作成
        Dim sha256service As New SHA256CryptoServiceProvider()

        ' ソースをハッシュ値に変換
        cipherBytes = sha256service.ComputeHash(plainBytes)

        ' Base64で文字列に変換
        Return Convert.ToBase64String(cipherBytes)
    End Function
End Class
