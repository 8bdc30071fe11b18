''' <summary>
''' STAND-IN del administrador de servicios de Windows del servidor remoto, que no se reconstruye:
''' sustituye a System.ServiceProcess.ServiceController con los miembros que llama el servicio.
''' Guarda el estado de cada par (máquina, servicio) mientras vive el proceso; al inicio, detenido.
''' Como el original, Status guarda el valor leído la primera vez y Start/Stop no lo cambian: solo
''' WaitForStatus lo vuelve a leer.
''' </summary>
Public Class ServiceController

    Private Shared ReadOnly go_Estados As New Dictionary(Of String, ServiceControllerStatus)
    Private ReadOnly ms_Clave As String
    Private mo_Estado As ServiceControllerStatus?

    Public Sub New(ps_Nombre As String, ps_Maquina As String)
        ms_Clave = ps_Maquina & "\" & ps_Nombre
    End Sub

    Public ReadOnly Property Status As ServiceControllerStatus
        Get
            If Not mo_Estado.HasValue Then
                Dim lo_Estado As ServiceControllerStatus
                SyncLock go_Estados
                    If Not go_Estados.TryGetValue(ms_Clave, lo_Estado) Then lo_Estado = ServiceControllerStatus.Stopped
                End SyncLock
                mo_Estado = lo_Estado
            End If
            Return mo_Estado.Value
        End Get
    End Property

    Public Sub WaitForStatus(po_Estado As ServiceControllerStatus, po_Espera As TimeSpan)
        Dim ld_Limite As Date = Date.UtcNow + po_Espera
        mo_Estado = Nothing
        Do Until Status = po_Estado
            If Date.UtcNow > ld_Limite Then Throw New TimeoutException("El servicio no llegó al estado " & po_Estado.ToString())
            Threading.Thread.Sleep(250)
            mo_Estado = Nothing
        Loop
    End Sub

    Public Sub Start()
        CambiaEstado(ServiceControllerStatus.Running)
    End Sub

    Public Sub [Stop]()
        CambiaEstado(ServiceControllerStatus.Stopped)
    End Sub

    Private Sub CambiaEstado(po_Estado As ServiceControllerStatus)
        SyncLock go_Estados
            go_Estados(ms_Clave) = po_Estado
        End SyncLock
    End Sub

End Class

Public Enum ServiceControllerStatus
    Stopped = 1
    Running = 4
End Enum
