Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text

''' <summary>
''' Calls WebDs against the local service at ConstUri.URISTRING and checks the returned DataSets,
''' file bytes and application URLs, plus the failure path for a wrong service key. The last test
''' bypasses WebDs and posts to Querys/MyReader with HttpClient to show the wire contract. In that
''' contract the sql and password fields are encrypted with EncryptWord, and the Basic credentials
''' are themselves encrypted before Base64. The response body is deflate-compressed JSON.
''' </summary>
Public Class WebDsTests
    ''' <summary>
    ''' Selects five consecutive days, ordered by date so that the rows can be compared in sequence.
    ''' </summary>
    Const CONSULTA As String = "SELECT fecha, semana FROM administracionOnline.dbo.fechas WHERE fecha BETWEEN '20240301' AND '20240305' ORDER BY fecha"

    <Fact>
    Public Sub MyReaderDevuelveLasFilasEnLaTablaPedida()
        ' The fourth argument names the DataTable that receives the rows.
        Dim datos As DataSet = WebDs.MyReader(CONSULTA, False, CLAVE_SERVICIO, "Fechas", "Pruebas")
        Assert.Equal(Enumerable.Range(1, 5).Select(Function(d) New Date(2024, 3, d)), datos.Tables("Fechas").Rows.Cast(Of DataRow).Select(Function(f) CDate(f("fecha"))))
    End Sub

    <Fact>
    Public Sub MyReaderEstatisticsConLector()
        Dim datos As DataSet = WebDs.MyReaderEstatistics(CONSULTA, True, CLAVE_SERVICIO, "Estadisticas", "Pruebas")
        Assert.Equal(5, datos.Tables("Estadisticas").Rows.Count)
        Assert.Equal(9, CInt(datos.Tables("Estadisticas").Rows(0)("semana")))
    End Sub

    <Fact>
    Public Sub FicherosEIconoLleganConSusBytes()
        Dim ruta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".bin")
        ' i*7 mod 256 gives a varied byte pattern across 5000 bytes, so a download that is
        ' truncated, padded or shifted fails the comparison.
        Dim bytes As Byte() = Enumerable.Range(0, 5000).Select(Function(i) CByte(i * 7 Mod 256)).ToArray()
        File.WriteAllBytes(ruta, bytes)
        Assert.Equal(bytes, WebDs.GetFileByte(CLAVE_SERVICIO, ruta))
        Using copia As New MemoryStream
            WebDs.GetFile(CLAVE_SERVICIO, ruta).CopyTo(copia)
            Assert.Equal(bytes, copia.ToArray())
        End Using
        Dim icono As String = Path.ChangeExtension(ruta, ".ico")
        ' A blank 16x16 bitmap saved as an icon yields a real .ico file, whose exact bytes
        ' GetIcono must return.
        Using mapa As New Drawing.Bitmap(16, 16), ico As Drawing.Icon = Drawing.Icon.FromHandle(mapa.GetHicon()), fichero As New FileStream(icono, FileMode.Create)
            ico.Save(fichero)
        End Using
        Assert.Equal(File.ReadAllBytes(icono), WebDs.GetIcono(CLAVE_SERVICIO, icono))
    End Sub

    <Fact>
    Public Sub UrlDeUnaAplicacionConocidaYDeOtraDesconocida()
        Dim conocida As WebDs.o_ResponseUrl = WebDs.GetUrlConnection("Portal")
        Assert.False(conocida.errorExist)
        Assert.Equal("http://127.0.0.1:8088/portal/", conocida.url)
        ' An unknown application name is reported through errorExist rather than by an exception.
        Assert.True(WebDs.GetUrlConnection("NoExiste").errorExist)
    End Sub

    <Fact>
    Public Sub ClaveErroneaFallaYSeRegistra()
        Dim log As String = LogDe(Sub() Assert.ThrowsAny(Of Exception)(Function() WebDs.MyReader(CONSULTA, False, "otra", "Fechas", "Pruebas")))
        Assert.Contains("Querys/MyReader: ", log)
        Assert.ThrowsAny(Of Exception)(Function() WebDs.GetFileByte("otra", "/etc/hostname"))
    End Sub

    <Fact>
    Public Sub CredencialesBasicYRespuestaDeflate()
        Dim peticion As New WebDs.o_VarMyReader With {.sql = EncryptDecryptHelper.EncryptWord(CONSULTA), .password = EncryptDecryptHelper.EncryptWord(CLAVE_SERVICIO), .tableName = "T"}
        Using cliente As New HttpClient With {.BaseAddress = New Uri(ConstUri.URISTRING)}
            Dim buenas As String = EncryptDecryptHelper.EncryptWord(BasicAuthMessageHandler.USERHTTP & ":" & BasicAuthMessageHandler.PASSWORDHTTP)
            For Each credencial In {EncryptDecryptHelper.EncryptWord("otro:usuario"), "sin cifrar"}
                ' An encrypted but unknown pair and plain unencrypted text must both get a 401
                ' response.
                cliente.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(credencial)))
                Assert.Equal(HttpStatusCode.Unauthorized, cliente.PostAsJsonAsync("Querys/MyReader", peticion).Result.StatusCode)
            Next
            cliente.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(buenas)))
            Dim respuesta As HttpResponseMessage = cliente.PostAsJsonAsync("Querys/MyReader", peticion).Result
            Assert.Equal(HttpStatusCode.OK, respuesta.StatusCode)
            ' A default HttpClient does not decompress the deflate body, so
            ' DeCompressionHelper.InflateByte is applied by hand. The resulting JSON uses the
            ' table name as its key.
            Assert.Equal({"deflate"}, respuesta.Content.Headers.ContentEncoding)
            Dim json As String = Encoding.UTF8.GetString(DeCompressionHelper.InflateByte(respuesta.Content.ReadAsByteArrayAsync().Result))
            Assert.StartsWith("{""T"":[{""fecha"":""2024-03-01", json)
            peticion.sql = EncryptDecryptHelper.EncryptWord("SELECT * FROM no_existe")
            Dim fallo As String = cliente.PostAsJsonAsync("Querys/MyReader", peticion).Result.Content.ReadAsStringAsync().Result
            ' A SQL error still comes back in the response body, and its text names the missing
            ' table.
            Assert.Contains("no_existe", fallo)
        End Using
    End Sub
End Class
