Public Class ControladoresTests

    Private Function Controlador(ps_Operacion As String, pi_RetVal As Integer) As String
        Return JsonConvert.DeserializeObject(Of String)(CStr(CallByName(New wsmmonitoreo(), ps_Operacion, CallType.Method, "es", "", "u", "p", pi_RetVal, False)))
    End Function

    <Fact>
    Public Sub Controlador_ConsultaEnciendeYApaga()
        Assert.StartsWith("true|0|", Controlador("ControladorHumidificadorProduccion", 0))
        Assert.Matches("^true\|1\|.*iniciado correctamente$", Controlador("ControladorHumidificadorProduccion", 1))
        Assert.Matches("^true\|1\|.*activado$", Controlador("ControladorHumidificadorProduccion", 0))
        Assert.Matches("^true\|0\|.*detenido correctamente$", Controlador("ControladorHumidificadorProduccion", 1))
        Assert.Matches("^true\|0\|.*desactivado$", Controlador("ControladorHumidificadorProduccion", 0))
    End Sub

    <Theory>
    <InlineData("ControladorBarometroBajoAlcance")>
    <InlineData("ControladorHigroAltoAlcance")>
    Public Sub ControladorCorregido_InformaArranqueYParoComoHechos(ps_Operacion As String)
        Assert.Matches("^true\|1\|.*correctamente$", Controlador(ps_Operacion, 1))
        Assert.Matches("^true\|0\|.*detenido correctamente$", Controlador(ps_Operacion, 1))
    End Sub

End Class
