''' <summary>
''' Calls the controller WebMethods of wsmmonitoreo by name through CallByName, always with the same
''' user and language, and unwraps the JSON string reply. In the asserted replies,
''' "true|state|text", RetVal 0 only reports the state and 1 switches it: from stopped, 1 starts and
''' a second 1 stops. Controller state carries over between calls, so the steps in each test depend
''' on the order written, and every test leaves its controller stopped. A wrong password is refused
''' with state 0 and nothing is started.
''' </summary>
Public Class ControladoresTests

    ' Con la cuenta de stubs/native/cuentas, salvo que se pase otra contraseña
    Private Function Controlador(ps_Operacion As String, pi_RetVal As Integer, Optional ps_Contrasena As String = "Secreto1") As String
        Return JsonConvert.DeserializeObject(Of String)(CStr(CallByName(New wsmmonitoreo(), ps_Operacion, CallType.Method, "es", "", "jperez", ps_Contrasena, pi_RetVal, False)))
    End Function

    <Fact>
    Public Sub Controlador_ConsultaEnciendeYApaga()
        Assert.StartsWith("true|0|", Controlador("ControladorHumidificadorProduccion", 0))
        Assert.Matches("^true\|1\|.*iniciado correctamente$", Controlador("ControladorHumidificadorProduccion", 1))
        Assert.Matches("^true\|1\|.*activado$", Controlador("ControladorHumidificadorProduccion", 0))
        Assert.Matches("^true\|0\|.*detenido correctamente$", Controlador("ControladorHumidificadorProduccion", 1))
        Assert.Matches("^true\|0\|.*desactivado$", Controlador("ControladorHumidificadorProduccion", 0))
    End Sub

    <Fact>
    Public Sub Controlador_ConCredencialesInvalidasNoEnciende()
        Assert.StartsWith("false|0|Permiso denegado", Controlador("ControladorHumidificadorAltoAlcance", 1, "otra"))
        Assert.Matches("^true\|0\|.*desactivado$", Controlador("ControladorHumidificadorAltoAlcance", 0))
    End Sub

    <Theory>
    <InlineData("ControladorBarometroBajoAlcance")>
    <InlineData("ControladorHigroAltoAlcance")>
    Public Sub ControladorCorregido_InformaArranqueYParoComoHechos(ps_Operacion As String)
        Assert.Matches("^true\|1\|.*correctamente$", Controlador(ps_Operacion, 1))
        Assert.Matches("^true\|0\|.*detenido correctamente$", Controlador(ps_Operacion, 1))
    End Sub

End Class
