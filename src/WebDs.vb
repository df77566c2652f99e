Imports System.IO
Imports Newtonsoft.Json

Namespace GalroRix
Public Module WebDs
    ''' <summary>
    ''' Builds an o_VarMyReader request, encrypting only sql and password with
    ''' EncryptDecryptHelper.EncryptWord, and posts it to Querys/MyReader through the shared
    ''' HttpManager instance, whose GetDataSet result is returned directly.
    ''' </summary>
    Public Function MyReader(sql As String, toReader As Boolean, password As String, tableName As String, MyProduct As String) As DataSet
        Try
            Dim resp = HttpManager.Instance
            Dim request As New o_VarMyReader
            request.sql = EncryptDecryptHelper.EncryptWord(sql)
            request.toReader = toReader
            request.password = EncryptDecryptHelper.EncryptWord(password)
            ' tableName and MyProduct, like toReader, are sent without encryption.
            request.tableName = tableName
            request.MyProduct = MyProduct
            ' The True and Nothing arguments are passed the same way by every HttpManager call in
            ' this module.
            Return resp.GetDataSet("Querys/MyReader", request, True, Nothing)
        Catch ex As Exception
            ' Throw without an argument rethrows the caught exception with its original stack
            ' trace, so callers see the HttpManager or encryption failure unchanged.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Identical request and encryption to MyReader with only the endpoint path changed, so any
    ''' change to the request fields has to be made in both.
    ''' </summary>
    Public Function MyReaderEstatistics(sql As String, toReader As Boolean, password As String, tableName As String, MyProduct As String) As DataSet
        Try
            Dim resp = HttpManager.Instance
            Dim request As New o_VarMyReader
            request.sql = EncryptDecryptHelper.EncryptWord(sql)
            request.toReader = toReader
            request.password = EncryptDecryptHelper.EncryptWord(password)
            request.tableName = tableName
            request.MyProduct = MyProduct
            Return resp.GetDataSet("Querys/MyReaderEstatistics", request, True, Nothing)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the remote stream without buffering; unlike GetFileByte and GetIcono, backslashes in
    ''' filePath are kept before encryption.
    ''' </summary>
    Public Function GetFile(password As String, filePath As String) As Stream
        Try
            Dim resp = HttpManager.Instance
            Dim request As New o_VarGetFile
            request.password = EncryptDecryptHelper.EncryptWord(password)
            request.filePath = EncryptDecryptHelper.EncryptWord(filePath)
            Return resp.GetStream("Querys/GetFile", request, True, Nothing)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function GetFileByte(password As String, filePath As String) As Byte()
        Try
            Dim resp = HttpManager.Instance
            Dim request As New o_VarGetFile
            request.password = EncryptDecryptHelper.EncryptWord(password)
            ' Backslashes become forward slashes before encryption, so "img\logo.png" is sent as
            ' the encrypted form of "img/logo.png".
            request.filePath = EncryptDecryptHelper.EncryptWord(filePath.Replace("\", "/"))
            Dim fileStream As MemoryStream = New MemoryStream()
            ' The whole response is copied into memory before returning, so memory use grows with
            ' the file size.
            resp.GetStream("Querys/GetFile", request, True, Nothing).CopyTo(fileStream)
            Return fileStream.ToArray()
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetFileByte against Querys/GetIcono; both nested catch blocks only rethrow, so
    ''' the caller receives the original exception.
    ''' </summary>
    Public Function GetIcono(password As String, filePath As String) As Byte()
        Try
            Try
                Dim resp = HttpManager.Instance
                Dim request As New o_VarGetFile
                request.password = EncryptDecryptHelper.EncryptWord(password)
                request.filePath = EncryptDecryptHelper.EncryptWord(filePath.Replace("\", "/"))
                Dim fileStream As MemoryStream = New MemoryStream()
                resp.GetStream("Querys/GetIcono", request, True, Nothing).CopyTo(fileStream)
                Return fileStream.ToArray()
            Catch ex As Exception
                Throw
            End Try
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Encrypts a fixed password and the application name into an o_RequestUrl, sends it with
    ''' GetUriConection, and turns the JSON text it returns into an o_ResponseUrl.
    ''' </summary>
    Public Function GetUrlConnection(applicationName As String) As o_ResponseUrl
        Try
            Dim resp = HttpManager.Instance
            Dim request As New o_RequestUrl
            request.password = EncryptDecryptHelper.EncryptWord("YOUR_SERVICE_PASSWORD")
            request.applicationName = EncryptDecryptHelper.EncryptWord(applicationName)
            Dim json As String = resp.GetUriConection(request, True, Nothing)
            ' With Json.NET, a reply that is the JSON literal null yields Nothing here instead of
            ' an exception, and malformed JSON throws, which the catch rethrows.
            Return CType(JsonConvert.DeserializeObject(json, GetType(o_ResponseUrl)), o_ResponseUrl)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Carries the fields for both query endpoints; sql and password already hold encrypted text
    ''' when MyReader or MyReaderEstatistics fill them.
    ''' </summary>
    Public Class o_VarMyReader
        Private _sql As String
        Private _toReader As Boolean
        Private _password As String
        Private _tableName As String
        Private _MyProduct As String

        Property sql() As String
            Get
                Return _sql
            End Get
            Set(ByVal value As String)
                _sql = value
            End Set
        End Property

        Property toReader() As Boolean
            Get
                Return _toReader
            End Get
            Set(ByVal value As Boolean)
                _toReader = value
            End Set
        End Property

        Property password() As String
            Get
                Return _password
            End Get
            Set(ByVal value As String)
                _password = value
            End Set
        End Property

        Property tableName() As String
            Get
                Return _tableName
            End Get
            Set(ByVal value As String)
                _tableName = value
            End Set
        End Property

        Property MyProduct() As String
            Get
                Return _MyProduct
            End Get
            Set(ByVal value As String)
                _MyProduct = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Request fields for Querys/GetFile and Querys/GetIcono; the functions above fill both with
    ''' encrypted text.
    ''' </summary>
    Public Class o_VarGetFile
        Private _password As String
        Private _filePath As String

        Property password() As String
            Get
                Return _password
            End Get
            Set(ByVal value As String)
                _password = value
            End Set
        End Property

        Property filePath() As String
            Get
                Return _filePath
            End Get
            Set(ByVal value As String)
                _filePath = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Request for GetUrlConnection; both properties are set to encrypted text before the call.
    ''' </summary>
    Public Class o_RequestUrl
        Private _password As String
        Private _applicationName As String

        Property password() As String
            Get
                Return _password
            End Get
            Set(ByVal value As String)
                _password = value
            End Set
        End Property

        Property applicationName() As String
            Get
                Return _applicationName
            End Get
            Set(ByVal value As String)
                _applicationName = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Target of the GetUrlConnection deserialization; Json.NET matches JSON member names to
    ''' errorExist and url case-insensitively by default, and a missing member leaves False or
    ''' Nothing.
    ''' </summary>
    Public Class o_ResponseUrl
        Private _errorExist As Boolean
        Private _url As String

        Property errorExist() As Boolean
            Get
                Return _errorExist
            End Get
            Set(ByVal value As Boolean)
                _errorExist = value
            End Set
        End Property

        ''' <summary>
        ''' Within this module it is set only by the deserialization in GetUrlConnection.
        ''' </summary>
        Property url() As String
            Get
                Return _url
            End Get
            Set(ByVal value As String)
                _url = value
            End Set
        End Property
    End Class

End Module
End Namespace
