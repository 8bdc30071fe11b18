Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports wsm_cn_graficacondicionesambientales
Imports Calculos
Imports Calculos.cEstructura
Imports Newtonsoft.Json
Imports System.DirectoryServices
Imports System.ServiceProcess
Imports System.Security.Permissions

''' <summary>
''' Exposes SOAP operations for an environmental monitoring client: queries for temperature,
''' humidity and pressure readings and their statistics, user validation with session registration,
''' and status checks or start/stop of Windows services on a remote machine. Every query operation
''' creates a new c_cn_graficacondicionesambientales object and takes the sResultDt it returns. It
''' answers either with the JSON form of that result's dtValor table or with a pipe-delimited text
''' message that begins with "true" or "false". User validation first goes through f_valida_usuario,
''' which asks the ADirectory SOAP client, and only on success through CreaActualizaSesionUsuario.
''' The service-controller operations share the impersonationContext field: impersonateValidUser
''' logs the caller's credentials on and sets it, the ServiceController work runs under that
''' identity, and undoImpersonation must follow on the normal path or in the Catch block.
''' </summary>
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1), _
 ToolboxItem(False), _
 System.Web.Services.WebService(Namespace:="http://www.monitoreo.example/")> _
Public Class wsmmonitoreo
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Logon type handed to LogonUserA by impersonateValidUser; the name matches the Win32
    ''' interactive logon type, which asks Windows for a full interactive logon of the given
    ''' account.
    ''' </summary>
    Dim LOGON32_LOGON_INTERACTIVE As Integer = 2
    ''' <summary>
    ''' Provider argument for LogonUserA; zero asks Windows to pick its default logon provider for
    ''' the account.
    ''' </summary>
    Dim LOGON32_PROVIDER_DEFAULT As Integer = 0
    ' Espera máxima a que un servicio llegue al estado pedido tras Start/Stop
    Dim ESPERA_ESTADO_SERVICIO As New TimeSpan(0, 0, 30)

    ''' <summary>
    ''' Set by impersonateValidUser and consumed by undoImpersonation; while it holds a live context
    ''' the request thread runs as the impersonated user, so every path that sets it has to reach
    ''' undoImpersonation before the web method returns.
    ''' </summary>
    Dim impersonationContext As WindowsImpersonationContext

    ''' <summary>
    ''' ANSI entry point of the Win32 logon call; it returns nonzero when the user, domain and
    ''' password are accepted, and writes the new token into phToken, which the caller must close
    ''' with CloseHandle.
    ''' </summary>
    Declare Function LogonUserA Lib "advapi32.dll" (ByVal lpszUsername As String, _
     ByVal lpszDomain As String, ByVal lpszPassword As String, _
     ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, _
     ByRef phToken As IntPtr) As Integer

    ''' <summary>
    ''' Produces a second token from an existing one at the requested impersonation level; a nonzero
    ''' result means DuplicateTokenHandle was filled and also has to be closed by the caller.
    ''' </summary>
    Declare Auto Function DuplicateToken Lib "advapi32.dll" (ByVal ExistingTokenHandle As IntPtr, _
     ByVal ImpersonationLevel As Integer, _
     ByRef DuplicateTokenHandle As IntPtr) As Integer

    ''' <summary>
    ''' Ends any impersonation on the calling thread so it runs as the process identity again;
    ''' impersonateValidUser treats a nonzero result as success.
    ''' </summary>
    Declare Auto Function RevertToSelf Lib "advapi32.dll" () As Long
    ''' <summary>
    ''' Releases a kernel handle; impersonateValidUser uses it for both token handles once the
    ''' WindowsIdentity has been created from the duplicate.
    ''' </summary>
    Declare Auto Function CloseHandle Lib "kernel32.dll" (ByVal handle As IntPtr) As Long

    ''' <summary>
    ''' Returns temperature readings for a laboratory and date range. The sResultDt from the
    ''' business object decides the reply: when IsValid is True the caller gets dtValor as JSON,
    ''' otherwise the Message text exactly as the business layer built it. pb_RealCorregida arrives
    ''' as a string and goes through CBool first, so "True", "false", "1" or "0" are accepted, with
    ''' "1" giving True and "0" giving False. Text such as "si" raises InvalidCastException and ends
    ''' in the Catch reply.
    ''' </summary>
    <WebMethod()> _
    Public Function temperatura(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As String, _
                                ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As String
        ' A new business-layer object is created for each request and is dropped when the method
        ' returns.
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt

        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' CBool runs while the argument list is built, so an unconvertible pb_RealCorregida
            ' fails before any data is requested; the structure the business call returns replaces
            ' the preset one entirely.
            ls_result_aux = lo_Negocios.RecuperaTemperatura(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, ps_Idioma, ps_TipoMonitoreo, CBool(pb_RealCorregida), ps_NoLog, ps_Usuario, pb_IsMovil)

            ' Json.NET writes a DataTable as an array with one object per row, keyed by column
            ' name; two rows with columns Fecha and Valor come out as
            ' [{"Fecha":…,"Valor":…},{"Fecha":…,"Valor":…}], a table with no rows as [] and a
            ' Nothing table as null.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                ' Unlike the success path, this reply is not JSON-encoded, so a client receives
                ' either a JSON array or the business layer's plain text and has to tell them
                ' apart by content.
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Both a failed CBool conversion and an exception from the business layer arrive here;
            ' the reply reads "false|Error recuperando lecturas de temperatura <detail>" with the
            ' exception text trimmed, and it is returned as plain text.
            ls_result_aux.Message = "false" & "|" & "Error recuperando lecturas de temperatura " & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try

    End Function

    ''' <summary>
    ''' Same flow as temperatura, but for humidity readings through RecuperaHumedad.
    ''' pb_RealCorregida is again text converted with CBool, so the same accepted values apply and
    ''' the same InvalidCastException leads to the Catch reply.
    ''' </summary>
    <WebMethod()> _
    Public Function humedad(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                           ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As String, _
                                                           ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As String

        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' All nine arguments are forwarded in the order received; only the correction flag is
            ' converted on the way.
            ls_result_aux = lo_Negocios.RecuperaHumedad(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, ps_Idioma, ps_TipoMonitoreo, CBool(pb_RealCorregida), ps_NoLog, ps_Usuario, pb_IsMovil)

            ' A valid result is serialized row by row as in temperatura; an invalid one returns
            ' the business layer's own message unchanged.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Reply format on exceptions: "false|Error recuperando lecturas de humedad <detail>",
            ' plain text, not JSON.
            ls_result_aux.Message = "false" & "|" & "Error recuperando lecturas de humedad " & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns pressure readings for a laboratory and date range through RecuperaPresion; the
    ''' replies have the same three shapes as temperatura: JSON rows, business message, or "false|…"
    ''' text.
    ''' </summary>
    <WebMethod()> _
    Public Function presion(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                            ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As String, _
                            ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' RecuperaPresion is called with six arguments: laboratory, both dates, language,
            ' monitoring type and the mobile flag.
            ls_result_aux = lo_Negocios.RecuperaPresion(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, ps_Idioma, ps_TipoMonitoreo, pb_IsMovil)

            ' Valid results are serialized to a JSON array of rows; anything else returns the
            ' message text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exceptions from the business call are reported as "false|Error recuperando lecturas
            ' de presion <detail>".
            ls_result_aux.Message = "false" & "|" & "Error recuperando lecturas de presion " & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns the properties of an area in a laboratory. Here the mobile flag arrives as a string
    ''' and is converted with CBool, so values such as "True", "False", "1" or "0" work.
    ''' Unconvertible text is reported as "false|Error recuperando propiedades del area
    ''' &lt;detail&gt;" before the business layer is reached.
    ''' </summary>
    <WebMethod()> _
    Public Function recuperaPropiedadesArea(ps_ParmIdioma As String, ps_IdLaboratorio As String, _
                                            ps_IdPropiedad As String, pb_IsMovil As String) As String
        Dim lo_negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt

        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' The language parameter goes first, ahead of the laboratory and property identifiers,
            ' matching the order of this web method's own parameters.
            ls_result_aux = lo_negocios.recuperaPropiedadesArea(ps_ParmIdioma, _
                                                                 ps_IdLaboratorio, _
                                                                 ps_IdPropiedad, CBool(pb_IsMovil))
            ' Success returns the properties table as a JSON array; a business-level failure
            ' returns its message as plain text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies keep the "false|" prefix so they can be told apart from a JSON
            ' array by their first characters.
            ls_result_aux.Message = "false" & "|" & "Error recuperando propiedades del area " & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns only the most recent temperature reading of a laboratory; no date range is involved,
    ''' and because pb_IsMovil is already Boolean no conversion can fail before the business call.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaUltimaTemperatura(ps_IdLaboratorio As String, ps_Idioma As String, _
                                              pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' Delegates to the business method of the same name with laboratory, language and
            ' mobile flag.
            ls_result_aux = lo_Negocios.RecuperaUltimaTemperatura(ps_IdLaboratorio, ps_Idioma, pb_IsMovil)

            ' Even a single latest reading comes back as a table, so the JSON reply is an array,
            ' typically with one row.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies read "false|Error recuperando última lectura de temperatura
            ' <detail>".
            ls_result_aux.Message = "false" & "|" & "Error recuperando última lectura de temperatura " & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try

    End Function

    ''' <summary>
    ''' Latest humidity reading of a laboratory; same three-argument call and same reply shapes as
    ''' RecuperaUltimaTemperatura.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaUltimaHumedad(ps_IdLaboratorio As String, ps_Idioma As String, _
                                              pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' Laboratory, language and mobile flag are passed through unchanged.
            ls_result_aux = lo_Negocios.RecuperaUltimaHumedad(ps_IdLaboratorio, ps_Idioma, pb_IsMovil)

            ' Valid result gives the JSON array of rows; invalid gives the business message as
            ' text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies read "false|Error recuperando última lectura de humedad <detail>".
            ls_result_aux.Message = "false" & "|" & "Error recuperando última lectura de humedad " & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try

    End Function


    ''' <summary>
    ''' Latest pressure reading of a laboratory; follows the same pattern as the other two
    ''' latest-reading methods.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaUltimaPresion(ps_IdLaboratorio As String, ps_Idioma As String, _
                                              pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' Laboratory, language and mobile flag are passed through unchanged.
            ls_result_aux = lo_Negocios.RecuperaUltimaPresion(ps_IdLaboratorio, ps_Idioma, pb_IsMovil)

            ' Valid result gives the JSON array of rows; invalid gives the business message as
            ' text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies read "false|Error recuperando última lectura de presion <detail>".
            ls_result_aux.Message = "false" & "|" & "Error recuperando última lectura de presion " & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try

    End Function
    ''' <summary>
    ''' Returns the standard deviation of temperature for a laboratory and period. From here on the
    ''' statistics methods declare pb_RealCorregida as Boolean, so the web-service layer converts
    ''' the SOAP value when it reads the request and no CBool step can fail inside the method.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaDesviacionEstandarTemperatura(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                          ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                          ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' All nine arguments go to the business layer unchanged, the Boolean flag included.
            ls_result_aux = lo_Negocios.RecuperaDesviacionEstandarTemperatura(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                                                                ps_Idioma, ps_TipoMonitoreo, pb_RealCorregida, ps_NoLog, ps_Usuario, pb_IsMovil)

            ' The statistic comes back in dtValor and is serialized like the reading tables, as an
            ' array of row objects.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' The detail text is appended straight after "temperatura" with no separator in the
            ' reply.
            ls_result_aux.Message = "false" & "|" & "Error recuperando desviacion estandar de temperatura" & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try

    End Function
    ''' <summary>
    ''' Returns the temperature variation for a laboratory and period; same parameter list and same
    ''' reply shapes as RecuperaDesviacionEstandarTemperatura.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaVariacionTemperatura(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                 ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                 ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' Forwards the nine arguments unchanged to the business method of the same name.
            ls_result_aux = lo_Negocios.RecuperaVariacionTemperatura(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                                                                ps_Idioma, ps_TipoMonitoreo, pb_RealCorregida, ps_NoLog, ps_Usuario, pb_IsMovil)

            ' Success gives the JSON array of rows from dtValor; failure gives the business
            ' message as plain text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies begin "false|Error recuperando variación de temperatura" followed
            ' directly by the exception text.
            ls_result_aux.Message = "false" & "|" & "Error recuperando variación de temperatura" & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try
    End Function


    ''' <summary>
    ''' Returns the average temperature for a laboratory and period, with the same parameters and
    ''' replies as the other temperature statistics.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaPromedioTemperatura(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                 ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                 ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' Forwards the nine arguments unchanged to RecuperaPromedioTemperatura.
            ls_result_aux = lo_Negocios.RecuperaPromedioTemperatura(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                                                                ps_Idioma, ps_TipoMonitoreo, pb_RealCorregida, ps_NoLog, ps_Usuario, pb_IsMovil)

            ' Success gives the JSON array of rows; failure gives the business message as text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies begin "false|Error recuperando promedio  de temperatura" followed
            ' by the exception text.
            ls_result_aux.Message = "false" & "|" & "Error recuperando promedio  de temperatura" & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns the temperature deviation restricted to working hours for a laboratory and period;
    ''' the working-hours split is decided by the business layer, this method only forwards and
    ''' formats.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaDesviacionTemperaturaHorarioLaboral(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                                ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                                ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' Forwards the nine arguments unchanged, the Boolean correction flag included.
            ls_result_aux = lo_Negocios.RecuperaDesviacionTemperaturaHorarioLaboral(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, ps_Idioma, _
                                                                                     ps_TipoMonitoreo, pb_RealCorregida, ps_NoLog, ps_Usuario, pb_IsMovil)

            ' Success gives the JSON array of rows; failure gives the business message as text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies begin "false|Error recuperando desviación de temperatura horario
            ' laboral".
            ls_result_aux.Message = "false" & "|" & "Error recuperando desviación de temperatura horario laboral" & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try
    End Function

    ''' <summary>
    ''' Counterpart of RecuperaDesviacionTemperaturaHorarioLaboral for readings outside working
    ''' hours; parameters and reply shapes are the same.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaDesviacionTemperaturaHorarioNOLaboral(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                                ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                                ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' Forwards the nine arguments unchanged to the business method of the same name.
            ls_result_aux = lo_Negocios.RecuperaDesviacionTemperaturaHorarioNOLaboral(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, ps_Idioma, _
                                                                                     ps_TipoMonitoreo, pb_RealCorregida, ps_NoLog, ps_Usuario, pb_IsMovil)

            ' Success gives the JSON array of rows; failure gives the business message as text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies begin "false|Error recuperando desviación de temperatura horario
            ' NO laboral".
            ls_result_aux.Message = "false" & "|" & "Error recuperando desviación de temperatura horario NO laboral" & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try
    End Function


    ''' <summary>
    ''' Returns the standard deviation of humidity for a laboratory and period; it mirrors
    ''' RecuperaDesviacionEstandarTemperatura with the humidity business method.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaDesviacionEstandarHumedad(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                      ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                      ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' Forwards the nine arguments unchanged to RecuperaDesviacionEstandarHumedad.
            ls_result_aux = lo_Negocios.RecuperaDesviacionEstandarHumedad(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                                                          ps_Idioma, ps_TipoMonitoreo, pb_RealCorregida, ps_NoLog, ps_Usuario, pb_IsMovil)

            ' Success gives the JSON array of rows; failure gives the business message as text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies begin "false|Error recuperando desviación estandar de humedad"
            ' followed by the exception text.
            ls_result_aux.Message = "false" & "|" & "Error recuperando desviación estandar de humedad  " & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns the humidity variation for a laboratory and period, mirroring
    ''' RecuperaVariacionTemperatura.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaVariacionHumedad(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                             ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                             ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' Forwards the nine arguments unchanged to RecuperaVariacionHumedad.
            ls_result_aux = lo_Negocios.RecuperaVariacionHumedad(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                                                          ps_Idioma, ps_TipoMonitoreo, pb_RealCorregida, ps_NoLog, ps_Usuario, pb_IsMovil)

            ' Success gives the JSON array of rows; failure gives the business message as text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies begin "false|Error recuperando variación de humedad".
            ls_result_aux.Message = "false" & "|" & "Error recuperando variación de humedad " & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns the average humidity for a laboratory and period, mirroring
    ''' RecuperaPromedioTemperatura.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaPromedioHumedad(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                             ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                             ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' Forwards the nine arguments unchanged to RecuperaPromedioHumedad.
            ls_result_aux = lo_Negocios.RecuperaPromedioHumedad(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                                                          ps_Idioma, ps_TipoMonitoreo, pb_RealCorregida, ps_NoLog, ps_Usuario, pb_IsMovil)

            ' Success gives the JSON array of rows; failure gives the business message as text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies begin "false|Error recuperando promedio de humedad".
            ls_result_aux.Message = "false" & "|" & "Error recuperando promedio de humedad " & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try
    End Function

    ''' <summary>
    ''' Humidity deviation restricted to working hours; same parameters and replies as the
    ''' temperature version, with the user parameter spelled ps_usuario here.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaDesviacionHumedadHorarioLaboral(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                            ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                            ps_NoLog As String, ps_usuario As String, pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' Forwards the nine arguments unchanged to the business method of the same name.
            ls_result_aux = lo_Negocios.RecuperaDesviacionHumedadHorarioLaboral(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                                                                 ps_Idioma, ps_TipoMonitoreo, pb_RealCorregida, ps_NoLog, ps_usuario, pb_IsMovil)

            ' Success gives the JSON array of rows; failure gives the business message as text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies begin "false|Error recuperando desviación de humedad en horario
            ' laboral".
            ls_result_aux.Message = "false" & "|" & "Error recuperando desviación de humedad en horario laboral " & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try
    End Function

    ''' <summary>
    ''' Humidity deviation outside working hours; counterpart of
    ''' RecuperaDesviacionHumedadHorarioLaboral with the same reply shapes.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaDesviacionHumedadHorarioNOLaboral(ps_IdLaboratorio As String, ps_FechaInicial As String, ps_FechaFinal As String, _
                                                            ps_Idioma As String, ps_TipoMonitoreo As String, pb_RealCorregida As Boolean, _
                                                            ps_NoLog As String, ps_Usuario As String, pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Try
            ls_result_aux.Message = "true" & "|"
            ls_result_aux.IsValid = True
            ' Forwards the nine arguments unchanged to the business method of the same name.
            ls_result_aux = lo_Negocios.RecuperaDesviacionHumedadHorarioNOLaboral(ps_IdLaboratorio, ps_FechaInicial, ps_FechaFinal, _
                                                                                 ps_Idioma, ps_TipoMonitoreo, pb_RealCorregida, ps_NoLog, ps_Usuario, pb_IsMovil)

            ' Success gives the JSON array of rows; failure gives the business message as text.
            If (ls_result_aux.IsValid) Then
                Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
            Else
                Return ls_result_aux.Message
            End If
        Catch ex As Exception
            ' Exception replies begin "false|Error recuperando desviación de humedad en horario NO
            ' laboral".
            ls_result_aux.Message = "false" & "|" & "Error recuperando desviación de humedad en horario NO laboral " & ex.Message.Trim()
            Return ls_result_aux.Message
        End Try
    End Function

    ''' <summary>
    ''' Checks a user's credentials and, if they pass, creates or updates that user's session,
    ''' answering with one JSON-encoded string. f_valida_usuario runs first, and
    ''' CreaActualizaSesionUsuario runs only for a valid user. The text is
    ''' "true|&lt;name&gt;|&lt;session value&gt;" or "false|&lt;message&gt;". For example, a valid
    ''' user whose name comes back as "usuario1" and whose session call returns Valor "42" receives
    ''' "\"true|usuario1|42\"". ps_idioma through ps_mensaje are handed unchanged to the session
    ''' call.
    ''' </summary>
    <WebMethod()> _
    Public Function ValidaUsuarioActiveDirectory(ps_Usuario As String, ps_Constrasena As String, Ps_DireccionIp As String, Ps_NombreHost As String, _
                                                ps_idioma As String, ps_estructura As String, ps_accion As String, ps_consecutivo As String, ps_mensaje As String) As String
        Dim lo_Directory As DirectoryEntry
        Dim lo_DirectorySearcher As DirectorySearcher
        Dim ls_Usuario As String
        Dim ls_result As New cEstructura.sResult
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        ls_result = New cEstructura.sResult

        lo_Directory = New DirectoryEntry("LDAP://dominio.example", ps_Usuario, ps_Constrasena)
        lo_DirectorySearcher = New DirectorySearcher(lo_Directory)

        Try
            ls_result.Message = "false|Iniciando validacion de usuario"
            ls_result.IsValid = False
            'valida el estado del usuario
            ls_result = f_valida_usuario(ps_Usuario, ps_Constrasena)
            ' A valid result means the directory service answered with something other than "0" or
            ' "1", and that answer, the user's name, sits in Valor.
            If ls_result.IsValid Then
                'recupera el nombre del usuario
                ls_Usuario = ls_result.Valor.Trim()

                '       CREA O ACTUALIZA LA SESION DEL USUARIO
                ls_result = CreaActualizaSesionUsuario(Ps_DireccionIp, Ps_NombreHost, ls_Usuario, ps_idioma, ps_estructura, ps_accion, ps_consecutivo, ps_mensaje)
                ' The session call's own Valor is appended as the third field, after the trimmed
                ' user name.
                If ls_result.IsValid Then
                    '       RECUPERA EL NOMBRE DEL USUARIO 
                    ls_result.Valor = "true" & "|" & ls_Usuario.Trim & "|" & ls_result.Valor.Trim
                Else
                    ' The session step failed; its Message becomes the second field of the reply.
                    ls_result.Valor = "false" & "|" & ls_result.Message.Trim()
                End If
            Else

                ' Credential check failed; the reply is "false|Usuario no relacionado" for an
                ' answer of "0" or "false|Usuario o contraseña inválida" for "1".
                ls_result.Valor = "false" & "|" & ls_result.Message.Trim()
            End If
        Catch ex As Exception
            ' Errors from the directory SOAP call or the session call end here, including a
            ' Nothing answer that cannot be trimmed.
            ls_result.IsValid = False
            ls_result.Valor = "false" & "|" & "Error intentando validar usuario " & ex.Message.Trim()
        End Try
        ' Every path above has assigned Valor, so Trim always has a string; the reply is a JSON
        ' string literal, with quotes around the pipe-delimited text.
        Return JsonConvert.SerializeObject(ls_result.Valor.Trim())
    End Function

    ''' <summary>
    ''' Wraps the business call that creates or updates a user session, so that an exception becomes
    ''' a failed result instead of reaching ValidaUsuarioActiveDirectory. It carries no WebMethod
    ''' attribute, so it is not published as a SOAP operation. On success it returns the business
    ''' layer's result unchanged.
    ''' </summary>
    Function CreaActualizaSesionUsuario(Ps_DireccionIp As String, Ps_NombreHost As String, ps_usuario As String, _
                                        ps_idioma As String, ps_estructura As String, ps_accion As String, _
                                        ps_consecutivo As String, ps_mensaje As String) As cEstructura.sResult
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result As New cEstructura.sResult
        ls_result = New cEstructura.sResult
        Try
            ls_result.Message = "true" & "|"
            ls_result.IsValid = True
            ' Client address, host name, user, language and the four remaining values are passed
            ' through in the order received.
            ls_result = lo_Negocios.CreaActualizaSesionUsuario(Ps_DireccionIp, Ps_NombreHost, ps_usuario, ps_idioma, ps_estructura, ps_accion, ps_consecutivo, ps_mensaje)

        Catch ex As Exception
            ' On an exception the result is rebuilt: IsValid False, Message "false|Error validando
            ' usuario<detail>" and Valor "-1", which the caller never appends because it only
            ' reads Valor for a valid result.
            ls_result.IsValid = False
            ls_result.Message = "false" & "|" & "Error validando usuario" & ex.Message.Trim()
            ls_result.Valor = "-1"
        End Try
        Return ls_result
    End Function

    ''' <summary>
    ''' Asks the ADirectory SOAP service whether the credentials are valid and maps its text answer
    ''' to an sResult. The user name is lowercased and trimmed and the password trimmed before
    ''' sending. After trimming, an answer of "0" means the user is not related and "1" means wrong
    ''' user or password. Any other answer is taken as success and stored untrimmed in Valor, for
    ''' example " usuario1 ", which the caller trims.
    ''' </summary>
    Function f_valida_usuario(ByVal ls_usuario As String, _
                              ByVal ls_password As String) As cEstructura.sResult
        Dim lo_ADirectory As New wsmmmonitoreo.ADirectory.ADirectorySoapClient
        Dim ls_valida_usuario As String
        Dim ls_result As New cEstructura.sResult
        ls_result = New cEstructura.sResult
        ' An exception from the remote call is not caught here; it propagates to
        ' ValidaUsuarioActiveDirectory and ends in its Catch block.
        ls_valida_usuario = lo_ADirectory.ValidaUsuario(ls_usuario.ToLower().Trim(), ls_password.Trim())
        ' Placeholder returned in Valor for both failure cases; only the success branch replaces
        ' it.
        ls_result.Valor = "<invalid>"

        ' The answer is trimmed only for this comparison, so "1 " still counts as a rejected
        ' password.
        Select Case ls_valida_usuario.Trim()
            Case Is = "0"
                ls_result.IsValid = False
                ls_result.Message = "Usuario no relacionado"
            Case Is = "1"
                ls_result.IsValid = False
                ls_result.Message = "Usuario o contraseña inválida"
            Case Else
                ls_result.IsValid = True
                ls_result.Message = "Usuario no relacionado"
                ls_result.Valor = ls_valida_usuario
        End Select

        Return ls_result
    End Function

    ''' <summary>
    ''' Returns the notifications of a user in the given language. Unlike the reading methods, both
    ''' outcomes are JSON: the rows on success, or the message as a JSON string on failure. An
    ''' exception is reported as "Error al iniciar la recuperación de las notificaciones" followed
    ''' by a line break and the exception text, without the "true|" or "false|" prefix.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaNotificaciones(ps_Usuario As String, ps_Idioma As String) As String
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Try
            ls_result_aux.IsValid = True
            ' The business result replaces the structure, so its own IsValid decides the reply,
            ' not the True set just above.
            ls_result_aux = lo_Negocios.RecuperaNotificaciones(ps_Usuario, ps_Idioma)
        Catch ex As Exception
            ls_result_aux.IsValid = False
            ls_result_aux.Message = "Error al iniciar la recuperación de las notificaciones " & vbNewLine & ex.Message
        End Try
        ' The check sits after the Try block so that exception results and business failures share
        ' the same JSON-encoded reply.
        If ls_result_aux.IsValid Then
            Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
        Else
            ' The vbNewLine inside exception messages arrives JSON-escaped as \r\n within the
            ' string.
            Return JsonConvert.SerializeObject(ls_result_aux.Message)
        End If
    End Function

    ''' <summary>
    ''' Returns the readings of a laboratory that fell outside their limits; the flow and reply
    ''' shapes are the same as RecuperaNotificaciones, both JSON-encoded.
    ''' </summary>
    <WebMethod()> _
    Public Function RecuperaRegistrosFueraDeLimites(ps_IdLaboratorio As String, ps_Idioma As String, ps_NoLog As String, _
                                                       ps_usuario As String, pb_EsMovil As Boolean) As String
        Dim ls_result_aux As New cEstructura.sResultDt
        ls_result_aux = New cEstructura.sResultDt
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Try
            ls_result_aux.IsValid = True
            ' Laboratory, language, log number, user and mobile flag go to the business method in
            ' the order received.
            ls_result_aux = lo_Negocios.RecuperaRegistrosFueraDeLimites(ps_IdLaboratorio, ps_Idioma, ps_NoLog, ps_usuario, pb_EsMovil)
        Catch ex As Exception
            ls_result_aux.IsValid = False
            ' Exception text follows a line break after the fixed description, with no "false|"
            ' prefix.
            ls_result_aux.Message = "Error al iniciar la recuperación de lecturas fuera de limites " & vbNewLine & ex.Message
        End Try
        ' Success gives the JSON array of rows; otherwise the message is returned as a JSON
        ' string.
        If ls_result_aux.IsValid Then
            Return JsonConvert.SerializeObject(ls_result_aux.dtValor)
        Else
            Return JsonConvert.SerializeObject(ls_result_aux.Message)
        End If
    End Function

    ''' <summary>
    ''' Queries or toggles the remote Windows service that runs the automatic controller of the
    ''' production humidifier. pi_RetVal = 0 only reads the status. Any other value toggles it: a
    ''' running service is stopped, a stopped one started, and any other state gets a Stop with no
    ''' wait. The reply is a JSON string with "result|state|text", where state is "1" for running
    ''' and "0" for stopped after the action. For example, stopping successfully returns
    ''' "\"true|0|Controlador … detenido correctamente\"".
    ''' </summary>
    <WebMethod()> _
    Public Function ControladorHumidificadorProduccion(ps_Idioma As String, ps_NoLog As String, ps_Usuario As String, _
                                                       ps_Contrasena As String, pi_RetVal As Integer, _
                                                       pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result As New cEstructura.sResultDt
        ls_result = New cEstructura.sResultDt
        Dim sc As ServiceController
        Try
            'validar permisos para ejecutar aplicacion
            Dim blnResult As Boolean = impersonateValidUser(ps_Usuario, "DOMINIO", ps_Contrasena)
            ' The service is touched only after LogonUserA accepted the caller's domain
            ' credentials; the service operations then run under that user's identity, so Windows
            ' checks that user's rights on the remote service manager.
            If (blnResult = True) Then
                ' Constructing the ServiceController does not contact the remote machine; the
                ' first read of Status does, and an unknown service or unreachable machine raises
                ' InvalidOperationException there, which lands in Catch.
                sc = New ServiceController("Monitoreo OnOff Humidificador produccion", "servidor.example")
                ls_result.IsValid = True
                If (Not sc Is Nothing) Then

                    ' Status query only: nothing changes, and the second field reports the state
                    ' found; a transitional state such as StartPending gives "false|0|…".
                    If pi_RetVal = 0 Then
                        If sc.Status = ServiceControllerStatus.Running Then
                            ls_result.Message = "true" & "|" & "1" & "|" & "Controlador automatico del Humidificador de producción activado"
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            ls_result.Message = "true" & "|" & "0" & "|" & "Controlador automatico del Humidificador de producción desactivado"
                        Else
                            ls_result.Message = "false" & "|" & "0" & "|" & "Error, no e ha podido determinar el estatus del controlador automatico del Humidificador de produccion "
                        End If
                    Else
                        ' Toggle request: the action depends on the current service state, not on
                        ' the value of pi_RetVal, so 1, 2 or -1 all behave alike.
                        If sc.Status = ServiceControllerStatus.Running Then
                            'Stop the service if is running.
                            sc.Stop()
                            ' Blocks for at most ESPERA_ESTADO_SERVICIO (30 seconds); if the
                            ' service has not stopped by then WaitForStatus throws a timeout
                            ' exception, reported through Catch as "false|0|Error intentando
                            ' accesar…".
                            sc.WaitForStatus(ServiceControllerStatus.Stopped, ESPERA_ESTADO_SERVICIO)
                            ' A stopped service reports state "0"; one that is still not stopped
                            ' reports "1", since it is treated as still running.
                            If sc.Status = ServiceControllerStatus.Stopped Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "0" & "|" & "Controlador automatico del Humidificador de produccion detenido correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "1" & "|" & "Error, no se pudo detener el Controlador automatico del Humidificador de produccion"
                            End If
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            ' Same sequence in the other direction: start, wait up to 30 seconds
                            ' for Running, then report state "1" on success or "0" if it is still
                            ' not running.
                            sc.Start() ' controlador automatico del humidificador de produccion
                            sc.WaitForStatus(ServiceControllerStatus.Running, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Running Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "1" & "|" & "Controlador automatico del Humidificador de produccion iniciado correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "0" & "|" & "Error, no se pudo iniciar el Controlador automatico del Humidificador de produccion"
                            End If
                        Else
                            ' Pending or paused states get a Stop request without waiting, and the
                            ' reply is marked as failed whatever happens to the service
                            ' afterwards.
                            sc.Stop()
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Estatus del controlador automatico del humidificador de producción incorrecto, se detendrá automaticamente en 5 segundos, si el problema continúa pongase en contacto con su administrador del sistema"
                        End If
                    End If
                Else
                    ls_result.IsValid = False
                    ls_result.Message = "false" & "|" & "0" & "|" & "Error no se pudo establecer comunicación con el controlador automático del humidifcador de produccion"
                End If
                ' Restores the original thread identity once the service work is done; this has to
                ' happen before returning so the request thread does not keep the caller's
                ' identity.
                undoImpersonation()
            Else
                ' Logon or token duplication failed, so nothing was started or stopped and IsValid
                ' is not set on this path.
                ls_result.Message = "false" & "|" & "0" & "|" & "Permiso denegado, sus credenciales son insuficientes para ejectucar esta aplicación"
            End If
        Catch ex As Exception
            ' The exception may come before any impersonation was set up, hence the Nothing check;
            ' when a context exists the identity is reverted before the error reply is built.
            If Not impersonationContext Is Nothing Then
                undoImpersonation()
            End If
            ls_result.IsValid = False
            ls_result.Message = "false" & "|" & "0" & "|" & "Error intentando accesar al controlador automatico del humidificador de produccion " & vbNewLine & ex.Message.Trim()
        End Try
        ' Only the Message text is returned, serialized as a JSON string, so the vbNewLine in
        ' error replies arrives escaped as \r\n.
        Return JsonConvert.SerializeObject(ls_result.Message)
    End Function

    ''' <summary>
    ''' Same query-or-toggle procedure as ControladorHumidificadorProduccion, applied to the service
    ''' of the high-range humidifier controller. The "result|state|text" format, the 30-second waits
    ''' and the impersonation steps are identical.
    ''' </summary>
    <WebMethod()> _
    Public Function ControladorHumidificadorAltoAlcance(ps_Idioma As String, ps_NoLog As String, ps_Usuario As String, _
                                                        ps_Contrasena As String, pi_RetVal As Integer, _
                                                        pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result As New cEstructura.sResultDt
        ls_result = New cEstructura.sResultDt
        Dim sc As ServiceController
        Try
            'validar permisos para ejecutar aplicacion
            Dim blnResult As Boolean = impersonateValidUser(ps_Usuario, "DOMINIO", ps_Contrasena)
            If (blnResult = True) Then
                sc = New ServiceController("Monitoreo OnOff Humidificador AltAlc", "servidor.example")
                ls_result.IsValid = True
                If (Not sc Is Nothing) Then
                    ' Here every branch of the status query sets IsValid True, even the
                    ' undetermined-state reply beginning "false|0|"; since only Message is
                    ' returned, the caller sees the text prefix.
                    If pi_RetVal = 0 Then
                        If sc.Status = ServiceControllerStatus.Running Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "1" & "|" & "Controlador automatico del Humidificador de alto alcance activado"
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "0" & "|" & "Controlador automatico del Humidificador de alto alcance desactivado"
                        Else
                            ls_result.IsValid = True
                            ls_result.Message = "false" & "|" & "0" & "|" & "Error, no se ha podido determinar el estatus del controlador automatico del Humidificador de alto alcance "
                        End If
                    Else
                        If sc.Status = ServiceControllerStatus.Running Then
                            'Stop the service if is running.
                            sc.Stop()
                            ' Waits at most 30 seconds for Stopped; a timeout exception is
                            ' reported through Catch.
                            sc.WaitForStatus(ServiceControllerStatus.Stopped, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Stopped Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "0" & "|" & "Controlador automatico del Humidificador de alto alcance detenido correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "1" & "|" & "Error no se pudo detener el Controlador automatico del Humidificador de alto alcance"
                            End If
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            sc.Start()
                            sc.WaitForStatus(ServiceControllerStatus.Running, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Running Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "1" & "|" & "Controlador automatico del Humidificador de alto alcance iniciado correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "0" & "|" & "Error, no se pudo iniciar el Controlador automatico del Humidificador de alto alcance "
                            End If
                        Else
                            ' A pending or paused service gets a Stop request and the reply
                            ' reports failure without waiting for the outcome.
                            sc.Stop()
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Estatus del controlador automatico del humidificador de alto alcance incorrecto, se detendrá automaticamente en 5 segundos, si el problema continúa pongase en contacto con su administrador del sistema"
                        End If
                    End If
                Else
                    ls_result.IsValid = False
                    ls_result.Message = "false" & "|" & "0" & "|" & "Error no se pudo establecer comunicación con el controlador automático del humidifcador de alto alcance"
                End If
                ' Reverts to the process identity after the service work on the normal path.
                undoImpersonation()
            Else
                ls_result.Message = "false" & "|" & "0" & "|" & "Permiso denegado, sus credenciales son insuficientes para ejectucar esta aplicación"
            End If
        Catch ex As Exception
            ' Reverts the identity on the error path only if an impersonation context exists.
            If Not impersonationContext Is Nothing Then
                undoImpersonation()
            End If
            ls_result.IsValid = False
            ls_result.Message = "false" & "|" & "0" & "|" & "Error intentando accesar al controlador automatico del humidificador de alto alcance " & vbNewLine & ex.Message.Trim()
        End Try
        Return JsonConvert.SerializeObject(ls_result.Message)
    End Function

    ''' <summary>
    ''' Query-or-toggle procedure of ControladorHumidificadorProduccion, applied to the service that
    ''' records atmospheric pressure in the high-range laboratory. State "1" means recording is
    ''' running and "0" means it is stopped.
    ''' </summary>
    <WebMethod()> _
    Public Function ControladorBarometroAltoAlcance(ps_Idioma As String, ps_NoLog As String, ps_Usuario As String, _
                                                        ps_Contrasena As String, pi_RetVal As Integer, _
                                                        pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result As New cEstructura.sResultDt
        ls_result = New cEstructura.sResultDt
        Dim sc As ServiceController
        Try
            'validar permisos para ejecutar aplicacion
            Dim blnResult As Boolean = impersonateValidUser(ps_Usuario, "DOMINIO", ps_Contrasena)
            If (blnResult = True) Then
                sc = New ServiceController("Monitoreo Barómetro Alto Alcance", "servidor.example")
                ls_result.IsValid = True
                If (Not sc Is Nothing) Then
                    ' Read-only request: reports the current state of the pressure-recording
                    ' service without changing it.
                    If pi_RetVal = 0 Then
                        If sc.Status = ServiceControllerStatus.Running Then
                            ls_result.Message = "true" & "|" & "1" & "|" & "Registro automático de presion atmosferica en el laboratorio de alto alcance activado"
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            ls_result.Message = "true" & "|" & "0" & "|" & "Registro automático de presion atmosferica en el laboratorio de alto alcance desactivado"
                        Else
                            ls_result.Message = "false" & "|" & "0" & "|" & "Error, no se ha podido determinar el estatus del Registro automático de presion atmosferica en el laboratorio de alto alcance "
                        End If
                    Else
                        If sc.Status = ServiceControllerStatus.Running Then
                            'Stop the service if is running.
                            sc.Stop()
                            ' Waits at most 30 seconds for Stopped; a timeout exception goes to
                            ' Catch instead of the failure branch below.
                            sc.WaitForStatus(ServiceControllerStatus.Stopped, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Stopped Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "0" & "|" & "Registro automático de presion atmosferica en el laboratorio de alto alcance detenido correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "1" & "|" & "Error, no se pudo detener el Registro automático de presion atmosferica en el laboratorio de alto alcance"
                            End If
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            sc.Start()
                            sc.WaitForStatus(ServiceControllerStatus.Running, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Running Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "1" & "|" & "Registro automático de presion atmosferica en el laboratorio de alto alcance encendido correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "0" & "|" & "Error al intentar iniciar el registro automático de presion atmosferica en el laboratorio de alto alcance"
                            End If
                        Else
                            ' Pending or paused states get a Stop request without waiting, and the
                            ' reply is marked as failed.
                            sc.Stop()
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Estatus del Registro automático de presion atmosferica en el laboratorio de alto alcance incorrecto, se detendrá automaticamente en 5 segundos, si el problema continúa pongase en contacto con su administrador del sistema"
                        End If

                    End If
                Else
                    ls_result.IsValid = False
                    ls_result.Message = "false" & "|" & "0" & "|" & "Error no se pudo establecer comunicación con Registro automático de presion atmosferica en el laboratorio de alto alcance"
                End If
                ' Reverts to the process identity after the service work on the normal path.
                undoImpersonation()
            Else
                ls_result.Message = "false" & "|" & "0" & "|" & "Permiso denegado, sus credenciales son insuficientes para ejectucar esta aplicación"
            End If
        Catch ex As Exception
            ' Reverts the identity on the error path only if an impersonation context exists.
            If Not impersonationContext Is Nothing Then
                undoImpersonation()
            End If
            ls_result.IsValid = False
            ls_result.Message = "false" & "|" & "0" & "|" & "Error intentando accesar al Registro automático de presion atmosferica en el laboraorio de alto alcance " & vbNewLine & ex.Message.Trim()
        End Try
        Return JsonConvert.SerializeObject(ls_result.Message)
    End Function

    ''' <summary>
    ''' Query-or-toggle procedure of ControladorHumidificadorProduccion, applied to the service that
    ''' records atmospheric pressure in the low-range laboratory, with the same reply format and
    ''' waits.
    ''' </summary>
    <WebMethod()> _
    Public Function ControladorBarometroBajoAlcance(ps_Idioma As String, ps_NoLog As String, ps_Usuario As String, _
                                                        ps_Contrasena As String, pi_RetVal As Integer, _
                                                        pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result As New cEstructura.sResultDt
        ls_result = New cEstructura.sResultDt
        Dim sc As ServiceController
        Try
            'validar permisos para ejecutar aplicacion
            Dim blnResult As Boolean = impersonateValidUser(ps_Usuario, "DOMINIO", ps_Contrasena)
            If (blnResult = True) Then
                sc = New ServiceController("Monitoreo Barómetro Bajo Alcance", "servidor.example")
                ls_result.IsValid = True
                If (Not sc Is Nothing) Then
                    ' Read-only request; unlike the high-range version, an undetermined state also
                    ' sets IsValid False here.
                    If pi_RetVal = 0 Then
                        If sc.Status = ServiceControllerStatus.Running Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "1" & "|" & "Registro automático de presion atmosferica en el laboratorio de bajo alcance activado"
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "0" & "|" & "Registro automático de presion atmosferica en el laboratorio de bajo alcance desactivado"
                        Else
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Error, no se ha podido determinar el estatus del Registro automático de presion atmosferica en el laboratorio de bajo alcance "
                        End If
                    Else
                        If sc.Status = ServiceControllerStatus.Running Then
                            'Stop the service if is running.
                            sc.Stop()
                            ' Waits at most 30 seconds for Stopped; a timeout exception is
                            ' reported through Catch.
                            sc.WaitForStatus(ServiceControllerStatus.Stopped, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Stopped Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "0" & "|" & "Registro automático de presion atmosferica en el laboratorio de bajo alcance detenido correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "1" & "|" & "Error intentando desacivar el Registro automático de presion atmosferica en el laboratorio de bajo alcance "
                            End If
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            sc.Start()
                            sc.WaitForStatus(ServiceControllerStatus.Running, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Running Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "1" & "|" & "Registro automático de presion atmosferica en el laboratorio de bajo alcance encendido correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "0" & "|" & "Error intentando iniciar el registro automático de presion atmosferica en el laboratorio de bajo alcance "
                            End If
                        Else
                            ' Pending or paused states get a Stop request without waiting, and the
                            ' reply is marked as failed.
                            sc.Stop()
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Estatus del Registro automático de presion atmosferica en el laboratorio de bajo alcance incorrecto, se detendrá automaticamente en 5 segundos, si el problema continúa pongase en contacto con su administrador del sistema"
                        End If
                    End If
                Else
                    ls_result.IsValid = False
                    ls_result.Message = "false" & "|" & "0" & "|" & "Error no se pudo establecer comunicación con Registro automático de presion atmosferica en el laboratorio de bajo alcance"
                End If
                ' Reverts to the process identity after the service work on the normal path.
                undoImpersonation()
            Else
                ls_result.Message = "false" & "|" & "0" & "|" & "Permiso denegado, sus credenciales son insuficientes para ejectucar esta aplicación"
            End If
        Catch ex As Exception
            ' Reverts the identity on the error path only if an impersonation context exists.
            If Not impersonationContext Is Nothing Then
                undoImpersonation()
            End If
            ls_result.IsValid = False
            ls_result.Message = "false" & "|" & "0" & "|" & "Error intentando accesar al Registro automático de presion atmosferica en el laboraorio de bajo alcance " & vbNewLine & ex.Message.Trim()
        End Try
        Return JsonConvert.SerializeObject(ls_result.Message)
    End Function

    ''' <summary>
    ''' Query-or-toggle procedure of ControladorHumidificadorProduccion, applied to the service that
    ''' records atmospheric pressure in the production laboratory.
    ''' </summary>
    <WebMethod()> _
    Public Function ControladorBarometroProduccion(ps_Idioma As String, ps_NoLog As String, ps_Usuario As String, _
                                                        ps_Contrasena As String, pi_RetVal As Integer, _
                                                        pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result As New cEstructura.sResultDt
        ls_result = New cEstructura.sResultDt
        Dim sc As ServiceController
        Try
            'validar permisos para ejecutar aplicacion
            Dim blnResult As Boolean = impersonateValidUser(ps_Usuario, "DOMINIO", ps_Contrasena)
            If (blnResult = True) Then
                sc = New ServiceController("Monitoreo Barómetro Producción", "servidor.example")
                ls_result.IsValid = True
                If (Not sc Is Nothing) Then
                    ' Read-only request: reports "1" or "0" for running or stopped, and
                    ' "false|0|…" for any other state.
                    If pi_RetVal = 0 Then
                        If sc.Status = ServiceControllerStatus.Running Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "1" & "|" & "Registro automático de presion atmosferica en el laboratorio de Producción activado"
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "0" & "|" & "Registro automático de presion atmosferica en el laboratorio de Producción desactivado"
                        Else
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Error, no se ha podido determinar el estatus del Registro automático de presion atmosferica en el laboratorio de Producción "
                        End If
                    Else
                        If sc.Status = ServiceControllerStatus.Running Then
                            'Stop the service if is running.
                            sc.Stop()
                            ' Waits at most 30 seconds for Stopped; a timeout exception is
                            ' reported through Catch.
                            sc.WaitForStatus(ServiceControllerStatus.Stopped, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Stopped Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "0" & "|" & "Registro automático de presion atmosferica en el laboratorio de Producción detenido correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "1" & "|" & "Error intentando detener el registro automático de presion atmosferica en el laboratorio de Producción "
                            End If
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            sc.Start()
                            sc.WaitForStatus(ServiceControllerStatus.Running, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Running Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "1" & "|" & "Registro automático de presion atmosferica en el laboratorio de Producción encendido correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "0" & "|" & "Error intentando iniciar el registro automático de presion atmosferica en el laboratorio de Producción"
                            End If
                        Else
                            ' Pending or paused states get a Stop request without waiting, and the
                            ' reply is marked as failed.
                            sc.Stop()
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Estatus del Registro automático de presion atmosferica en el laboratorio de Producción incorrecto, se detendrá automaticamente en 5 segundos, si el problema continúa pongase en contacto con su administrador del sistema"
                        End If
                    End If
                Else
                    ls_result.IsValid = False
                    ls_result.Message = "false" & "|" & "0" & "|" & "Error no se pudo establecer comunicación con Registro automático de presion atmosferica en el laboratorio de Producción"
                End If
                ' Reverts to the process identity after the service work on the normal path.
                undoImpersonation()
            Else
                ls_result.Message = "false" & "|" & "0" & "|" & "Permiso denegado, sus credenciales son insuficientes para ejectucar esta aplicación"
            End If
        Catch ex As Exception
            ' Reverts the identity on the error path only if an impersonation context exists.
            If Not impersonationContext Is Nothing Then
                undoImpersonation()
            End If
            ls_result.IsValid = False
            ls_result.Message = "false" & "|" & "0" & "|" & "Error intentando accesar al Registro automático de presion atmosferica en el laboraorio de Producción " & vbNewLine & ex.Message.Trim()
        End Try
        Return JsonConvert.SerializeObject(ls_result.Message)
    End Function

    ''' <summary>
    ''' Query-or-toggle procedure of ControladorHumidificadorProduccion, applied to the service of
    ''' the automatic hygrothermometer controller in the high-range laboratory.
    ''' </summary>
    <WebMethod()> _
    Public Function ControladorHigroAltoAlcance(ps_Idioma As String, ps_NoLog As String, ps_Usuario As String, _
                                                ps_Contrasena As String, pi_RetVal As Integer, _
                                                pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result As New cEstructura.sResultDt
        ls_result = New cEstructura.sResultDt
        Dim sc As ServiceController
        Try
            'validar permisos para ejecutar aplicacion
            Dim blnResult As Boolean = impersonateValidUser(ps_Usuario, "DOMINIO", ps_Contrasena)
            If (blnResult = True) Then
                sc = New ServiceController("Monitoreo Higrotermómetro Alto Alcance", "servidor.example")
                ls_result.IsValid = True
                If (Not sc Is Nothing) Then
                    ' Read-only request: reports the current state without starting or stopping
                    ' anything.
                    If pi_RetVal = 0 Then
                        If sc.Status = ServiceControllerStatus.Running Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "1" & "|" & "Controlador automático del higrotermometro del laboratorio de alto alcance activado"
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "0" & "|" & "Controlador automático del higrotermometro del laboratorio de alto alcance desactivado"
                        Else
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Error, no se ha podido determinar el estatus del Controlador automático del higrotermometro del laboratorio de alto alcance "
                        End If
                    Else
                        If sc.Status = ServiceControllerStatus.Running Then
                            'Stop the service if is running.
                            sc.Stop()
                            ' Waits at most 30 seconds for Stopped; a timeout exception is
                            ' reported through Catch.
                            sc.WaitForStatus(ServiceControllerStatus.Stopped, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Stopped Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "0" & "|" & "Controlador automático del higrotermometro del laboratorio de alto alcance detenido correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "1" & "|" & "Error intentando detener el controlador automático del higrotermometro del laboratorio de alto alcance"
                            End If
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            sc.Start()
                            sc.WaitForStatus(ServiceControllerStatus.Running, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Running Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "1" & "|" & "Controlador automático del higrotermometro del laboratorio de alto alcance activado correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "0" & "|" & "Error al intentar iniciar el controlador automático del higrotermometro del laboratorio de alto alcance"
                            End If
                        Else
                            ' Pending or paused states get a Stop request without waiting, and the
                            ' reply is marked as failed.
                            sc.Stop()
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Estatus Controlador automático del higrotermometro del laboratorio de alto alcance incorrecto, se detendrá automaticamente en 5 segundos, si el problema continúa pongase en contacto con su administrador del sistema"
                        End If
                    End If
                Else
                    ls_result.IsValid = False
                    ls_result.Message = "false" & "|" & "0" & "|" & "Error no se pudo establecer comunicación con el Controlador automático del higrotermometro del laboratorio de alto alcance"
                End If
                ' Reverts to the process identity after the service work on the normal path.
                undoImpersonation()
            Else
                ls_result.Message = "false" & "|" & "0" & "|" & "Permiso denegado, sus credenciales son insuficientes para ejectucar esta aplicación"
            End If
        Catch ex As Exception
            ' Reverts the identity on the error path only if an impersonation context exists.
            If Not impersonationContext Is Nothing Then
                undoImpersonation()
            End If
            ls_result.IsValid = False
            ls_result.Message = "false" & "|" & "0" & "|" & "Error intentando accesar al Controlador automático del higrotermometro del laboratorio de alto alcance  " & vbNewLine & ex.Message.Trim()
        End Try
        Return JsonConvert.SerializeObject(ls_result.Message)
    End Function


    ''' <summary>
    ''' Query-or-toggle procedure of ControladorHumidificadorProduccion, applied to the service of
    ''' the automatic hygrothermometer controller in the low-range laboratory.
    ''' </summary>
    <WebMethod()> _
    Public Function ControladorHigroBajoAlcance(ps_Idioma As String, ps_NoLog As String, ps_Usuario As String, _
                                                ps_Contrasena As String, pi_RetVal As Integer, _
                                                pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result As New cEstructura.sResultDt
        ls_result = New cEstructura.sResultDt
        Dim sc As ServiceController
        Try
            'validar permisos para ejecutar aplicacion
            Dim blnResult As Boolean = impersonateValidUser(ps_Usuario, "DOMINIO", ps_Contrasena)
            If (blnResult = True) Then
                sc = New ServiceController("Monitoreo Higrotermómetro Bajo Alcance", "servidor.example")
                ls_result.IsValid = True
                If (Not sc Is Nothing) Then
                    ' Read-only request: reports the current state without starting or stopping
                    ' anything.
                    If pi_RetVal = 0 Then
                        If sc.Status = ServiceControllerStatus.Running Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "1" & "|" & "Controlador automático del higrotermometro del laboratorio de bajo alcance activado"
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "0" & "|" & "Controlador automático del higrotermometro del laboratorio de bajo alcance desactivado"
                        Else
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Error, no se ha podido determinar el estatus del Controlador automático del higrotermometro del laboratorio de bajo alcance "
                        End If
                    Else
                        If sc.Status = ServiceControllerStatus.Running Then
                            'Stop the service if is running.
                            sc.Stop()
                            ' Waits at most 30 seconds for Stopped; a timeout exception is
                            ' reported through Catch.
                            sc.WaitForStatus(ServiceControllerStatus.Stopped, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Stopped Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "0" & "|" & "Controlador automático del higrotermometro del laboratorio de bajo alcance detenido correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "1" & "|" & "Error intentando detener el controlador automático del higrotermometro del laboratorio de bajo alcance"
                            End If
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            sc.Start()
                            sc.WaitForStatus(ServiceControllerStatus.Running, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Running Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "1" & "|" & "Controlador automático del higrotermometro del laboratorio de bajo alcance activado correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "0" & "|" & "Error al intentar activar el controlador automático del higrotermometro del laboratorio de bajo alcance"
                            End If
                        Else
                            ' Pending or paused states get a Stop request without waiting, and the
                            ' reply is marked as failed.
                            sc.Stop()
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Estatus Controlador automático del higrotermometro del laboratorio de bajo alcance incorrecto, se detendrá automaticamente en 5 segundos, si el problema continúa pongase en contacto con su administrador del sistema"
                        End If
                    End If

                Else
                    ls_result.IsValid = False
                    ls_result.Message = "false" & "|" & "0" & "|" & "Error no se pudo establecer comunicación con el Controlador automático del higrotermometro del laboratorio de bajo alcance"
                End If
                ' Reverts to the process identity after the service work on the normal path.
                undoImpersonation()
            Else
                ls_result.Message = "false" & "|" & "0" & "|" & "Permiso denegado, sus credenciales son insuficientes para ejectucar esta aplicación"
            End If
        Catch ex As Exception
            ' Reverts the identity on the error path only if an impersonation context exists.
            If Not impersonationContext Is Nothing Then
                undoImpersonation()
            End If
            ls_result.IsValid = False
            ls_result.Message = "false" & "|" & "0" & "|" & "Error intentando accesar al Controlador automático del higrotermometro del laboratorio de bajo alcance  " & vbNewLine & ex.Message.Trim()
        End Try
        Return JsonConvert.SerializeObject(ls_result.Message)
    End Function
    ''' <summary>
    ''' Query-or-toggle procedure of ControladorHumidificadorProduccion, applied to the service of
    ''' the automatic hygrothermometer controller in the production laboratory.
    ''' </summary>
    <WebMethod()> _
    Public Function ControladorHigroProduccion(ps_Idioma As String, ps_NoLog As String, ps_Usuario As String, _
                                                ps_Contrasena As String, pi_RetVal As Integer, _
                                                pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result As New cEstructura.sResultDt
        ls_result = New cEstructura.sResultDt
        Dim sc As ServiceController
        Try
            'validar permisos para ejecutar aplicacion
            Dim blnResult As Boolean = impersonateValidUser(ps_Usuario, "DOMINIO", ps_Contrasena)
            If (blnResult = True) Then
                sc = New ServiceController("Monitoreo Higrotermómetro Producción", "servidor.example")
                ls_result.IsValid = True
                If (Not sc Is Nothing) Then
                    ' Read-only request: reports the current state without starting or stopping
                    ' anything.
                    If pi_RetVal = 0 Then
                        If sc.Status = ServiceControllerStatus.Running Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "1" & "|" & "Controlador automático del higrotermometro del laboratorio de Producción activado"
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "0" & "|" & "Controlador automático del higrotermometro del laboratorio de Producción desactivado"
                        Else
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Error, no se ha podido determinar el estatus del Controlador automático del higrotermometro del laboratorio de Producción "
                        End If
                    Else
                        If sc.Status = ServiceControllerStatus.Running Then
                            'Stop the service if is running.
                            sc.Stop()
                            ' Waits at most 30 seconds for Stopped; a timeout exception is
                            ' reported through Catch.
                            sc.WaitForStatus(ServiceControllerStatus.Stopped, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Stopped Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "0" & "|" & "Controlador automático del higrotermometro del laboratorio de Producción detenido correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "1" & "|" & "Error al intentar detener el controlador automático del higrotermometro del laboratorio de Producción "
                            End If
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            sc.Start()
                            sc.WaitForStatus(ServiceControllerStatus.Running, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Running Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "1" & "|" & "Controlador automático del higrotermometro del laboratorio de Producción activado correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "0" & "|" & "Error al intentar iniciar el controlador automático del higrotermometro del laboratorio de Producción "
                            End If
                        Else
                            ' Pending or paused states get a Stop request without waiting, and the
                            ' reply is marked as failed.
                            sc.Stop()
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Estatus Controlador automático del higrotermometro del laboratorio de Producción incorrecto, se detendrá automaticamente en 5 segundos, si el problema continúa pongase en contacto con su administrador del sistema"
                        End If
                    End If
                Else
                    ls_result.IsValid = False
                    ls_result.Message = "false" & "|" & "0" & "|" & "Error no se pudo establecer comunicación con el Controlador automático del higrotermometro del laboratorio de Producción"
                End If
                ' Reverts to the process identity after the service work on the normal path.
                undoImpersonation()
            Else
                ls_result.Message = "false" & "|" & "0" & "|" & "Permiso denegado, sus credenciales son insuficientes para ejectucar esta aplicación"
            End If
        Catch ex As Exception
            ' Reverts the identity on the error path only if an impersonation context exists.
            If Not impersonationContext Is Nothing Then
                undoImpersonation()
            End If
            ls_result.IsValid = False
            ls_result.Message = "false" & "|" & "0" & "|" & "Error intentando accesar al Controlador automático del higrotermometro del laboratorio de Producción  " & vbNewLine & ex.Message.Trim()
        End Try
        Return JsonConvert.SerializeObject(ls_result.Message)
    End Function

    ''' <summary>
    ''' Query-or-toggle procedure of ControladorHumidificadorProduccion, applied to the service that
    ''' registers and validates readings; "1" in the state field means it is running and "0" that it
    ''' is stopped.
    ''' </summary>
    <WebMethod()> _
    Public Function ControladorValidacionLecturas(ps_Idioma As String, ps_NoLog As String, ps_Usuario As String, _
                                                        ps_Contrasena As String, pi_RetVal As Integer, _
                                                        pb_IsMovil As Boolean) As String
        Dim lo_Negocios As New wsm_cn_graficacondicionesambientales.c_cn_graficacondicionesambientales
        Dim ls_result As New cEstructura.sResultDt
        ls_result = New cEstructura.sResultDt
        Dim sc As ServiceController
        Try
            'validar permisos para ejecutar aplicacion
            Dim blnResult As Boolean = impersonateValidUser(ps_Usuario, "DOMINIO", ps_Contrasena)
            If (blnResult = True) Then
                sc = New ServiceController("Monitoreo Registro lecturas", "servidor.example")
                ls_result.IsValid = True
                If (Not sc Is Nothing) Then
                    ' Read-only request: reports the current state without starting or stopping
                    ' anything.
                    If pi_RetVal = 0 Then
                        If sc.Status = ServiceControllerStatus.Running Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "1" & "|" & "Controlador automático del validador de lecturas  activado"
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            ls_result.IsValid = True
                            ls_result.Message = "true" & "|" & "0" & "|" & "Controlador automático del validador de lecturas  desactivado"
                        Else
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Error, no se ha podido determinar el estatus del validador de lecturas  "
                        End If
                    Else
                        If sc.Status = ServiceControllerStatus.Running Then
                            'Stop the service if is running.
                            sc.Stop()
                            ' Waits at most 30 seconds for Stopped; a timeout exception is
                            ' reported through Catch.
                            sc.WaitForStatus(ServiceControllerStatus.Stopped, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Stopped Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "0" & "|" & "Controlador automático del validador de lecturas  detenido correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "1" & "|" & "Error intentando detener el controlador automático del validador de lecturas"
                            End If
                        ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                            sc.Start()
                            sc.WaitForStatus(ServiceControllerStatus.Running, ESPERA_ESTADO_SERVICIO)
                            If sc.Status = ServiceControllerStatus.Running Then
                                ls_result.IsValid = True
                                ls_result.Message = "true" & "|" & "1" & "|" & "Controlador automático del validador de lecturas  activado correctamente"
                            Else
                                ls_result.IsValid = False
                                ls_result.Message = "false" & "|" & "0" & "|" & "Error activando el controlador automático del validador de lecturas  "
                            End If
                        Else
                            ' Pending or paused states get a Stop request without waiting, and the
                            ' reply is marked as failed.
                            sc.Stop()
                            ls_result.IsValid = False
                            ls_result.Message = "false" & "|" & "0" & "|" & "Estatus Controlador automático del validador de lecturas  incorrecto, se detendrá automaticamente en 5 segundos, si el problema continúa pongase en contacto con su administrador del sistema"
                        End If
                    End If
                Else
                    ls_result.IsValid = False
                    ls_result.Message = "false" & "|" & "0" & "|" & "Error no se pudo establecer comunicación con el Controlador automático del validador de lecturas "
                End If
                ' Reverts to the process identity after the service work on the normal path.
                undoImpersonation()
            Else
                ls_result.Message = "false" & "|" & "0" & "|" & "Permiso denegado, sus credenciales son insuficientes para ejectucar esta aplicación"
            End If
        Catch ex As Exception
            ' Reverts the identity on the error path only if an impersonation context exists.
            If Not impersonationContext Is Nothing Then
                undoImpersonation()
            End If
            ls_result.IsValid = False
            ls_result.Message = "false" & "|" & "0" & "|" & "Error intentando accesar al Controlador automático del validador de lecturas  " & vbNewLine & ex.Message.Trim()
        End Try
        Return JsonConvert.SerializeObject(ls_result.Message)
    End Function


    ''' <summary>
    ''' Logs the given user on and makes the current thread run as that user, storing the context in
    ''' impersonationContext for undoImpersonation. The steps run in a fixed order. RevertToSelf
    ''' drops any impersonation already active, LogonUserA returns a token, DuplicateToken produces
    ''' the impersonation token, and WindowsIdentity.Impersonate applies it. A failed step leaves
    ''' the result False and skips the rest. Token handles are closed in every case before
    ''' returning.
    ''' </summary>
    Private Function impersonateValidUser(userName As String, domain As String, password As String) As Boolean
        ' Both handles start at zero so the cleanup below can tell which ones were actually
        ' obtained.
        Dim tokenHandle As New IntPtr(0)
        Dim dupeTokenHandle As New IntPtr(0)
        Dim impersonated As Boolean = False

        ' Reverting first makes the logon run under the process identity rather than one left on
        ' the thread; if it fails, nothing else happens and False is returned.
        If RevertToSelf() Then
            ' The Integer result is used as a Boolean: any nonzero value means the credentials
            ' were accepted and tokenHandle now holds a token.
            If LogonUserA(userName, domain, password, LOGON32_LOGON_INTERACTIVE, _
                LOGON32_PROVIDER_DEFAULT, tokenHandle) Then
                ' A nonzero result means dupeTokenHandle was filled; the level argument is passed
                ' straight through to the Win32 call.
                If DuplicateToken(tokenHandle, 2, dupeTokenHandle) <> 0 Then
                    Dim newId As New WindowsIdentity(dupeTokenHandle)
                    ' Impersonate switches the thread identity and returns the context that
                    ' undoImpersonation later undoes; the identity object is no longer needed
                    ' afterwards and is disposed.
                    impersonationContext = newId.Impersonate()
                    newId.Dispose()
                    If Not impersonationContext Is Nothing Then
                        impersonated = True
                    End If
                End If
            End If
        End If
        ' Each handle is closed only if the matching call filled it; closing them does not end the
        ' impersonation, which lasts until impersonationContext is undone.
        If Not dupeTokenHandle.Equals(IntPtr.Zero) Then
            CloseHandle(dupeTokenHandle)
        End If
        If Not tokenHandle.Equals(IntPtr.Zero) Then
            CloseHandle(tokenHandle)
        End If
        ' True only when every step succeeded and a context was stored; callers skip the service
        ' work otherwise.
        Return impersonated
    End Function
    ''' <summary>
    ''' Ends the impersonation started by impersonateValidUser and releases its context. It requires
    ''' impersonationContext to be set; with Nothing the call to Undo throws NullReferenceException,
    ''' which is why the Catch blocks check the field first.
    ''' </summary>
    Private Sub undoImpersonation()
        impersonationContext.Undo()
        impersonationContext.Dispose()
    End Sub

End Class
