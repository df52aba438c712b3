' Finds a pressure sensor over USB or a serial port and shows its readings, using one of three
' serial protocols chosen by the flags EvnorenProtocol, AdamProtocol and ModbusProtocol on
' Communication. The timer drives the work: while disconnected a tick starts BackgroundWorker,
' whose DoWork tries USB and then every serial port, and whose completion shows the link and
' restarts the timer at 100 ms. While connected, each tick reads one reply through
' Communication.ReadUSB or ReadCOM and passes it to ShowValue; a failed read closes the link and
' the form goes back to searching. The flags SettingsAdamVisible and SettingsModbusVisible decide
' which of the settings, Search and Measure panels ShowSearching, ShowValue and Form_Resize leave
' visible. Settings are kept as eleven lines in a Unicode text file, created with the current
' defaults on first run and rewritten on close.
Imports System.Globalization
Imports System.IO
Imports System.Text

Public Class Form

    ''' <summary>
    ''' Set by Form_FormClosing when the form is closed during a search; RunWorkerCompleted then
    ''' closes the form instead of restarting the timer.
    ''' </summary>
    Private Cancel As Boolean = False
    Private Path As String
    ''' <summary>
    ''' Remembers that a settings panel is open, so that resizing and every change between searching
    ''' and measuring keep it on top instead of showing Search or Measure.
    ''' </summary>
    Private SettingsAdamVisible As Boolean
    Private SettingsModbusVisible As Boolean
    Private Output As System.IO.StreamWriter
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            ' Fix flickering
            Dim cp As CreateParams = MyBase.CreateParams
            ' The bit is ORed in, so the extended styles from the base class are kept.
            cp.ExStyle = cp.ExStyle Or &H2000000
            Return cp
        End Get
    End Property
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Text = "S Monitor v1.13" ' Name form

        ' The defaults below are set before InitSettings, so a settings file created on first run
        ' is written from these values. Setting SelectedIndex raises the handlers further down,
        ' which copy each value into Communication.
        Search.Visible = True
        Measure.Visible = False
        SettingsAdam.Visible = False
        SettingsAdamVisible = False
        SettingsModbus.Visible = False
        SettingsModbusVisible = False

        Communication.Connected = False
        Timer.Interval = 1000

        AdamBaudRate.SelectedIndex = 3
        AdamAddress.Value = 0
        AdamChecksum.SelectedIndex = 0

        Communication.EvnorenProtocol = True

        ModbusAddress.Value = 1
        ModbusBaudRate.SelectedIndex = 4
        ModbusParity.SelectedIndex = 0

        ' InitSettings must run first because it sets Path and makes sure a complete file exists
        ' for ReadSettings to parse.
        InitSettings()
        ReadSettings()
    End Sub

    Private Sub Form_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        If WindowState <> FormWindowState.Minimized Then

            ' All panels are shown first and then hidden again by the flags below, so after a
            ' resize only the settings panel that is open remains, or Search or Measure, depending
            ' on Communication.Connected.
            Measure.Visible = True
            Search.Visible = True
            SettingsAdam.Visible = True

            ' Value takes two thirds of Measure's height and Unit takes the rest. For example, a
            ' height of 300 gives 200 and 100.
            Value.Height = Measure.Height / 3 * 2

            Unit.Height = Measure.Height - Value.Height

            ' Narrow labels size the font by width and wide ones by height. For example, a 600 by
            ' 200 Value label has a ratio of 3, so its size is 600 / 48 * 7 = 87.5. An 1000 by 200
            ' label has a ratio of 5, so its size is 200 / 12 * 7, about 116.7.
            If (Value.Width / Value.Height) < 4 Then
                Value.Font = New Font(Value.Font.FontFamily, Value.Width / 48 * 7)
                Unit.Font = New Font(Unit.Font.FontFamily, Unit.Width / 8 / Math.Sqrt(3))
            Else
                Value.Font = New Font(Value.Font.FontFamily, Value.Height / 12 * 7)
                Unit.Font = New Font(Unit.Font.FontFamily, Unit.Height / Math.Sqrt(3))
            End If

            ' The same choice is made for the Searching label, with a width to height ratio of 8/3
            ' as the turning point.
            If (Searching.Width / Searching.Height) < (8 / 3) Then
                Searching.Font = New Font(Searching.Font.FontFamily, Searching.Width / 8)
            Else
                Searching.Font = New Font(Searching.Font.FontFamily, Searching.Height / 3)
            End If

            ProgressBar.Width = StatusStrip.Width - 115
            ' The animation speed falls as the bar grows, so a wider bar updates less often. For
            ' example, a width of 450 gives 15.
            ProgressBar.MarqueeAnimationSpeed = 6750 / ProgressBar.Width

            If SettingsAdamVisible Then
                SettingsModbus.Visible = False
                Measure.Visible = False
                Search.Visible = False
            ElseIf SettingsModbusVisible Then
                SettingsAdam.Visible = False
                Measure.Visible = False
                Search.Visible = False
            Else
                SettingsAdam.Visible = False
                SettingsModbus.Visible = False

                If Communication.Connected Then
                    Search.Visible = False
                Else
                    Measure.Visible = False
                End If
            End If
        End If
    End Sub

    Private Sub Form_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The window is restored first, so SaveSettings stores its normal position and size rather
        ' than those of a minimized or maximized window.
        If WindowState <> FormWindowState.Normal Then WindowState = FormWindowState.Normal
        SaveSettings()

        ' A running search must finish before the form can close. The close is cancelled here and
        ' repeated in RunWorkerCompleted, and by then the worker is no longer busy.
        If BackgroundWorker.IsBusy Then
            Cancel = True
            e.Cancel = True
        End If
    End Sub

