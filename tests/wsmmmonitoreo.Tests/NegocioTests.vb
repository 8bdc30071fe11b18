''' <summary>
''' Lecturas, estadísticas, límites, notificaciones y sesiones a través de los WebMethods del servicio,
''' sobre filas que inserta la prueba: laboratorio LABP con dos loggers.
''' </summary>
Public Class NegocioTests

    ''' <summary>
    ''' INICIO and FIN bracket the four readings of the first week, both ends included. FIN equals
    ''' the last reading's timestamp, so BETWEEN keeps it. The fifth row, a month later, stays out
    ''' of every period query.
    ''' </summary>
    Private Const INICIO As String = "2026-01-05 08:00"
    Private Const FIN As String = "2026-01-10 10:00"
    Private ReadOnly mo_Servicio As New wsmmonitoreo()

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from the same LABP rows.
    ''' Deleting first keeps reruns from duplicating them. Values follow the column order
    ''' laboratory, type, logger, time, temperature, corrected temperature, humidity, corrected
    ''' humidity, pressure.
    ''' </summary>
    Public Sub New()
        Ejecuta("DELETE FROM lectura WHERE id_laboratorio = @p0", "LABP")
        Ejecuta("DELETE FROM propiedad_area WHERE id_laboratorio = @p0", "LABP")
        ' lunes 08:00 y 10:00 en horario laboral; lunes 18:00 y sábado fuera; febrero fuera del periodo
        Inserta("lectura", "LABP", "T", "L1", #1/5/2026 8:00#, 20.0, 20.5, 40.0, 41.0, 1000.0)
        Inserta("lectura", "LABP", "T", "L2", #1/5/2026 10:00#, 22.0, 22.5, 44.0, 45.0, 1002.0)
        Inserta("lectura", "LABP", "T", "L1", #1/5/2026 18:00#, 24.0, 24.5, 48.0, 49.0, 1004.0)
        Inserta("lectura", "LABP", "T", "L1", #1/10/2026 10:00#, 30.0, 30.5, 60.0, 61.0, 1010.0)
        Inserta("lectura", "LABP", "T", "L2", #2/1/2026 10:00#, 99.0, 99.0, 99.0, 99.0, 9999.0)
        ' Property ids 1, 2 and 3 must be temperature, humidity and pressure, because
        ' RecuperaRegistrosFueraDeLimites uses that mapping to pick each reading's value.
        Inserta("propiedad_area", "LABP", 1, "Temperatura", "Temperature", "°C", 20.0, 26.0)
        Inserta("propiedad_area", "LABP", 2, "Humedad", "Humidity", "%", 40.0, 50.0)
        Inserta("propiedad_area", "LABP", 3, "Presión", "Pressure", "hPa", 990.0, 1004.0)
    End Sub

    ''' <summary>
    ''' The WebMethod is resolved by name at run time, so a misspelt operation fails only when the
    ''' test runs.
    ''' </summary>
    Private Function Llama(ps_Operacion As String, ParamArray po_Argumentos() As Object) As String
        Return CStr(CallByName(mo_Servicio, ps_Operacion, CallType.Method, po_Argumentos))
    End Function

    ''' <summary>
    ''' Arguments go in the order the lectura WebMethods take them: laboratory, start, end,
    ''' language, type, corrected flag, logger, user, mobile flag.
    ''' </summary>
    Private Function Lecturas(ps_Operacion As String, ps_NoLog As String, Optional pb_Corregida As Boolean = False, _
                              Optional ps_Laboratorio As String = "LABP", Optional ps_FechaInicial As String = INICIO) As String
        Return Llama(ps_Operacion, ps_Laboratorio, ps_FechaInicial, FIN, "es", "T", pb_Corregida, ps_NoLog, "u", False)
    End Function

    Private Function Columna(ps_Json As String, ps_Columna As String) As Double()
        Return JArray.Parse(ps_Json).Select(Function(lo) CDbl(lo(ps_Columna))).ToArray()
    End Function

    <Fact>
    Public Sub Lecturas_FiltranPorLoggerYPorRealOCorregida()
        ' All loggers give 20, 22, 24, 30 in time order. L1 alone drops the 22. L2 corrected gives
        ' only 22.5, since its other row is outside the period.
        Assert.Equal({20.0, 22, 24, 30}, Columna(Lecturas("temperatura", ""), "temperatura"))
        Assert.Equal({20.0, 24, 30}, Columna(Lecturas("temperatura", "L1"), "temperatura"))
        Assert.Equal({22.5}, Columna(Lecturas("temperatura", "L2", True), "temperatura"))
        Assert.Equal({41.0, 45, 49, 61}, Columna(Lecturas("humedad", "", True), "humedad"))
        Assert.Equal({1000.0, 1002, 1004, 1010}, Columna(Lecturas("presion", ""), "presion"))
    End Sub

    <Fact>
    Public Sub UltimaLectura_DeCadaMagnitud()
        ' The latest reading ignores the period, so the later row with 99 and 9999 wins.
        Assert.Equal({99.0}, Columna(Llama("RecuperaUltimaTemperatura", "LABP", "es", False), "temperatura"))
        Assert.Equal({99.0}, Columna(Llama("RecuperaUltimaHumedad", "LABP", "es", False), "humedad"))
        Assert.Equal({9999.0}, Columna(Llama("RecuperaUltimaPresion", "LABP", "es", False), "presion"))
    End Sub

    <Fact>
    Public Sub Estadisticas_DeCadaMagnitudDentroYFueraDeHorarioLaboral()
        ' Temperatures 20, 22, 24 and 30 have mean 24 and squared deviations 16+4+0+36=56, so the
        ' sample deviation is sqrt(56/3) and the range 30−20=10. Working hours keep 20 and 22
        ' (sqrt 2); the rest are 24 and 30 (sqrt 18). Humidity 40, 44, 48, 60 gives 224/3, 20, 8
        ' and 72 the same way.
        Dim lo_Esperados As New Dictionary(Of String, Double) From {
            {"RecuperaDesviacionEstandarTemperatura", Math.Sqrt(56 / 3)}, {"RecuperaVariacionTemperatura", 10},
            {"RecuperaPromedioTemperatura", 24}, {"RecuperaDesviacionTemperaturaHorarioLaboral", Math.Sqrt(2)},
            {"RecuperaDesviacionTemperaturaHorarioNOLaboral", Math.Sqrt(18)},
            {"RecuperaDesviacionEstandarHumedad", Math.Sqrt(224 / 3)}, {"RecuperaVariacionHumedad", 20},
            {"RecuperaPromedioHumedad", 48}, {"RecuperaDesviacionHumedadHorarioLaboral", Math.Sqrt(8)},
            {"RecuperaDesviacionHumedadHorarioNOLaboral", Math.Sqrt(72)}}
        For Each lo_Esperado In lo_Esperados
            ' Each aggregate answers with one row holding one column, whatever its alias.
            Dim lo_Fila As JObject = CType(JArray.Parse(Lecturas(lo_Esperado.Key, "")).Single(), JObject)
            Assert.Equal(lo_Esperado.Value, CDbl(lo_Fila.Properties().Single().Value), 6)
        Next
        ' Corrected values average 24.5; L1's real 20, 24 and 30 average 74/3.
        Assert.Equal(24.5, Columna(Lecturas("RecuperaPromedioTemperatura", "", True), "promedio")(0), 6)
        Assert.Equal(74 / 3, Columna(Lecturas("RecuperaPromedioTemperatura", "L1"), "promedio")(0), 6)
    End Sub

    <Fact>
    Public Sub LaboratorioDesconocido_RespondeVacioYFechaIlegibleResponde_false()
        ' An empty aggregate yields no row rather than a row of nulls, so both replies serialize
        ' as an empty array.
        Assert.Equal("[]", Lecturas("temperatura", "", ps_Laboratorio:="NOEXISTE"))
        Assert.Equal("[]", Lecturas("RecuperaDesviacionEstandarHumedad", "", ps_Laboratorio:="NOEXISTE"))
        ' An unreadable date fails in the database cast and comes back as the false-prefixed error
        ' text.
        Assert.StartsWith("false|Error recuperando lecturas de temperatura", Lecturas("temperatura", "", ps_FechaInicial:="no es fecha"))
    End Sub

    <Fact>
    Public Sub PropiedadesArea_EnElIdiomaPedido()
        ' Property 2 is humidity; "en" selects the English description and "es" the Spanish one.
        Dim lo_Fila As JToken = JArray.Parse(Llama("recuperaPropiedadesArea", "en", "LABP", "2", "false")).Single()
        Assert.Equal("Humidity", CStr(lo_Fila("descripcion")))
        Assert.Equal(50.0, CDbl(lo_Fila("limite_superior")))
        Assert.Equal("Humedad", CStr(JArray.Parse(Llama("recuperaPropiedadesArea", "es", "LABP", "2", "false"))(0)("descripcion")))
    End Sub

    <Fact>
    Public Sub FueraDeLimites_SoloLosQuePasanElLimite()
        ' 20 °C y 1004 hPa están sobre un límite: no cuentan
        Dim lo_Filas As JArray = JArray.Parse(Llama("RecuperaRegistrosFueraDeLimites", "LABP", "en", "", "u", False))
        ' Rows come newest first, then by property id: the later row's three values, then the
        ' Saturday row's 30, 60 and 1010. Filtering by L1 keeps only those last three.
        Assert.Equal({99.0, 99, 9999, 30, 60, 1010}, lo_Filas.Select(Function(lo) CDbl(lo("valor"))).ToArray())
        Assert.Equal("Temperature", CStr(lo_Filas(0)("descripcion")))
        Assert.Equal({30.0, 60, 1010}, Columna(Llama("RecuperaRegistrosFueraDeLimites", "LABP", "es", "L1", "u", False), "valor"))
    End Sub

    <Fact>
    Public Sub Notificaciones_DelUsuarioLaMasRecientePrimero()
        ' Clearing this user's notifications first limits the expected list to the two rows
        ' inserted here.
        Ejecuta("DELETE FROM notificacion WHERE usuario = @p0", "prueba.notificacion")
        Inserta("notificacion", "prueba.notificacion", #1/1/2026#, "Vieja", "Old")
        Inserta("notificacion", "prueba.notificacion", #1/2/2026#, "Nueva", "New")
        Dim lo_Mensajes = JArray.Parse(Llama("RecuperaNotificaciones", "prueba.notificacion", "en")).Select(Function(lo) CStr(lo("mensaje")))
        Assert.Equal({"New", "Old"}, lo_Mensajes.ToArray())
        Assert.Equal("Nueva", CStr(JArray.Parse(Llama("RecuperaNotificaciones", "prueba.notificacion", "es"))(0)("mensaje")))
    End Sub

    <Fact>
    Public Sub Sesion_LaSegundaLlamadaActualizaLaMismaFila()
        ' Two calls for the same user must update one row: the id stays the same and the IP
        ' becomes the second call's.
        Dim ls_Primera = mo_Servicio.CreaActualizaSesionUsuario("ip-1", "host", "Prueba Sesion", "es", "e", "a", "1", "m")
        Dim ls_Segunda = mo_Servicio.CreaActualizaSesionUsuario("ip-2", "host", "Prueba Sesion", "es", "e", "a", "2", "m")
        Assert.True(ls_Primera.IsValid)
        Assert.Equal(ls_Primera.Valor, ls_Segunda.Valor)
        Dim lo_Filas As DataTable = Ejecuta("SELECT id_sesion, direccion_ip FROM sesion_usuario WHERE usuario = @p0", "Prueba Sesion")
        Assert.Equal(1, lo_Filas.Rows.Count)
        Assert.Equal(ls_Primera.Valor, lo_Filas.Rows(0)("id_sesion").ToString())
        Assert.Equal("ip-2", lo_Filas.Rows(0)("direccion_ip"))
    End Sub

End Class
