''' <summary>
''' Pins down FechasHelper, whose helpers take dates as yyyyMMdd text, by checking fixed inputs
''' against exact expected strings or numbers. The cases cover month and year arithmetic with
''' end-of-month clamping across leap years, Monday-based week starts, month and day names, short
''' month names mapped to numbers, and the exception messages for input that cannot be parsed.
''' </summary>
Public Class FechasHelperTests
    <Fact>
    Public Sub AyudantesDeFechasSobreTextoYyyyMMdd()
        ' 31 January plus one month has no 31 February, so the result clamps to the 29th of
        ' leap-year 2024. One day before 1 March lands on the same date.
        Assert.Equal("20240229", FechasHelper.addMonths("20240131", 1))
        Assert.Equal("20240229", FechasHelper.addDays("20240301", -1))
        Assert.Equal("20240311", FechasHelper.fechaInicioSemana("20240313"))
        Assert.Equal("20240301", FechasHelper.fechaInicioMesActual("20240315"))
        Assert.Equal("20240331", FechasHelper.fechaFinMesActual("20240315"))
        Assert.Equal("20240101", FechasHelper.fechaInicioAño("20240315"))
        Assert.Equal("20241231", FechasHelper.fechaFinAño("20240315"))
        Assert.Equal("20230101", FechasHelper.fechaInicioAñoAnterior("20240315"))
        Assert.Equal("20231231", FechasHelper.fechaFinAñoAnterior("20240315"))
        Assert.Equal("20250315", FechasHelper.fechaAñoProximo("20240315"))
        Assert.Equal("march", FechasHelper.nombreMesIngles("20240315"))
        ' The thread is switched to en-GB to show that nombreMes returns the Spanish upper-case
        ' name whatever the current culture is. The Finally block restores the saved culture so
        ' that later tests do not run under en-GB.
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            Assert.Equal("MARZO", FechasHelper.nombreMes("20240315"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Assert.Equal("Friday", FechasHelper.nombreDiaIngles("20240315"))
        Assert.Equal("2024-03-15", FechasHelper.formateaFechaParaSQLDate_String("20240315"))
        Assert.Equal("03", FechasHelper.mesDeFechaLargo("20240315"))
        Assert.Equal(3, FechasHelper.mesCortoEspañolANumero("mar"))
        Assert.Equal("201807", FechasHelper.creaFechaStringyyyyMMdd(2018, 7))
    End Sub

    <Fact>
    Public Sub SemanaEmpiezaEnLunesYUnDomingoCierraLaAnterior()
        ' 17 March 2024 is a Sunday and still maps to Monday the 11th, so each week runs from
        ' Monday to Sunday.
        Assert.Equal("20240311", FechasHelper.fechaInicioSemana("20240317"))
    End Sub

    <Fact>
    Public Sub MesAnteriorCruzaElAñoYAjustaElDia()
        Assert.Equal("20231231", FechasHelper.fechaFinMesAnterior("20240110"))
        Assert.Equal("20231201", FechasHelper.fechaInicioMesAnterior("20240115"))
        Assert.Equal("20240229", FechasHelper.fechaFinMesAnterior("20240315"))
        ' March 31 has no counterpart in February, so going back one month clamps to the 29th.
        Assert.Equal("20240229", FechasHelper.fechaMesAnterior("20240331"))
        Assert.Equal("20230228", FechasHelper.fechaAñoAnterior("20240229"))
        Assert.Equal("20230228", FechasHelper.fechaUltimoDiaMismoMesAnioAnterior("20240229"))
    End Sub

    <Fact>
    Public Sub MesesCortosDesconocidosDanCero()
        Assert.Equal(8, FechasHelper.mesCortoEspañolInglesANumero("AUG"))
        Assert.Equal(8, FechasHelper.mesCortoEspañolInglesANumero("ago"))
        Assert.Equal(0, FechasHelper.mesCortoEspañolInglesANumero(""))
        ' ENE is the Spanish short name for January. The English-only mapper does not know it and
        ' returns 0 instead of throwing.
        Assert.Equal(0, FechasHelper.mesCortoInglesANumero("ENE"))
    End Sub

    <Fact>
    Public Sub FechaErroneaDaElMensajeConLaEntrada()
        ' Assert.Throws requires exactly Exception. The message must end with the raw input, and
        ' an unknown culture name is reported with the date rather than the culture.
        Assert.Equal("Error al transformar en fecha: 2024-13-45", Assert.Throws(Of Exception)(Function() FechasHelper.addDays("2024-13-45", 1)).Message)
        Assert.Equal("Error al transformar en fecha: 20240315", Assert.Throws(Of Exception)(Function() FechasHelper.nombreMesIdioma("20240315", "xx-NOPE")).Message)
        Assert.Equal("Error al modificar fecha: 2024", Assert.Throws(Of Exception)(Function() FechasHelper.fechaMesAnterior("2024")).Message)
        ' Unlike the helpers above, mesDeFecha raises a FormatException, or a subclass of it,
        ' rather than an Exception with a custom message.
        Assert.ThrowsAny(Of FormatException)(Function() FechasHelper.mesDeFecha("2024"))
    End Sub

    <Fact>
    Public Sub SemanaDelAño()
        ' The expected values are 0 for 1 January and 10 for 15 March, so the count starts at
        ' zero.
        Assert.Equal("0", FechasHelper.diaDeSemana("20240101"))
        Assert.Equal("10", FechasHelper.diaDeSemana("20240315"))
    End Sub
End Class
