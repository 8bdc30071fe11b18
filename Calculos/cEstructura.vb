''' <summary>
''' Estructuras de resultado que devuelven la capa de negocio y el servicio:
''' IsValid indica si la operación terminó bien y Message lleva el texto "true|..." o "false|...".
''' </summary>
Public Class cEstructura

    Public Structure sResult
        Public IsValid As Boolean
        Public Message As String
        Public Valor As String
    End Structure

    Public Structure sResultDt
        Public IsValid As Boolean
        Public Message As String
        Public dtValor As DataTable
    End Structure

End Class
