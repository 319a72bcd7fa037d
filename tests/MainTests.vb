''' <summary>
''' Checks the form main right after start and after clicks on its toolbar and baud combo; no device
''' process runs, so each value cell holds only what the form or the test put there.
''' </summary>
Public Class MainTests
    <Fact>
    Public Sub StartShowsIdsBaudRatesAndEightDevices()
        Using monitor As New Monitor()
            Dim form As main = monitor.Form
            For device As Integer = 0 To 31
                Dim id As DataGridViewCell = form.DataGridView1(form.ID_X(device), form.ID_Y(device))
                Assert.Equal(device + 1, id.Value)
                Assert.Equal(Color.LightGray, id.Style.BackColor)
                Assert.Equal("-", monitor.Value(device).Value)
            Next
            ' The 32 devices share four ID columns, 0, 2, 4 and 6, so each column holds eight of
            ' them, with each value in the column to its right.
            Assert.Equal({0, 2, 4, 6}, Enumerable.Range(0, 32).Select(Function(device) form.ID_X(device)).Distinct())
            Assert.Equal({4800, 9600, 14400, 19200, 28800, 38400, 57600, 115200}, form.Baud_Combo.Items.Cast(Of Integer)())
            Assert.Equal(9600, form.Baud_Combo.SelectedItem)
            Assert.True(form.ToolStripButton1.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub DeviceCountSetsEditableIdColumnsAndClearsValuesBeyondIt()
        Using monitor As New Monitor()
            Dim form As main = monitor.Form
            For device As Integer = 0 To 31
                monitor.Value(device).Value = "x"
            Next
            ' With 16 devices, ID columns 0 and 2 become editable. Indices 16 to 31 go back from
            ' the test's "x" to "-", while 0 to 15 keep it.
            form.ToolStripButton2.PerformClick()
            Assert.Equal({False, False, True, True}, {0, 2, 4, 6}.Select(Function(column) form.DataGridView1.Columns(column).ReadOnly))
            Assert.Equal(Enumerable.Repeat("x", 16).Concat(Enumerable.Repeat("-", 16)), Enumerable.Range(0, 32).Select(Function(device) CStr(monitor.Value(device).Value)))
            Assert.True(form.ToolStripButton2.Checked And Not form.ToolStripButton1.Checked)
            ' Going back to eight devices leaves only column 0 editable and clears indices 8 to 31
            ' the same way.
            form.ToolStripButton1.PerformClick()
            Assert.Equal({False, True, True, True}, {0, 2, 4, 6}.Select(Function(column) form.DataGridView1.Columns(column).ReadOnly))
            Assert.Equal(Enumerable.Repeat("x", 8).Concat(Enumerable.Repeat("-", 24)), Enumerable.Range(0, 32).Select(Function(device) CStr(monitor.Value(device).Value)))
        End Using
    End Sub

    <Fact>
    Public Sub BaudRateSetsPortAndPollInterval()
        Using monitor As New Monitor()
            ' Index 7 is 115200, the last rate listed, and it must set both the port rate and a
            ' poll timer interval of 6.
            monitor.Form.Baud_Combo.SelectedIndex = 7
            Assert.Equal(115200, monitor.Form.In_SerialPort.BaudRate)
            Assert.Equal(6, monitor.Form.Timer_Serial.Interval)
        End Using
    End Sub
End Class
