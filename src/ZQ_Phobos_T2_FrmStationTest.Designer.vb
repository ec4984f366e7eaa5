<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ZQ_Phobos_T2_FrmStationTest
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.tss_CommPort = New System.Windows.Forms.ToolStripStatusLabel()
        Me.timer_Rcvd_Timeout = New System.Windows.Forms.Timer(Me.components)
        Me.timer_AutoFindCommPort = New System.Windows.Forms.Timer(Me.components)
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.SerialPort2 = New System.IO.Ports.SerialPort(Me.components)
        Me.btn_Start = New System.Windows.Forms.Button()
        Me.Grid1 = New FlexCell.Grid()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tss_CommPort})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 428)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(800, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'tss_CommPort
        '
        Me.tss_CommPort.AutoSize = False
        Me.tss_CommPort.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.tss_CommPort.Name = "tss_CommPort"
        Me.tss_CommPort.Size = New System.Drawing.Size(120, 17)
        Me.tss_CommPort.Text = "COM1"
        '
        'timer_Rcvd_Timeout
        '
        Me.timer_Rcvd_Timeout.Enabled = True
        Me.timer_Rcvd_Timeout.Interval = 1
        '
        'timer_AutoFindCommPort
        '
        Me.timer_AutoFindCommPort.Enabled = True
        Me.timer_AutoFindCommPort.Interval = 1000
        '
        'SerialPort2
        '
        Me.SerialPort2.PortName = "COM2"
        '
        'btn_Start
        '
        Me.btn_Start.Location = New System.Drawing.Point(12, 12)
        Me.btn_Start.Name = "btn_Start"
        Me.btn_Start.Size = New System.Drawing.Size(100, 30)
        Me.btn_Start.TabIndex = 2
        Me.btn_Start.Text = "开始测试"
        Me.btn_Start.UseVisualStyleBackColor = True
        '
        'Grid1
        '
        Me.Grid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grid1.Location = New System.Drawing.Point(12, 48)
        Me.Grid1.Name = "Grid1"
        Me.Grid1.Size = New System.Drawing.Size(776, 250)
        Me.Grid1.TabIndex = 3
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox1.Location = New System.Drawing.Point(12, 304)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(776, 118)
        Me.RichTextBox1.TabIndex = 4
        Me.RichTextBox1.Text = ""
        '
        'ZQ_Phobos_T2_FT_FrmStartionTest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.Grid1)
        Me.Controls.Add(Me.btn_Start)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "ZQ_Phobos_T2_FT_FrmStartionTest"
        Me.Text = "ZQ_Phobos_T2_FT"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents tss_CommPort As ToolStripStatusLabel
    Friend WithEvents timer_Rcvd_Timeout As Timer
    Friend WithEvents timer_AutoFindCommPort As Timer
    Friend WithEvents SerialPort1 As IO.Ports.SerialPort
    Friend WithEvents SerialPort2 As IO.Ports.SerialPort
    Friend WithEvents btn_Start As Button
    Friend WithEvents Grid1 As FlexCell.Grid
    Friend WithEvents RichTextBox1 As RichTextBox
End Class
