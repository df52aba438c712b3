<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test drives the real Form on the one UI thread, with a settings folder of its own, and
' with the sensor stand-in (stubs/Sensor) on /dev/ttyUSB0 where it needs a sensor. The README's
' test command runs them through stubs/run under Xvfb.
Public Class Jobs
    Implements IDisposable

    ''' <summary>
    ''' A random name under the temp folder gives each test instance a settings folder of its own.
    ''' The constructor points XDG_DATA_HOME at it, and Dispose deletes it.
    ''' </summary>
    Private ReadOnly Home As String = IO.Path.Combine(IO.Path.GetTempPath(), "smonitor-" & IO.Path.GetRandomFileName())
    ''' <summary>
    ''' The running sensor process, or Nothing when none runs. Closing its standard input is what
    ''' ends it.
    ''' </summary>
    Private Sensor As Process

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. XDG_DATA_HOME is
    ''' set for the whole process, and Settings() expects the program's file under Home.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Home)
        ' The program makes one Form in a fresh process, where no other protocol is chosen yet.
        Communication.AdamProtocol = False
        Communication.ModbusProtocol = False
    End Sub

    ''' <summary>
    ''' xUnit calls this after each test, even a failed one. A sensor left running by a failed
    ''' assertion is still stopped, and Delete with True removes the folder with its contents.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        StopSensor()
        If IO.Directory.Exists(Home) Then IO.Directory.Delete(Home, True)
    End Sub

