Imports System.Security.Cryptography
Imports System.Text
Namespace GalroRix
''' <summary>
''' Both methods build Triple DES the same way from KEY, so only text produced by EncryptWord with
''' the same KEY decrypts; a null argument makes the UTF8 or Base64 conversion throw.
''' </summary>
Public Class EncryptDecryptHelper
    ' 暗号化キー
    ' 128bitのキーを与える（ASCIIコードのみ使用可能）
    ' 服务器端加密KEY要和Client加密KEY一致
    Private Const KEY As String = "<ENCRYPTION_KEY>"

    ' <summary>
    ' 文字列の暗号化
    ' </summary>
    ' <param name="Encryptval">暗号化したい文字列</param>
    Public Shared Function EncryptWord(ByVal Encryptval As String) As String

        'キー文字列をバイト配列に変換
        Dim keyByte() As Byte = System.Text.Encoding.UTF8.GetBytes(KEY)

        '暗号化対象文字列をバイト配列に変換
        Dim valByte As Byte() = Encoding.UTF8.GetBytes(Encryptval)
        'TripleDESCryptoServiceProviderオブジェクトの作成
        Dim des As New TripleDESCryptoServiceProvider

        'キーを設定
        Dim md5 As New MD5CryptoServiceProvider
        ' The 16-byte MD5 hash of KEY, not KEY itself, becomes the Triple DES key, so a KEY string
        ' of any length gives a valid key size.
        keyByte = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(KEY))
        md5.Clear()
        des.Key = keyByte
        'アルゴリズムのモードを設定
        des.Mode = System.Security.Cryptography.CipherMode.ECB
        'アルゴリズムのパディングモードを設定
        des.Padding = System.Security.Cryptography.PaddingMode.PKCS7
        '暗号化オブジェクトを作成
        Dim encryptor As ICryptoTransform = des.CreateEncryptor()

        '暗号化を実行
        Dim encryptedValue() As Byte = encryptor.TransformFinalBlock(valByte, 0, valByte.Length)

        'リソースを解放
        des.Clear()


        ' PKCS7 always pads to a whole 8-byte block, so a 5-byte input gives 8 cipher bytes and 12
        ' Base64 characters, and an 8-byte input gives 16 bytes and 24 characters.
        Return Convert.ToBase64String(encryptedValue, 0, encryptedValue.Length)

    End Function


    ' <summary>
    ' 文字列の復号化
    ' </summary>
    ' <param name="DecryptText">復号化したい文字列</param>
    Public Shared Function DecryptWord(ByVal DecryptText As String) As String
        'キー文字列をバイト配列に変換
        Dim keyByte() As Byte = System.Text.Encoding.UTF8.GetBytes(KEY)

        '復号化対象文字列をバイト配列に変換
        Dim valByte() As Byte = Convert.FromBase64String(DecryptText)

        'TripleDESCryptoServiceProviderオブジェクトの作成
        Dim des As New TripleDESCryptoServiceProvider

        'キーを設定
        Dim md5 As New MD5CryptoServiceProvider
        ' Must derive the key exactly as EncryptWord does, or decryption fails on padding or
        ' yields other text.
        keyByte = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(KEY))
        md5.Clear()
        des.Key = keyByte
        'アルゴリズムのモードを設定
        des.Mode = System.Security.Cryptography.CipherMode.ECB
        'アルゴリズムのパディングモードを設定
        des.Padding = System.Security.Cryptography.PaddingMode.PKCS7
        '復号化オブジェクトを作成
        Dim decryptor As ICryptoTransform = des.CreateDecryptor()

        '復号化を実行
        Dim decryptedValue() As Byte = decryptor.TransformFinalBlock(valByte, 0, valByte.Length)

        'リソースを解放
        des.Clear()

        ' Malformed Base64 has already thrown FormatException; a wrong key or corrupted bytes
        ' usually throw CryptographicException at the padding check in TransformFinalBlock.
        Return System.Text.Encoding.UTF8.GetString(decryptedValue)
    End Function
End Class
End Namespace