#Region "MenuStripClick"
    ''' <summary>
    ''' Exactly one protocol flag is set at a time, and the Protocol button's image shows which one.
    ''' The search and read code tests the flags in the order Evnoren, Adam, Modbus.
    ''' </summary>
    Private Sub Evnoren_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Evnoren.Click
        Communication.EvnorenProtocol = True
        Communication.AdamProtocol = False
        Communication.ModbusProtocol = False
        Protocol.Image = Evnoren.Image
    End Sub

    Private Sub Advantech_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Advantech.Click
        Communication.EvnorenProtocol = False
        Communication.AdamProtocol = True
        Communication.ModbusProtocol = False
        Protocol.Image = Advantech.Image
    End Sub

    Private Sub Modbus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Modbus.Click
        Communication.EvnorenProtocol = False
        Communication.AdamProtocol = False
        Communication.ModbusProtocol = True
        Protocol.Image = Modbus.Image
    End Sub

    Private Sub Protocol_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Protocol.MouseDown
        ' A right-click opens the settings panel for the current protocol, if it is the Adam or
        ' Modbus protocol, and records this in the flags. With EvnorenProtocol selected it does
        ' nothing.
        If (e.Button = Windows.Forms.MouseButtons.Right) And (Communication.AdamProtocol) Then
            SettingsAdam.Visible = True
            SettingsAdamVisible = True
            SettingsModbus.Visible = False
            SettingsModbusVisible = False
            Search.Visible = False
            Measure.Visible = False
        ElseIf (e.Button = Windows.Forms.MouseButtons.Right) And (Communication.ModbusProtocol) Then
            SettingsModbus.Visible = True
            SettingsModbusVisible = True
            SettingsAdam.Visible = False
            SettingsAdamVisible = False
            Search.Visible = False
            Measure.Visible = False
        End If
    End Sub

    Private Sub AdamBaudRate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdamBaudRate.SelectedIndexChanged
        ' The items of the list are the baud rates themselves, so the selected text is parsed as a
        ' number.
        Communication.AdamBaudRate = Convert.ToInt32(AdamBaudRate.SelectedItem.ToString)
    End Sub

    Private Sub ModbusBaudRate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModbusBaudRate.SelectedIndexChanged
        Communication.ModbusBaudRate = Convert.ToInt32(ModbusBaudRate.SelectedItem.ToString)
    End Sub

    Private Sub AdamAddress_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdamAddress.ValueChanged
        GetHexAddress()
    End Sub

    Private Sub ModbusAddress_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModbusAddress.ValueChanged
        Communication.ModbusAddress = Convert.ToByte(ModbusAddress.Value)
    End Sub

    Private Sub GetHexAddress()
        ' The address is padded to two hex digits because the Adam commands read characters 0 and
        ' 1 of it. For example, an address of 10 gives "A", which becomes "0A".
        Communication.AdamHexAddress = Hex(AdamAddress.Value)
        If Communication.AdamHexAddress.Length < 2 Then Communication.AdamHexAddress = "0" & Communication.AdamHexAddress
    End Sub

    Private Sub AdamChecksum_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdamChecksum.SelectedIndexChanged
        ' Index 0 turns the two-digit checksum off for both the Adam search and the read commands.
        Communication.AdamChecksum = IIf(AdamChecksum.SelectedIndex = 0, False, True)
    End Sub

    Private Sub ModbusParity_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModbusParity.SelectedIndexChanged
        ' The list reads None, Even, Odd. OpenCOM uses two stop bits only when ModbusStopBits is 2,
        ' so "None" is paired with 2 stop bits.
        If ModbusParity.SelectedIndex = 0 Then
            Communication.ModbusStopBits = 2
            Communication.ModbusParity = IO.Ports.Parity.None
        ElseIf ModbusParity.SelectedIndex = 1 Then
            ' A value of 0 makes OpenCOM choose one stop bit.
            Communication.ModbusStopBits = 0
            Communication.ModbusParity = IO.Ports.Parity.Even
        ElseIf ModbusParity.SelectedIndex = 2 Then
            Communication.ModbusStopBits = 0
            Communication.ModbusParity = IO.Ports.Parity.Odd
        End If
        Communication.AdamChecksum = IIf(AdamChecksum.SelectedIndex = 0, False, True)
    End Sub

    Private Sub AdamOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdamOK.Click
        ' Closing a settings panel brings back Measure if a sensor is connected and Search
        ' otherwise.
        If Communication.Connected Then Measure.Visible = True Else Search.Visible = True

        SettingsAdam.Visible = False
        SettingsAdamVisible = False
    End Sub

    Private Sub ModbusOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModbusOK.Click
        If Communication.Connected Then Measure.Visible = True Else Search.Visible = True

        SettingsModbus.Visible = False
        SettingsModbusVisible = False
    End Sub
