''' <summary>
''' Polls up to 32 Modbus RTU slaves in turn over one serial port and shows each reading in an 8 by
''' 8 grid, where even columns hold slave IDs and odd columns hold values. Each Timer_Serial tick
''' does one step: it opens the port, or sends the first request, or reads the reply to the previous
''' request and then sends the request for the next device. ReadState records whether polling has
''' started, so only one request is outstanding at a time. read_CUR_command builds the frame and
''' mod_crc appends the CRC16_gen checksum. Update_Text formats the 32-bit reading with the decimal
''' count taken from the same reply.
''' </summary>
Public Class main
    Public In_Index() As String = {"ID", "Value"}
    ''' <summary>
    ''' ID_X and ID_Y map device index i to the grid cell of its ID: column 2*(i \ 8), row i Mod 8.
    ''' For example, device 9 sits at column 2, row 1, and its value sits one column to the right.
    ''' </summary>
    Public ID_X() As Integer = {0, 0, 0, 0, 0, 0, 0, 0, 2, 2, 2, 2, 2, 2, 2, 2, 4, 4, 4, 4, 4, 4, 4, 4, 6, 6, 6, 6, 6, 6, 6, 6}
    Public ID_Y() As Integer = {0, 1, 2, 3, 4, 5, 6, 7, 0, 1, 2, 3, 4, 5, 6, 7, 0, 1, 2, 3, 4, 5, 6, 7, 0, 1, 2, 3, 4, 5, 6, 7}
    ''' <summary>
    ''' Counts consecutive ticks on which a device gave no reply. There are 33 slots, but only
    ''' indexes 0 to 31 are used.
    ''' </summary>
    Public OPEN_ID(32) As Integer
    Public Baud_List() As Integer = {4800, 9600, 14400, 19200, 28800, 38400, 57600, 115200}
    Public dev_cnt As Integer
    Public RX_LEN As Byte
    Public DIS_VAL As Integer
    Public MODEL_NO As Integer = 0
    Public Res As Integer
    Public TX_MSG(100) As Byte
    ''' <summary>
    ''' Receive buffer for one reply. The parser reads fixed offsets 0 to 10 from it.
    ''' </summary>
    Public RX_MSG(5000) As Byte
    Public TX_CNT As Byte = 0
    ''' <summary>
    ''' Number of digits shown after the decimal point. It is set from the scale word in each reply
    ''' before Update_Text runs.
    ''' </summary>
    Public dec As Integer
    Public device_no As Integer = 0
    Public temp_id As Integer
    ''' <summary>
    ''' 0 means no request has been sent yet, so the next tick starts at device 0. 1 means each tick
    ''' expects a reply to the previous request.
    ''' </summary>
    Public ReadState As Integer = 0
    ''' <summary>
    ''' Closes the port so it is released when the form goes away.
    ''' </summary>
    Private Sub main_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If In_SerialPort.IsOpen = True Then
            In_SerialPort.Close()
        End If
    End Sub

    Private Sub main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ToolStripButton1.Checked = True
        DataGridView1.RowCount = 8
        DataGridView1.ColumnCount = 8
        DataGridView1.Columns(0).ReadOnly = False
        DataGridView1.Columns(0).HeaderText = "ID"
        DataGridView1.Columns(0).Width = 70
        DataGridView1.Columns(2).ReadOnly = True
        DataGridView1.Columns(2).HeaderText = "ID"
        DataGridView1.Columns(2).Width = 70
        DataGridView1.Columns(4).ReadOnly = True
        DataGridView1.Columns(4).HeaderText = "ID"
        DataGridView1.Columns(4).Width = 70
        DataGridView1.Columns(6).ReadOnly = True
        DataGridView1.Columns(6).HeaderText = "ID"
        DataGridView1.Columns(6).Width = 70
        DataGridView1.Columns(1).ReadOnly = True
        DataGridView1.Columns(1).HeaderText = "VALUE"
        DataGridView1.Columns(1).Width = 160
        DataGridView1.Columns(3).ReadOnly = True
        DataGridView1.Columns(3).HeaderText = "VALUE"
        DataGridView1.Columns(3).Width = 160
        DataGridView1.Columns(5).ReadOnly = True
        DataGridView1.Columns(5).HeaderText = "VALUE"
        DataGridView1.Columns(5).Width = 160
        DataGridView1.Columns(7).ReadOnly = True
        DataGridView1.Columns(7).HeaderText = "VALUE"
        DataGridView1.Columns(7).Width = 160
        dev_cnt = 8
        ' Seeds the ID cells with 1 to 32 and marks each value cell "-" until a reading arrives.
        For i As Integer = 0 To 31
            DataGridView1(ID_X(i), ID_Y(i)).Value = i + 1
            DataGridView1(ID_X(i), ID_Y(i)).Style.BackColor = Color.LightGray
            DataGridView1(ID_X(i) + 1, ID_Y(i)).Value = "-"
            OPEN_ID(i) = 0
        Next
        Baud_Combo.Items.Clear()
        For aa As Integer = 0 To 7
            Baud_Combo.Items.Add(Baud_List(aa))
        Next
        ' The default is 9600 baud. The interval 1000000/9600 is stored in the Integer property as
        ' 104 ms.
        Baud_Combo.SelectedIndex = 1
        In_SerialPort.BaudRate = Baud_List(1)
        Timer_Serial.Interval = 1000000 / Baud_List(1)

    End Sub

    ''' <summary>
    ''' Toolbar buttons 1 to 4 select 8, 16, 24 or 32 devices. Each unlocks the ID columns in use,
    ''' sets dev_cnt, and resets the value cells of devices beyond that count to "-".
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        ToolStripButton1.Checked = True
        ToolStripButton2.Checked = False
        ToolStripButton3.Checked = False
        ToolStripButton4.Checked = False
        DataGridView1.Columns(0).ReadOnly = False
        DataGridView1.Columns(2).ReadOnly = True
        DataGridView1.Columns(4).ReadOnly = True
        DataGridView1.Columns(6).ReadOnly = True
        dev_cnt = 8
        For i As Integer = 8 To 31
            DataGridView1(ID_X(i) + 1, ID_Y(i)).Value = "-"
        Next
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        ToolStripButton1.Checked = False
        ToolStripButton2.Checked = True
        ToolStripButton3.Checked = False
        ToolStripButton4.Checked = False
        DataGridView1.Columns(0).ReadOnly = False
        DataGridView1.Columns(2).ReadOnly = False
        DataGridView1.Columns(4).ReadOnly = True
        DataGridView1.Columns(6).ReadOnly = True
        dev_cnt = 16
        For i As Integer = 16 To 31
            DataGridView1(ID_X(i) + 1, ID_Y(i)).Value = "-"
        Next
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        ToolStripButton1.Checked = False
        ToolStripButton2.Checked = False
        ToolStripButton3.Checked = True
        ToolStripButton4.Checked = False
        DataGridView1.Columns(0).ReadOnly = False
        DataGridView1.Columns(2).ReadOnly = False
        DataGridView1.Columns(4).ReadOnly = False
        DataGridView1.Columns(6).ReadOnly = True
        dev_cnt = 24
        For i As Integer = 24 To 31
            DataGridView1(ID_X(i) + 1, ID_Y(i)).Value = "-"
        Next
    End Sub

    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        ToolStripButton1.Checked = False
        ToolStripButton2.Checked = False
        ToolStripButton3.Checked = False
        ToolStripButton4.Checked = True
        DataGridView1.Columns(0).ReadOnly = False
        DataGridView1.Columns(2).ReadOnly = False
        DataGridView1.Columns(4).ReadOnly = False
        DataGridView1.Columns(6).ReadOnly = False
        dev_cnt = 32

    End Sub

    ''' <summary>
    ''' SerialPort cannot change PortName while open, so the port is closed first. The next timer
    ''' tick reopens it under the new name.
    ''' </summary>
    Private Sub Port_Combo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Port_Combo.SelectedIndexChanged
        If In_SerialPort.IsOpen Then
            In_SerialPort.Close()
        End If
        In_SerialPort.PortName = Port_Combo.SelectedItem
    End Sub
    Private Sub Timer_Serial_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_Serial.Tick
        ' If opening fails, the port list is rebuilt, which selects the first available port for
        ' the next try.
        If In_SerialPort.IsOpen = False Then
            Try
                In_SerialPort.Open()
            Catch ex As Exception
                Call Serial_Refresh()
            End Try
        Else
            If ReadState = 0 Then
                device_no = 0
                MODEL_NO = 0
                ' IDs outside 1 to 247, the Modbus unicast address range, or non-numeric IDs are
                ' replaced with 1 before sending.
                If Not IsNumeric(DataGridView1(ID_X(device_no), ID_Y(device_no)).Value) OrElse DataGridView1(ID_X(device_no), ID_Y(device_no)).Value < 1 OrElse DataGridView1(ID_X(device_no), ID_Y(device_no)).Value > 247 Then
                    DataGridView1(ID_X(device_no), ID_Y(device_no)).Value = 1
                End If
                Call read_CUR_command(DataGridView1(ID_X(device_no), ID_Y(device_no)).Value)
                ReadState = 1
            Else
                ' Takes whatever bytes have arrived since the last tick as the whole reply to the
                ' previous request.
                RX_LEN = In_SerialPort.BytesToRead
                If RX_LEN > 0 Then
                    For aa As Integer = 1 To RX_LEN
                        RX_MSG(aa - 1) = In_SerialPort.ReadByte()
                    Next
                    ' Registers 4 and 5 of the reply form a scale word. It sets dec, for example
                    ' Res 500 gives dec 4 and Res 20000 gives dec 2.
                    Res = (RX_MSG(9) * 256) + RX_MSG(10)
                    If Res < 100 Then
                        dec = 5
                    Else
                        If Res < 1000 Then
                            dec = 4
                        Else
                            If Res < 10000 Then
                                dec = 3
                            Else
                                dec = 2
                            End If
                        End If
                    End If
                    ' Running the CRC over a frame that includes its own CRC bytes gives 0 when
                    ' the frame is intact, so corrupted replies are ignored.
                    If CRC16_gen(RX_LEN, RX_MSG) = 0 Then
                        ' A nonzero status byte marks the device in red. Bits 0, 1 and 2 of the
                        ' next byte choose the text in that priority order. If none of them is
                        ' set, the old text stays.
                        If RX_MSG(7) > 0 Then
                            DataGridView1(ID_X(device_no) + 1, ID_Y(device_no)).Style.BackColor = Color.Red
                            If (RX_MSG(8) And &H1) Then
                                DataGridView1(ID_X(device_no) + 1, ID_Y(device_no)).Value = "GLASS"
                            ElseIf (RX_MSG(8) And &H2) Then
                                DataGridView1(ID_X(device_no) + 1, ID_Y(device_no)).Value = "LED HI"
                            ElseIf (RX_MSG(8) And &H4) Then
                                DataGridView1(ID_X(device_no) + 1, ID_Y(device_no)).Value = "LED LO"
                            End If
                        Else
                            DataGridView1(ID_X(device_no) + 1, ID_Y(device_no)).Style.BackColor = Color.White
                            ' The value is shown only if the reply's address byte matches the
                            ' configured ID. This also clears the miss counter.
                            If IsNumeric(DataGridView1(ID_X(device_no), ID_Y(device_no)).Value) AndAlso DataGridView1(ID_X(device_no), ID_Y(device_no)).Value = RX_MSG(0) Then
                                Call Update_Text(device_no)
                                OPEN_ID(device_no) = 0
                            End If
                        End If
                    End If
                Else
                    ' After more than 3 consecutive empty ticks, that is on the fourth, the
                    ' device's value is shown as "0".
                    OPEN_ID(device_no) += 1
                    If OPEN_ID(device_no) > 3 Then
                        DataGridView1(ID_X(device_no) + 1, ID_Y(device_no)).Style.BackColor = Color.White
                        DataGridView1(ID_X(device_no) + 1, ID_Y(device_no)).Value = "0"
                    End If
                End If
                ' Advances to the next device and wraps at dev_cnt. With dev_cnt 16, device 15 is
                ' followed by device 0.
                device_no += 1
                If device_no > dev_cnt - 1 Then
                    device_no = 0
                End If
                If IsNumeric(DataGridView1(ID_X(device_no), ID_Y(device_no)).Value) Then
                    If DataGridView1(ID_X(device_no), ID_Y(device_no)).Value < 1 Or DataGridView1(ID_X(device_no), ID_Y(device_no)).Value > 247 Then
                        DataGridView1(ID_X(device_no), ID_Y(device_no)).Value = 1
                    End If
                Else
                    DataGridView1(ID_X(device_no), ID_Y(device_no)).Value = 1
                End If
                read_CUR_command(DataGridView1(ID_X(device_no), ID_Y(device_no)).Value)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a function 4 request (read input registers) for 5 registers starting at address 0.
    ''' Together with the CRC this makes 8 bytes.
    ''' </summary>
    Private Sub read_CUR_command(ByVal in_ID As Byte)
        RX_LEN = 0
        TX_MSG(0) = in_ID
        TX_MSG(1) = 4
        TX_MSG(2) = 0
        TX_MSG(3) = 0
        TX_MSG(4) = 0
        TX_MSG(5) = 5
        TX_CNT = 6
        Call mod_crc()
        ' If the port has closed, ReadState is reset so the next successful tick restarts polling
        ' from device 0.
        If In_SerialPort.IsOpen = False Then
            Try
                Serial_Refresh()
                ReadState = 0
            Catch ex As Exception
                Exit Sub
            End Try
        Else
            In_SerialPort.Write(TX_MSG, 0, TX_CNT)
        End If

    End Sub
    ''' <summary>
    ''' Appends the CRC low byte first: with TX_CNT 6, bytes 6 and 7 receive the low and high bytes
    ''' and TX_CNT becomes 8.
    ''' </summary>
    Private Sub mod_crc()
        Dim CRCFull As Integer
        CRCFull = CRC16_gen(TX_CNT, TX_MSG)
        TX_MSG(TX_CNT + 1) = CRCFull >> 8
        TX_MSG(TX_CNT) = CRCFull And &HFF
        TX_CNT = TX_CNT + 2
    End Sub
    ''' <summary>
    ''' Modbus CRC-16: starts at &amp;HFFFF and, for each bit shifted out, XORs the reflected
    ''' polynomial &amp;HA001 when that bit was 1. The result fits in 16 bits.
    ''' </summary>
    Private Function CRC16_gen(ByVal Msgsize As Byte, ByVal Msg() As Byte) As Integer
        Dim lsb, place, bit_no, crc, poly As Integer
        crc = &HFFFF
        place = 0
        poly = &HA001
        Do While (Msgsize > 0)
            Msgsize -= 1
            crc = crc Xor Msg(place)
            place += 1
            For bit_no = 0 To 7
                lsb = crc Mod 2
                crc = crc >> 1
                If lsb Then
                    crc = crc Xor poly
                End If
            Next
        Loop
        Return crc
    End Function
    ''' <summary>
    ''' Rebuilds the port list. If no port exists, the combo shows "Error" and no port is selected.
    ''' </summary>
    Private Sub Serial_Refresh()
        Dim CounterValue As Integer = 0
        If Port_Combo.Items.Count > 0 Then
            Port_Combo.Items.Clear()
        End If
        For Each sp As String In My.Computer.Ports.SerialPortNames
            Port_Combo.Items.Add(sp)
            CounterValue += 1
        Next
        If CounterValue > 0 Then
            Port_Combo.SelectedIndex = 0
        Else
            Port_Combo.Text = "Error"
        End If
    End Sub
    Private Sub Update_Text(ByVal num As Integer)
        Dim digits As String
        Dim digit_cnt As Byte
        DataGridView1(ID_X(num) + 1, ID_Y(num)).Style.BackColor = Color.White
        ' MODEL_NO 0 reads bytes 3 to 6 as one big-endian 32-bit value. Any other value swaps the
        ' two 16-bit words.
        If MODEL_NO = 0 Then
            DIS_VAL = (CInt(RX_MSG(3)) << 24) + (CInt(RX_MSG(4)) << 16) + (CInt(RX_MSG(5)) << 8) + RX_MSG(6)
        Else
            DIS_VAL = (CInt(RX_MSG(5)) << 24) + (CInt(RX_MSG(6)) << 16) + (CInt(RX_MSG(3)) << 8) + RX_MSG(4)
        End If
        If DIS_VAL < 0 Then
            digits = -DIS_VAL
        Else
            digits = DIS_VAL
        End If
        digit_cnt = digits.Length
        ' Pads with leading zeros until there are more digits than dec, so at least one digit
        ' precedes the point. For example, 1234 with dec 4 becomes "01234" and shows as "0.1234".
        Do While digit_cnt <= dec
            digit_cnt += 1
            digits = "0" & digits
        Loop
        ' Cross-thread call checking is switched off only while the cell is written, and then
        ' restored.
        Control.CheckForIllegalCrossThreadCalls = False

        If DIS_VAL < 0 Then
            DataGridView1(ID_X(num) + 1, ID_Y(num)).Value = "-" + (Microsoft.VisualBasic.Mid(digits, 1, digit_cnt - dec) + "." + Microsoft.VisualBasic.Mid(digits, 1 + digit_cnt - dec, digit_cnt))
        Else
            DataGridView1(ID_X(num) + 1, ID_Y(num)).Value = (Microsoft.VisualBasic.Mid(digits, 1, digit_cnt - dec) + "." + Microsoft.VisualBasic.Mid(digits, 1 + digit_cnt - dec, digit_cnt))
        End If

        Control.CheckForIllegalCrossThreadCalls = True
    End Sub
   

    Private Sub Baud_Combo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Baud_Combo.SelectedIndexChanged
        In_SerialPort.BaudRate = Baud_List(Baud_Combo.SelectedIndex)

        ' A different divisor is used here than at load. At 9600 baud the interval becomes
        ' 700000/9600, stored as 73 ms.
        Timer_Serial.Interval = 700000 / Baud_List(Baud_Combo.SelectedIndex)
    End Sub
End Class
