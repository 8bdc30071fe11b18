''' <summary>Inicio de sesión contra el stand-in de ADirectory servido por start.sh.</summary>
Public Class LoginTests

    ''' <summary>
    ''' Only the user and password vary; the other arguments are fixed placeholders. The reply is a
    ''' JSON-encoded string.
    ''' </summary>
    Private Function Login(ps_Usuario As String, ps_Contrasena As String) As String
        Return JsonConvert.DeserializeObject(Of String)(New wsmmonitoreo().ValidaUsuarioActiveDirectory(ps_Usuario, ps_Contrasena, "ip", "host", "es", "e", "a", "1", "m"))
    End Function

    <Fact>
    Public Sub Login_ContrasenaCorrectaIncorrectaYUsuarioNoRelacionado()
        Dim ls_Respuesta As String = Login("JPerez", "Secreto1")
        ' The session row is keyed by the display name that comes back in the reply, not by the
        ' login typed, so it is looked up by that name.
        Dim ls_Id As String = Ejecuta("SELECT id_sesion FROM sesion_usuario WHERE usuario = @p0", "Juan Pérez").Rows(0)(0).ToString()
        Assert.Equal("true|Juan Pérez|" & ls_Id, ls_Respuesta)
        Assert.Equal("false|Usuario o contraseña inválida", Login("jperez", "otra"))
        Assert.Equal("false|Usuario no relacionado", Login("nadie", "Secreto1"))
    End Sub

End Class
