' Keeps a table of serial command steps on a FlexCell grid, one row per step, and checks device
' replies against it. The constructor formats the header row and then loads the default steps:
' DefaultData collects each step's cell texts through UartSendDataList, and GridAddRow hands each
' list to AddRowToTable. For each reply, a caller passes the row and reply text to ParsingRowRead.
' It records the reply in the row, then judges it by the row's OperatingMode. In split mode it
' also fills the split_ fields, which GetUtsData later reads back by name.
Imports System.IO.Ports
Imports System.Security.Cryptography
Imports FlexCell
Imports UTS_Core

Public Class MainTest

    ''' <summary>
    ''' Set once in the constructor; every method in this class that touches the table uses this
    ''' grid.
    ''' </summary>
    Public theGrid As Grid

    Public Serial As SerialPort

    Public Userkeyval_ComboBox As ComboBox

    Public Userkeyval_RichText As RichTextBox

    Public Label2 As Label

    ''' <summary>
    ''' The split_ fields are all cleared at the start of each split-mode parse, so a reply with the
    ''' wrong field count leaves them empty rather than holding the previous values.
    ''' </summary>
    Public split_Curr_1 As String


    Public split_Curr_2 As String


    Public split_Curr_3 As String


    Public split_Curr_4 As String


    Public split_Curr_Peak_1 As String


    Public split_Curr_Peak_2 As String


    Public split_Curr_Peak_3 As String


    Public split_Curr_Peak_4 As String


    Public split_Temp As String


    Public split_Humidity As String



    ''' <summary>
    ''' These are the grid column indices. Header texts come from these names, and Max is the column
    ''' count (15), not a real column.
    ''' </summary>
    Public Enum ColNames
        No = 0
        Content = 1
        DataSource = 2
        SendData = 3
        PassResult = 4
        RetryCount = 5
        RetryInterval = 6
        ReadInterval = 7
        OperatingMode = 8
        Lower = 9
        Upper = 10
        TestVal = 11
        TestResult = 12
        IsRecord = 13
        RecordName = 14
        Max = 15
    End Enum

    Public Sub New(grd As Grid)
        theGrid = grd
        UpdateStepTestRecord()
        DefaultData()
    End Sub

    Public Sub UpdateStepTestRecord()
        With theGrid
            ' Redraw stays off while the columns are set up, then comes back on before the
            ' refresh. Rows = 1 keeps only the header row.
            .AutoRedraw = False
            .Cols = ColNames.Max
            .Rows = 1
            .ExtendLastCol = True
            .DisplayRowNumber = True
            For i = 0 To ColNames.Max - 1
                .Cell(0, i).Text = [Enum].GetName(GetType(ColNames), i)
                .Column(i).CellType = CellTypeEnum.TextLabel
                .Column(i).Width = 140
                .Column(i).Alignment = AlignmentEnum.Center_Middle
            Next
            .ForeColorComment = Color.Blue
            .BackColorBkg = Color.DimGray
            .AutoRedraw = True
            .Refresh()
            .Locked = True
        End With
    End Sub

    Public Sub DefaultData()
        Dim AllDataList = New List(Of List(Of String))
        UartSendDataList(AllDataList, "确认测试板连接", "uts", "*IDN?", "uts-Phobos-rev01", "3", "100", "300", "comparison", "", "", "", "", "", "")
        UartSendDataList(AllDataList, "设置输出限流", "uts", "SET_PPS_CURR:400", "SET_PPS_CURR:400:TRUE", "3", "100", "300", "comparison", "", "", "", "", "", "")
        UartSendDataList(AllDataList, "设置输出电压", "uts", "SET_PPS_VOLT:2000", "SET_PPS_VOLT:2000:TRUE", "3", "100", "300", "comparison", "", "", "", "", "", "")
        UartSendDataList(AllDataList, "打开输出电压", "uts", "SET_PPS_OUTP:ON", "SET_PPS_OUTP:ON:TRUE", "3", "100", "300", "comparison", "", "", "", "", "", "")
        UartSendDataList(AllDataList, "清除峰值电流 - ch1", "uts", "CLR_PPS_CURR_PEAK:1", "CLR_PPS_CURR_PEAK:1:TRUE", "3", "100", "300", "comparison", "", "", "", "", "", "")
        UartSendDataList(AllDataList, "清除峰值电流 - ch2", "uts", "CLR_PPS_CURR_PEAK:2", "CLR_PPS_CURR_PEAK:2:TRUE", "3", "100", "300", "comparison", "", "", "", "", "", "")
        UartSendDataList(AllDataList, "清除峰值电流 - ch3", "uts", "CLR_PPS_CURR_PEAK:3", "CLR_PPS_CURR_PEAK:3:TRUE", "3", "100", "300", "comparison", "", "", "", "", "", "")
        UartSendDataList(AllDataList, "清除峰值电流 - ch4", "uts", "CLR_PPS_CURR_PEAK:4", "CLR_PPS_CURR_PEAK:4:TRUE", "3", "100", "300", "comparison", "", "", "", "", "", "")
        UartSendDataList(AllDataList, "读取平均电流(轮询直到勾选的属性测试结束)", "uts", "RUN", "10", "max", "100", "300", "split", "", "", "", "", "", "")
        UartSendDataList(AllDataList, "发送关闭电源命令", "uts", "SET_PPS_OUTP:OFF", "SET_PPS_OUTP:OFF:TRUE", "3", "100", "300", "comparison", "", "", "", "", "", "")

        GridAddRow(AllDataList)
    End Sub

    ''' <summary>
    ''' Each step's values are copied into a new list and appended to the caller's list. The return
    ''' value is always Nothing.
    ''' </summary>
    Public Function UartSendDataList(ByRef SendDatalist As List(Of List(Of String)), ParamArray ptr() As String) As List(Of String)

        Dim cmdlist As New List(Of String)
        cmdlist.AddRange(ptr)

        SendDatalist.Add(cmdlist)

        Return Nothing

    End Function

    Public Sub GridAddRow(SendDatalist As List(Of List(Of String)))
        If SendDatalist.Count < 1 Then Return
        For h = 0 To SendDatalist.Count - 1
            AddRowToTable(theGrid, SendDatalist(h))
        Next
    End Sub

    ''' <summary>
    ''' AddItem appends a row, so Rows - 1 is the new row. Column i takes Datalist(i - 1), so each
    ''' list needs at least 14 entries, filling Content through RecordName; column 0 is left blank.
    ''' In the default data the fifth value lands in RetryCount and the eighth in OperatingMode.
    ''' </summary>
    Public Sub AddRowToTable(tablegrid As Grid, Datalist As List(Of String))
        tablegrid.AddItem("", True)
        For i = 1 To ColNames.Max - 1
            tablegrid.Cell(tablegrid.Rows - 1, i).Text = Datalist(i - 1)
        Next
    End Sub


    Public Function ParsingRowRead(rowid As Integer, ByVal readStr As String) As Boolean
        ' Row 0 is the header, so only data rows are accepted. The reply is written to TestVal
        ' before the mode check, so it is recorded even when the step fails.
        If rowid = 0 OrElse rowid >= theGrid.Rows Then Return False
        '记录
        Me.SetGridText(theGrid, rowid, ColNames.TestVal, readStr)


        If theGrid.Cell(rowid, ColNames.OperatingMode).Text.ToLower.Contains("comparison") Then

            ' Case-insensitive match, with only PassResult trimmed. For example, the reply
            ' "set_pps_volt:2000:true" passes against "SET_PPS_VOLT:2000:TRUE".
            If theGrid.Cell(rowid, ColNames.PassResult).Text.Trim.ToLower.Equals(readStr.ToLower) Then
                Return True
            Else
                Return False
            End If
        ElseIf theGrid.Cell(rowid, ColNames.OperatingMode).Text.ToLower.Contains("split") Then
            split_Curr_1 = ""
            split_Curr_2 = ""
            split_Curr_3 = ""
            split_Curr_4 = ""
            split_Curr_Peak_1 = ""
            split_Curr_Peak_2 = ""
            split_Curr_Peak_3 = ""
            split_Curr_Peak_4 = ""
            split_Temp = ""
            split_Humidity = ""
            Dim strState() = readStr.Split(","c)

            ' In split mode, PassResult holds the expected field count, and CInt throws if that
            ' text is not numeric. For example, "1,2,3,4,5,6,7,8,9,10" splits into 10 parts, which
            ' matches the default "10", so indexes 0 to 9 are stored.
            If strState.Length = CInt(theGrid.Cell(rowid, ColNames.PassResult).Text) Then
                split_Curr_1 = strState(0)
                split_Curr_2 = strState(1)
                split_Curr_3 = strState(2)
                split_Curr_4 = strState(3)
                split_Curr_Peak_1 = strState(4)
                split_Curr_Peak_2 = strState(5)
                split_Curr_Peak_3 = strState(6)
                split_Curr_Peak_4 = strState(7)
                split_Temp = strState(8)
                split_Humidity = strState(9)

            Else
                Return False
            End If
            Return True
        End If
        Return False
    End Function


    Public Sub SetGridText(tablegrid As Grid, trow As Integer, tcol As Integer, txt As String)
        ' When called off the grid's UI thread, it re-enters itself through Invoke, so the cell is
        ' always written on the owning thread and the caller waits for it.
        If tablegrid.InvokeRequired Then
            tablegrid.Invoke(New IPSetGridText(AddressOf SetGridText), tablegrid, trow, tcol, txt)
        Else
            tablegrid.Cell(trow, tcol).Text = txt
        End If
    End Sub

    Public Delegate Sub IPSetGridText(tablegrid As Grid, trow As Integer, tcol As Integer, txt As String)



    ''' <summary>
    ''' The key is matched case-insensitively, and unknown keys return "". "run" joins the four
    ''' average currents and "current" the four peak values. If a parse has failed, those fields are
    ''' empty, so the result is ",,,".
    ''' </summary>
    Public Function GetUtsData(ByVal attri As String) As String
        If attri.ToLower.Equals("tempre") Then
            Return split_Temp
        ElseIf attri.ToLower.Equals("humiture") Then
            Return split_Humidity
        ElseIf attri.ToLower.Equals("run") Then
            Return split_Curr_1 + "," + split_Curr_2 + "," + split_Curr_3 + "," + split_Curr_4
        ElseIf attri.ToLower.Equals("current") Then
            Return split_Curr_Peak_1 + "," + split_Curr_Peak_2 + "," + split_Curr_Peak_3 + "," + split_Curr_Peak_4
        End If
        Return ""
    End Function

End Class
