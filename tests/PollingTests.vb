Public Class PollingTests
    <Fact>
    Public Sub ReadingsShowTheDecimalsOfTheirResolution()
        ' Resolution 20000 gives two decimals (123456 shows as 1234.56), and 50 gives five, with
        ' the sign kept (-1234 shows as -0.01234).
        Using monitor As New Monitor("1=123456,20000", "2=-1234,50")
            Assert.True(monitor.WaitFor(Function() monitor.Value(0).Value = "1234.56" AndAlso monitor.Value(1).Value = "-0.01234"))
        End Using
    End Sub

    <Fact>
    Public Sub FaultBitsShowOnRed()
        Using monitor As New Monitor("1=0,100,1", "2=0,100,2", "3=0,100,4")
            Assert.True(monitor.WaitFor(Function() monitor.Value(0).Value = "GLASS" AndAlso monitor.Value(1).Value = "LED HI" AndAlso monitor.Value(2).Value = "LED LO"))
            Assert.Equal({Color.Red, Color.Red, Color.Red}, {0, 1, 2}.Select(Function(device) monitor.Value(device).Style.BackColor))
        End Using
    End Sub

    <Fact>
    Public Sub SilentDeviceShowsZero()
        ' Only ID 1 answers, so index 1, whose ID cell starts at 2, is the silent device whose
        ' cell must turn from "-" to "0".
        Using monitor As New Monitor("1=1,20000")
            Assert.True(monitor.WaitFor(Function() monitor.Value(1).Value = "0"))
        End Using
    End Sub

    <Fact>
    Public Sub TypedIdIsPolledAndInvalidIdsAreResetToOne()
        Using monitor As New Monitor("1=100,1000", "40=4000,1000")
            Dim form As main = monitor.Form
            ' Text and 300 are put back to 1, so rows 0, 2 and 3 all poll ID 1 and row 1 polls ID
            ' 40. Resolution 1000 gives three decimals.
            form.DataGridView1(0, 0).Value = "abc"
            form.DataGridView1(0, 1).Value = "40"
            form.DataGridView1(0, 2).Value = "abc"
            form.DataGridView1(0, 3).Value = "300"
            Assert.True(monitor.WaitFor(Function() monitor.Value(0).Value = "0.100" AndAlso monitor.Value(1).Value = "4.000" AndAlso monitor.Value(2).Value = "0.100" AndAlso monitor.Value(3).Value = "0.100"))
            Assert.Equal({"1", "1", "1"}, {0, 2, 3}.Select(Function(row) CStr(form.DataGridView1(0, row).Value)))
        End Using
    End Sub

    <Fact>
    Public Sub SixteenDevicesPollIdColumnTwo()
        Using monitor As New Monitor("9=250,20000")
            ' Index 8, default ID 9, sits in ID column 2, which the 16-device setting brings into
            ' polling.
            monitor.Form.ToolStripButton2.PerformClick()
            Assert.True(monitor.WaitFor(Function() monitor.Value(8).Value = "2.50"))
        End Using
    End Sub

    <Fact>
    Public Sub FailedOpenSelectsTheLineAndPickingOrClosingClosesThePort()
        Using monitor As New Monitor()
            Dim form As main = monitor.Form
            form.In_SerialPort.PortName = "/dev/ttyS0"
            Assert.True(monitor.WaitFor(Function() form.In_SerialPort.IsOpen))
            Assert.Equal("/dev/ttyACM0", form.Port_Combo.SelectedItem)
            Assert.Equal("/dev/ttyACM0", form.In_SerialPort.PortName)
            ' Picking another port closes the port at once and renames it to the pick. The timer
            ' then reopens it.
            form.Port_Combo.SelectedIndex = form.Port_Combo.Items.Count - 1
            Assert.False(form.In_SerialPort.IsOpen)
            Assert.Equal(form.Port_Combo.SelectedItem, form.In_SerialPort.PortName)
            Assert.True(monitor.WaitFor(Function() form.In_SerialPort.IsOpen))
            form.Close()
            Assert.False(form.In_SerialPort.IsOpen)
        End Using
    End Sub

    <Fact>
    Public Sub RequestForIdOneIsFunctionFourForFiveRegistersWithCrc()
        Using monitor As New Monitor(), line As IO.Ports.SerialPort = monitor.OpenDeviceLine()
            Assert.True(monitor.WaitFor(Function() line.BytesToRead >= 8))
            Dim request(7) As Byte
            line.Read(request, 0, 8)
            Assert.Equal(New Byte() {1, 4, 0, 0, 0, 5, &H30, &H9}, request)
        End Using
    End Sub

    <Fact>
    Public Sub ReplyWithWrongCrcOrAddressIsNotShown()
        ' The test answers on the devices' end: ID 1 with the reply of ID 3 under address 1, so its
        ' CRC fails; ID 2 with the reply of ID 3; ID 3 with its own (value 1, resolution 20000); ID 4
        ' with its own, after its ID cell was edited to text while the request was out.
        Dim replyOfThree() As Byte = {3, 4, 10, 0, 0, 0, 1, 0, 0, &H4E, &H20, 0, 0, &HD0, &H1D}
        ' Both replies carry value 1 in registers 0 and 1, status 0, and resolution &H4E20 =
        ' 20000, so ID 3 shows 0.01.
        Dim replyOfFour() As Byte = {4, 4, 10, 0, 0, 0, 1, 0, 0, &H4E, &H20, 0, 0, &HDB, &H5A}
        Using monitor As New Monitor(), line As IO.Ports.SerialPort = monitor.OpenDeviceLine()
            Dim answered As Func(Of Boolean) =
                Function()
                    If line.BytesToRead >= 8 Then
                        Dim request(7) As Byte
                        line.Read(request, 0, 8)
                        Dim reply() As Byte = replyOfThree.ToArray()
                        ' Changing only the address leaves a CRC computed over address 3, which no
                        ' longer matches.
                        If request(0) = 1 Then reply(0) = 1
                        If request(0) = 4 Then
                            ' The ID changes while its request is out, so ID 4's valid reply comes
                            ' back for a device now reset to ID 1.
                            monitor.Form.DataGridView1(0, 3).Value = "abc"
                            reply = replyOfFour
                        End If
                        line.Write(reply, 0, reply.Length)
                    End If
                    Return monitor.Value(2).Value = "0.01" AndAlso CStr(monitor.Form.DataGridView1(0, 3).Value) = "1"
                End Function
            Assert.True(monitor.WaitFor(answered))
            ' By the time ID 3's reading shows, none of the other three replies may have reached
            ' its cell.
            Assert.Equal({"-", "-", "-"}, {0, 1, 3}.Select(Function(device) CStr(monitor.Value(device).Value)))
        End Using
    End Sub
End Class
