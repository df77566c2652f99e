''' <summary>
''' Exercises one SchedulerManagerBase named ProcesoPrueba, with usage text fecha(yyyyMMdd), and
''' captures its log output through LogDe. The tests cover date validation with its return codes,
''' the start and end log lines, the parameter-count error and the Y/N flag readers.
''' </summary>
Public Class SchedulerManagerBaseTests
    Private ReadOnly proceso As New SchedulerManagerBase("ProcesoPrueba", "fecha(yyyyMMdd)")

    <Fact>
    Public Sub RevisaFechaYEscribeInicioYFinEnElLog()
        Dim fecha As DateTime
        Dim log As String = LogDe(Sub()
                                      proceso.inicioLogProceso()
                                      Assert.Equal(SchedulerManagerBase.OK_AND_CONTINUE, proceso.revisaFecha("20240315", fecha))
                                      proceso.finLogProceso()
                                  End Sub)
        ' revisaFecha fills its ByRef argument with the parsed yyyyMMdd date.
        Assert.Equal(#2024-03-15#, fecha)
        Assert.Contains("Inicio proceso ProcesoPrueba", log)
        Assert.Contains("Fin proceso ProcesoPrueba", log)
    End Sub

    <Fact>
    Public Sub FechaErroneaAbortaConLaAyuda()
        Dim fecha As DateTime
        Dim log As String = LogDe(Sub() Assert.Equal(SchedulerManagerBase.ERROR_AND_ABORT, proceso.revisaFecha("2024-13-45", fecha)))
        Assert.Contains("Formato de fecha, incorrecto: 2024-13-45", log)
        ' On a bad date, the usage line is built from the process name and the usage text passed
        ' to the constructor.
        Assert.Contains("USO: ProcesoPrueba fecha(yyyyMMdd)", log)
        ' The end line appears even though finLogProceso was never called, so the abort path
        ' writes it itself.
        Assert.Contains("Fin proceso ProcesoPrueba", log)
    End Sub

    <Fact>
    Public Sub ParametrosErroneosSeRegistran()
        ' The arguments follow the message separated by spaces, and the expected text has two
        ' spaces before the first one.
        Assert.Contains("Número de parámetros erróneo:  a b", LogDe(Sub() proceso.imprimirErrorParametros({"a", "b"})))
    End Sub

    <Fact>
    Public Sub BanderasSoloConY()
        Assert.True(proceso.siEnviaNotificaciones("y"))
        Assert.False(proceso.siEnviaNotificaciones("N"))
        Assert.True(proceso.siRecargaTablas("Y"))
        Assert.False(proceso.siRecargaTablas("SI"))
        Assert.True(proceso.siDebugMode("Y"))
        Assert.False(proceso.siDebugMode(""))
    End Sub
End Class
