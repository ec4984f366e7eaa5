' This station form does two jobs over two serial ports. The first job finds a scale: the
' port-search timer opens one port at a time, and the receive handler marks the scale connected
' once a 21-character frame parses. The timeout timer later drops the connection when frames stop,
' so the search starts again. The second job tests the board: Start hands each row of the command
' grid to the client on the second port. Replies are matched to the head of the client's send list
' and parsed by MainTest, and TestEnd shows the verdict with the measured values.
Imports OpenCvSharp
Imports OpenCvSharp.Extensions
Imports System.Drawing.Imaging
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports UTS_Core.DebugLog
Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.Station
Imports UTS_Core.UTSModule.Application

Public Class ZQ_Phobos_T2_FrmStationTest
    Implements IProcessStation

    Private _utsApp As UtsAppForm = UtsAppForm.AppForm
    Private _stationPlan As StationPackagePlan

    Dim g_ScaleData As ScaleData_Struct
    ''' <summary>
    ''' Holds text read across several receive events until a frame is complete. It is emptied after
    ''' each frame attempt.
    ''' </summary>
    Dim g_strRcvd As String = ""
    Dim g_isScale_Connected As Boolean = False
    Dim g_LastRcvdData_TimePoint As Date
    ''' <summary>
    ''' The updateCnt value seen on the previous timeout tick. It shows whether any frame arrived
    ''' between ticks.
    ''' </summary>
    Dim g_LastRcvdDataCnt As ULong
    Dim g_NoRcvdData_Cnt As Integer = 0

    Dim g_MainTest As MainTest
    Dim WithEvents g_Uart1089Client As Uart_1089_Client

    Dim g_LstCommPort As New List(Of String)
    ''' <summary>
    ''' Index of the next port to try in g_LstCommPort. On the first tick the list is still empty,
    ''' so the loop is skipped and the list is only filled.
    ''' </summary>
    Dim g_port_pointer_for_AutoConnect As Integer = 0

    Private Enum AutoConnectComportStatus_Enum
        Unknow
        Connected
        Disconnected
        reConnecting
    End Enum

    ''' <summary>
    ''' Only the search timer sets this to Connected, and only the timeout timer sets it to
    ''' Disconnected.
    ''' </summary>
    Dim g_Current_AutoConnectStatus As AutoConnectComportStatus_Enum = AutoConnectComportStatus_Enum.Unknow

    Private Enum OpenClose_Enum
        Close
        Open
    End Enum

    ''' <summary>
    ''' After a frame is accepted, weight_g always holds grams, whatever unit the frame used.
    ''' </summary>
    Private Structure ScaleData_Struct
        Dim isStable As ScaleIsStable_Enum
        Dim weight_g As Double
        Dim weight_unit As ScaleUnit_Enum
        Dim isDataReady As Boolean
        Dim updateCnt As ULong
    End Structure

    Private Enum ScaleIsStable_Enum
        stable
        unstable
    End Enum

    Private Enum ScaleUnit_Enum
        g
        kg
    End Enum

    Public Sub StationChanged() Implements IProcessStation.StationChanged

        WriteInfoLog($"编辑页面站位变更中，PN：{_utsApp.ProcessStation.ParentProject.Name} - SN:{_utsApp.ProcessStation.Name} - TP:{_utsApp.ProcessStation.Packet.Name}!")

        Try
            _stationPlan = _utsApp.ProcessStation.Packet.StationPlan
        Catch ex As Exception
            MsgBox($"加载项目流程失败,{ex.Message}")
        End Try

        WriteInfoLog($"编辑页面站位变更完成。")
    End Sub


    Public Sub ShowForm(parentControl As Control) Implements IProcessStation.ShowForm
        FormBorderStyle = FormBorderStyle.None
        TopLevel = False
        Dock = DockStyle.Fill
        Parent = parentControl
        Show()
    End Sub


    ''' <summary>
    ''' Until a frame parses, each tick opens the next port of the list; a port that fails to open
    ''' gives way to the next one. After the last port the list is read again.
    ''' </summary>
    Private Sub timer_AutoFindCommPort_Tick(sender As Object, e As EventArgs) Handles timer_AutoFindCommPort.Tick
        If g_isScale_Connected Then
            If g_Current_AutoConnectStatus <> AutoConnectComportStatus_Enum.Connected Then
                g_Current_AutoConnectStatus = AutoConnectComportStatus_Enum.Connected
                tss_CommPort.Text = SerialPort1.PortName
                WriteInfoLog($"电子秤已连接：{SerialPort1.PortName}")
            End If
            Return
        End If

        ' Example with two ports listed: tick 1 opens the first port and returns. Tick 2 closes it
        ' and opens the second. Tick 3 finds the index at 2, resets it and rereads the list. Tick
        ' 4 starts again with the first port.
        Do While g_port_pointer_for_AutoConnect < g_LstCommPort.Count
            Dim portName As String = g_LstCommPort(g_port_pointer_for_AutoConnect)
            g_port_pointer_for_AutoConnect += 1
            Try
                ' Open can throw for a busy or missing port. The exception is swallowed, so the
                ' loop moves on to the next port within the same tick.
                If OpenClose_CommPort(portName, OpenClose_Enum.Open) Then Return
            Catch ex As Exception
            End Try
        Loop
        g_port_pointer_for_AutoConnect = 0
        UpdateCommportList(g_LstCommPort)
    End Sub

    ''' <summary>
    ''' Clears and refills the caller's list in place with the port names the system reports. The
    ''' returned count is not used here.
    ''' </summary>
    Private Function UpdateCommportList(ByRef lstPortName As List(Of String)) As Integer
        lstPortName.Clear()
        Dim PortName() As String = IO.Ports.SerialPort.GetPortNames
        lstPortName.AddRange(PortName)
        Return lstPortName.Count
    End Function

    ''' <summary>
    ''' Any open port is closed first, so opening a new port never leaves the previous one open. For
    ''' Close, the result is True when the port ends up closed.
    ''' </summary>
    Private Function OpenClose_CommPort(ByVal comportName As String, ByVal openClose As OpenClose_Enum) As Boolean
        '如果串口已打开，则关闭串口
        If SerialPort1.IsOpen Then
            SerialPort1.Close()
        End If

        If openClose = OpenClose_Enum.Close Then
            Return Not SerialPort1.IsOpen
        End If

        SerialPort1.PortName = comportName                                                                   '用参数修改串口1应用的端口名称

        SerialPort1.Open()                                                                          '打开端口

        Return SerialPort1.IsOpen
    End Function
    Private Sub SerialPort1_DataReceived(sender As Object, e As IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        '串口接收事件。

        If SerialPort1.BytesToRead > 0 Then
            ' ReadLine blocks until the port's newline arrives and returns the text before it. The
            ' time is recorded for any data, even data that never parses.
            g_strRcvd += SerialPort1.ReadLine()
            g_LastRcvdData_TimePoint = Date.Now
        End If


        ' Only a buffer of exactly 21 characters is parsed. Any other length is discarded whole
        ' below.
        If Strings.Right(g_strRcvd, 2) = vbCrLf OrElse g_strRcvd.Length >= 21 Then
            If g_strRcvd.Length = 21 Then
                Dim strStability As String = Mid(g_strRcvd, 6, 2).Trim
                If strStability = "ST" Then
                    g_ScaleData.isStable = ScaleIsStable_Enum.stable
                    ' isDataReady stays False while the fields are rewritten. A frame rejected
                    ' partway through leaves it False and the buffer empty.
                    g_ScaleData.isDataReady = False
                ElseIf strStability = "US" Then
                    g_ScaleData.isStable = ScaleIsStable_Enum.unstable
                    g_ScaleData.isDataReady = False
                Else
                    g_strRcvd = ""
                    Return
                End If

                Dim strUnit As String = Mid(g_strRcvd, 20, 2).Trim
                If strUnit = "g" Then
                    g_ScaleData.weight_unit = ScaleUnit_Enum.g
                ElseIf strUnit = "kg" Then
                    g_ScaleData.weight_unit = ScaleUnit_Enum.kg
                Else
                    g_strRcvd = ""
                    Return
                End If

                ' TryParse writes straight into weight_g. A kg value is then scaled by 1000, so
                ' the stored weight is always in grams.
                Dim strWeight As String = Mid(g_strRcvd, 13, 7).Trim
                If Double.TryParse(strWeight, g_ScaleData.weight_g) Then
                    If g_ScaleData.weight_unit = ScaleUnit_Enum.kg Then
                        g_ScaleData.weight_g = g_ScaleData.weight_g * 1000
                    End If
                Else
                    g_strRcvd = ""
                    Return
                End If

                ' Counts only accepted frames. The timeout timer compares this count between its
                ' ticks.
                g_ScaleData.updateCnt += 1
                g_ScaleData.isDataReady = True

                ' This is the only place the scale becomes connected. The search timer then stops
                ' trying ports on its next tick.
                g_isScale_Connected = True
            End If
            ' Shorter buffers ending in CRLF and buffers longer than 21 characters are both
            ' cleared here without parsing.
            g_strRcvd = ""
        End If


    End Sub

    Private Sub ZQ_Phobos_T2_FrmStationTest_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' MainTest is bound to the command grid. The client is given the board's port, the log
        ' text box and the same grid.
        g_MainTest = New MainTest(Grid1)
        g_Uart1089Client = New Uart_1089_Client(SerialPort2, RichTextBox1, Grid1, Nothing)
    End Sub

    ''' <summary>
    ''' Queues every row of the command table, in order, on the board's port.
    ''' </summary>
    Private Sub btn_Start_Click(sender As Object, e As EventArgs) Handles btn_Start.Click
        If Not SerialPort2.IsOpen Then SerialPort2.Open()
        ' Row 0 is skipped and rows from 1 are sent in order. Val turns blank or non-numeric retry
        ' and interval cells into 0.
        For row = 1 To Grid1.Rows - 1
            g_Uart1089Client.UArtSendData(New Uart_1089 With {
                .Rowid = row,
                .SendData = Grid1.Cell(row, MainTest.ColNames.SendData).Text,
                .Resendnum = Val(Grid1.Cell(row, MainTest.ColNames.RetryCount).Text),
                .WaitInterval = Val(Grid1.Cell(row, MainTest.ColNames.RetryInterval).Text),
                .SendInterval = Val(Grid1.Cell(row, MainTest.ColNames.ReadInterval).Text)})
        Next
    End Sub

    ''' <summary>
    ''' Each reply line belongs to the command at the head of the send queue.
    ''' </summary>
    Private Sub SerialPort2_DataReceived(sender As Object, e As IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort2.DataReceived
        ' Runs on the serial port's thread. SendDataList is also used by the client's send thread,
        ' so its head is read under the lock.
        Dim reply As String = SerialPort2.ReadLine()
        Dim head As Uart_1089
        SyncLock g_Uart1089Client.SendDataList
            ' The send thread may have just removed the last command.
            If g_Uart1089Client.SendDataList.Count = 0 Then Return
            head = g_Uart1089Client.SendDataList(0)
        End SyncLock
        ' The reply is parsed against the grid row of the command it answers. CmdReadStat is set
        ' only after the result is stored.
        head.CmdReadResult = g_MainTest.ParsingRowRead(head.Rowid, reply)
        head.CmdReadStat = True
    End Sub

    Private Sub g_Uart1089Client_TestEnd(ispass As Boolean) Handles g_Uart1089Client.TestEnd
        ' The four values are looked up by key from what MainTest collected during the run. The
        ' text is green on pass and red on fail.
        Dim verdict As String = $"测试{If(ispass, "通过", "失败")}：温度 {g_MainTest.GetUtsData("tempre")}，湿度 {g_MainTest.GetUtsData("humiture")}，电流 {g_MainTest.GetUtsData("run")}，峰值电流 {g_MainTest.GetUtsData("current")}"
        g_Uart1089Client.SetCommunicationData_txt("", Color.Black, verdict, If(ispass, Color.Green, Color.Red))
        WriteInfoLog(verdict)
    End Sub

    ''' <summary>
    ''' Closed, or disposed with the host's window: the send thread ends and the board's port closes.
    ''' A form that was never shown has no client.
    ''' </summary>
    Private Sub ZQ_Phobos_T2_FrmStationTest_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' The send task is stopped before the port is closed.
        g_Uart1089Client?.TaskClose(True)
        g_Uart1089Client?.Close_Uart()
    End Sub

    ''' <summary>
    ''' While connected, no new frame for 3 seconds means the scale is lost: the port is closed and
    ''' the search starts again.
    ''' </summary>
    Private Sub timer_Rcvd_Timeout_Tick(sender As Object, e As EventArgs) Handles timer_Rcvd_Timeout.Tick
        ' A tick that sees a new frame, or any tick while not connected, only records the count
        ' and returns. Only a tick whose count is unchanged since the last one goes on to check
        ' the time.
        If g_Current_AutoConnectStatus <> AutoConnectComportStatus_Enum.Connected OrElse g_ScaleData.updateCnt <> g_LastRcvdDataCnt Then
            g_LastRcvdDataCnt = g_ScaleData.updateCnt
            Return
        End If
        ' Example: last data at t = 10 s. A tick at t = 12 s returns, while a tick at t = 13 s
        ' drops the scale.
        If (Date.Now - g_LastRcvdData_TimePoint).TotalSeconds < 3 Then Return

        g_isScale_Connected = False
        g_Current_AutoConnectStatus = AutoConnectComportStatus_Enum.Disconnected
        tss_CommPort.Text = "未连接"
        WriteInfoLog($"电子秤连接丢失：{SerialPort1.PortName}")
        ' With g_isScale_Connected now False, the search timer resumes trying ports from where its
        ' index stands.
        OpenClose_CommPort(SerialPort1.PortName, OpenClose_Enum.Close)
    End Sub


End Class
