' Stand-in for the pressure sensor, which no machine here has. It makes a pseudo-terminal, links
' /dev/ttyUSB0 to it and answers the program's requests there in one protocol, each reply computed
' from the request and the command line:
'   mono Sensor.exe evnoren READING UNIT
'   mono Sensor.exe adam READING ADDRESS [checksum]
'   mono Sensor.exe modbus READING UNIT ADDRESS
' It ends, and removes the link, when its standard input closes.
Module Sensor

    Private Declare Function posix_openpt Lib "libc" (ByVal Flags As Integer) As Integer
    Private Declare Function grantpt Lib "libc" (ByVal Fd As Integer) As Integer
    Private Declare Function unlockpt Lib "libc" (ByVal Fd As Integer) As Integer
    Private Declare Function ptsname Lib "libc" (ByVal Fd As Integer) As IntPtr
    Private Declare Ansi Function open Lib "libc" (ByVal Path As String, ByVal Flags As Integer) As Integer
    Private Declare Function tcgetattr Lib "libc" (ByVal Fd As Integer, ByVal Attributes() As Byte) As Integer
    Private Declare Sub cfmakeraw Lib "libc" (ByVal Attributes() As Byte)
    Private Declare Function tcsetattr Lib "libc" (ByVal Fd As Integer, ByVal Action As Integer, ByVal Attributes() As Byte) As Integer
    Private Declare Function read Lib "libc" (ByVal Fd As Integer, ByVal Buffer() As Byte, ByVal Count As IntPtr) As IntPtr
    Private Declare Function write Lib "libc" (ByVal Fd As Integer, ByVal Buffer() As Byte, ByVal Count As IntPtr) As IntPtr
    Private Declare Ansi Function symlink Lib "libc" (ByVal Target As String, ByVal Link As String) As Integer
    Private Declare Ansi Function unlink Lib "libc" (ByVal Path As String) As Integer

    Private Const O_RDWR As Integer = 2
    Private Const O_NOCTTY As Integer = &O400
    Private Const Link As String = "/dev/ttyUSB0"
    ' OpenCOM's table of Modbus unit codes, from 1 on.
    Private ReadOnly ModbusUnits() As String = {"Pa", "kPa", "MPa", "mbar", "bar", "mm H2O", "cm H2O", "mm Hg", "inch H2O", "psi", "torr"}

    Private Protocol As String
    Private Reading As Double
    Private Unit As String = ""
    Private Address As Integer
    Private Checksum As Boolean

    Sub Main(ByVal Args() As String)
        Protocol = Args(0).ToLowerInvariant()
        Reading = Double.Parse(Args(1), CultureInfo.InvariantCulture)
        If Protocol = "adam" Then
            Address = Convert.ToInt32(Args(2))
            Checksum = Args.Length > 3 AndAlso Args(3) = "checksum"
        Else
            Unit = Args(2)
            If Protocol = "modbus" Then Address = Convert.ToInt32(Args(3))
        End If

        Dim Master As Integer = posix_openpt(O_RDWR Or O_NOCTTY)
        grantpt(Master)
        unlockpt(Master)
        Dim Name As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(ptsname(Master))
        ' The far side stays open here too, so the program closing its port is no hang-up.
        Dim Slave As Integer = open(Name, O_RDWR Or O_NOCTTY)
        Dim Attributes(255) As Byte
        tcgetattr(Slave, Attributes)
        cfmakeraw(Attributes)
        tcsetattr(Slave, 0, Attributes)
        unlink(Link)
        If symlink(Name, Link) <> 0 Then Throw New IO.IOException("Cannot link " & Link & " to " & Name)
        Console.WriteLine(Link & " -> " & Name)

        Dim Answerer As New Threading.Thread(Sub() Answer(Master))
        Answerer.IsBackground = True
        Answerer.Start()
        Console.In.ReadToEnd()
        unlink(Link)
        Environment.Exit(0)
    End Sub

    Private Sub Answer(ByVal Master As Integer)
        Dim Buffer(255) As Byte
        Dim Request As New List(Of Byte)
        Do
            Dim Count As Integer = read(Master, Buffer, New IntPtr(Buffer.Length)).ToInt32()
            If Count <= 0 Then
                Threading.Thread.Sleep(10)
                Continue Do
            End If
            If Protocol = "modbus" Then
                ' An RTU frame comes in one write, so each read is taken as one frame.
                Dim Reply() As Byte = ModbusReply(Buffer.Take(Count).ToArray())
                If Reply IsNot Nothing Then write(Master, Reply, New IntPtr(Reply.Length))
                Continue Do
            End If
            Request.AddRange(Buffer.Take(Count))
            Dim Ending As Integer = Request.IndexOf(10)
            While Ending >= 0
                Dim Line As String = Encoding.ASCII.GetString(Request.ToArray(), 0, Ending).TrimEnd(ChrW(13))
                Request.RemoveRange(0, Ending + 1)
                Dim Text As String = If(Protocol = "adam", AdamReply(Line), EvnorenReply(Line))
                If Text IsNot Nothing Then write(Master, Encoding.ASCII.GetBytes(Text), New IntPtr(Text.Length))
                Ending = Request.IndexOf(10)
            End While
        Loop
    End Sub

    Private Function EvnorenReply(ByVal Request As String) As String
        ' The unit travels as the hex of its ASCII, padded to 8 characters: R3E the first half,
        ' R3D the second.
        Dim Padded As String = Unit.PadRight(8)
        Select Case Request
            ' "S", a letter, the model digit (above 6, so OpenCOM reads the unit), a firmware number.
            Case ">**I" : Return "SE70100" & vbCr
            Case ">**R3E" : Return "#" & HexText(Padded.Substring(0, 4))
            Case ">**R3D" : Return "#" & HexText(Padded.Substring(4, 4))
            Case ">**M"
                Return "#" & If(Reading < 0, "-", "0") & CInt(Math.Abs(Reading) * 256).ToString("X6") & vbCr
        End Select
        Return Nothing
    End Function

    Private Function HexText(ByVal Text As String) As String
        Return String.Concat(Text.Select(Function(c) AscW(c).ToString("X2")))
    End Function

    Private Function AdamReply(ByVal Request As String) As String
        If Checksum Then
            If Request.Length < 2 Then Return Nothing
            Dim Body As String = Request.Substring(0, Request.Length - 2)
            If AdamSum(Body) <> Request.Substring(Body.Length) Then Return Nothing
            Request = Body
        End If
        Dim Reply As String
        If Request = "$" & Address.ToString("X2") & "F" Then
            Reply = "!" & Address.ToString("X2") & "S" & "A4.01"
        ElseIf Request = "#" & Address.ToString("X2") Then
            Reply = ">" & If(Reading < 0, "-", "+") & Math.Abs(Reading).ToString("000.00", CultureInfo.InvariantCulture)
        Else
            Return Nothing
        End If
        Return Reply & If(Checksum, AdamSum(Reply), "") & vbCr
    End Function

    Private Function AdamSum(ByVal Text As String) As String
        Return (Text.Sum(Function(c) AscW(c)) Mod 256).ToString("X2")
    End Function

    Private Function ModbusReply(ByVal Frame() As Byte) As Byte()
        If Frame.Length <> 8 OrElse Frame(0) <> Address OrElse CRC(Frame, 6) <> Frame(6) + Frame(7) * 256 Then Return Nothing
        Dim Register As Integer = Frame(2) * 256 + Frame(3)
        Dim Count As Integer = Frame(4) * 256 + Frame(5)
        Dim Data() As Byte
        If Frame(1) = 4 And Register = &H7533 And Count = 4 Then
            Data = Encoding.ASCII.GetBytes("SENSOR10")
        ElseIf Frame(1) = 3 And Register = &H9C41 And Count = 1 Then
            Dim Code As Integer = Array.IndexOf(ModbusUnits, Unit) + 1
            Data = {CByte(Code \ 256), CByte(Code Mod 256)}
        ElseIf Frame(1) = 4 And Register = &H7530 And Count = 2 Then
            Data = BitConverter.GetBytes(CInt(Math.Round(Reading * 65536))).Reverse().ToArray()
        Else
            ' A valid frame for any other function or register gets no reply in this stub, unlike
            ' a Modbus slave under the standard, which answers a valid request it cannot serve
            ' with an exception response (the function code with its top bit set, then an
            ' exception code).
            Return Nothing
        End If
        Dim Reply As New List(Of Byte) From {Frame(0), Frame(1), CByte(Data.Length)}
        Reply.AddRange(Data)
        Dim Sum As Integer = CRC(Reply.ToArray(), Reply.Count)
        Reply.Add(CByte(Sum Mod 256))
        Reply.Add(CByte(Sum \ 256))
        Return Reply.ToArray()
    End Function

    Private Function CRC(ByVal Bytes() As Byte, ByVal Length As Integer) As Integer
        ' CRC-16/Modbus: start FFFF, reflected polynomial A001.
        Dim Sum As Integer = &HFFFF
        For i As Integer = 0 To Length - 1
            Sum = Sum Xor Bytes(i)
            For Bit As Integer = 1 To 8
                Sum = If((Sum And 1) = 1, (Sum >> 1) Xor &HA001, Sum >> 1)
            Next
        Next
        Return Sum
    End Function

End Module
