Option Strict On
Option Explicit On
Option Infer On

Imports System.Globalization

Namespace GalroRix
''' <summary>
''' These are shared helpers for dates held as yyyyMMdd text. Most of them replace any failure with
''' a new Exception whose message holds the input, and the original exception is not attached.
''' </summary>
Public Class FechasHelper
    ''' <summary>
    ''' There is one row per week value of the calendar table. BETWEEN includes both ends.
    ''' FechaDesde and FechaHasta are the first and last table dates inside the range, so the first
    ''' and last weeks can be partial. Semana is cast to int so that ORDER BY 1 sorts numerically.
    ''' </summary>
    Const obtenerSemanas As String = "  SELECT
	                                                CAST(semana AS int) as Semana,
	                                                min(fecha) as FechaDesde,
	                                                max(fecha) as FechaHasta
                                                FROM
	                                                administracionOnline.dbo.fechas
                                                WHERE
	                                                FECHA BETWEEN @fechaInicio AND @fechaFin
                                                GROUP BY
	                                                semana
                                                ORDER BY
	                                                1 ASC "

    ''' <summary>
    ''' The comma join with f.Fecha = d.FECHA keeps only dates that also appear in
    ''' DiasLaborablesPais with LABORABLE not zero. A week with no such day in the range returns no
    ''' row, and FechaDesde and FechaHasta are the first and last working days found.
    ''' </summary>
    Const obtenerSemanasLaborables As String = "  SELECT
	                                                          CAST(
		                                                          f.semana AS int
	                                                          ) AS Semana,
	                                                          min(f.fecha) AS FechaDesde,
	                                                          max(f.fecha) AS FechaHasta
                                                          FROM
	                                                          administracionOnline.dbo.fechas f,
	                                                          administracionOnline.dbo.DiasLaborablesPais d
                                                          WHERE
	                                                          f.FECHA BETWEEN @fechaInicio AND @fechaFin
	                                                          AND d.LABORABLE <> 0
	                                                          AND f.Fecha = d.FECHA 
                                                          GROUP BY
	                                                          f.semana
                                                          ORDER BY
	                                                          1 ASC "

    Const obtenerMeses As String = "    SELECT
	                                                mes AS Mes,
	                                                min(fecha) AS FechaDesde,
	                                                max(fecha) AS FechaHasta
                                                FROM
	                                                administracionOnline.dbo.fechas
                                                WHERE
	                                                FECHA BETWEEN @fechaInicio AND @fechaFin
                                                GROUP BY
	                                                mes
                                                ORDER BY
	                                                1 ASC "

    ''' <summary>
    ''' Only rows for PAIS 'ES' are read. LABORABLE is not checked, so non-working days inside the
    ''' range are returned too.
    ''' </summary>
    Const obtenerFechasEntreRangoSQL As String = " SELECT FECHA
                                                           FROM administracionOnline.dbo.DiasLaborablesPais
                                                           WHERE PAIS = 'ES'
	                                                             AND FECHA BETWEEN @fechaInicio AND @fechaFin
                                                           ORDER BY 1 ASC "

    Private Shared ci As New CultureInfo("es-ES")
    ''' <summary>
    ''' All shared methods use this one instance. Creating any FechasHelper replaces it for every
    ''' caller.
    ''' </summary>
    Protected Shared sqlObj As New SqlBase

    Public Sub New()
        ' This assignment changes the shared field, not a per-instance one.
        sqlObj = New SqlBase()
    End Sub


    ''' <summary>
    ''' Devuelve el nombre del mes en texto
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>String con el nombre del mes en idioma español</returns>
    ''' <remarks>Se devuelve el mes en Mayusculas</remarks>
    Public Shared Function nombreMes(ByVal fecha As String) As String
        Dim aux As Integer
        Try
            aux = Month(Date.ParseExact(fecha, "yyyyMMdd", Nothing))
            Return (ci.DateTimeFormat.GetMonthName(aux).ToUpper)
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try
    End Function

    Public Shared Function nombreMesIdioma(ByVal fecha As String, ByVal idioma As String) As String
        Dim aux As Integer
        Try
            aux = Month(Date.ParseExact(fecha, "yyyyMMdd", Nothing))
            ' An unknown culture name makes this constructor throw. That error is caught and
            ' reported with the same date message as a bad date.
            Dim cinew As New CultureInfo(idioma)
            ' The result is lower case, unlike nombreMes. For example, "20240315" with "en-GB"
            ' gives "march".
            Return (cinew.DateTimeFormat.GetMonthName(aux).ToLower)
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try
    End Function

    Public Shared Function nombreMesIngles(ByVal fecha As String) As String

        Try
            ' Any failure inside nombreMesIdioma is replaced again by the same message, so the
            ' first cause is not kept.
            Return (nombreMesIdioma(fecha, "en-GB"))
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try
    End Function

    Public Shared Function nombreMesAleman(ByVal fecha As String) As String

        Try
            Return (nombreMesIdioma(fecha, "de-DE"))
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try
    End Function

    Public Shared Function nombreMesItaliano(ByVal fecha As String) As String

        Try
            Return (nombreMesIdioma(fecha, "it-IT"))
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try
    End Function

    Public Shared Function nombreMesPortugues(ByVal fecha As String) As String

        Try
            Return (nombreMesIdioma(fecha, "pt-BR"))
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try
    End Function


    ''' <summary>
    ''' Devuelve el nombre del día en texto
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>String con el nombre del día en idioma inglés</returns>
    ''' <remarks></remarks>
    Public Shared Function nombreDiaIngles(ByVal fecha As String) As String
        Dim cinew As New CultureInfo("en-GB")
        Try
            ' The day name always comes from en-GB, whatever the thread culture. For example,
            ' "20240315" gives "Friday".
            Return cinew.DateTimeFormat.GetDayName(Date.ParseExact(fecha, "yyyyMMdd", Nothing).DayOfWeek)
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    Public Shared Function nombreDiaIngles(ByVal fecha As Date) As String
        Dim cinew As New CultureInfo("en-GB")
        Try
            Return cinew.DateTimeFormat.GetDayName(fecha.DayOfWeek)
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha.ToString("yyyyMMdd"))
        End Try

    End Function

    Public Shared Function addMonths(ByVal fecha As String, ByVal num As Integer) As String
        Dim aux As Date

        Try
            aux = Date.ParseExact(fecha, "yyyyMMdd", Nothing)
            ' AddMonths keeps the day when it can and clamps it to the last day of the target
            ' month. For example, "20240131" with num 1 gives "20240229". A negative num moves
            ' backwards.
            aux = aux.AddMonths(num)
            Return aux.ToString("yyyyMMdd")
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    Public Shared Function addDays(ByVal fecha As String, ByVal num As Integer) As String
        Dim aux As Date

        Try
            aux = Date.ParseExact(fecha, "yyyyMMdd", Nothing)
            ' A negative num moves backwards, and month and year boundaries are crossed as needed.
            ' For example, "20240301" with -1 gives "20240229".
            aux = aux.AddDays(num)
            Return aux.ToString("yyyyMMdd")
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la fecha del lunes de la semana de la fecha pasada
    ''' </summary>
    ''' <param name="fecha">(string) fecha en formato yyyyMMdd</param>
    ''' <returns>(string) fecha del lunes de la semana de la fecha pasada con formato yyyyMMdd</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaInicioSemana(ByVal fecha As String) As String
        Dim fech As Date
        Dim diaSemana As Integer
        Dim diasAtras As Integer
        Dim finsemana As Integer

        Try
            fech = Date.ParseExact(fecha, "yyyyMMdd", Nothing)
            diaSemana = fech.DayOfWeek
            ' DayOfWeek counts Sunday as 0. Moving Sunday to 7 makes weeks run Monday to Sunday,
            ' so a Sunday belongs to the week that started six days earlier.
            If (diaSemana < 1) Then diaSemana += 7
            diaSemana = diaSemana - 1
            ' The number of days to step back is 0 on Monday and 6 on Sunday. For example,
            ' Wednesday "20240313" goes back 2 days to "20240311", and Sunday "20240317" goes back
            ' 6 days to the same "20240311".
            diasAtras = -diaSemana
            fech = fech.AddDays(diasAtras)
            Return fech.ToString("yyyyMMdd")
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la fecha del día 1 del mes en curso
    ''' </summary>
    ''' <returns>(string) Fecha en formato yyyyMMdd</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaInicioMesActual() As String
        Dim fecha As String

        fecha = Date.Now.ToString("yyyyMMdd")

        Try
            ' A String argument selects the one-parameter overload. "Now" is the local date of the
            ' machine running the code.
            Return fechaInicioMesActual(fecha)
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la fecha del día 1 del mes de la fecha pasada
    ''' </summary>
    ''' <param name="fecha">Fecha de la que devolver el primer día del mes, en formato yyyyMMdd</param>
    ''' <returns>(string) Fecha del día 1 del mes de la fecha pasada</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaInicioMesActual(ByVal fecha As String) As String
        Try
            ' This works on text only and does no date parsing, so the first six characters are
            ' kept as they are. For example, "20240315" gives "20240301". Input shorter than eight
            ' characters throws.
            Return fecha.Remove(6, 2) & "01"
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function


    ''' <summary>
    ''' Devuelve la fecha del último día del mes anterior de la fecha pasada
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>String con la fecha del último día del mes anterior de la fecha pasada, en formato "yyyyMMdd"</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaFinMesAnterior(ByVal fecha As String) As String
        Try
            ' DateSerial with day 0 rolls back to the last day of the previous month. Only the
            ' year (first four characters) and the month (characters five and six) are read, and
            ' the day digits are ignored. For example, "20240315" gives DateSerial(2024, 3, 0),
            ' which is "20240229", and "20240110" gives "20231231". Input shorter than eight
            ' characters makes Remove throw, and that is reported with the message below.
            Return DateSerial(CInt(fecha.Remove(4, 4)), CInt(fecha.Remove(0, 4).Remove(2, 2)), 0).ToString("yyyyMMdd")
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la fecha del primer día del mes anterior al de la fecha pasada
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>(string) fecha del primer día del mes anterior al pasado, en formato "yyyyMMdd"</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaInicioMesAnterior(ByVal fecha As String) As String
        Try
            ' This is the same day-0 step as fechaFinMesAnterior, then the day is replaced by
            ' "01". For example, "20240115" becomes "20231231" and then "20231201".
            Return DateSerial(CInt(fecha.Remove(4, 4)), CInt(fecha.Remove(0, 4).Remove(2, 2)), 0).ToString("yyyyMMdd").Remove(6, 2) & "01"
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la fecha del primer día del año de la fecha pasada
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>(string) fecha del primer día del año de la fecha pasada</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaInicioAño(ByVal fecha As String) As String

        Try
            ' Only the first four characters are kept. For example, "20240315" gives "20240101".
            Return fecha.Remove(4, 4) & "0101"
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la última fecha del año de la fecha pasada
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>(string) última fecha del año de la fecha pasada</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaFinAño(ByVal fecha As String) As String

        Try
            ' For example, "20240315" gives "20241231". The input is not parsed, so the year text
            ' is not checked.
            Return fecha.Remove(4, 4) & "1231"
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la primera fecha del año inmediatamente anterior al de la fecha pasada
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>(string) la primera fecha del año inmediatamente anterior al de la fecha pasada</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaInicioAñoAnterior(ByVal fecha As String) As String

        Try
            ' The year is read as a number, decreased by one and written back without zero
            ' padding. For example, "20240315" gives "20230101". The month and day digits are not
            ' read or checked.
            Return CStr(CDbl(fecha.Remove(4, 4)) - 1) & "0101"
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la última fecha del año inmediatamente anterior al de la fecha pasada
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>(string) última fecha del año anterior al de la fecha pasada</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaFinAñoAnterior(ByVal fecha As String) As String

        Try
            ' This has the same year arithmetic as the line above. For example, "20240315" gives
            ' "20231231".
            Return CStr(CDbl(fecha.Remove(4, 4)) - 1) & "1231"
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function


    ''' <summary>
    ''' Devuelve la fecha del año anterior al de la fecha pasada
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>String con la fecha en formato "yyyyMMdd", del año anterior al del parámetro de entrada</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaAñoAnterior(ByVal fecha As String) As String
        Dim fechaAux As Date

        Try
            fechaAux = Date.ParseExact(fecha, "yyyyMMdd", Nothing)
            ' A 29 February input becomes 28 February. For example, "20240229" gives "20230228".
            fechaAux = fechaAux.AddYears(-1)
            Return fechaAux.ToString("yyyyMMdd")
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la fecha del año próximo al de la fecha pasada
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>String con la fecha en formato "yyyyMMdd", del año próximo al del parámetro de entrada</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaAñoProximo(ByVal fecha As String) As String
        Dim fechaAux As Date

        Try
            fechaAux = Date.ParseExact(fecha, "yyyyMMdd", Nothing)
            ' For example, "20240229" gives "20250228".
            fechaAux = fechaAux.AddYears(1)
            Return fechaAux.ToString("yyyyMMdd")
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la fecha del mes anterior al del parámetro, respetando el día
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>String con el mes anterior al de la fecha pasada, con el mismo día</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaMesAnterior(ByVal fecha As String) As String
        Dim fechaAux As Date

        Try
            fechaAux = Date.ParseExact(fecha, "yyyyMMdd", Nothing)
            ' The day is clamped as in AddMonths. For example, "20240331" gives "20240229".
            fechaAux = fechaAux.AddMonths(-1)
            Return fechaAux.ToString("yyyyMMdd")
        Catch ex As Exception
            Throw New Exception("Error al modificar fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve el último día del mes de la fecha pasada
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>(string) Fecha en formato yyyyMMdd del último día del mes de la fecha pasada</returns>
    ''' <remarks></remarks>
    Public Shared Function fechaFinMesActual(ByVal fecha As String) As String

        ' DaysInMonth handles leap years. For example, "20240210" gives "20240229" and "20230210"
        ' gives "20230228". The parsing happens before the Try, so a bad input raises the parser's
        ' own exception and not the message below.
        fecha = New Date(Year(Date.ParseExact(fecha, "yyyyMMdd", Nothing)), Month(Date.ParseExact(fecha, "yyyyMMdd", Nothing)), Date.DaysInMonth(Year(Date.ParseExact(fecha, "yyyyMMdd", Nothing)), Month(Date.ParseExact(fecha, "yyyyMMdd", Nothing)))).ToString("yyyyMMdd")

        Try
            Return fecha
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el día del mes de la fecha pasada en formato numérico
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>(int) día del mes de la fecha pasada</returns>
    ''' <remarks></remarks>
    Public Shared Function diaDeFecha(ByVal fecha As String) As Integer
        Dim fech As Date

        Try
            fech = Date.ParseExact(fecha, "yyyyMMdd", Nothing)
            Return fech.Day
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve el día del mes de la fecha pasada en formato string de dos cifras
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>(string) día del mes de la fecha pasada, con formato DD</returns>
    ''' <remarks></remarks>
    Public Shared Function diaDeFechaLargo(ByVal fecha As String) As String
        Dim fech As Date

        Try
            fech = Date.ParseExact(fecha, "yyyyMMdd", Nothing)
            ' The "00" format pads one-digit days. For example, day 5 gives "05".
            Return fech.Day.ToString("00")
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function


    ''' <summary>
    ''' Devuelve el año de la fecha pasada en formato numérico
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>(int) año de la fecha pasada</returns>
    ''' <remarks></remarks>
    Public Shared Function anioDeFecha(ByVal fecha As String) As Integer
        Dim fech As Date

        Try
            fech = Date.ParseExact(fecha, "yyyyMMdd", Nothing)
            Return fech.Year
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve el año de la fecha pasada en formato numérico
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>(int) último dos dígitos del año de la fecha pasada</returns>
    ''' <remarks></remarks>
    Public Shared Function anioDeFechaCorto(ByVal fecha As String) As Integer
        Dim fech As Date

        Try
            fech = Date.ParseExact(fecha, "yyyyMMdd", Nothing)
            ' This takes the last two digits of the year, and the conversion to Integer drops any
            ' leading zero. For example, 2005 gives "05", which returns 5. A year below 1000 has
            ' fewer than four digits, so Substring throws and the input is reported as a date
            ' error.
            Return CInt(fech.Year.ToString.Substring(2, 2))
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve el mes de la fecha pasada en formato numérico
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>(int) mes de la fecha pasada</returns>
    ''' <remarks></remarks>
    Public Shared Function mesDeFecha(ByVal fecha As String) As Integer
        Dim fech As Date

        Try
            fech = Date.ParseExact(fecha, "yyyyMMdd", Nothing)
            Return fech.Month
        Catch ex As Exception
            ' This logs the failure and rethrows the original exception, so callers get the
            ' parser's exception type here and not the wrapped Exception used elsewhere.
            LoggerHelper.Error("Error al transformar en fecha: " & fecha)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Devuelve el mes de la fecha pasada en formato numérico de dos dígitos (07 por ejemplo)
    ''' </summary>
    ''' <param name="fecha">Fecha en formato yyyyMMdd</param>
    ''' <returns>(string) mes de la fecha pasada (con dos dígitos)</returns>
    ''' <remarks></remarks>
    Public Shared Function mesDeFechaLargo(ByVal fecha As String) As String
        Dim fech As Date

        Try
            fech = Date.ParseExact(fecha, "yyyyMMdd", Nothing)
            ' For example, month 7 gives "07".
            Return fech.Month.ToString("00")
        Catch ex As Exception
            ' This logs and rethrows the original exception, in the same way as mesDeFecha.
            LoggerHelper.Error("Error al transformar en fecha: " & fecha)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Devuelve el número del mes a partir del string con el mes en formato xxx ("ENE", "FEB"...)
    ''' </summary>
    ''' <param name="mesCorto">Mes corto, formato "ENE", "FEB", ...</param>
    ''' <returns>Número entero del mes (1..12). Si no existe devuelve 0</returns>
    ''' <remarks></remarks>
    Public Shared Function mesCortoEspañolANumero(ByVal mesCorto As String) As Integer
        ' The match ignores case. Any other text, including an empty string, returns 0, so callers
        ' must check for 0. A Nothing argument throws because this line has no Try.
        Select Case mesCorto.ToUpper
            Case "ENE"
                mesCortoEspañolANumero = 1
            Case "FEB"
                mesCortoEspañolANumero = 2
            Case "MAR"
                mesCortoEspañolANumero = 3
            Case "ABR"
                mesCortoEspañolANumero = 4
            Case "MAY"
                mesCortoEspañolANumero = 5
            Case "JUN"
                mesCortoEspañolANumero = 6
            Case "JUL"
                mesCortoEspañolANumero = 7
            Case "AGO"
                mesCortoEspañolANumero = 8
            Case "SEP"
                mesCortoEspañolANumero = 9
            Case "OCT"
                mesCortoEspañolANumero = 10
            Case "NOV"
                mesCortoEspañolANumero = 11
            Case "DIC"
                mesCortoEspañolANumero = 12
            Case Else
                mesCortoEspañolANumero = 0
        End Select
    End Function

    ''' <summary>
    ''' Devuelve el número del mes a partir del string con el mes en formato xxx ("JAN", "FEB"...)
    ''' </summary>
    ''' <param name="mesCorto">Mes corto, formato "JAN", "FEB", ...</param>
    ''' <returns>Número entero del mes (1..12). Si no existe devuelve 0</returns>
    ''' <remarks></remarks>
    Public Shared Function mesCortoInglesANumero(ByVal mesCorto As String) As Integer
        Select Case mesCorto.ToUpper
            Case "JAN"
                mesCortoInglesANumero = 1
            Case "FEB"
                mesCortoInglesANumero = 2
            Case "MAR"
                mesCortoInglesANumero = 3
            Case "APR"
                mesCortoInglesANumero = 4
            Case "MAY"
                mesCortoInglesANumero = 5
            Case "JUN"
                mesCortoInglesANumero = 6
            Case "JUL"
                mesCortoInglesANumero = 7
            Case "AUG"
                mesCortoInglesANumero = 8
            Case "SEP"
                mesCortoInglesANumero = 9
            Case "OCT"
                mesCortoInglesANumero = 10
            Case "NOV"
                mesCortoInglesANumero = 11
            Case "DEC"
                mesCortoInglesANumero = 12
            Case Else
                mesCortoInglesANumero = 0
        End Select
    End Function

    ''' <summary>
    ''' Devuelve el número del mes a partir del string con el mes en formato xxx ("ENE", "FEB"...) en español o en inglés
    ''' </summary>
    ''' <param name="mesCorto">Mes corto, formato "ENE", "FEB", ... "JAN", "FEB"...</param>
    ''' <returns>Número entero del mes (1..12). Si no existe devuelve 0</returns>
    ''' <remarks></remarks>
    Public Shared Function mesCortoEspañolInglesANumero(ByVal mesCorto As String) As Integer
        ' FEB, MAR, MAY, JUN, JUL, SEP, OCT and NOV are spelled the same in both languages, so one
        ' case covers both. Only the month names that differ need two entries.
        Select Case mesCorto.ToUpper
            Case "JAN"
                mesCortoEspañolInglesANumero = 1   ' En inglés
            Case "ENE"
                mesCortoEspañolInglesANumero = 1   ' En español
            Case "FEB"
                mesCortoEspañolInglesANumero = 2
            Case "MAR"
                mesCortoEspañolInglesANumero = 3
            Case "APR"
                mesCortoEspañolInglesANumero = 4   ' En inglés
            Case "ABR"
                mesCortoEspañolInglesANumero = 4   ' En español
            Case "MAY"
                mesCortoEspañolInglesANumero = 5
            Case "JUN"
                mesCortoEspañolInglesANumero = 6
            Case "JUL"
                mesCortoEspañolInglesANumero = 7
            Case "AUG"
                mesCortoEspañolInglesANumero = 8   ' En inglés
            Case "AGO"
                mesCortoEspañolInglesANumero = 8   ' En español
            Case "SEP"
                mesCortoEspañolInglesANumero = 9
            Case "OCT"
                mesCortoEspañolInglesANumero = 10
            Case "NOV"
                mesCortoEspañolInglesANumero = 11
            Case "DEC"
                mesCortoEspañolInglesANumero = 12  ' En inglés
            Case "DIC"
                mesCortoEspañolInglesANumero = 12  ' En español
            Case Else
                mesCortoEspañolInglesANumero = 0
        End Select
    End Function
    ''' <summary>
    ''' The date goes back one year first, and then the last day of the resulting month is taken.
    ''' For example, "20240315" gives "20230331", and "20240229" becomes 28 February 2023 and gives
    ''' "20230228".
    ''' </summary>
    Public Shared Function fechaUltimoDiaMismoMesAnioAnterior(ByVal fecha As String) As String
        Dim fechaAux As Date

        Try
            fechaAux = Date.ParseExact(fecha, "yyyyMMdd", Nothing).AddYears(-1)
            ' Se toma el año y mes de fechaAux, y se le sacan el último día del mes, y se hace un String
            Return (New Date(fechaAux.Year, fechaAux.Month, Date.DaysInMonth(fechaAux.Year, fechaAux.Month)).ToString("yyyyMMdd"))
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve un año y mes con formato yyyyMM a partir de sus números de año y mes
    ''' </summary>
    ''' <param name="año">Año completo (2018...)</param>
    ''' <param name="mes">Número entero del mes (1..12)</param>
    ''' <returns>(string) año y mes compuestos de los números, en formato yyyyMM</returns>
    ''' <remarks></remarks>
    Public Shared Function creaFechaStringyyyyMMdd(ByVal año As Integer, ByVal mes As Integer) As String

        Try
            ' This returns six characters, year and month only, with the month padded to two
            ' digits. For example, (2018, 7) gives "201807". The month is not range-checked, so 13
            ' gives "201813".
            Return CStr(año) & String.Format("{0:00}", mes)
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & CStr(año) & "-" & CStr(mes))
        End Try

    End Function

    ''' <summary>
    ''' Devuelve una fecha con formato yyyyMMdd a partir de una fecha
    ''' </summary>
    ''' <param name="fecha">Fecha</param>
    ''' <returns>(string) fecha en formato yyyyMMdd</returns>
    ''' <remarks></remarks>
    Public Shared Function creaFechaStringyyyyMMdd(ByVal fecha As Date) As String

        Try
            ' The month and day are padded to two digits but the year is not. For example, 5 March
            ' 2024 gives "20240305".
            Return CStr(fecha.Year) & String.Format("{0:00}", fecha.Month) & String.Format("{0:00}", fecha.Day)
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & CStr(fecha.Year) & "-" & String.Format("{0:00}", fecha.Month) & "-" & String.Format("{0:00}", fecha.Day))
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la fecha en formato String yyyy-MM-dd a partir de una fecha en formato String
    ''' </summary>
    ''' <param name="fecha">String con la fecha en formato yyyyMMdd</param>
    ''' <returns>String con la fecha en formato yyyy-MM-dd</returns>
    ''' <remarks></remarks>
    Public Shared Function formateaFechaParaSQLDate_String(ByVal fecha As String) As String
        Const formatoFechaSQLDate As String = "yyyy-MM-dd"

        Try
            ' For example, "20240315" gives "2024-03-15".
            Return Format(Date.ParseExact(fecha, "yyyyMMdd", Nothing), formatoFechaSQLDate)
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la fecha en formato Date a partir de una fecha en formato String
    ''' </summary>
    ''' <param name="fecha">String con la fecha en formato yyyyMMdd</param>
    ''' <returns>Date con la fecha</returns>
    ''' <remarks></remarks>
    Public Shared Function formateaFechaParaSQLDate_Date(ByVal fecha As String) As Date
        Const formatoFechaSQLDate As String = "yyyy-MM-dd"

        Try
            ' The date is written as yyyy-MM-dd and read back with CDate, so callers get the
            ' parsed calendar date.
            Return CDate(Format(Date.ParseExact(fecha, "yyyyMMdd", Nothing), formatoFechaSQLDate))
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la semana del año de la fecha pasada
    ''' </summary>
    ''' <param name="fecha"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function diaDeSemana(ByVal fecha As String) As String

        Try
            ' The later date is passed first, so DateDiff returns zero or a negative count of
            ' Sunday-started week boundaries since 1 January. Removing "-" gives the count without
            ' its sign. The count starts at "0" for 1 January.
            Return DateDiff(DateInterval.WeekOfYear, formateaFechaParaSQLDate_Date(fecha), New Date(anioDeFecha(fecha), 1, 1), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString.Replace("-", "")
        Catch ex As Exception
            Throw New Exception("Error al transformar en fecha: " & fecha)
        End Try

    End Function


    ''' <summary>
    ''' Devuelve la tabla de ID_Semana y primera y última fecha de dicha semana, entre los valores de fecha indicados
    ''' </summary>
    ''' <param name="fechaInicio">Fecha inicial en formato yyyyMMdd</param>
    ''' <param name="fechaFin">Fecha límite en formato yyyyMMdd</param>
    ''' <returns>(DataTable): Tabla con columnas Semana, FechaDesde, FechaHasta</returns>
    ''' <remarks></remarks>
    Public Shared Function semanasEntreFechas(ByVal fechaInicio As String, ByVal fechaFin As String) As DataTable

        Try
            ' The two dates are sent under the names fechaInicio and fechaFin that the query uses.
            ' BETWEEN includes fechaFin itself.
            Return sqlObj.getDataTable(obtenerSemanas, {"fechaInicio", "fechaFin"}, {fechaInicio, fechaFin}, "Table", False, Nothing)
        Catch ex As Exception
            Throw New Exception("Error al devolver semanas entre " & fechaInicio & " y " & fechaFin)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la tabla de ID_Semana y primera y última fecha de dicha semana laborable, entre los valores de fecha indicados
    ''' </summary>
    ''' <param name="fechaInicio">Fecha inicial en formato yyyyMMdd</param>
    ''' <param name="fechaFin">Fecha límite en formato yyyyMMdd</param>
    ''' <returns>(DataTable): Tabla con columnas Semana, FechaDesde, FechaHasta</returns>
    ''' <remarks></remarks>
    Public Shared Function semanasEntreFechasLaborables(ByVal fechaInicio As String, ByVal fechaFin As String) As DataTable

        Try
            ' The parameter names must match @fechaInicio and @fechaFin in
            ' obtenerSemanasLaborables.
            Return sqlObj.getDataTable(obtenerSemanasLaborables, {"fechaInicio", "fechaFin"}, {fechaInicio, fechaFin}, "Table", False, Nothing)
        Catch ex As Exception
            Throw New Exception("Error al devolver semanas entre " & fechaInicio & " y " & fechaFin)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve la tabla de ID_Mes y primera y última fecha de dicho mes, entre los valores de fecha indicados
    ''' </summary>
    ''' <param name="fechaInicio">Fecha inicial en formato yyyyMMdd</param>
    ''' <param name="fechaFin">Fecha límite en formato yyyyMMdd</param>
    ''' <returns>(DataTable): Tabla con columnas Mes, FechaDesde, FechaHasta</returns>
    ''' <remarks></remarks>
    Public Shared Function mesesEntreFechas(ByVal fechaInicio As String, ByVal fechaFin As String) As DataTable

        Try
            ' One row is returned per mes value of the calendar table, clipped to the range in the
            ' same way as the weeks query.
            Return sqlObj.getDataTable(obtenerMeses, {"fechaInicio", "fechaFin"}, {fechaInicio, fechaFin}, "Table", False, Nothing)
        Catch ex As Exception
            Throw New Exception("Error al devolver semanas entre " & fechaInicio & " y " & fechaFin)
        End Try

    End Function


    ''' <summary>
    ''' Devuelve la tabla de fechas entre las fechas pasadas
    ''' </summary>
    ''' <param name="fechaInicio">Fecha inicial en formato yyyyMMdd</param>
    ''' <param name="fechaFin">Fecha límite en formato yyyyMMdd</param>
    ''' <returns>(DataTable): Tabla con columna única, Fechas</returns>
    ''' <remarks></remarks>
    Public Shared Function obtenerFechasEntreRango(ByVal fechaInicio As String, ByVal fechaFin As String) As DataTable

        Try
            ' The rows are ordered by FECHA ascending.
            Return sqlObj.getDataTable(obtenerFechasEntreRangoSQL, {"fechaInicio", "fechaFin"}, {fechaInicio, fechaFin}, "Table", False, Nothing)
        Catch ex As Exception
            Throw New Exception("Error al devolver fechas entre el rango " & fechaInicio & " y " & fechaFin)
        End Try

    End Function

End Class
End Namespace
