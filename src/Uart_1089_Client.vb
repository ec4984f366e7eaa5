' Runs a background thread that sends queued Uart_1089 commands over a serial port one at a time,
' using the head of SendDataList as the command in flight. It resends on a reply timeout or a
' failed reply until a limit is reached, then writes PASS or FALSE into the item's grid row and
' dequeues it. UI code enqueues through UArtSendData, and the sender thread starts in the
' constructor. Grid, log and label updates are marshalled to the UI thread with Invoke. When a
' "SET_PPS_OUTP:OFF" item completes, TestEnd reports its outcome.
Imports System.IO.Ports
Public Class Uart_1089_Client
    Private _Uart As SerialPort
    Private _RichTextBox1 As RichTextBox
    Private _IsCycleflag As Boolean = False
    ''' <summary>
    ''' FIFO shared by callers and the sender thread, locked on the list itself; item 0 stays queued
    ''' while it is being sent and retried.
    ''' </summary>
    Public SendDataList As New List(Of Uart_1089)
    Private _toolLabel As Label
    ''' <summary>
    ''' Loop condition of SendUartThread; setting it False ends the loop at its next check.
    ''' </summary>
    Public IsSendThreadflag As Boolean = True
    Private _Task As Threading.Thread
    Private _grid As FlexCell.Grid
    ''' <summary>
    ''' Extra threads supplied by the caller; they are started in cycle mode, and TaskClose(True)
    ''' aborts them.
    ''' </summary>
    Private _ThreadBuff() As Threading.Thread

    Public Sub New(ByVal SerialPort1 As SerialPort, ByVal RichTextBox1 As RichTextBox, ByVal grd As FlexCell.Grid, ByVal toolLabel As Label, ByVal ParamArray ThreadBuff() As Threading.Thread)

        _Uart = SerialPort1
        _RichTextBox1 = RichTextBox1
        ' All fields are assigned before the thread starts, so SendUartThread never sees an unset
        ' grid, label or thread array.
        _Task = New Threading.Thread(AddressOf SendUartThread)

        _grid = grd
        _toolLabel = toolLabel
        _ThreadBuff = ThreadBuff
        _Task.Start()

    End Sub
    ''' <summary>
    ''' True aborts the sender and every buffer thread; False only restarts the sender if it is no
    ''' longer alive.
    ''' </summary>
    Public Sub TaskClose(ByVal isflag As Boolean)
        If isflag = True Then
            _Task.Abort()
            For i = 0 To _ThreadBuff.Length - 1
                _ThreadBuff(i).Abort()
            Next

        Else
            If _Task.IsAlive = False Then
                _Task = New Threading.Thread(AddressOf SendUartThread)
                _Task.Start()
            End If

        End If
    End Sub


    Public Sub Close_Uart()

        If IsNothing(_Uart) Then Exit Sub
        If _Uart.IsOpen Then _Uart.Close()
    End Sub

    ''' <summary>
    ''' Returns False instead of throwing when no port was given.
    ''' </summary>
    Public Function Get_Uart() As Boolean

        If IsNothing(_Uart) Then Return False
        Return _Uart.IsOpen

    End Function

    Private Sub SendUartThread()

        Do While IsSendThreadflag = True

            ' The UI thread adds to the queue, so it is read and changed only under its lock.
            Dim DevicePowerON As Uart_1089
            SyncLock SendDataList
                ' With an empty queue the loop keeps polling until an item is queued or
                ' IsSendThreadflag turns False.
                If SendDataList.Count < 1 Then Continue Do

                DevicePowerON = SendDataList.Item(0)
            End SyncLock

            ' SendNumber is 1 right after the first send, so in cycle mode the buffer threads are
            ' started on the pass after the first write.
            If DevicePowerON.SendNumber = 1 And DevicePowerON.Cycleflag = True Then
                For i = 0 To _ThreadBuff.Length - 1
                    _ThreadBuff(i).Start()
                Next
            End If
            ' Cycle mode ends on any pass where no buffer thread is alive, which is also the case
            ' for an empty array; after that the normal resend limit applies.
            If GetThreadStart() = True Then DevicePowerON.Cycleflag = False


            ' The head item is in one of three states: not yet sent (write it), sent without a
            ' reply (wait for the timeout), or replied (finish or resend). This class never sets
            ' CmdReadStat or CmdReadResult.
            If DevicePowerON.CmdStat = True Then '表示已經發送了電源指令
                If DevicePowerON.CmdReadStat = True Then '表示回傳
                    ' A good reply only counts while cycle mode is off; in cycle mode the branch
                    ' below resends even after a success.
                    If DevicePowerON.CmdReadResult = True AndAlso DevicePowerON.Cycleflag = False Then '表示回傳
                        DetermineResults(_grid, DevicePowerON.Rowid, "PASS")

                        '成功


                        SyncLock SendDataList
                            SendDataList.RemoveAt(0)
                        End SyncLock
                        If DevicePowerON.SendData.Equals("SET_PPS_OUTP:OFF") Then
                            RaiseEvent TestEnd(True)
                        End If

                        Continue Do
                    Else
                        ' Resend while under the limit. For example, with Resendnum 3, the first
                        ' send makes SendNumber 1 and a failed reply raises it to 3, so the next
                        ' failed reply marks the row FALSE.
                        If DevicePowerON.SendNumber < DevicePowerON.Resendnum OrElse DevicePowerON.Cycleflag = True Then '重發
                            System.Threading.Thread.Sleep(DevicePowerON.WaitInterval)
                            _Uart.Write(DevicePowerON.SendData) '開啟電源
                            Console.WriteLine(DevicePowerON.SendData)
                            DevicePowerON.CmdStat = True
                            DevicePowerON.CmdReadStat = False
                            ' A resend after a failed reply adds 2, while a resend after a timeout
                            ' adds 1, so failed replies use up the limit faster.
                            DevicePowerON.SendNumber += 2
                            DevicePowerON.SendDate = Now

                            ' The counter resets only when it equals exactly 100.
                            If DevicePowerON.SendNumber = 100 Then
                                DevicePowerON.SendNumber = 1
                            End If
                            SetCommunicationData_txt("", Color.Black, $"重发({DevicePowerON.SendNumber})：" + DevicePowerON.SendData, Color.Blue)

                        Else

                            '失敗值
                            DetermineResults(_grid, DevicePowerON.Rowid, "FALSE")

                            SyncLock SendDataList
                                SendDataList.RemoveAt(0)
                            End SyncLock
                            If DevicePowerON.SendData.Equals("SET_PPS_OUTP:OFF") Then
                                RaiseEvent TestEnd(False)
                            End If

                            Continue Do
                        End If
                    End If
                Else
                    ' Ticks are 100 ns, so SendInterval * 10,000 ticks is SendInterval
                    ' milliseconds; e.g. 500 gives 5,000,000 ticks, a 0.5 s reply timeout.
                    If (Now.Ticks - DevicePowerON.SendDate.Ticks) < DevicePowerON.SendInterval * TimeSpan.TicksPerMillisecond Then Continue Do

                    ' Same limit as for a failed reply, but reached here because no reply came
                    ' within SendInterval.
                    If DevicePowerON.SendNumber < DevicePowerON.Resendnum OrElse DevicePowerON.Cycleflag = True Then '重發
                        System.Threading.Thread.Sleep(DevicePowerON.WaitInterval)
                        _Uart.Write(DevicePowerON.SendData) '開啟電源
                        DevicePowerON.CmdStat = True
                        DevicePowerON.CmdReadStat = False
                        DevicePowerON.SendNumber += 1
                        DevicePowerON.SendDate = Now
                        Console.WriteLine(DevicePowerON.SendData)
                        ' Timeout resends reset to 2 instead of 1, so the cycle-start check at
                        ' SendNumber 1 does not fire again.
                        If DevicePowerON.SendNumber = 100 Then
                            DevicePowerON.SendNumber = 2
                        End If
                        SetCommunicationData_txt("", Color.Black, $"重发({DevicePowerON.SendNumber})：" + DevicePowerON.SendData, Color.Blue)

                    Else
                        '失敗值
                        DetermineResults(_grid, DevicePowerON.Rowid, "FALSE")

                        SyncLock SendDataList
                            SendDataList.RemoveAt(0)
                        End SyncLock
                        If DevicePowerON.SendData.Equals("SET_PPS_OUTP:OFF") Then
                            RaiseEvent TestEnd(False)
                        End If

                        Continue Do
                    End If
                End If
            Else
                ' First transmission: CmdStat marks the item as sent, and SendDate starts the
                ' reply timeout.
                _Uart.Write(DevicePowerON.SendData) '開啟電源
                DevicePowerON.CmdStat = True
                DevicePowerON.SendNumber += 1
                DevicePowerON.SendDate = Now
                SetCommunicationData_txt("", Color.Black, $"发送({DevicePowerON.SendNumber})：" + DevicePowerON.SendData, Color.Blue)
                Console.WriteLine(DevicePowerON.SendData)
            End If
        Loop

    End Sub
    ''' <summary>
    ''' Returns True when none of the buffer threads is alive, including threads that were never
    ''' started and an empty array.
    ''' </summary>
    Private Function GetThreadStart() As Boolean
        Dim isflag As Boolean = True
        For i = 0 To _ThreadBuff.Length - 1
            If _ThreadBuff(i).IsAlive = True Then
                isflag = False
                Exit For
            End If
        Next
        Return isflag

    End Function

    Delegate Sub delegate_SetCommunicationData_txt(ByVal Cmd As String, ByVal cmdcolor As Color, ByVal txt As String, ByVal txtcolor As Color)
    ''' <summary>
    ''' Invoke is synchronous, so the sender thread waits until the UI thread has written the
    ''' timestamped, colored entry.
    ''' </summary>
    Public Sub SetCommunicationData_txt(ByVal Cmd As String, ByVal cmdcolor As Color, ByVal txt As String, ByVal txtcolor As Color) '設置文字顏色

        If _RichTextBox1.InvokeRequired Then
            Dim d As New delegate_SetCommunicationData_txt(AddressOf SetCommunicationData_txt)
            _RichTextBox1.Invoke(d, New Object() {Cmd, cmdcolor, txt, txtcolor})
        Else

            With _RichTextBox1
                .SuspendLayout()

                .SelectionColor = Color.Black
                .AppendText($"{Now.ToString("yyyy-MM-dd HH:mm:ss.fff")} :")

                .SelectionColor = cmdcolor
                .AppendText($"{Cmd} ")

                .SelectionColor = txtcolor
                .AppendText(txt)

                .ResumeLayout(False)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Items are dropped without notice when the port is closed, so nothing is sent and no grid row
    ''' is updated for them.
    ''' </summary>
    Public Sub UArtSendData(ByVal uartdata As Uart_1089)

        If _Uart.IsOpen Then
            SyncLock SendDataList
                SendDataList.Add(uartdata)
            End SyncLock
        End If



    End Sub
    ''' <summary>
    ''' If the row's RetryCount cell reads "max", the result is forced to PASS whatever the outcome
    ''' was.
    ''' </summary>
    Private Sub DetermineResults(ByVal tablegrid As FlexCell.Grid, ByVal trow As Integer, ByVal result As String)

        If tablegrid.Cell(trow, MainTest.ColNames.RetryCount).Text.Trim.Equals("max") Then
            SetGridText(tablegrid, MainTest.ColNames.TestResult, trow, "PASS")
            Exit Sub
        End If

        SetGridText(tablegrid, MainTest.ColNames.TestResult, trow, result)


    End Sub
    Delegate Sub IPSetGridText(ByVal tablegrid As FlexCell.Grid, ByVal tcol As Integer, ByVal trow As Integer, ByVal txt As String)
    ''' <summary>
    ''' Calls made off the UI thread re-enter this method through Invoke, so the cell is only
    ''' written on the UI thread.
    ''' </summary>
    Private Sub SetGridText(ByVal tablegrid As FlexCell.Grid, ByVal tcol As Integer, ByVal trow As Integer, ByVal txt As String)
        If tablegrid.InvokeRequired Then
            tablegrid.Invoke(New IPSetGridText(AddressOf SetGridText), New Object() {tablegrid, tcol, trow, txt})
        Else
            tablegrid.Cell(trow, tcol).Text = txt
        End If

    End Sub
    ''' <summary>
    ''' ASCII encoding turns each non-ASCII character into '?'.
    ''' </summary>
    Public Function StringTobyte(ByVal sendstr As String) As Byte()

        Return Text.Encoding.ASCII.GetBytes(sendstr)

    End Function
    Public Sub SetCycleflagStop()
        _IsCycleflag = True
    End Sub

    ''' <summary>ToolStripStatusLabel多執行緒操作UI</summary>
    Delegate Sub IPMTSetUILabeltext(ByRef ctl As ToolStripStatusLabel, ByVal txt As String, ByVal txtcolor As Color)
    ''' <summary>
    ''' A ToolStripStatusLabel is not a Control, so its owning ToolStrip is used for the
    ''' InvokeRequired check and the Invoke call.
    ''' </summary>
    Public Sub MTSetUILabeltext(ByRef ctl As ToolStripStatusLabel, ByVal txt As String, ByVal txtcolor As Color)
        If ctl.Owner.InvokeRequired Then
            ctl.Owner.Invoke(New IPMTSetUILabeltext(AddressOf MTSetUILabeltext), New Object() {ctl, txt, txtcolor})
        Else
            ctl.Text = txt
            ctl.ForeColor = txtcolor

        End If
    End Sub

    ''' <summary>
    ''' Raised on the sender thread, so handlers that touch UI must marshal to the UI thread
    ''' themselves.
    ''' </summary>
    Public Event TestEnd(ByVal ispass As Boolean)
End Class
