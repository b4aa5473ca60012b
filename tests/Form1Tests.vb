Imports System.Reflection
Imports System.ServiceProcess
Imports System.Windows.Forms
Imports Ch11_MonitorWindowsService
Imports Xunit

' Drives the real Form1 and reads the state of "Service1" back through a controller of its own.
Public Class Form1Tests

    Private ReadOnly service As New ServiceController With {.ServiceName = "Service1"}

    ' Runs action; while it waits in a window's loop, reads the first open window that read
    ' answers for, closes it and returns the answer.
    Private Shared Function ReadOpenWindow(ByVal action As Action, ByVal read As Func(Of Form, String)) As String
        Dim answer As String = Nothing
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each open As Form In Application.OpenForms
                                           answer = read(open)
                                           If answer IsNot Nothing Then
                                               timer.Stop()
                                               open.Close()
                                               Return
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return answer
    End Function

    ' Under Mono the message box's form keeps its text in a private field.
    Private Shared Function MessageText(ByVal open As Form) As String
        Dim field = open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(field Is Nothing, Nothing, CStr(field.GetValue(open)))
    End Function

    ' Brings "Service1" to the state a test begins in, whatever an earlier run left, and reads it afresh after.
    Private Sub Begin(ByVal running As Boolean)
        If running <> (service.Status = ServiceControllerStatus.Running) Then
            If running Then service.Start() Else service.Stop()
        End If
        service.Refresh()
    End Sub

    Private Shared Function OpenForm() As Form1
        Dim form As New Form1()
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub StartOpensTheWindowWithItsThreeButtons()
        Dim buttons = ReadOpenWindow(Sub() GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, Nothing),
                                     Function(open) If(TypeOf open Is Form1, String.Join(",", From c As Control In open.Controls Select c.Text), Nothing))
        Assert.Equal("Status,Start,Stop", buttons)
    End Sub

    <Fact>
    Public Sub StopButtonStopsTheService()
        Begin(True)
        Using form = OpenForm()
            form.Button1.PerformClick()
            Assert.NotNull(ReadOpenWindow(AddressOf form.Button1.PerformClick, AddressOf MessageText))
        End Using
        Assert.Equal(ServiceControllerStatus.Stopped, service.Status)
    End Sub

    <Fact>
    Public Sub StartButtonStartsTheService()
        Begin(False)
        Using form = OpenForm()
            form.Button2.PerformClick()
            Assert.NotNull(ReadOpenWindow(AddressOf form.Button2.PerformClick, AddressOf MessageText))
        End Using
        Assert.Equal(ServiceControllerStatus.Running, service.Status)
    End Sub

    <Fact>
    Public Sub StatusButtonAnswersWhetherTheServiceRuns()
        Begin(True)
        Using form = OpenForm()
            Assert.Equal("The service is running.", ReadOpenWindow(AddressOf form.Button3.PerformClick, AddressOf MessageText))
            form.Button1.PerformClick()
            Assert.Equal("The service is not running.", ReadOpenWindow(AddressOf form.Button3.PerformClick, AddressOf MessageText))
        End Using
    End Sub

End Class
