''' <summary>
''' Capa de negocio del monitoreo ambiental: lecturas, estadísticas, límites, notificaciones
''' y sesiones de usuario sobre PostgreSQL (ver schema.sql).
''' </summary>
Public Class c_cn_graficacondicionesambientales

    ' Horario laboral: de lunes a viernes, de las 08:00 hasta antes de las 18:00
    Private Const CONDICION_HORARIO_LABORAL As String = _
        "EXTRACT(ISODOW FROM fecha_hora) BETWEEN 1 AND 5 AND fecha_hora::time >= '08:00' AND fecha_hora::time < '18:00'"

    ''' <summary>
    ''' Name of the connection string, read from configuration on every query; EjecutaConsulta opens
    ''' a new connection each time.
    ''' </summary>
    Private Const CADENA_CONEXION As String = "monitoreo"

    ''' <summary>Ejecuta una consulta; los parámetros van en pares nombre, valor.</summary>
    Private Function EjecutaConsulta(ps_Sql As String, ps_Error As String, ParamArray po_Parametros() As Object) As cEstructura.sResultDt
        ' Every query below goes through here, so callers share one contract. On success IsValid
        ' is True, Message is "true|" and dtValor is filled. On failure IsValid is False and
        ' Message is "false|Error recuperando " plus ps_Error and the exception text. Any failure
        ' lands in the Catch, including a missing connection string or an odd-length parameter
        ' list. dtValor may then be Nothing or partly filled, so read it only when IsValid.
        Dim ls_result As New cEstructura.sResultDt
        Try
            Using lo_Conexion As New NpgsqlConnection(ConfigurationManager.ConnectionStrings(CADENA_CONEXION).ConnectionString)
                Using lo_Comando As New NpgsqlCommand(ps_Sql, lo_Conexion)
                    ' Parameters come in name, value pairs, so the loop steps by two:
                    ' "id_laboratorio", "LABP" binds @id_laboratorio to 'LABP'.
                    For li_Indice As Integer = 0 To po_Parametros.Length - 1 Step 2
                        ' A Nothing value is sent as an empty string, which the queries that test
                        ' @no_log = '' read as every logger.
                        lo_Comando.Parameters.AddWithValue(CStr(po_Parametros(li_Indice)), If(po_Parametros(li_Indice + 1), ""))
                    Next
                    ls_result.dtValor = New DataTable("resultado")
                    ' Fill opens and closes the connection itself, so no explicit Open is needed.
                    Using lo_Adaptador As New NpgsqlDataAdapter(lo_Comando)
                        lo_Adaptador.Fill(ls_result.dtValor)
                    End Using
                End Using
            End Using
            ls_result.IsValid = True
            ls_result.Message = "true" & "|"
        Catch ex As Exception
            ls_result.IsValid = False
            ' ex.Message is trimmed and appended after a space, giving text such as "false|Error
            ' recuperando propiedades del area" followed by the database error.
            ls_result.Message = "false" & "|" & "Error recuperando " & ps_Error & " " & ex.Message.Trim()
        End Try
        Return ls_result
    End Function

    ''' <summary>
    ''' Lecturas de una magnitud del laboratorio entre dos fechas (incluidas), de un logger o de
    ''' todos cuando ps_NoLog está vacío, de la columna corregida cuando pb_RealCorregida; con
    ''' ps_Agregado devuelve ese cálculo sobre ellas.
    ''' </summary>
    Private Function RecuperaLecturas(ps_Magnitud As String, pb_RealCorregida As Boolean, ps_IdLaboratorio As String, _
                                      ps_FechaInicial As String, ps_FechaFinal As String, ps_TipoMonitoreo As String, _
                                      ps_NoLog As String, ps_Error As String, _
                                      Optional ps_Agregado As String = Nothing, Optional ps_Condicion As String = "TRUE") As cEstructura.sResultDt
        ' Corrected readings live in a sibling column with the _corregida suffix, e.g.
        ' temperatura_corregida.
        Dim ls_Columna As String = ps_Magnitud & If(pb_RealCorregida, "_corregida", "")
        ' The chosen column is aliased back to the plain magnitude, so callers read "temperatura"
        ' whether real or corrected values were asked for. Dates arrive as text and are cast in
        ' the database, so an unreadable one raises and returns the false result. BETWEEN includes
        ' both ends, and rows with a null in the column are skipped.
        Dim ls_Sql As String = "SELECT no_log, fecha_hora, " & ls_Columna & " AS " & ps_Magnitud & " FROM lectura " & _
            "WHERE id_laboratorio = @id_laboratorio AND tipo_monitoreo = @tipo_monitoreo " & _
            "AND fecha_hora BETWEEN CAST(@fecha_inicial AS timestamp) AND CAST(@fecha_final AS timestamp) " & _
            "AND (@no_log = '' OR no_log = @no_log) AND " & ls_Columna & " IS NOT NULL"
        ' Plain readings come ordered by time; the aggregate form needs no order.
        If ps_Agregado Is Nothing Then
            ls_Sql &= " ORDER BY fecha_hora"
        Else
            ' The aggregate template gets the magnitude through {0}: "AVG({0}) AS promedio"
            ' becomes AVG(temperatura) over the subquery, whose alias already holds the corrected
            ' column when asked. ps_Condicion filters the subquery rows, for instance to working
            ' hours. With no GROUP BY the aggregate yields one row, and HAVING COUNT(*) > 0
            ' removes it when no reading matched. So an empty range returns an empty table instead
            ' of a row of nulls.
            ls_Sql = "SELECT " & String.Format(ps_Agregado, ps_Magnitud) & " FROM (" & ls_Sql & ") l WHERE " & ps_Condicion & " HAVING COUNT(*) > 0"
        End If
        ' The same five parameters are bound for both shapes of the query.
        Return EjecutaConsulta(ls_Sql, ps_Error, "id_laboratorio", ps_IdLaboratorio, "tipo_monitoreo", ps_TipoMonitoreo, _
                               "fecha_inicial", ps_FechaInicial, "fecha_final", ps_FechaFinal, "no_log", ps_NoLog)
    End Function

    Private Function RecuperaUltimaLectura(ps_Magnitud As String, ps_IdLaboratorio As String) As cEstructura.sResultDt
        ' Returns the newest non-null reading of the laboratory across all loggers, types and
        ' dates: at most one row, and none if the laboratory has no readings.
        Return EjecutaConsulta("SELECT no_log, fecha_hora, " & ps_Magnitud & " FROM lectura " & _
                               "WHERE id_laboratorio = @id_laboratorio AND " & ps_Magnitud & " IS NOT NULL " & _
                               "ORDER BY fecha_hora DESC LIMIT 1", _
                               "última lectura de " & ps_Magnitud, "id_laboratorio", ps_IdLaboratorio)
    End Function

    Public Function RecuperaTemperatura(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                        ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                        ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        ' The ps_Error text becomes part of any failure message, e.g. "false|Error recuperando
        ' lecturas de temperatura ...".
        Return RecuperaLecturas("temperatura", pb_RealCorregida, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, ps_NoLog, "lecturas de temperatura")
    End Function

    Public Function RecuperaHumedad(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                    ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                    ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        Return RecuperaLecturas("humedad", pb_RealCorregida, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, ps_NoLog, "lecturas de humedad")
    End Function

    Public Function RecuperaPresion(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                    ps_Idioma As String, ps_TipoMonitoreo As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        ' Pressure is always read from the real column and across all loggers, since an empty
        ' logger id matches every row.
        Return RecuperaLecturas("presion", False, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, "", "lecturas de presion")
    End Function

    Public Function RecuperaUltimaTemperatura(ps_IdLaboratorio As String, ps_Idioma As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        Return RecuperaUltimaLectura("temperatura", ps_IdLaboratorio)
    End Function

    Public Function RecuperaUltimaHumedad(ps_IdLaboratorio As String, ps_Idioma As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        Return RecuperaUltimaLectura("humedad", ps_IdLaboratorio)
    End Function

    Public Function RecuperaUltimaPresion(ps_IdLaboratorio As String, ps_Idioma As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        Return RecuperaUltimaLectura("presion", ps_IdLaboratorio)
    End Function

    Public Function RecuperaDesviacionEstandarTemperatura(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                          ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                          ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        ' stddev_samp divides by n−1, so a single reading in range gives a null deviation rather
        ' than 0.
        Return RecuperaLecturas("temperatura", pb_RealCorregida, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, ps_NoLog, "desviación estándar de temperatura", "stddev_samp({0}) AS desviacion_estandar")
    End Function

    Public Function RecuperaVariacionTemperatura(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                 ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                 ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        ' The range is max minus min; readings 20 and 30 give 10.
        Return RecuperaLecturas("temperatura", pb_RealCorregida, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, ps_NoLog, "variación de temperatura", "MAX({0}) - MIN({0}) AS variacion")
    End Function

    Public Function RecuperaPromedioTemperatura(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        ' Averages the chosen column: corrected values 20.5, 22.5, 24.5 and 30.5 give 24.5.
        Return RecuperaLecturas("temperatura", pb_RealCorregida, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, ps_NoLog, "promedio de temperatura", "AVG({0}) AS promedio")
    End Function

    Public Function RecuperaDesviacionTemperaturaHorarioLaboral(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                                ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                                ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        ' The working-hours condition filters the subquery rows before the deviation: of 20, 22,
        ' 24 and 30, only 20 and 22 qualify, giving sqrt(2).
        Return RecuperaLecturas("temperatura", pb_RealCorregida, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, ps_NoLog, "desviación de temperatura en horario laboral", _
                                "stddev_samp({0}) AS desviacion_estandar", CONDICION_HORARIO_LABORAL)
    End Function

    Public Function RecuperaDesviacionTemperaturaHorarioNOLaboral(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                                  ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                                  ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        ' The negated condition counts evenings, weekends and early mornings; readings 24 and 30
        ' give sqrt(18).
        Return RecuperaLecturas("temperatura", pb_RealCorregida, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, ps_NoLog, "desviación de temperatura en horario NO laboral", _
                                "stddev_samp({0}) AS desviacion_estandar", "NOT (" & CONDICION_HORARIO_LABORAL & ")")
    End Function

    Public Function RecuperaDesviacionEstandarHumedad(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                      ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                      ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        ' The humidity statistics mirror the temperature ones and change only the magnitude passed
        ' to RecuperaLecturas.
        Return RecuperaLecturas("humedad", pb_RealCorregida, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, ps_NoLog, "desviación estándar de humedad", "stddev_samp({0}) AS desviacion_estandar")
    End Function

    Public Function RecuperaVariacionHumedad(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                             ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                             ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        ' On humidity 40, 44, 48 and 60 the range is 20 and the sample deviation sqrt(224/3).
        Return RecuperaLecturas("humedad", pb_RealCorregida, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, ps_NoLog, "variación de humedad", "MAX({0}) - MIN({0}) AS variacion")
    End Function

    Public Function RecuperaPromedioHumedad(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                            ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                            ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        Return RecuperaLecturas("humedad", pb_RealCorregida, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, ps_NoLog, "promedio de humedad", "AVG({0}) AS promedio")
    End Function

    Public Function RecuperaDesviacionHumedadHorarioLaboral(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                            ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                            ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        Return RecuperaLecturas("humedad", pb_RealCorregida, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, ps_NoLog, "desviación de humedad en horario laboral", _
                                "stddev_samp({0}) AS desviacion_estandar", CONDICION_HORARIO_LABORAL)
    End Function

    Public Function RecuperaDesviacionHumedadHorarioNOLaboral(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                              ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                              ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        Return RecuperaLecturas("humedad", pb_RealCorregida, ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                ps_TipoMonitoreo, ps_NoLog, "desviación de humedad en horario NO laboral", _
                                "stddev_samp({0}) AS desviacion_estandar", "NOT (" & CONDICION_HORARIO_LABORAL & ")")
    End Function

    Public Function recuperaPropiedadesArea(ps_ParmIdioma As String, ps_IdLaboratorio As String, _
                                            ps_IdPropiedad As String, pb_IsMovil As Boolean) As cEstructura.sResultDt
        ' The description is English only when the language is exactly "en"; any other value,
        ' empty included, gives Spanish. The property id arrives as text and is cast in the
        ' database, so a non-numeric id fails there and returns the false result.
        Return EjecutaConsulta("SELECT id_laboratorio, id_propiedad, " & _
                               "CASE WHEN @idioma = 'en' THEN descripcion_en ELSE descripcion_es END AS descripcion, " & _
                               "unidad, limite_inferior, limite_superior FROM propiedad_area " & _
                               "WHERE id_laboratorio = @id_laboratorio AND id_propiedad = CAST(@id_propiedad AS integer)", _
                               "propiedades del area", "idioma", ps_ParmIdioma, "id_laboratorio", ps_IdLaboratorio, "id_propiedad", ps_IdPropiedad)
    End Function

    Public Function RecuperaRegistrosFueraDeLimites(ps_IdLaboratorio As String, ps_Idioma As String, ps_NoLog As String, _
                                                    ps_usuario As String, pb_EsMovil As Boolean) As cEstructura.sResultDt
        ' Each reading is joined with every property of its laboratory, and the CASE picks the
        ' matching value: id 1 temperature, 2 humidity, anything else pressure. The outer filter
        ' keeps values strictly outside the limits, so a reading equal to a limit, like 20 against
        ' a lower limit of 20, does not count. Real columns are used and no period or type filter
        ' applies; rows come newest first, then by property id.
        Return EjecutaConsulta("SELECT * FROM (SELECT l.no_log, l.fecha_hora, p.id_propiedad, " & _
                               "CASE WHEN @idioma = 'en' THEN p.descripcion_en ELSE p.descripcion_es END AS descripcion, " & _
                               "CASE p.id_propiedad WHEN 1 THEN l.temperatura WHEN 2 THEN l.humedad ELSE l.presion END AS valor, " & _
                               "p.unidad, p.limite_inferior, p.limite_superior " & _
                               "FROM lectura l JOIN propiedad_area p ON p.id_laboratorio = l.id_laboratorio " & _
                               "WHERE l.id_laboratorio = @id_laboratorio AND (@no_log = '' OR l.no_log = @no_log)) r " & _
                               "WHERE valor < limite_inferior OR valor > limite_superior ORDER BY fecha_hora DESC, id_propiedad", _
                               "lecturas fuera de limites", "idioma", ps_Idioma, "id_laboratorio", ps_IdLaboratorio, "no_log", ps_NoLog)
    End Function

    Public Function RecuperaNotificaciones(ps_Usuario As String, ps_Idioma As String) As cEstructura.sResultDt
        ' Notifications come newest first; as elsewhere, only "en" selects English.
        Return EjecutaConsulta("SELECT fecha_hora, CASE WHEN @idioma = 'en' THEN mensaje_en ELSE mensaje_es END AS mensaje " & _
                               "FROM notificacion WHERE usuario = @usuario ORDER BY fecha_hora DESC", _
                               "notificaciones", "idioma", ps_Idioma, "usuario", ps_Usuario)
    End Function

    ''' <summary>Crea la sesión del usuario o la actualiza si ya tiene una; Valor es el id de la sesión.</summary>
    Public Function CreaActualizaSesionUsuario(ps_DireccionIp As String, ps_NombreHost As String, ps_usuario As String, _
                                               ps_idioma As String, ps_estructura As String, ps_accion As String, _
                                               ps_consecutivo As String, ps_mensaje As String) As cEstructura.sResult
        Dim ls_result As New cEstructura.sResult
        ' One statement inserts the session or, when the user already has a row, overwrites it. ON
        ' CONFLICT (usuario) needs a unique constraint on usuario. RETURNING id_sesion gives the
        ' id in both cases, so repeated calls for one user keep the same id. now() stamps the time
        ' in the database.
        Dim ls_result_aux As cEstructura.sResultDt = EjecutaConsulta( _
            "INSERT INTO sesion_usuario (usuario, direccion_ip, nombre_host, idioma, estructura, accion, consecutivo, mensaje, fecha_hora) " & _
            "VALUES (@usuario, @direccion_ip, @nombre_host, @idioma, @estructura, @accion, @consecutivo, @mensaje, now()) " & _
            "ON CONFLICT (usuario) DO UPDATE SET direccion_ip = EXCLUDED.direccion_ip, nombre_host = EXCLUDED.nombre_host, " & _
            "idioma = EXCLUDED.idioma, estructura = EXCLUDED.estructura, accion = EXCLUDED.accion, " & _
            "consecutivo = EXCLUDED.consecutivo, mensaje = EXCLUDED.mensaje, fecha_hora = EXCLUDED.fecha_hora RETURNING id_sesion", _
            "la sesión del usuario", "usuario", ps_usuario, "direccion_ip", ps_DireccionIp, "nombre_host", ps_NombreHost, _
            "idioma", ps_idioma, "estructura", ps_estructura, "accion", ps_accion, "consecutivo", ps_consecutivo, "mensaje", ps_mensaje)
        ' IsValid and Message pass through, so a failed upsert reaches the caller with its
        ' "false|Error recuperando la sesión del usuario ..." text.
        ls_result.IsValid = ls_result_aux.IsValid
        ls_result.Message = ls_result_aux.Message
        If ls_result.IsValid Then
            ' The id is read only on success, when the upsert has returned exactly one row.
            ls_result.Valor = ls_result_aux.dtValor.Rows(0)("id_sesion").ToString()
        End If
        Return ls_result
    End Function

End Class