#Region "Jobs"
    <Fact>
    Public Sub StartShowsTheSearchAndWritesDefaultSettings()
        OnUiThread(Sub()
                       Dim F As Form = Open()
                       Assert.Equal("S Monitor v1.13", F.Text)
                       Assert.True(F.Search.Visible)
                       Assert.Equal("Searching...", F.Searching.Text)
                       Assert.False(F.Measure.Visible)
                       ' Only the first eleven lines are compared, so lines after them do not
                       ' affect this test.
                       Assert.Equal({"3", "0", "0", "Evnoren", "50", "50", "256", "153", "4", "1", "0"}, Settings().Take(11).ToArray())
                       Finish(F)
                   End Sub)
    End Sub

    <Fact>
    Public Sub ProtocolMenuChoosesTheProtocol()
        OnUiThread(Sub()
                       Dim F As Form = Open()
                       F.Advantech.PerformClick()
                       Assert.True(Communication.AdamProtocol And Not Communication.EvnorenProtocol And Not Communication.ModbusProtocol)
                       ' Same compares references, so the protocol button must hold the very image
                       ' object of the chosen menu item.
                       Assert.Same(F.Advantech.Image, F.Protocol.Image)
                       F.Modbus.PerformClick()
                       Assert.True(Communication.ModbusProtocol And Not Communication.EvnorenProtocol And Not Communication.AdamProtocol)
                       Assert.Same(F.Modbus.Image, F.Protocol.Image)
                       Finish(F)
                   End Sub)
    End Sub

    <Fact>
    Public Sub AdamSettingsPanelOpensOnRightClickAndClosesOnOK()
        OnUiThread(Sub()
                       Dim F As Form = Open()
                       F.Advantech.PerformClick()
                       ' A right-click on the protocol button is expected to swap the search panel
                       ' for the chosen protocol's settings panel.
                       RightClick(F.Protocol)
                       Assert.True(F.SettingsAdam.Visible)
                       Assert.False(F.Search.Visible)
                       F.AdamOK.PerformClick()
                       Assert.False(F.SettingsAdam.Visible)
                       Assert.True(F.Search.Visible)
                       Finish(F)
                   End Sub)
    End Sub

    <Fact>
    Public Sub ModbusSettingsPanelOpensOnRightClickAndClosesOnOK()
        OnUiThread(Sub()
                       Dim F As Form = Open()
                       F.Modbus.PerformClick()
                       RightClick(F.Protocol)
                       Assert.True(F.SettingsModbus.Visible)
                       Assert.False(F.Search.Visible)
                       F.ModbusOK.PerformClick()
                       Assert.False(F.SettingsModbus.Visible)
                       Assert.True(F.Search.Visible)
                       Finish(F)
                   End Sub)
    End Sub

    <Fact>
    Public Sub EvnorenSensorOnASerialPortIsShown()
        StartSensor("evnoren 10.5 mbar")
        OnUiThread(Sub()
                       Dim F As Form = Open()
                       ' WaitFor pumps messages for up to 10 s while the form searches. The sensor
                       ' sends 10.5 as "#0000A80" (10.5 × 256 = 2688 = A80 hex), so these asserts
                       ' hold only if the form decodes that reply and the hex-encoded unit.
                       Assert.True(WaitFor(Function() F.Measure.Visible))
                       Assert.Equal("  10.50", F.Value.Text)
                       Assert.Equal("mbar  ", F.Unit.Text)
                       Assert.True(F.COM.Visible)
                       Assert.Equal("/dev/ttyUSB0", F.COMx.Text)
                       Assert.False(F.USB.Visible)
                       Finish(F)
                   End Sub)
    End Sub

    <Fact>
    Public Sub AdamSensorWithAddressAndChecksumIsShown()
        ' The sensor answers only "#12" plus its checksum, since 18 is 12 in hex. For "#12" the
        ' sum is 0x23 + 0x31 + 0x32 = 134 = 86 hex.
        StartSensor("adam -3.25 18 checksum")
        OnUiThread(Sub()
                       Dim F As Form = Open()
                       F.Advantech.PerformClick()
                       F.AdamAddress.Value = 18
                       ' Index 1 turns checksums on, as the saved-settings test reads back.
                       F.AdamChecksum.SelectedIndex = 1
                       Assert.True(WaitFor(Function() F.Measure.Visible))
                       Assert.Equal("-3.25", F.Value.Text)
                       Assert.False(F.Unit.Visible)
                       Finish(F)
                   End Sub)
    End Sub

    <Fact>
    Public Sub ModbusSensorWithAddressAndEvenParityIsShown()
        ' psi sits ninth in the sensor's unit table, so it sends code 10. The reading goes as 2.5
        ' × 65536 = 163840, sent big-endian as 00 02 80 00.
        StartSensor("modbus 2.5 psi 9")
        OnUiThread(Sub()
                       Dim F As Form = Open()
                       F.Modbus.PerformClick()
                       F.ModbusAddress.Value = 9
                       F.ModbusParity.SelectedIndex = 1
                       Assert.True(WaitFor(Function() F.Measure.Visible))
                       Assert.Equal("   2.50", F.Value.Text)
                       Assert.Equal("psi  ", F.Unit.Text)
                       Assert.Equal(IO.Ports.Parity.Even, F.SerialPort.Parity)
                       Finish(F)
                   End Sub)
    End Sub

    <Fact>
    Public Sub LostSensorBringsBackTheSearch()
        StartSensor("evnoren 1 kPa")
        OnUiThread(Sub()
                       Dim F As Form = Open()
                       Assert.True(WaitFor(Function() F.Measure.Visible))
                       ' Ending the sensor removes the /dev/ttyUSB0 link, so the form's next
                       ' request fails and it should go back to searching.
                       StopSensor()
                       Assert.True(WaitFor(Function() F.Search.Visible))
                       Assert.False(F.Measure.Visible)
                       Assert.False(F.COMx.Visible)
                       Finish(F)
                   End Sub)
    End Sub

    <Fact>
    Public Sub SettingsAreSavedOnCloseAndReadByTheNextForm()
        OnUiThread(Sub()
                       Dim F As Form = Open()
                       F.Modbus.PerformClick()
                       ' Each index is checked against its value after reopening: Adam baud index
                       ' 5 gives 38400, address 12 gives "0C", Modbus baud index 2 gives 4800, and
                       ' parity index 2 gives Odd.
                       F.AdamBaudRate.SelectedIndex = 5
                       F.AdamAddress.Value = 12
                       F.AdamChecksum.SelectedIndex = 1
                       F.ModbusBaudRate.SelectedIndex = 2
                       F.ModbusAddress.Value = 33
                       F.ModbusParity.SelectedIndex = 2
                       F.Size = New Drawing.Size(400, 200)
                       Finish(F)

                       ' The second form uses the same XDG_DATA_HOME, so it reads the file the
                       ' first form wrote when it closed.
                       F = Open()
                       Assert.True(Communication.ModbusProtocol)
                       Assert.Same(F.Modbus.Image, F.Protocol.Image)
                       Assert.Equal(38400, Communication.AdamBaudRate)
                       Assert.Equal("0C", Communication.AdamHexAddress)
                       Assert.True(Communication.AdamChecksum)
                       Assert.Equal(4800, Communication.ModbusBaudRate)
                       Assert.Equal(33, Communication.ModbusAddress)
                       Assert.Equal(IO.Ports.Parity.Odd, Communication.ModbusParity)
                       Assert.Equal(New Drawing.Size(400, 200), F.Size)
                       Finish(F)
                   End Sub)
    End Sub

    <Fact>
    Public Sub ReadingFontFollowsTheWindowShape()
        OnUiThread(Sub()
                       Dim F As Form = Open()
                       ' Wide: the font is sized from the reading's height.
                       F.Size = New Drawing.Size(700, 160)
                       Application.DoEvents()
                       Assert.True(F.Value.Width / F.Value.Height >= 4)
                       ' The third argument is a precision of one decimal place. With a wide
                       ' window the size is Height / 12 × 7, so a height of 48 gives 28. With a
                       ' tall one it is Width / 48 × 7, so a width of 240 gives 35.
                       Assert.Equal(F.Value.Height / 12 * 7, F.Value.Font.Size, 1)
                       ' Tall: the font is sized from the reading's width.
                       F.Size = New Drawing.Size(300, 400)
                       Application.DoEvents()
                       Assert.True(F.Value.Width / F.Value.Height < 4)
                       Assert.Equal(F.Value.Width / 48 * 7, F.Value.Font.Size, 1)
                       Finish(F)
                   End Sub)
    End Sub

    <Fact>
    Public Sub CloseDuringASearchWaitsForTheSearch()
        ' A sensor that does not speak Evnoren holds each search for OpenCOM's 50 ms wait.
        StartSensor("adam 1 5")
        OnUiThread(Sub()
                       Dim F As Form = Open()
                       ' Pause:=0 polls without sleeping, so the check catches the worker during
                       ' one of its short busy spells.
                       Assert.True(WaitFor(Function() F.BackgroundWorker.IsBusy, Pause:=0))
                       F.Close()
                       ' Close returns with the form still alive. The test expects disposal only
                       ' after the running search ends, and WaitFor pumps messages until then.
                       Assert.False(F.IsDisposed)
                       Assert.True(WaitFor(Function() F.IsDisposed))
                   End Sub)
    End Sub
