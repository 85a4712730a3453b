<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        UPV = New Upx.Application
        WaveReader = New WaveFileReader
        Measurebox = New Measuring
        AddHandler Measurebox.BreakMeasurement, AddressOf Measurebox_BreakMeasurement
        RPT = New UPVReport
        AddHandler RPT.PrintPage, AddressOf RPT_PrintPage
        AddHandler RPT.EndPrint, AddressOf RPT_EndPrint
        m_ResultList = New Collection
        m_SpecificList = New Collection
        ' Not read from the analyzer yet.
        _CalRange = New Double() {NaN, NaN, NaN}
        ReDim ResultValue(1)
        PreviousIndex = -1
        Description = New String() {"Zwicker Loudness"}
        With New ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())
            ProgramDirectory = .DirectoryPath
            Version = .Version.ToString()
        End With
        WorkingDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Zwicker Loudness"
        SetupFileName = WorkingDirectory & "\settings.sup"
        SignalDirectory = WorkingDirectory
        SaveDirectory = WorkingDirectory

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents Button16 As System.Windows.Forms.Button
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.CheckBox5 = New System.Windows.Forms.CheckBox
        Me.CheckBox4 = New System.Windows.Forms.CheckBox
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBox11 = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.radioButton_free = New System.Windows.Forms.RadioButton
        Me.radioButton_diffuse = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.RadioButton_sone = New System.Windows.Forms.RadioButton
        Me.RadioButton_phon = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.NumericUpDown4 = New System.Windows.Forms.NumericUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.NumericUpDown5 = New System.Windows.Forms.NumericUpDown
        Me.Label5 = New System.Windows.Forms.Label
        Me.NumericUpDown3 = New System.Windows.Forms.NumericUpDown
        Me.Label6 = New System.Windows.Forms.Label
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.Label7 = New System.Windows.Forms.Label
        Me.TextBox5 = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.TextBox10 = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.TextBox6 = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.TextBox7 = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.TextBox8 = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.TextBox9 = New System.Windows.Forms.TextBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.CheckBox6 = New System.Windows.Forms.CheckBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBox7 = New System.Windows.Forms.CheckBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.Label14 = New System.Windows.Forms.Label
        Me.TextBox12 = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.comboBox_blockSize = New System.Windows.Forms.ComboBox
        Me.StartAutomaticallyCheckBox = New System.Windows.Forms.CheckBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.Button13 = New System.Windows.Forms.Button
        Me.Button14 = New System.Windows.Forms.Button
        Me.Button15 = New System.Windows.Forms.Button
        Me.Button16 = New System.Windows.Forms.Button
        Me.TabControl2 = New System.Windows.Forms.TabControl
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.Label18 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.TextBox13 = New System.Windows.Forms.TextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.WaveformGraph1 = New NationalInstruments.UI.WindowsForms.WaveformGraph
        Me.IntensityGraph1 = New NationalInstruments.UI.WindowsForms.IntensityGraph
        Me.Label16 = New System.Windows.Forms.Label
        Me.Button12 = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        AddHandler Me.Load, AddressOf Form1_Load
        AddHandler Me.Closing, AddressOf Form1_Closing
        AddHandler Me.SizeChanged, AddressOf Form1_SizeChanged
        AddHandler Me.TabControl2.SizeChanged, AddressOf TabControl2_SizeChanged
        AddHandler Me.Button1.Click, AddressOf Button1_Click
        AddHandler Me.Button2.Click, AddressOf Button2_Click
        AddHandler Me.Button3.Click, AddressOf Button3_Click
        AddHandler Me.Button4.Click, AddressOf Button4_Click
        AddHandler Me.Button5.Click, AddressOf Button5_Click
        AddHandler Me.Button7.Click, AddressOf Button7_Click
        AddHandler Me.Button12.Click, AddressOf Button12_Click
        AddHandler Me.Button13.Click, AddressOf Button13_Click
        AddHandler Me.Button14.Click, AddressOf Button14_Click
        AddHandler Me.Button15.Click, AddressOf Button15_Click
        AddHandler Me.Button16.Click, AddressOf Button16_Click
        AddHandler Me.comboBox_blockSize.SelectedIndexChanged, AddressOf comboBox_blockSize_SelectedIndexChanged
        AddHandler Me.NumericUpDown1.ValueChanged, AddressOf NumericUpDown1_ValueChanged
        AddHandler Me.NumericUpDown3.ValueChanged, AddressOf NumericUpDown3_ValueChanged
        AddHandler Me.TextBox4.TextChanged, AddressOf TextBox4_TextChanged
        AddHandler Me.TextBox12.TextChanged, AddressOf TextBox12_TextChanged
        AddHandler Me.RadioButton_sone.CheckedChanged, AddressOf RadioButton_sone_CheckedChanged
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Size = New System.Drawing.Size(356, 330)
        Me.TabControl1.Name = "TabControl1"
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.CheckBox5)
        Me.TabPage1.Controls.Add(Me.CheckBox4)
        Me.TabPage1.Controls.Add(Me.NumericUpDown2)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.TextBox2)
        Me.TabPage1.Controls.Add(Me.Button2)
        Me.TabPage1.Controls.Add(Me.Button3)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.TextBox11)
        Me.TabPage1.Text = "Calibration"
        Me.TabPage1.UseVisualStyleBackColor = True
        Me.TabPage1.Name = "TabPage1"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.NumericUpDown4)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.NumericUpDown5)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.NumericUpDown3)
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.NumericUpDown1)
        Me.TabPage2.Text = "Measurement"
        Me.TabPage2.UseVisualStyleBackColor = True
        Me.TabPage2.Name = "TabPage2"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label7)
        Me.TabPage3.Controls.Add(Me.TextBox5)
        Me.TabPage3.Controls.Add(Me.Label8)
        Me.TabPage3.Controls.Add(Me.TextBox10)
        Me.TabPage3.Controls.Add(Me.Label9)
        Me.TabPage3.Controls.Add(Me.TextBox6)
        Me.TabPage3.Controls.Add(Me.Label10)
        Me.TabPage3.Controls.Add(Me.TextBox7)
        Me.TabPage3.Controls.Add(Me.Label11)
        Me.TabPage3.Controls.Add(Me.TextBox8)
        Me.TabPage3.Controls.Add(Me.Label12)
        Me.TabPage3.Controls.Add(Me.TextBox9)
        Me.TabPage3.Controls.Add(Me.CheckBox3)
        Me.TabPage3.Controls.Add(Me.CheckBox2)
        Me.TabPage3.Controls.Add(Me.CheckBox6)
        Me.TabPage3.Text = "Report"
        Me.TabPage3.UseVisualStyleBackColor = True
        Me.TabPage3.Name = "TabPage3"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.CheckBox1)
        Me.TabPage4.Controls.Add(Me.CheckBox7)
        Me.TabPage4.Text = "Options"
        Me.TabPage4.UseVisualStyleBackColor = True
        Me.TabPage4.Name = "TabPage4"
        '
        'CheckBox5
        '
        Me.CheckBox5.Location = New System.Drawing.Point(10, 12)
        Me.CheckBox5.Size = New System.Drawing.Size(320, 20)
        Me.CheckBox5.Text = "Calibration at a set frequency"
        Me.CheckBox5.Name = "CheckBox5"
        '
        'CheckBox4
        '
        Me.CheckBox4.Location = New System.Drawing.Point(10, 38)
        Me.CheckBox4.Size = New System.Drawing.Size(220, 20)
        Me.CheckBox4.Text = "Countdown before calibration [s]"
        Me.CheckBox4.Name = "CheckBox4"
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.Location = New System.Drawing.Point(240, 37)
        Me.NumericUpDown2.Size = New System.Drawing.Size(60, 20)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.NumericUpDown2.Value = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericUpDown2.Name = "NumericUpDown2"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(10, 72)
        Me.Label1.Text = "Microphone calibration file"
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(10, 90)
        Me.TextBox2.Size = New System.Drawing.Size(330, 20)
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Name = "TextBox2"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(10, 118)
        Me.Button2.Size = New System.Drawing.Size(100, 23)
        Me.Button2.Text = "Load..."
        Me.Button2.Name = "Button2"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(120, 118)
        Me.Button3.Size = New System.Drawing.Size(100, 23)
        Me.Button3.Text = "Calibrate..."
        Me.Button3.Name = "Button3"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 156)
        Me.Label2.Text = "Sensitivity"
        Me.Label2.AutoSize = True
        Me.Label2.Name = "Label2"
        '
        'TextBox11
        '
        Me.TextBox11.Location = New System.Drawing.Point(100, 153)
        Me.TextBox11.Size = New System.Drawing.Size(120, 20)
        Me.TextBox11.ReadOnly = True
        Me.TextBox11.Name = "TextBox11"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.radioButton_free)
        Me.GroupBox1.Controls.Add(Me.radioButton_diffuse)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 6)
        Me.GroupBox1.Size = New System.Drawing.Size(330, 45)
        Me.GroupBox1.Text = "Sound field"
        Me.GroupBox1.Name = "GroupBox1"
        '
        'radioButton_free
        '
        Me.radioButton_free.Location = New System.Drawing.Point(10, 18)
        Me.radioButton_free.Size = New System.Drawing.Size(120, 20)
        Me.radioButton_free.Text = "Free field"
        Me.radioButton_free.Checked = True
        Me.radioButton_free.Name = "radioButton_free"
        '
        'radioButton_diffuse
        '
        Me.radioButton_diffuse.Location = New System.Drawing.Point(150, 18)
        Me.radioButton_diffuse.Size = New System.Drawing.Size(120, 20)
        Me.radioButton_diffuse.Text = "Diffuse field"
        Me.radioButton_diffuse.Name = "radioButton_diffuse"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RadioButton_sone)
        Me.GroupBox2.Controls.Add(Me.RadioButton_phon)
        Me.GroupBox2.Location = New System.Drawing.Point(10, 56)
        Me.GroupBox2.Size = New System.Drawing.Size(330, 45)
        Me.GroupBox2.Text = "Loudness curve"
        Me.GroupBox2.Name = "GroupBox2"
        '
        'RadioButton_sone
        '
        Me.RadioButton_sone.Location = New System.Drawing.Point(10, 18)
        Me.RadioButton_sone.Size = New System.Drawing.Size(120, 20)
        Me.RadioButton_sone.Text = "Loudness [sone]"
        Me.RadioButton_sone.Checked = True
        Me.RadioButton_sone.Name = "RadioButton_sone"
        '
        'RadioButton_phon
        '
        Me.RadioButton_phon.Location = New System.Drawing.Point(150, 18)
        Me.RadioButton_phon.Size = New System.Drawing.Size(170, 20)
        Me.RadioButton_phon.Text = "Loudness level [phon]"
        Me.RadioButton_phon.Name = "RadioButton_phon"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(10, 115)
        Me.Label3.Text = "SPL range [dB SPL]"
        Me.Label3.AutoSize = True
        Me.Label3.Name = "Label3"
        '
        'NumericUpDown4
        '
        Me.NumericUpDown4.Location = New System.Drawing.Point(240, 112)
        Me.NumericUpDown4.Size = New System.Drawing.Size(80, 20)
        Me.NumericUpDown4.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.NumericUpDown4.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.NumericUpDown4.Value = New Decimal(New Integer() {120, 0, 0, 0})
        Me.NumericUpDown4.Name = "NumericUpDown4"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(10, 143)
        Me.Label4.Text = "Record length [s]"
        Me.Label4.AutoSize = True
        Me.Label4.Name = "Label4"
        '
        'NumericUpDown5
        '
        Me.NumericUpDown5.Location = New System.Drawing.Point(240, 140)
        Me.NumericUpDown5.Size = New System.Drawing.Size(80, 20)
        Me.NumericUpDown5.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown5.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.NumericUpDown5.Value = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDown5.Name = "NumericUpDown5"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(10, 171)
        Me.Label5.Text = "Full scale [dB SPL]"
        Me.Label5.AutoSize = True
        Me.Label5.Name = "Label5"
        '
        'NumericUpDown3
        '
        Me.NumericUpDown3.Location = New System.Drawing.Point(240, 168)
        Me.NumericUpDown3.Size = New System.Drawing.Size(80, 20)
        Me.NumericUpDown3.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.NumericUpDown3.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.NumericUpDown3.Value = New Decimal(New Integer() {100, 0, 0, 0})
        Me.NumericUpDown3.Name = "NumericUpDown3"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(10, 199)
        Me.Label6.Text = "Percentile [%]"
        Me.Label6.AutoSize = True
        Me.Label6.Name = "Label6"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(240, 196)
        Me.NumericUpDown1.Size = New System.Drawing.Size(80, 20)
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.NumericUpDown1.Value = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(10, 15)
        Me.Label7.Text = "Operator"
        Me.Label7.AutoSize = True
        Me.Label7.Name = "Label7"
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(110, 12)
        Me.TextBox5.Size = New System.Drawing.Size(230, 20)
        Me.TextBox5.Name = "TextBox5"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(10, 41)
        Me.Label8.Text = "Comment"
        Me.Label8.AutoSize = True
        Me.Label8.Name = "Label8"
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(110, 38)
        Me.TextBox10.Size = New System.Drawing.Size(230, 20)
        Me.TextBox10.Name = "TextBox10"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(10, 67)
        Me.Label9.Text = "Test object"
        Me.Label9.AutoSize = True
        Me.Label9.Name = "Label9"
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(110, 64)
        Me.TextBox6.Size = New System.Drawing.Size(230, 20)
        Me.TextBox6.Name = "TextBox6"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(10, 93)
        Me.Label10.Text = "Manufacturer"
        Me.Label10.AutoSize = True
        Me.Label10.Name = "Label10"
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(110, 90)
        Me.TextBox7.Size = New System.Drawing.Size(230, 20)
        Me.TextBox7.Name = "TextBox7"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(10, 119)
        Me.Label11.Text = "Type"
        Me.Label11.AutoSize = True
        Me.Label11.Name = "Label11"
        '
        'TextBox8
        '
        Me.TextBox8.Location = New System.Drawing.Point(110, 116)
        Me.TextBox8.Size = New System.Drawing.Size(230, 20)
        Me.TextBox8.Name = "TextBox8"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(10, 145)
        Me.Label12.Text = "Serial No."
        Me.Label12.AutoSize = True
        Me.Label12.Name = "Label12"
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(110, 142)
        Me.TextBox9.Size = New System.Drawing.Size(230, 20)
        Me.TextBox9.Name = "TextBox9"
        '
        'CheckBox3
        '
        Me.CheckBox3.Location = New System.Drawing.Point(10, 172)
        Me.CheckBox3.Size = New System.Drawing.Size(320, 20)
        Me.CheckBox3.Text = "Loudness chart in the report"
        Me.CheckBox3.Checked = True
        Me.CheckBox3.Name = "CheckBox3"
        '
        'CheckBox2
        '
        Me.CheckBox2.Location = New System.Drawing.Point(10, 196)
        Me.CheckBox2.Size = New System.Drawing.Size(320, 20)
        Me.CheckBox2.Text = "Loudness level chart in the report"
        Me.CheckBox2.Checked = True
        Me.CheckBox2.Name = "CheckBox2"
        '
        'CheckBox6
        '
        Me.CheckBox6.Location = New System.Drawing.Point(10, 220)
        Me.CheckBox6.Size = New System.Drawing.Size(320, 20)
        Me.CheckBox6.Text = "Specific loudness chart in the report"
        Me.CheckBox6.Checked = True
        Me.CheckBox6.Name = "CheckBox6"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(10, 12)
        Me.CheckBox1.Size = New System.Drawing.Size(320, 20)
        Me.CheckBox1.Text = "Specific loudness in the export"
        Me.CheckBox1.Name = "CheckBox1"
        '
        'CheckBox7
        '
        Me.CheckBox7.Location = New System.Drawing.Point(10, 38)
        Me.CheckBox7.Size = New System.Drawing.Size(320, 20)
        Me.CheckBox7.Text = "Microphone reminder before a measurement"
        Me.CheckBox7.Checked = True
        Me.CheckBox7.Name = "CheckBox7"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(8, 345)
        Me.Label13.Text = "WAV file"
        Me.Label13.AutoSize = True
        Me.Label13.Name = "Label13"
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(8, 362)
        Me.TextBox3.Size = New System.Drawing.Size(300, 20)
        Me.TextBox3.ReadOnly = True
        Me.TextBox3.Name = "TextBox3"
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(312, 361)
        Me.Button4.Size = New System.Drawing.Size(52, 23)
        Me.Button4.Text = "..."
        Me.Button4.Name = "Button4"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(8, 392)
        Me.Label14.Text = "Duration [s]"
        Me.Label14.AutoSize = True
        Me.Label14.Name = "Label14"
        '
        'TextBox12
        '
        Me.TextBox12.Location = New System.Drawing.Point(110, 389)
        Me.TextBox12.Size = New System.Drawing.Size(80, 20)
        Me.TextBox12.ReadOnly = True
        Me.TextBox12.Name = "TextBox12"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(8, 418)
        Me.Label15.Text = "Sample rate [Hz]"
        Me.Label15.AutoSize = True
        Me.Label15.Name = "Label15"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(110, 415)
        Me.TextBox4.Size = New System.Drawing.Size(80, 20)
        Me.TextBox4.ReadOnly = True
        Me.TextBox4.Text = "48000"
        Me.TextBox4.Name = "TextBox4"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(8, 444)
        Me.Label17.Text = "Block size"
        Me.Label17.AutoSize = True
        Me.Label17.Name = "Label17"
        '
        'comboBox_blockSize
        '
        Me.comboBox_blockSize.Location = New System.Drawing.Point(110, 441)
        Me.comboBox_blockSize.Size = New System.Drawing.Size(80, 21)
        Me.comboBox_blockSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBox_blockSize.Name = "comboBox_blockSize"
        '
        'StartAutomaticallyCheckBox
        '
        Me.StartAutomaticallyCheckBox.Location = New System.Drawing.Point(200, 389)
        Me.StartAutomaticallyCheckBox.Size = New System.Drawing.Size(164, 20)
        Me.StartAutomaticallyCheckBox.Text = "Start automatically"
        Me.StartAutomaticallyCheckBox.Name = "StartAutomaticallyCheckBox"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(200, 440)
        Me.Button1.Size = New System.Drawing.Size(164, 23)
        Me.Button1.Text = "Calculate"
        Me.Button1.Enabled = False
        Me.Button1.Name = "Button1"
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(8, 478)
        Me.Button7.Size = New System.Drawing.Size(175, 30)
        Me.Button7.Text = "Start measurement"
        Me.Button7.Enabled = False
        Me.Button7.Name = "Button7"
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(189, 478)
        Me.Button5.Size = New System.Drawing.Size(175, 30)
        Me.Button5.Text = "Export..."
        Me.Button5.Name = "Button5"
        '
        'Button13
        '
        Me.Button13.Location = New System.Drawing.Point(8, 518)
        Me.Button13.Size = New System.Drawing.Size(114, 23)
        Me.Button13.Text = "Page setup..."
        Me.Button13.Name = "Button13"
        '
        'Button14
        '
        Me.Button14.Location = New System.Drawing.Point(128, 518)
        Me.Button14.Size = New System.Drawing.Size(114, 23)
        Me.Button14.Text = "Print preview..."
        Me.Button14.Enabled = False
        Me.Button14.Name = "Button14"
        '
        'Button15
        '
        Me.Button15.Location = New System.Drawing.Point(248, 518)
        Me.Button15.Size = New System.Drawing.Size(116, 23)
        Me.Button15.Text = "Print..."
        Me.Button15.Enabled = False
        Me.Button15.Name = "Button15"
        '
        'Button16
        '
        Me.Button16.Location = New System.Drawing.Point(8, 551)
        Me.Button16.Size = New System.Drawing.Size(114, 23)
        Me.Button16.Text = "Setup..."
        Me.Button16.Name = "Button16"
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage5)
        Me.TabControl2.Location = New System.Drawing.Point(372, 8)
        Me.TabControl2.Size = New System.Drawing.Size(631, 647)
        Me.TabControl2.Name = "TabControl2"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.Label18)
        Me.TabPage5.Controls.Add(Me.TextBox1)
        Me.TabPage5.Controls.Add(Me.Label19)
        Me.TabPage5.Controls.Add(Me.TextBox13)
        Me.TabPage5.Controls.Add(Me.Label26)
        Me.TabPage5.Controls.Add(Me.WaveformGraph1)
        Me.TabPage5.Controls.Add(Me.IntensityGraph1)
        Me.TabPage5.Text = "Results"
        Me.TabPage5.UseVisualStyleBackColor = True
        Me.TabPage5.Name = "TabPage5"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(10, 15)
        Me.Label18.Text = "Loudness"
        Me.Label18.AutoSize = True
        Me.Label18.Name = "Label18"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(110, 12)
        Me.TextBox1.Size = New System.Drawing.Size(120, 20)
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Name = "TextBox1"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(10, 45)
        Me.Label19.Text = "Loudness level"
        Me.Label19.AutoSize = True
        Me.Label19.Name = "Label19"
        '
        'TextBox13
        '
        Me.TextBox13.Location = New System.Drawing.Point(110, 42)
        Me.TextBox13.Size = New System.Drawing.Size(120, 20)
        Me.TextBox13.ReadOnly = True
        Me.TextBox13.Name = "TextBox13"
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(260, 12)
        Me.Label26.Size = New System.Drawing.Size(200, 40)
        Me.Label26.Name = "Label26"
        '
        'WaveformGraph1
        '
        Me.WaveformGraph1.Location = New System.Drawing.Point(6, 130)
        Me.WaveformGraph1.Size = New System.Drawing.Size(611, 238)
        Me.WaveformGraph1.XAxes(0).Caption = "Time/s"
        Me.WaveformGraph1.Name = "WaveformGraph1"
        '
        'IntensityGraph1
        '
        Me.IntensityGraph1.Location = New System.Drawing.Point(6, 373)
        Me.IntensityGraph1.Size = New System.Drawing.Size(611, 238)
        Me.IntensityGraph1.XAxes(0).Caption = "Time/s"
        Me.IntensityGraph1.Name = "IntensityGraph1"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(367, 662)
        Me.Label16.AutoSize = True
        Me.Label16.Name = "Label16"
        '
        'Button12
        '
        Me.Button12.Location = New System.Drawing.Point(913, 659)
        Me.Button12.Size = New System.Drawing.Size(90, 23)
        Me.Button12.Text = "Exit"
        Me.Button12.Name = "Button12"
        '
        'OpenFileDialog1
        '
        '
        'SaveFileDialog1
        '
        '
        'Form1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1011, 690)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.TextBox12)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.comboBox_blockSize)
        Me.Controls.Add(Me.StartAutomaticallyCheckBox)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button13)
        Me.Controls.Add(Me.Button14)
        Me.Controls.Add(Me.Button15)
        Me.Controls.Add(Me.Button16)
        Me.Controls.Add(Me.TabControl2)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Button12)
        Me.Name = "Form1"
        Me.Text = "Zwicker Loudness"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
