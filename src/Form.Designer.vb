<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form))
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.Label = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Protocol = New System.Windows.Forms.ToolStripSplitButton()
        Me.Modbus = New System.Windows.Forms.ToolStripMenuItem()
        Me.Advantech = New System.Windows.Forms.ToolStripMenuItem()
        Me.Evnoren = New System.Windows.Forms.ToolStripMenuItem()
        Me.USB = New System.Windows.Forms.ToolStripStatusLabel()
        Me.COM = New System.Windows.Forms.ToolStripStatusLabel()
        Me.COMx = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.Measure = New System.Windows.Forms.Panel()
        Me.Unit = New System.Windows.Forms.Label()
        Me.Value = New System.Windows.Forms.Label()
        Me.SettingsAdam = New System.Windows.Forms.Panel()
        Me.AdamLabel3 = New System.Windows.Forms.Label()
        Me.AdamL2 = New System.Windows.Forms.Label()
        Me.AdamL1 = New System.Windows.Forms.Label()
        Me.AdamAddress = New System.Windows.Forms.NumericUpDown()
        Me.AdamChecksum = New System.Windows.Forms.ComboBox()
        Me.AdamBaudRate = New System.Windows.Forms.ComboBox()
        Me.AdamOK = New System.Windows.Forms.Button()
        Me.Searching = New System.Windows.Forms.Label()
        Me.Search = New System.Windows.Forms.Panel()
        Me.SerialPort = New System.IO.Ports.SerialPort(Me.components)
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.BackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.SettingsModbus = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ModbusAddress = New System.Windows.Forms.NumericUpDown()
        Me.ModbusParity = New System.Windows.Forms.ComboBox()
        Me.ModbusBaudRate = New System.Windows.Forms.ComboBox()
        Me.ModbusOK = New System.Windows.Forms.Button()
        Me.StatusStrip.SuspendLayout()
        Me.Measure.SuspendLayout()
        Me.SettingsAdam.SuspendLayout()
        CType(Me.AdamAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Search.SuspendLayout()
        Me.SettingsModbus.SuspendLayout()
        CType(Me.ModbusAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip
        '
        Me.StatusStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Label, Me.Protocol, Me.USB, Me.COM, Me.COMx, Me.ProgressBar})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 92)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Padding = New System.Windows.Forms.Padding(1, 0, 18, 0)
        Me.StatusStrip.Size = New System.Drawing.Size(240, 26)
        Me.StatusStrip.TabIndex = 0
        '
        'Label
        '
        Me.Label.Name = "Label"
        Me.Label.Size = New System.Drawing.Size(55, 21)
        Me.Label.Text = "Protocol:"
        '
        'Protocol
        '
        Me.Protocol.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Protocol.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Modbus, Me.Advantech, Me.Evnoren})
        Me.Protocol.Image = CType(resources.GetObject("Protocol.Image"), System.Drawing.Image)
        Me.Protocol.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Protocol.Margin = New System.Windows.Forms.Padding(3, 2, 0, 0)
        Me.Protocol.Name = "Protocol"
        Me.Protocol.Size = New System.Drawing.Size(36, 24)
        Me.Protocol.Text = "ToolStripSplitButton1"
        '
        'Modbus
        '
        Me.Modbus.Image = CType(resources.GetObject("Modbus.Image"), System.Drawing.Image)
        Me.Modbus.Name = "Modbus"
        Me.Modbus.Size = New System.Drawing.Size(137, 26)
        Me.Modbus.Text = "Modbus"
        '
        'Advantech
        '
        Me.Advantech.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Advantech.Image = CType(resources.GetObject("Advantech.Image"), System.Drawing.Image)
        Me.Advantech.Name = "Advantech"
        Me.Advantech.Size = New System.Drawing.Size(137, 26)
        Me.Advantech.Text = "Advantech"
        '
        'Evnoren
        '
        Me.Evnoren.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Evnoren.Image = CType(resources.GetObject("Evnoren.Image"), System.Drawing.Image)
        Me.Evnoren.Name = "Evnoren"
        Me.Evnoren.Size = New System.Drawing.Size(137, 26)
        Me.Evnoren.Text = "Evnoren"
        '
        'USB
        '
        Me.USB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.USB.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.USB.Image = CType(resources.GetObject("USB.Image"), System.Drawing.Image)
        Me.USB.Margin = New System.Windows.Forms.Padding(6, 3, 0, 2)
        Me.USB.Name = "USB"
        Me.USB.Size = New System.Drawing.Size(20, 21)
        Me.USB.Text = "USB"
        Me.USB.Visible = False
        '
        'COM
        '
        Me.COM.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.COM.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.COM.Image = CType(resources.GetObject("COM.Image"), System.Drawing.Image)
        Me.COM.Margin = New System.Windows.Forms.Padding(6, 3, 0, 2)
        Me.COM.Name = "COM"
        Me.COM.Size = New System.Drawing.Size(20, 21)
        Me.COM.Text = "COM"
        Me.COM.Visible = False
        '
        'COMx
        '
        Me.COMx.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.COMx.Margin = New System.Windows.Forms.Padding(3, 3, 0, 2)
        Me.COMx.Name = "COMx"
        Me.COMx.Size = New System.Drawing.Size(38, 21)
        Me.COMx.Text = "COMx"
        Me.COMx.Visible = False
        '
        'ProgressBar
        '
        Me.ProgressBar.AutoSize = False
        Me.ProgressBar.Margin = New System.Windows.Forms.Padding(6, 3, 1, 3)
        Me.ProgressBar.MarqueeAnimationSpeed = 50
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(165, 20)
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'Measure
        '
        Me.Measure.Controls.Add(Me.Unit)
        Me.Measure.Controls.Add(Me.Value)
        Me.Measure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Measure.Location = New System.Drawing.Point(0, 0)
        Me.Measure.Margin = New System.Windows.Forms.Padding(4)
        Me.Measure.Name = "Measure"
        Me.Measure.Size = New System.Drawing.Size(240, 92)
        Me.Measure.TabIndex = 1
        Me.Measure.Visible = False
        '
        'Unit
        '
        Me.Unit.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Unit.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Unit.Location = New System.Drawing.Point(0, 62)
        Me.Unit.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Unit.Name = "Unit"
        Me.Unit.Size = New System.Drawing.Size(240, 30)
        Me.Unit.TabIndex = 1
        Me.Unit.Text = "kPa  "
        Me.Unit.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Value
        '
        Me.Value.Dock = System.Windows.Forms.DockStyle.Top
        Me.Value.Font = New System.Drawing.Font("Tahoma", 27.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Value.Location = New System.Drawing.Point(0, 0)
        Me.Value.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Value.Name = "Value"
        Me.Value.Size = New System.Drawing.Size(240, 60)
        Me.Value.TabIndex = 0
        Me.Value.Text = "-0000.00"
        Me.Value.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'SettingsAdam
        '
        Me.SettingsAdam.Controls.Add(Me.AdamLabel3)
        Me.SettingsAdam.Controls.Add(Me.AdamL2)
        Me.SettingsAdam.Controls.Add(Me.AdamL1)
        Me.SettingsAdam.Controls.Add(Me.AdamAddress)
        Me.SettingsAdam.Controls.Add(Me.AdamChecksum)
        Me.SettingsAdam.Controls.Add(Me.AdamBaudRate)
        Me.SettingsAdam.Controls.Add(Me.AdamOK)
        Me.SettingsAdam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SettingsAdam.Location = New System.Drawing.Point(0, 0)
        Me.SettingsAdam.Margin = New System.Windows.Forms.Padding(4)
        Me.SettingsAdam.Name = "SettingsAdam"
        Me.SettingsAdam.Size = New System.Drawing.Size(240, 92)
        Me.SettingsAdam.TabIndex = 2
        Me.SettingsAdam.Visible = False
        '
        'AdamLabel3
        '
        Me.AdamLabel3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AdamLabel3.Location = New System.Drawing.Point(162, 11)
        Me.AdamLabel3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.AdamLabel3.Name = "AdamLabel3"
        Me.AdamLabel3.Size = New System.Drawing.Size(70, 16)
        Me.AdamLabel3.TabIndex = 6
        Me.AdamLabel3.Text = "Checksum"
        Me.AdamLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AdamL2
        '
        Me.AdamL2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AdamL2.Location = New System.Drawing.Point(85, 11)
        Me.AdamL2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.AdamL2.Name = "AdamL2"
        Me.AdamL2.Size = New System.Drawing.Size(70, 16)
        Me.AdamL2.TabIndex = 5
        Me.AdamL2.Text = "Address"
        Me.AdamL2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AdamL1
        '
        Me.AdamL1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AdamL1.Location = New System.Drawing.Point(8, 11)
        Me.AdamL1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.AdamL1.Name = "AdamL1"
        Me.AdamL1.Size = New System.Drawing.Size(70, 16)
        Me.AdamL1.TabIndex = 4
        Me.AdamL1.Text = "Baudrate"
        Me.AdamL1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AdamAddress
        '
        Me.AdamAddress.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AdamAddress.Location = New System.Drawing.Point(85, 31)
        Me.AdamAddress.Margin = New System.Windows.Forms.Padding(4)
        Me.AdamAddress.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.AdamAddress.Name = "AdamAddress"
        Me.AdamAddress.Size = New System.Drawing.Size(70, 21)
        Me.AdamAddress.TabIndex = 3
        '
        'AdamChecksum
        '
        Me.AdamChecksum.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AdamChecksum.FormattingEnabled = True
        Me.AdamChecksum.Items.AddRange(New Object() {"No", "Yes"})
        Me.AdamChecksum.Location = New System.Drawing.Point(162, 31)
        Me.AdamChecksum.Margin = New System.Windows.Forms.Padding(4)
        Me.AdamChecksum.Name = "AdamChecksum"
        Me.AdamChecksum.Size = New System.Drawing.Size(69, 21)
        Me.AdamChecksum.TabIndex = 2
        '
        'AdamBaudRate
        '
        Me.AdamBaudRate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AdamBaudRate.FormattingEnabled = True
        Me.AdamBaudRate.Items.AddRange(New Object() {"1200", "2400", "4800", "9600", "19200", "38400"})
        Me.AdamBaudRate.Location = New System.Drawing.Point(8, 31)
        Me.AdamBaudRate.Margin = New System.Windows.Forms.Padding(4)
        Me.AdamBaudRate.Name = "AdamBaudRate"
        Me.AdamBaudRate.Size = New System.Drawing.Size(69, 21)
        Me.AdamBaudRate.TabIndex = 1
        '
        'AdamOK
        '
        Me.AdamOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AdamOK.Location = New System.Drawing.Point(68, 61)
        Me.AdamOK.Margin = New System.Windows.Forms.Padding(4)
        Me.AdamOK.Name = "AdamOK"
        Me.AdamOK.Size = New System.Drawing.Size(105, 26)
        Me.AdamOK.TabIndex = 0
        Me.AdamOK.Text = "OK"
        Me.AdamOK.UseVisualStyleBackColor = True
        '
        'Searching
        '
        Me.Searching.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Searching.Font = New System.Drawing.Font("Tahoma", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Searching.Location = New System.Drawing.Point(0, 0)
        Me.Searching.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Searching.Name = "Searching"
        Me.Searching.Size = New System.Drawing.Size(240, 92)
        Me.Searching.TabIndex = 2
        Me.Searching.Text = "Searching..."
        Me.Searching.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Search
        '
        Me.Search.Controls.Add(Me.Searching)
        Me.Search.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Search.Location = New System.Drawing.Point(0, 0)
        Me.Search.Margin = New System.Windows.Forms.Padding(4)
        Me.Search.Name = "Search"
        Me.Search.Size = New System.Drawing.Size(240, 92)
        Me.Search.TabIndex = 3
        '
        'SerialPort
        '
        Me.SerialPort.ReadTimeout = 100
        Me.SerialPort.WriteTimeout = 100
        '
        'Timer
        '
        Me.Timer.Enabled = True
        Me.Timer.Interval = 1000
        '
        'BackgroundWorker
        '
        Me.BackgroundWorker.WorkerSupportsCancellation = True
        '
        'SettingsModbus
        '
        Me.SettingsModbus.Controls.Add(Me.Label2)
        Me.SettingsModbus.Controls.Add(Me.Label3)
        Me.SettingsModbus.Controls.Add(Me.Label4)
        Me.SettingsModbus.Controls.Add(Me.ModbusAddress)
        Me.SettingsModbus.Controls.Add(Me.ModbusParity)
        Me.SettingsModbus.Controls.Add(Me.ModbusBaudRate)
        Me.SettingsModbus.Controls.Add(Me.ModbusOK)
        Me.SettingsModbus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SettingsModbus.Location = New System.Drawing.Point(0, 0)
        Me.SettingsModbus.Margin = New System.Windows.Forms.Padding(4)
        Me.SettingsModbus.Name = "SettingsModbus"
        Me.SettingsModbus.Size = New System.Drawing.Size(240, 92)
        Me.SettingsModbus.TabIndex = 4
        Me.SettingsModbus.Visible = False
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label2.Location = New System.Drawing.Point(162, 11)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(70, 16)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Parity"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label3.Location = New System.Drawing.Point(85, 11)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 16)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Address"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label4.Location = New System.Drawing.Point(8, 11)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(70, 16)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Baudrate"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ModbusAddress
        '
        Me.ModbusAddress.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ModbusAddress.Location = New System.Drawing.Point(85, 31)
        Me.ModbusAddress.Margin = New System.Windows.Forms.Padding(4)
        Me.ModbusAddress.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ModbusAddress.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ModbusAddress.Name = "ModbusAddress"
        Me.ModbusAddress.Size = New System.Drawing.Size(70, 21)
        Me.ModbusAddress.TabIndex = 3
        Me.ModbusAddress.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ModbusParity
        '
        Me.ModbusParity.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ModbusParity.FormattingEnabled = True
        Me.ModbusParity.Items.AddRange(New Object() {"None (2 SB)", "Even", "Odd"})
        Me.ModbusParity.Location = New System.Drawing.Point(162, 31)
        Me.ModbusParity.Margin = New System.Windows.Forms.Padding(4)
        Me.ModbusParity.Name = "ModbusParity"
        Me.ModbusParity.Size = New System.Drawing.Size(69, 21)
        Me.ModbusParity.TabIndex = 2
        '
        'ModbusBaudRate
        '
        Me.ModbusBaudRate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ModbusBaudRate.FormattingEnabled = True
        Me.ModbusBaudRate.Items.AddRange(New Object() {"1200", "2400", "4800", "9600", "19200", "38400"})
        Me.ModbusBaudRate.Location = New System.Drawing.Point(8, 31)
        Me.ModbusBaudRate.Margin = New System.Windows.Forms.Padding(4)
        Me.ModbusBaudRate.Name = "ModbusBaudRate"
        Me.ModbusBaudRate.Size = New System.Drawing.Size(69, 21)
        Me.ModbusBaudRate.TabIndex = 1
        '
        'ModbusOK
        '
        Me.ModbusOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ModbusOK.Location = New System.Drawing.Point(68, 61)
        Me.ModbusOK.Margin = New System.Windows.Forms.Padding(4)
        Me.ModbusOK.Name = "ModbusOK"
        Me.ModbusOK.Size = New System.Drawing.Size(105, 26)
        Me.ModbusOK.TabIndex = 0
        Me.ModbusOK.Text = "OK"
        Me.ModbusOK.UseVisualStyleBackColor = True
        '
        'Form
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(240, 118)
        Me.Controls.Add(Me.Measure)
        Me.Controls.Add(Me.SettingsModbus)
        Me.Controls.Add(Me.SettingsAdam)
        Me.Controls.Add(Me.Search)
        Me.Controls.Add(Me.StatusStrip)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(50, 50)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimumSize = New System.Drawing.Size(256, 153)
        Me.Name = "Form"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "S monitor"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.Measure.ResumeLayout(False)
        Me.SettingsAdam.ResumeLayout(False)
        CType(Me.AdamAddress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Search.ResumeLayout(False)
        Me.SettingsModbus.ResumeLayout(False)
        CType(Me.ModbusAddress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents Measure As System.Windows.Forms.Panel
    Friend WithEvents SettingsAdam As System.Windows.Forms.Panel
    Friend WithEvents Unit As System.Windows.Forms.Label
    Friend WithEvents Value As System.Windows.Forms.Label
    Friend WithEvents Searching As System.Windows.Forms.Label
    Friend WithEvents Search As System.Windows.Forms.Panel
    Friend WithEvents Protocol As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents Advantech As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Evnoren As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents USB As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents COM As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents COMx As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents AdamOK As System.Windows.Forms.Button
    Friend WithEvents ProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents SerialPort As System.IO.Ports.SerialPort
    Friend WithEvents AdamAddress As System.Windows.Forms.NumericUpDown
    Friend WithEvents AdamChecksum As System.Windows.Forms.ComboBox
    Friend WithEvents AdamBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents BackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents AdamLabel3 As System.Windows.Forms.Label
    Friend WithEvents AdamL2 As System.Windows.Forms.Label
    Friend WithEvents AdamL1 As System.Windows.Forms.Label
    Friend WithEvents Label As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Modbus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsModbus As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ModbusAddress As System.Windows.Forms.NumericUpDown
    Friend WithEvents ModbusParity As System.Windows.Forms.ComboBox
    Friend WithEvents ModbusBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents ModbusOK As System.Windows.Forms.Button

End Class
