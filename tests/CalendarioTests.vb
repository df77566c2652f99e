''' <summary>
''' Checks FechasHelper's range tables built from yyyyMMdd text: weeks, working weeks, months and
''' single days. The first and last rows are trimmed to the range's ends, an inverted range gives no
''' rows, and unparsable input becomes a plain Exception whose message names both ends.
''' </summary>
Public Class CalendarioTests
    <Fact>
    Public Sub SemanasEntreFechasRecortaLaPrimeraYLaUltima()
        ' 1 January 2024 is a Monday, so week 1 is the 1st to the 7th. Week 5 ends on Wednesday
        ' the 31st, cut short of its Sunday.
        Dim tabla As DataTable = FechasHelper.semanasEntreFechas("20240101", "20240131")
        Assert.Equal({1, 2, 3, 4, 5}, tabla.Rows.Cast(Of DataRow).Select(Function(f) CInt(f("Semana"))))
        Assert.Equal(#2024-01-01#, CDate(tabla.Rows(0)("FechaDesde")))
        Assert.Equal(#2024-01-07#, CDate(tabla.Rows(0)("FechaHasta")))
        Assert.Equal(#2024-01-31#, CDate(tabla.Rows(4)("FechaHasta")))
    End Sub

    <Fact>
    Public Sub SemanasLaborablesDejanFueraElFinDeSemana()
        Dim tabla As DataTable = FechasHelper.semanasEntreFechasLaborables("20240101", "20240131")
        Assert.Equal(5, tabla.Rows.Count)
        ' Working weeks end on Friday, so week 1 runs from 1 to 5 January.
        Assert.Equal(#2024-01-05#, CDate(tabla.Rows(0)("FechaHasta")))
        Assert.Equal(DayOfWeek.Friday, CDate(tabla.Rows(3)("FechaHasta")).DayOfWeek)
    End Sub

    <Fact>
    Public Sub MesesEntreFechas()
        Dim tabla As DataTable = FechasHelper.mesesEntreFechas("20240115", "20240320")
        Assert.Equal({1, 2, 3}, tabla.Rows.Cast(Of DataRow).Select(Function(f) CInt(f("Mes"))))
        Assert.Equal(#2024-01-15#, CDate(tabla.Rows(0)("FechaDesde")))
        ' 2024 is a leap year, so February ends on the 29th. The first and last months take the
        ' range's own ends, 15 January and 20 March.
        Assert.Equal(#2024-02-29#, CDate(tabla.Rows(1)("FechaHasta")))
        Assert.Equal(#2024-03-20#, CDate(tabla.Rows(2)("FechaHasta")))
    End Sub

    <Fact>
    Public Sub FechasEntreRangoEnOrden()
        Dim tabla As DataTable = FechasHelper.obtenerFechasEntreRango("20240301", "20240305")
        Assert.Equal(Enumerable.Range(1, 5).Select(Function(d) New Date(2024, 3, d)), tabla.Rows.Cast(Of DataRow).Select(Function(f) CDate(f(0))))
    End Sub

    <Fact>
    Public Sub RangoInvertidoDaTablaVacia()
        Assert.Equal(0, FechasHelper.semanasEntreFechas("20240131", "20240101").Rows.Count)
    End Sub

    <Fact>
    Public Sub ErrorDeLaConsultaSeEnvuelve()
        ' The exact message text is asserted, so rewording those messages breaks these tests.
        Assert.Equal("Error al devolver semanas entre nada y 20240101", Assert.Throws(Of Exception)(Function() FechasHelper.semanasEntreFechas("nada", "20240101")).Message)
        Assert.Equal("Error al devolver fechas entre el rango nada y 20240101", Assert.Throws(Of Exception)(Function() FechasHelper.obtenerFechasEntreRango("nada", "20240101")).Message)
    End Sub
End Class