#End Region

#Region "Rules"
    <Fact>
    Public Sub ModbusCRCGivesTheCheckValueLowByteFirst()
        ' ModbusCRC skips the last two bytes, so the two zeros only reserve room for the CRC. For
        ' 01 03 00 00 00 01 the CRC is 0A84, sent low byte first as 84 0A.
        Dim CRC As UShort = Communication.ModbusCRC(New Byte() {1, 3, 0, 0, 0, 1, 0, 0})
        Assert.Equal(New Byte() {&H84, &HA}, New Byte() {CByte(CRC Mod 256), CByte(CRC \ 256)})
    End Sub

    <Fact>
    Public Sub AdamSensorWithoutChecksumIsNotFoundWhileChecksumsAreSent()
        StartSensor("adam 1.5 18")
        OnUiThread(Sub()
                       Dim F As Form = Open()
                       F.Advantech.PerformClick()
                       F.AdamAddress.Value = 18
                       F.AdamChecksum.SelectedIndex = 1
                       ' The form sends "#12" plus a checksum. The sensor, without checksums,
                       ' compares that whole line to "#12", finds no match and never answers, so
                       ' the 4 s wait must end with the search still shown.
                       Assert.False(WaitFor(Function() F.Measure.Visible, 4))
                       Assert.True(F.Search.Visible)
                       Finish(F)
                   End Sub)
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>
    ''' One DoEvents pass handles the messages that Show queued before the caller's first assert.
    ''' </summary>
    Private Shared Function Open() As Form
        Dim F As New Form()
        F.Show()
        Application.DoEvents()
        Return F
    End Function

    ''' <summary>
    ''' Waits up to 10 s while pumping messages, because a form that is still searching is disposed
    ''' only once its search ends.
    ''' </summary>
    Private Shared Sub Finish(ByVal F As Form)
        F.Close()
        Assert.True(WaitFor(Function() F.IsDisposed))
    End Sub

    ''' <summary>
    ''' Encoding.Unicode reads the file as UTF-16 little-endian, so the program must write it in
    ''' that encoding.
    ''' </summary>
    Private Function Settings() As String()
        Return IO.File.ReadAllLines(IO.Path.Combine(Home, "EVNOREN", "S Monitor", "Settings.txt"), Text.Encoding.Unicode)
    End Function

    ''' <summary>
    ''' ToolStripItem has no public way to raise a right click, so Control's protected mouse
    ''' handlers are called on the strip by reflection. The move comes first so the strip takes the
    ''' item under the pointer before the button goes down.
    ''' </summary>
    Private Shared Sub RightClick(ByVal Item As ToolStripItem)
        ' As the mouse does it: over the item's button part, then the right button down.
        Dim Strip As ToolStrip = Item.Owner
        Dim X As Integer = Item.Bounds.Left + 4, Y As Integer = Item.Bounds.Top + 4
        Dim Handler = Function(Name As String) GetType(Control).GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Handler("OnMouseMove").Invoke(Strip, {New MouseEventArgs(MouseButtons.None, 0, X, Y, 0)})
        Handler("OnMouseDown").Invoke(Strip, {New MouseEventArgs(MouseButtons.Right, 1, X, Y, 0)})
    End Sub

    Private Sub StartSensor(ByVal Arguments As String)
        ' The quotes keep a path with spaces as one argument. Sensor.exe is looked for next to the
        ' test assembly.
        Dim Start As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sensor.exe") & """ " & Arguments)
        Start.UseShellExecute = False
        ' StopSensor needs this stream: closing it is how the sensor is told to end.
        Start.RedirectStandardInput = True
        Sensor = Process.Start(Start)
        ' The sensor makes the link only after its pseudo-terminal is ready, so waiting up to 10 s
        ' keeps the form from searching before the port exists.
        Assert.True(Threading.SpinWait.SpinUntil(Function() IO.File.Exists("/dev/ttyUSB0"), 10000))
    End Sub

    Private Sub StopSensor()
        If Sensor Is Nothing Then Return
        Sensor.StandardInput.Close()
        ' After 5 s the test goes on, whether or not the process has exited.
        Sensor.WaitForExit(5000)
        Sensor = Nothing
    End Sub

    ' One thread holds every form, as in the program: under Mono a form made on a second thread
    ' gets no timer ticks.
    Private Shared ReadOnly Work As New Concurrent.BlockingCollection(Of Action)

    ''' <summary>
    ''' A single background thread takes jobs in the order they are added. Being a background
    ''' thread, it does not keep the test host alive once the tests end.
    ''' </summary>
    Shared Sub New()
        Dim Ui As New Threading.Thread(Sub()
                                           For Each Job As Action In Work.GetConsumingEnumerable()
                                               Job()
                                           Next
                                       End Sub)
        Ui.IsBackground = True
        Ui.Start()
    End Sub

    ''' <summary>
    ''' Blocks the test thread until the job has run. An assertion that fails on the UI thread is
    ''' caught there and thrown again here, with its full text as the message, so xUnit reports it.
    ''' </summary>
    Private Shared Sub OnUiThread(ByVal Body As Action)
        Dim Failure As Exception = Nothing
        Dim Done As New Threading.ManualResetEventSlim()
        Work.Add(Sub()
                     Try
                         Body()
                     Catch ex As Exception
                         Failure = ex
                     End Try
                     Done.Set()
                 End Sub)
        Done.Wait()
        If Failure IsNot Nothing Then Throw New Exception(Failure.ToString(), Failure)
    End Sub

    ''' <summary>
    ''' The caller is the UI thread, so messages are pumped between checks, or the form's timers and
    ''' events would never run. The condition is checked once more at the end, so a condition met
    ''' right at the limit still counts.
    ''' </summary>
    Private Shared Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Double = 10, Optional ByVal Pause As Integer = 10) As Boolean
        Dim Limit As Date = Date.Now.AddSeconds(Seconds)
        While Not Condition() AndAlso Date.Now < Limit
            Application.DoEvents()
            Threading.Thread.Sleep(Pause)
        End While
        Return Condition()
    End Function
#End Region

End Class
