' Runs the form main on the serial line of stubs/monitor.sh, with the device stand-in holding the
' devices a test names, and pumps its messages so that its own timer polls them.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Class Monitor
    Implements IDisposable
    Public ReadOnly Form As New main()
    Private ReadOnly devices As Process

    Public Sub New(ByVal ParamArray held() As String)
        If held.Length > 0 Then
            devices = Process.Start("mono", String.Join(" ", {Environment.GetEnvironmentVariable("DEVICE_PROGRAM"), Environment.GetEnvironmentVariable("DEVICE_LINE")}.Concat(held)))
        End If
        Form.Show()
    End Sub

    ''' <summary>Opens the devices' end of the line, for a test that plays the devices itself.</summary>
    Public Function OpenDeviceLine() As IO.Ports.SerialPort
        Dim line As New IO.Ports.SerialPort(Environment.GetEnvironmentVariable("DEVICE_LINE"))
        line.Open()
        line.DiscardInBuffer()
        Return line
    End Function

    ''' <summary>The value cell of device index 0 to 31.</summary>
    Public Function Value(ByVal device As Integer) As DataGridViewCell
        Return Form.DataGridView1(Form.ID_X(device) + 1, Form.ID_Y(device))
    End Function

    Public Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim deadline As Date = Now.AddSeconds(15)
        Do Until condition() OrElse Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
        Return condition()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        If devices IsNot Nothing Then
            devices.Kill()
            devices.WaitForExit()
        End If
    End Sub
End Class
