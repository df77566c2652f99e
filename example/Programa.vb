''' <summary>
''' Example batch process: takes a yyyyMMdd date, logs its start and end, and prints some dates of
''' that month and the calendar weeks of the month.
''' </summary>
Public Class ProcesoEjemplo
    Inherits SchedulerManagerBase

    Public Sub New()
        MyBase.New("Ejemplo", "fecha(yyyyMMdd)")
    End Sub

    ''' <summary>
    ''' Main returns the exit code, OK_AND_CONTINUE or ERROR_AND_ABORT, and needs exactly one
    ''' argument: a date as yyyyMMdd.
    ''' </summary>
    Public Shared Function Main(args As String()) As Integer
        Dim proceso As New ProcesoEjemplo()
        Dim fecha As DateTime
        proceso.inicioLogProceso()
        If args.Length <> 1 Then
            proceso.imprimirErrorParametros(args)
            proceso.imprimirAyuda()
            ' The argument-count failure path closes the process log before aborting.
            proceso.finLogProceso()
            Return ERROR_AND_ABORT
        End If
        If proceso.revisaFecha(args(0), fecha) <> OK_AND_CONTINUE Then Return ERROR_AND_ABORT

        ' The FechasHelper calls below take the raw yyyyMMdd text, not the parsed fecha.
        Dim dia As String = args(0)
        Dim inicioMes As String = FechasHelper.fechaInicioMesActual(dia)
        Dim finMes As String = FechasHelper.fechaFinMesActual(dia)
        proceso.imprimeInfoConsola("Mes: " & FechasHelper.nombreMes(dia))
        proceso.imprimeInfoConsola("Primer día del mes: " & inicioMes)
        proceso.imprimeInfoConsola("Último día del mes: " & finMes)
        proceso.imprimeInfoConsola("Inicio de la semana: " & FechasHelper.fechaInicioSemana(dia))
        Try
            ' Each row gives Semana, FechaDesde and FechaHasta, with the first and last weeks
            ' trimmed to the month. For example, January 2024 gives weeks 1 to 5, from
            ' 20240101-20240107 through to a last week ending 20240131.
            For Each semana As DataRow In FechasHelper.semanasEntreFechas(inicioMes, finMes).Rows
                proceso.imprimeInfoConsola($"Semana {semana("Semana")}: {CDate(semana("FechaDesde")):yyyyMMdd} - {CDate(semana("FechaHasta")):yyyyMMdd}")
            Next
        Catch ex As Exception
            ' A failure while listing the weeks is logged, printed and followed by closing the
            ' log, so the run ends with ERROR_AND_ABORT and not an unhandled exception.
            LoggerHelper.Error(ex.Message)
            proceso.imprimeErrorConsola(ex.Message)
            proceso.finLogProceso()
            Return ERROR_AND_ABORT
        End Try
        proceso.finLogProceso()
        Return OK_AND_CONTINUE
    End Function
End Class