#End Region

    ''' <summary>
    ''' The timer is stopped so that no tick starts while a read or search is running. Each branch
    ''' below, or RunWorkerCompleted, starts it again.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        Dim Reply As String = ""

        Timer.Stop()

        If Communication.Connected = False Then
            BackgroundWorker.RunWorkerAsync()

        ElseIf Communication.TypeOfConnection = True Then
            If Communication.ReadUSB(Reply) = True Then
                ShowValue(Reply)
                Timer.Start()
            Else
                ' A failed read drops the link and goes back to 1 s ticks, so the next tick starts
                ' a new search.
                Communication.CloseUSB()
                USB.Visible = False
                Communication.Connected = False
                Timer.Interval = 1000
                Timer.Start()
                ShowSearching()
            End If

        Else
            If ReadCOM(Reply) = True Then
                ShowValue(Reply)
                Timer.Start()

            Else
                CloseCOM()
                COM.Visible = False
                COMx.Visible = False
                Communication.Connected = False
                Timer.Interval = 1000
                Timer.Start()
                ShowSearching()
            End If
        End If
    End Sub

#Region "COMFunctions"

    ''' <summary>
    ''' Runs on the BackgroundWorker thread. It tries each serial port in turn with the selected
    ''' protocol and stops at the first one whose replies match. On success the port stays open for
    ''' ReadCOM; otherwise DoWork closes it. An exception on one port is swallowed, so the next port
    ''' is still tried.
    ''' </summary>
    Private Function OpenCOM() As Boolean
        Dim SensorFound As Boolean = False
        Dim Response As String = ""
        Dim UnitText As String = ""

        Dim i As Integer
        For Each port As String In My.Computer.Ports.SerialPortNames
            Try
                ' Closing here also closes a port left open by a failed check on the last try,
                ' since Continue For skips any close.
                If SerialPort.IsOpen Then SerialPort.Close()
                SerialPort.PortName = port
                SerialPort.Open()
                If SerialPort.IsOpen = False Then Continue For
                SerialPort.DiscardInBuffer()
                SerialPort.DiscardOutBuffer()

                If Communication.EvnorenProtocol Then
                    SerialPort.BaudRate = 9600
                    SerialPort.DataBits = 8
                    SerialPort.Parity = IO.Ports.Parity.None
                    SerialPort.StopBits = IO.Ports.StopBits.One
                    ' Each check waits a fixed 50 ms and then needs an exact reply length, so a
                    ' slow or partial reply rejects the port.
                    SerialPort.WriteLine(">**I")
                    Communication.Wait(50)
                    If SerialPort.BytesToRead <> 7 And SerialPort.BytesToRead <> 8 Then Continue For
                    Response = SerialPort.ReadExisting()
                    If Response(0) <> "S" Then Continue For
                    ' Convert.ToInt32 on a Char gives its code, so subtracting 48 turns a digit
                    ' character into its value. The two extra requests are sent only when the
                    ' third reply character is a digit above 6.
                    If Convert.ToInt32(Response(2)) - 48 > 6 Then
                        SerialPort.WriteLine(">**R3E")
                        Communication.Wait(50)
                        If SerialPort.BytesToRead <> 9 Then Continue For
                        Response = SerialPort.ReadExisting().Replace("#", "")
                        SerialPort.WriteLine(">**R3D")
                        Communication.Wait(50)
                        If SerialPort.BytesToRead <> 9 Then Continue For
                        Response = Response & SerialPort.ReadExisting().Replace("#", "")

                        UnitText = ""
                        ' The two replies, with '#' removed, are read as pairs of hex digits, each
                        ' turned into one character. For example, "6D62" gives "mb".
                        For i = 0 To Response.Length - 1 Step 2
                            UnitText = UnitText + Convert.ToChar(Convert.ToUInt32(Response.Substring(i, 2), 16)).ToString()
                        Next
                        Communication.EvnorenUnit = UnitText.Trim
                    End If
                    ' OpenCOM runs on the search's thread, so the label is set on the form's thread.
                    Invoke(New MethodInvoker(Sub() COMx.Text = port))
                    SensorFound = True
                    Exit For

                ElseIf Communication.AdamProtocol Then
                    SerialPort.BaudRate = Communication.AdamBaudRate
                    SerialPort.DataBits = 8
                    SerialPort.Parity = IO.Ports.Parity.None
                    SerialPort.StopBits = IO.Ports.StopBits.One

                    Dim ChecksumHex As String = ""
                    If Communication.AdamChecksum Then
                        ' The checksum is the sum of character codes mod 256, as two hex digits.
                        ' For address "01": 36 + 48 + 49 + 70 = 203, which gives "CB".
                        ChecksumHex = Hex((36 + Asc(Communication.AdamHexAddress(0)) + Asc(Communication.AdamHexAddress(1)) + 70) Mod 256)
                        If ChecksumHex.Length < 2 Then ChecksumHex = "0" & ChecksumHex
                    End If
                    SerialPort.WriteLine("$" & Communication.AdamHexAddress & "F" & ChecksumHex & vbCr)
                    Communication.Wait(50)
                    ' With the checksum on, the reply is expected to be two characters longer: 12
                    ' instead of 10.
                    If SerialPort.BytesToRead <> IIf(Communication.AdamChecksum, 12, 10) Then Continue For
                    Response = SerialPort.ReadExisting()
                    If Response(3) <> "S" Then Continue For
                    Invoke(New MethodInvoker(Sub() COMx.Text = port))
                    SensorFound = True
                    Exit For

                ElseIf Communication.ModbusProtocol Then
                    SerialPort.BaudRate = Communication.ModbusBaudRate
                    SerialPort.DataBits = 8
                    SerialPort.Parity = Communication.ModbusParity
                    If Communication.ModbusStopBits = 2 Then SerialPort.StopBits = IO.Ports.StopBits.Two Else SerialPort.StopBits = IO.Ports.StopBits.One

                    Dim ModbusTX(0 To 7) As Byte
                    Dim ModbusRX(0 To 12) As Byte
                    Dim Checksum As UShort

                    ModbusTX(0) = Communication.ModbusAddress
                    ModbusTX(1) = &H4
                    ModbusTX(2) = &H75
                    ModbusTX(3) = &H33
                    ModbusTX(4) = &H0
                    ModbusTX(5) = &H4

                    Checksum = Communication.ModbusCRC(ModbusTX)
                    ' The CRC is stored low byte first. The reply CRCs below are compared the same
                    ' way, as low + high * 256.
                    ModbusTX(6) = Checksum Mod 256
                    ModbusTX(7) = Checksum \ 256

                    SerialPort.Write(ModbusTX, 0, 8)
                    Communication.Wait(50)

                    If SerialPort.BytesToRead <> 13 Then Continue For
                    SerialPort.Read(ModbusRX, 0, 13)

                    Checksum = Communication.ModbusCRC(ModbusRX)
                    If Checksum <> (ModbusRX(11) + ModbusRX(12) * &H100) Then Continue For
                    ' The sensor is accepted only if byte 3 of the first reply has this value and
                    ' the CRC matches. The second request then reads one register that selects the
                    ' unit.
                    If ModbusRX(3) <> &H53 Then Continue For

                    ModbusTX(0) = Communication.ModbusAddress
                    ModbusTX(1) = &H3
                    ModbusTX(2) = &H9C
                    ModbusTX(3) = &H41
                    ModbusTX(4) = &H0
                    ModbusTX(5) = &H1

                    Checksum = Communication.ModbusCRC(ModbusTX)
                    ModbusTX(6) = Checksum Mod 256
                    ModbusTX(7) = Checksum \ 256

                    ReDim ModbusRX(0 To 6)
                    SerialPort.Write(ModbusTX, 0, 8)
                    Communication.Wait(50)

                    If SerialPort.BytesToRead <> 7 Then Continue For
                    SerialPort.Read(ModbusRX, 0, 7)

                    Checksum = Communication.ModbusCRC(ModbusRX)
                    If Checksum <> (ModbusRX(5) + ModbusRX(6) * &H100) Then Continue For

                    ' The register arrives high byte first. For example, bytes 00 05 give 5, which
                    ' is "bar". Any code not listed gives an empty unit. EvnorenUnit also holds
                    ' the unit for Modbus because ShowValue reads it for both protocols.
                    Select Case ModbusRX(3) * &H100 + ModbusRX(4)
                        Case 1 : Communication.EvnorenUnit = "Pa"
                        Case 2 : Communication.EvnorenUnit = "kPa"
                        Case 3 : Communication.EvnorenUnit = "MPa"
                        Case 4 : Communication.EvnorenUnit = "mbar"
                        Case 5 : Communication.EvnorenUnit = "bar"
                        Case 6 : Communication.EvnorenUnit = "mm H2O"
                        Case 7 : Communication.EvnorenUnit = "cm H2O"
                        Case 8 : Communication.EvnorenUnit = "mm Hg"
                        Case 9 : Communication.EvnorenUnit = "inch H2O"
                        Case 10 : Communication.EvnorenUnit = "psi"
                        Case 11 : Communication.EvnorenUnit = "torr"
                        Case Else : Communication.EvnorenUnit = ""
                    End Select
                    Invoke(New MethodInvoker(Sub() COMx.Text = port))
                    SensorFound = True
                    Exit For
                End If
            Catch ex As Exception

            End Try
        Next port
        Return SensorFound
    End Function

    ''' <summary>
    ''' Sends one measurement request on the port that OpenCOM left open and returns the raw reply
    ''' in Reply. It returns False if the port is closed, the reply length or CRC is wrong, or
    ''' anything throws.
    ''' </summary>
    Private Function ReadCOM(ByRef Reply As String) As Boolean

        Dim Counter As Integer = 0
        Dim Delay As Integer = 2
        Dim ChecksumHex As String = ""

        Try
            If SerialPort.IsOpen = False Then Return False
            SerialPort.DiscardInBuffer()
            SerialPort.DiscardOutBuffer()

            If Communication.EvnorenProtocol Then
                Counter = 0
                SerialPort.WriteLine(">**M")
                Do
                    ' The port is polled every 2 ms until the expected byte count is there.
                    ' Counter exceeds 50 at 52, so the wait lasts at most 26 polls.
                    Counter = Counter + Delay
                    Communication.Wait(Delay)
                Loop Until (SerialPort.BytesToRead = 9) Or (Counter > 50)
                If SerialPort.BytesToRead <> 9 Then Return False
                Reply = SerialPort.ReadExisting()
                Return True

            ElseIf Communication.AdamProtocol Then
                If Communication.AdamChecksum Then
                    ' Same checksum rule as in OpenCOM, without the trailing command letter. For
                    ' address "01": 35 + 48 + 49 = 132, which gives "84".
                    ChecksumHex = Hex((35 + Asc(Communication.AdamHexAddress(0)) + Asc(Communication.AdamHexAddress(1))) Mod 256)
                    If ChecksumHex.Length < 2 Then ChecksumHex = "0" & ChecksumHex
                End If
                Counter = 0
                SerialPort.WriteLine("#" & Communication.AdamHexAddress & ChecksumHex & vbCr)
                Do
                    Counter = Counter + Delay
                    Communication.Wait(Delay)
                Loop Until (SerialPort.BytesToRead = IIf(Communication.AdamChecksum, 11, 9)) Or (Counter > 50)
                If SerialPort.BytesToRead <> IIf(Communication.AdamChecksum, 11, 9) Then Return False
                Reply = SerialPort.ReadExisting()
                Return True

            ElseIf Communication.ModbusProtocol Then
                Dim ModbusTX(0 To 7) As Byte
                Dim ModbusRX(0 To 8) As Byte

                Dim Checksum As UShort

                ModbusTX(0) = Communication.ModbusAddress
                ModbusTX(1) = &H4
                ModbusTX(2) = &H75
                ModbusTX(3) = &H30
                ModbusTX(4) = &H0
                ModbusTX(5) = &H2

                Checksum = Communication.ModbusCRC(ModbusTX)
                ModbusTX(6) = Checksum Mod 256
                ModbusTX(7) = Checksum \ 256

                SerialPort.Write(ModbusTX, 0, 8)
                Do
                    Counter = Counter + Delay
                    Communication.Wait(Delay)
                Loop Until (SerialPort.BytesToRead = 9) Or (Counter > 50)

                If SerialPort.BytesToRead <> 9 Then Return False
                SerialPort.Read(ModbusRX, 0, 9)

                Checksum = Communication.ModbusCRC(ModbusRX)
                If Checksum <> (ModbusRX(7) + ModbusRX(8) * &H100) Then Return False

                ' Data bytes 3 to 6 are combined high byte first and returned as a hex string, so
                ' ShowValue can parse every protocol's reply from text. For example, 00 01 80 00
                ' gives 98304, which is "18000".
                Reply = Hex(ModbusRX(3) * 2 ^ 24 + ModbusRX(4) * 2 ^ 16 + ModbusRX(5) * 2 ^ 8 + ModbusRX(6))
                Return True
            End If
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns True only if the port reports closed afterwards; an exception returns False.
    ''' </summary>
    Private Function CloseCOM() As Boolean
        Try
            SerialPort.Close()
            Return SerialPort.IsOpen = False
        Catch
        End Try
        Return False
    End Function
#End Region

    ''' <summary>
    ''' Shows the searching state: an open settings panel stays on top, or else Search is shown. All
    ''' connection indicators are hidden.
    ''' </summary>
    Private Sub ShowSearching()
        If SettingsAdamVisible = True Then
            SettingsAdam.Visible = True
            SettingsModbus.Visible = False
            Search.Visible = False
        ElseIf SettingsModbusVisible = True Then
            SettingsModbus.Visible = True
            SettingsAdam.Visible = False
            Search.Visible = False
        Else
            Search.Visible = True
            SettingsAdam.Visible = False
            SettingsModbus.Visible = False
        End If

        ProgressBar.Visible = True
        Measure.Visible = False
        USB.Visible = False
        COM.Visible = False
        COMx.Visible = False
    End Sub

    Private Sub ShowValue(ByVal Reply As String)
        Dim Pressure As Double
        Dim str As String = ""

        If Communication.EvnorenProtocol Then
            ' Character 1 gives the sign ("0" means positive) and characters 2 to 7 are six hex
            ' digits scaled by 1/256. For example, "000180" is 384, and 384 / 256 = 1.5.
            Pressure = IIf(Reply(1) = "0", 1, -1) * Convert.ToInt32(Reply.Substring(2, 6), 16) / 256
            ' Leading spaces right-align the number: one space per threshold it falls below, so
            ' 1.5 shows as "   1.50" and 150 as " 150.00".
            If Pressure < 10 Then str += " "
            If Pressure < 100 Then str += " "
            If Pressure < 1000 Then str += " "
            Value.Text = str & Math.Round(Pressure, 2).ToString("f2", CultureInfo.InvariantCulture())

        ElseIf Communication.AdamProtocol Then
            ' Characters 2 to 7 hold the magnitude as text. Leading zeros are removed and a zero
            ' is put back before a bare point, so "000.25" becomes "0.25", and a "-" in character
            ' 1 makes it "-0.25".
            str = Reply.Substring(2, 6)
            While str(0) = "0" : str = str.Substring(1, str.Length - 1) : End While
            If str(0) = "." Then str = "0" & str
            If Reply(1) = "-" Then str = "-" & str
            Value.Text = str

        ElseIf Communication.ModbusProtocol Then
            ' The hex reply is scaled by 1/65536. For example, "18000" is 98304, which gives 1.5
            ' and the text "   1.50".
            Pressure = Convert.ToInt32(Reply, 16) / (2 ^ 16)
            If Pressure < 10 Then str += " "
            If Pressure < 100 Then str += " "
            If Pressure < 1000 Then str += " "
            Value.Text = str & Math.Round(Pressure, 2).ToString("f2", CultureInfo.InvariantCulture())
        End If

        ' The unit is shown only for Evnoren and Modbus, because the ADAM reply has no unit.
        Unit.Visible = False

        ' An open settings panel keeps priority. Otherwise Measure is shown, with the unit text
        ' for the EvnorenProtocol and ModbusProtocol cases.
        If SettingsAdamVisible Then
            SettingsAdam.Visible = True
            SettingsModbus.Visible = False
            Measure.Visible = False
        ElseIf SettingsModbusVisible Then
            SettingsModbus.Visible = True
            SettingsAdam.Visible = False
            Measure.Visible = False
        Else
            Measure.Visible = True
            If Communication.EvnorenProtocol Or Communication.ModbusProtocol Then
                Unit.Text = Communication.EvnorenUnit & "  "
                Unit.Visible = True
            End If
            SettingsAdam.Visible = False
            SettingsModbus.Visible = False
        End If

        Search.Visible = False
    End Sub

    ''' <summary>
    ''' USB is tried before any serial port. A failed USB attempt is closed before OpenCOM scans the
    ''' ports, and a failed scan closes the port it left open. Errors are swallowed, so a failed
    ''' search just leaves Connected False.
    ''' </summary>
    Private Sub BackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker.DoWork
        Try
            If Communication.OpenUSB() = True Then
                Communication.TypeOfConnection = True
                Communication.Connected = True
            Else
                Communication.CloseUSB()
                If OpenCOM() = True Then
                    Communication.TypeOfConnection = False
                    Communication.Connected = True
                Else
                    CloseCOM()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the form's thread after DoWork. A pending close takes priority. Otherwise it shows
    ''' the USB or COM indicator and starts 100 ms read ticks, or keeps 1 s ticks and the searching
    ''' view.
    ''' </summary>
    Private Sub BackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker.RunWorkerCompleted
        Try
            If Cancel Then
                Close()
            Else
                If Communication.Connected = True Then
                    If Communication.TypeOfConnection = True Then
                        USB.Visible = True
                    Else
                        COM.Visible = True
                        COMx.Visible = True
                    End If
                    Timer.Interval = 100
                    Timer.Start()
                Else
                    ShowSearching()
                End If
                Timer.Start()
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "Settings"
    Private Sub InitSettings()
        ' Builds the path to the settings file two folders deep under the user's local application
        ' data, creating each level if it is missing.
        Path = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\EVNOREN"
        If System.IO.Directory.Exists(Path) = False Then System.IO.Directory.CreateDirectory(Path)
        Path += "\S Monitor"
        If System.IO.Directory.Exists(Path) = False Then System.IO.Directory.CreateDirectory(Path)
        Path += "\Settings.txt"
        If System.IO.File.Exists(Path) = False Then
            ' The handle from File.Create is disposed so that SaveSettings can open the same file
            ' for writing right away.
            System.IO.File.Create(Path).Dispose()
            SaveSettings()
        End If
    End Sub

    ''' <summary>
    ''' Overwrites the file with eleven lines in the exact order ReadSettings reads them, with the
    ''' same Unicode encoding. An error is ignored, and the file is left as far as it was written.
    ''' </summary>
    Private Sub SaveSettings()
        Try
            Dim FSettings As StreamWriter = New StreamWriter(Path, False, Encoding.Unicode)
            FSettings.WriteLine(AdamBaudRate.SelectedIndex)
            FSettings.WriteLine(AdamAddress.Value)
            FSettings.WriteLine(AdamChecksum.SelectedIndex)
            ' The protocol is saved as a name rather than as flags. Anything other than Adam or
            ' Modbus is saved as the Evnoren name.
            If Communication.AdamProtocol Then
                FSettings.WriteLine("Advantech")
            ElseIf Communication.ModbusProtocol Then
                FSettings.WriteLine("Modbus")
            Else : FSettings.WriteLine("Evnoren")
            End If
            FSettings.WriteLine(Me.Location.X)
            FSettings.WriteLine(Me.Location.Y)
            FSettings.WriteLine(Me.Width)
            FSettings.WriteLine(Me.Height)
            FSettings.WriteLine(ModbusBaudRate.SelectedIndex)
            FSettings.WriteLine(ModbusAddress.Value)
            FSettings.WriteLine(ModbusParity.SelectedIndex)
            FSettings.Close()
        Catch
        End Try
        Try
            Output.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reads the lines in SaveSettings' order. Setting each SelectedIndex and Value raises its
    ''' handler, which passes the value on to Communication.
    ''' </summary>
    Private Sub ReadSettings()
        Dim FSettings As StreamReader = New StreamReader(Path, Encoding.Unicode)
        Dim ProtocolName As String
        AdamBaudRate.SelectedIndex = Convert.ToInt32(FSettings.ReadLine())
        AdamAddress.Value = Convert.ToInt32(FSettings.ReadLine())
        ' Called directly because setting Value to the value it already has raises no ValueChanged
        ' event, and the Adam commands need AdamHexAddress.
        GetHexAddress()
        AdamChecksum.SelectedIndex = Convert.ToInt32(FSettings.ReadLine())
        ProtocolName = FSettings.ReadLine()
        ' An unknown name changes nothing, so the protocol set in Form_Load stays.
        If ProtocolName = "Advantech" Then
            Communication.AdamProtocol = True
            Communication.ModbusProtocol = False
            Communication.EvnorenProtocol = False
            Protocol.Image = Advantech.Image
        ElseIf ProtocolName = "Modbus" Then
            Communication.AdamProtocol = False
            Communication.ModbusProtocol = True
            Communication.EvnorenProtocol = False
            Protocol.Image = Modbus.Image
        ElseIf ProtocolName = "Evnoren" Then
            Communication.AdamProtocol = False
            Communication.ModbusProtocol = False
            Communication.EvnorenProtocol = True
            Protocol.Image = Evnoren.Image
        End If

        Dim X As Integer = Convert.ToInt32(FSettings.ReadLine())
        Dim Y As Integer = Convert.ToInt32(FSettings.ReadLine())
        ' A negative coordinate, as saved from a window placed off screen, is skipped and the
        ' default position is kept.
        If X >= 0 And Y >= 0 Then Me.Location = New Point(X, Y)

        Dim Width As Integer = Convert.ToInt32(FSettings.ReadLine())
        ' A saved size below the form's MinimumSize is ignored.
        If Width >= Me.MinimumSize.Width Then Me.Width = Width

        Dim Height As Integer = Convert.ToInt32(FSettings.ReadLine())
        If Height >= Me.MinimumSize.Height Then Me.Height = Height

        ModbusBaudRate.SelectedIndex = Convert.ToInt32(FSettings.ReadLine())
        Dim Address As Integer = Convert.ToInt32(FSettings.ReadLine())
        ' A stored address of 0 is replaced by 1, the default set in Form_Load.
        If Address = 0 Then Address = 1
        ModbusAddress.Value = Address
        ModbusParity.SelectedIndex = Convert.ToInt32(FSettings.ReadLine())

        FSettings.Close()
    End Sub
#End Region


End Class
