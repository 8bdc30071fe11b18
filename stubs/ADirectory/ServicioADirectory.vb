''' <summary>
''' STAND-IN: sustituye al servicio de validación de usuarios ADirectory (Active Directory) de la
''' red del propietario, que no se puede tener aquí. Solo tiene la operación que llama el servicio,
''' ValidaUsuario, y valida contra los usuarios de su propio Web.config (appSettings:
''' key = usuario, value = "contraseña|nombre").
''' Responde "0" si el usuario no está relacionado, "1" si la contraseña es inválida, y si no el nombre.
''' </summary>
<WebService(Namespace:="http://tempuri.org/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
Public Class ServicioADirectory
    Inherits WebService

    <WebMethod()> _
    Public Function ValidaUsuario(User1 As String, Password As String) As String
        Dim ls_Datos As String = ConfigurationManager.AppSettings(User1)
        If ls_Datos Is Nothing Then
            Return "0"
        End If
        Dim ls_Partes() As String = ls_Datos.Split("|"c)
        If ls_Partes(0) <> Password Then
            Return "1"
        End If
        Return ls_Partes(1)
    End Function

End Class
