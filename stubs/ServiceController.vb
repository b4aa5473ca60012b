' Stand-in for the Windows service control manager, compiled in where the OS is not Windows
' (Mono's ServiceController throws there). It keeps each service's state in a file in the temp
' folder, present while the service runs, so that the state outlives the program.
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

        Public ReadOnly Property Status() As ServiceControllerStatus
            Get
                If IO.File.Exists(StateFile) Then Return ServiceControllerStatus.Running
                Return ServiceControllerStatus.Stopped
            End Get
        End Property

        Public Sub Start()
            IO.File.WriteAllText(StateFile, "")
        End Sub

        Public Sub [Stop]()
            IO.File.Delete(StateFile)
        End Sub

    End Class

End Namespace
