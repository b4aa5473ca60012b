' A form whose three buttons stop, start and report on the service bound to ServiceController1,
' showing stop or start failures of type InvalidOperationException in a message box.
Option Strict On
Option Explicit On 

Imports System
Imports System.ServiceProcess
Imports System.Windows.Forms

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Stop Service.
        Try
            ' Stop only sends the request and returns without waiting for the service to reach
            ' Stopped.
            ServiceController1.Stop()
        Catch ex As InvalidOperationException
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Start Service.
        Try
            ServiceController1.Start()
        Catch ex As InvalidOperationException
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Refresh clears the cached status so Status reads the service's current state.
        ServiceController1.Refresh()
        If ServiceController1.Status = ServiceControllerStatus.Running Then
            MessageBox.Show("The service is running.")
        Else
            MessageBox.Show("The service is not running.")
        End If
    End Sub

End Class
