''' <summary>Acceso directo a la base de datos de pruebas para preparar y leer filas.</summary>
Public Module BaseDatos

    Public Function Ejecuta(ps_Sql As String, ParamArray po_Valores() As Object) As DataTable
        Dim lo_Tabla As New DataTable
        Using lo_Conexion As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("monitoreo").ConnectionString)
            Using lo_Comando As New NpgsqlCommand(ps_Sql, lo_Conexion)
                For li_Indice As Integer = 0 To po_Valores.Length - 1
                    lo_Comando.Parameters.AddWithValue("p" & li_Indice, po_Valores(li_Indice))
                Next
                Using lo_Adaptador As New NpgsqlDataAdapter(lo_Comando)
                    lo_Adaptador.Fill(lo_Tabla)
                End Using
            End Using
        End Using
        Return lo_Tabla
    End Function

    Public Sub Inserta(ps_Tabla As String, ParamArray po_Valores() As Object)
        ' Three values give "@p0, @p1, @p2". There is no column list, so the values must follow
        ' the table's column order.
        Dim ls_Parametros As String = String.Join(", ", Enumerable.Range(0, po_Valores.Length).Select(Function(li) "@p" & li))
        Ejecuta("INSERT INTO " & ps_Tabla & " VALUES (" & ls_Parametros & ")", po_Valores)
    End Sub

End Module
