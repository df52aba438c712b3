Module Communication

    Public Connected As Boolean
    ' True means the device is on USB, False means on a serial port.
    Public TypeOfConnection As Boolean
    Public EvnorenProtocol As Boolean
    Public AdamProtocol As Boolean
    Public ModbusProtocol As Boolean
    ' OpenCOM reads the unit only from Evnoren devices above model 6, so the others keep this one.
    Public EvnorenUnit As String = "kPa"

    Public AdamBaudRate As Integer
    Public AdamHexAddress As String
    Public AdamChecksum As Boolean

    Public ModbusBaudRate As Integer
    ' Address 0 is the broadcast address, to which no device answers.
    Public ModbusAddress As Byte = 1
    Public ModbusParity As IO.Ports.Parity
    Public ModbusStopBits As Integer

    Private Const USBVendorID As Integer = &H4D8
    Private Const USBProductID As Integer = &H3F
    Private USBStream As HidSharp.HidStream

    Public Sub Wait(ByVal Milliseconds As Integer)
        Threading.Thread.Sleep(Milliseconds)
    End Sub

    Public Function ModbusCRC(ByVal Frame() As Byte) As UShort
        ' CRC-16/Modbus over every byte but the last two, which hold the CRC itself.
        Dim CRC As UShort = &HFFFF
        Dim i, j As Integer
        For i = 0 To Frame.Length - 3
            CRC = CRC Xor Frame(i)
            For j = 1 To 8
                If (CRC And 1) = 1 Then CRC = (CRC >> 1) Xor &HA001 Else CRC = CRC >> 1
            Next
        Next
        Return CRC
    End Function

#Region "USBFunctions"
    Public Function OpenUSB() As Boolean
        ' The USB sensor speaks the Evnoren protocol only, and ShowValue reads the reply in the
        ' chosen protocol's format.
        If EvnorenProtocol = False Then Return False
        Try
            Dim Device As HidSharp.HidDevice = Nothing
            If HidSharp.DeviceList.Local.TryGetHidDevice(Device, USBVendorID, USBProductID) = False Then Return False
            USBStream = Device.Open()
            USBStream.ReadTimeout = 100
            USBStream.WriteTimeout = 100
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Function ReadUSB(ByRef Value As String) As Boolean
        Try
            ' Byte 0 of each report is the report ID.
            Dim Report(USBStream.Device.GetMaxOutputReportLength() - 1) As Byte
            Text.Encoding.ASCII.GetBytes(">**M", 0, 4, Report, 1)
            USBStream.Write(Report)
            Dim Reply() As Byte = USBStream.Read()
            Value = Text.Encoding.ASCII.GetString(Reply, 1, 9)
            Return True
        Catch
        End Try
        Return False
    End Function

    Public Sub CloseUSB()
        If USBStream IsNot Nothing Then USBStream.Close()
        USBStream = Nothing
    End Sub
#End Region

End Module
