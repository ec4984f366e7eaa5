''' <summary>
''' Runs the example host's station test form against a board from start to finish. RunTable shows
''' the host, selects the test tab and waits for the form to create its client. It then attaches to
''' TestEnd, gives the form's second serial port the name passed in, clicks Start, and handles
''' messages until TestEnd reports or the time runs out. Column reads one result column below the
''' header row. One test expects a full pass on COM2. The other uses a socat pair with nothing on
''' the far end, so the board never answers.
''' </summary>
Public Class BoardTests

    ''' <summary>Starts the table from the host's station test form and waits for TestEnd.</summary>
    Private Shared Function RunTable(app As Form, portName As String, seconds As Integer) As Boolean?
        app.Show()
        CType(app.Controls(0), TabControl).SelectedIndex = 1
        Dim form = HostTests.StationForms(app)(1)
        ' The client field is filled some time after the tab is shown, so the handler below can
        ' only be attached once this wait sees it non-null (at most 5 s).
        HostTests.WaitFor(Function() HostTests.Field(form, "_g_Uart1089Client") IsNot Nothing, 5)
        Dim client = CType(HostTests.Field(form, "_g_Uart1089Client"), Uart_1089_Client)
        Dim result As Boolean? = Nothing
        ' Attached before the click so that a TestEnd raised during the run is not missed.
        AddHandler client.TestEnd, Sub(ispass) result = ispass
        CType(HostTests.Field(form, "_SerialPort2"), IO.Ports.SerialPort).PortName = portName
        CType(HostTests.Field(form, "_btn_Start"), Button).PerformClick()
        HostTests.WaitFor(Function() result.HasValue, seconds)
        ' The condition never holds, so this only handles messages for one more second, letting
        ' grid and log updates made after TestEnd land before the caller reads them.
        HostTests.WaitFor(Function() False, 1)
        ' Nothing means TestEnd did not come in time, and the callers' Assert.True and
        ' Assert.False both fail on Nothing.
        Return result
    End Function

    Private Shared Function Column(app As Form, col As MainTest.ColNames) As String()
        Dim grid = CType(HostTests.Field(HostTests.StationForms(app)(1), "_Grid1"), FlexCell.Grid)
        ' Row 0 is the header, so 11 grid rows give 10 values; value index i is grid row i + 1.
        Return Enumerable.Range(1, grid.Rows - 1).Select(Function(r) grid.Cell(r, col).Text).ToArray
    End Function

    <Fact>
    Public Sub RunsWholeTableOnTheBoard()
        Using app = Host.Host.CreateHost({"项目A", "站位1", "测试包1"})
            Assert.True(RunTable(app, "COM2", 30))
            Assert.All(Column(app, MainTest.ColNames.TestResult), Sub(r) Assert.Equal("PASS", r))
            Dim main = CType(HostTests.Field(HostTests.StationForms(app)(1), "g_MainTest"), MainTest)
            ' Index 8 is grid row 9, the RUN row, whose TestVal holds ten comma-separated numbers:
            ' four, four, temperature and humidity.
            Dim run = Column(app, MainTest.ColNames.TestVal)(8).Split(","c)
            Assert.Equal(String.Join(",", run.Take(4)), main.GetUtsData("run"))
            Assert.Equal(String.Join(",", run.Skip(4).Take(4)), main.GetUtsData("current"))
            Assert.Equal(run(8), main.GetUtsData("tempre"))
            Assert.Equal(run(9), main.GetUtsData("humiture"))
        End Using
    End Sub

    <Fact>
    Public Sub SilentBoardGetsResendsThenFalse()
        Dim pair = HostTests.PtyPair("/tmp/board_a", "/tmp/board_b")
        Try
            Using app = Host.Host.CreateHost({"项目A", "站位1", "测试包1"})
                Assert.False(RunTable(app, "/tmp/board_a", 30))
                ' All ten rows are expected FALSE except the ninth, the RUN row, which is expected
                ' to pass even with a silent board.
                Assert.Equal({"FALSE", "FALSE", "FALSE", "FALSE", "FALSE", "FALSE", "FALSE", "FALSE", "PASS", "FALSE"}, Column(app, MainTest.ColNames.TestResult))
                Dim log = CType(HostTests.Field(HostTests.StationForms(app)(1), "_RichTextBox1"), RichTextBox).Text
                ' The expected log shows *IDN? sent once and resent up to the third time but never
                ' a fourth, while RUN is sent once and never resent.
                Assert.Contains("发送(1)：*IDN?", log)
                Assert.Contains("重发(3)：*IDN?", log)
                Assert.DoesNotContain("重发(4)：*IDN?", log)
                Assert.Contains("发送(1)：RUN", log)
                Assert.DoesNotContain("重发(2)：RUN", log)
            End Using
        Finally
            ' In Finally so that socat does not outlive a failing test; PtyPair deletes its
            ' leftover links on the next run.
            pair.Kill()
        End Try
    End Sub
End Class
