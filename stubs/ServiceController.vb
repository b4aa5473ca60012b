' Stand-in for the Windows service control manager, compiled in where the OS is not Windows
' (Mono's ServiceController throws there). It keeps each service's state in a file in the temp
' folder, present while the service runs, so that the state outlives the program. As the real
' controller does, it reads the status once and keeps it until Refresh, and refuses to start a
' running service or stop a stopped one.
Namespace Global.System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped
        Running
    End Enum

    Public Class ServiceController
        Inherits ComponentModel.Component

        Public Property ServiceName As String

        Private ReadOnly Property StateFile() As String
            Get
                Return IO.Path.Combine(IO.Path.GetTempPath(), ServiceName & ".running")
            End Get
        End Property

        Private readStatus As ServiceControllerStatus?

        Public ReadOnly Property Status() As ServiceControllerStatus
            Get
                If readStatus Is Nothing Then readStatus = If(IO.File.Exists(StateFile), ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
                Return readStatus.Value
            End Get
        End Property

        Public Sub Refresh()
            readStatus = Nothing
        End Sub

        Public Sub Start()
            If IO.File.Exists(StateFile) Then Throw New InvalidOperationException(ServiceName & " is already running.")
            IO.File.WriteAllText(StateFile, "")
        End Sub

        Public Sub [Stop]()
            If Not IO.File.Exists(StateFile) Then Throw New InvalidOperationException(ServiceName & " is not running.")
            IO.File.Delete(StateFile)
        End Sub

    End Class

End Namespace
