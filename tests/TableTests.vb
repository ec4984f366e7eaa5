Imports FlexCell
Imports Newtonsoft.Json

''' <summary>
''' Builds each piece of the packet directly, without the host, and checks it in isolation.
''' </summary>
Public Class TableTests

    <Fact>
    Public Sub LaysOutHeaderAndTenCommandRows()
        Dim grid As New Grid
        Dim main As New MainTest(grid)
        ' Building MainTest on a fresh grid fills a header row and ten command rows.
        Assert.Equal(11, grid.Rows)
        ' Header cells are expected to read the ColNames member names in order, with Max as the
        ' column count.
        For i = 0 To MainTest.ColNames.Max - 1
            Assert.Equal(CType(i, MainTest.ColNames).ToString, grid.Cell(0, i).Text)
        Next
        Assert.Equal("确认测试板连接", grid.Cell(1, MainTest.ColNames.Content).Text)
        Assert.Equal("*IDN?", grid.Cell(1, MainTest.ColNames.SendData).Text)
        Assert.Equal("uts-Phobos-rev01", grid.Cell(1, MainTest.ColNames.PassResult).Text)
        Assert.Equal("RUN", grid.Cell(9, MainTest.ColNames.SendData).Text)
        Assert.Equal("10", grid.Cell(9, MainTest.ColNames.PassResult).Text)
        Assert.Equal("max", grid.Cell(9, MainTest.ColNames.RetryCount).Text)
        Assert.Equal("split", grid.Cell(9, MainTest.ColNames.OperatingMode).Text)
        Assert.Equal("SET_PPS_OUTP:OFF", grid.Cell(10, MainTest.ColNames.SendData).Text)
    End Sub

    <Fact>
    Public Sub ParsesRepliesAndGivesReadings()
        Dim grid As New Grid
        Dim main As New MainTest(grid)
        ' The reply differs from the expected "uts-Phobos-rev01" only in case and still passes,
        ' and TestVal keeps the reply as received.
        Assert.True(main.ParsingRowRead(1, "UTS-PHOBOS-REV01"))
        Assert.Equal("UTS-PHOBOS-REV01", grid.Cell(1, MainTest.ColNames.TestVal).Text)
        Assert.False(main.ParsingRowRead(2, "SET_PPS_CURR:400:FALSE"))

        ' Ten values split four and four and then two, and the keys are looked up without regard
        ' to case ("Humiture" here, "humiture" in BoardTests), while an unknown key gives "".
        Assert.True(main.ParsingRowRead(9, "1,2,3,4,5,6,7,8,25,60"))
        Assert.Equal("25", main.GetUtsData("tempre"))
        Assert.Equal("60", main.GetUtsData("Humiture"))
        Assert.Equal("1,2,3,4", main.GetUtsData("run"))
        Assert.Equal("5,6,7,8", main.GetUtsData("current"))
        Assert.Equal("", main.GetUtsData("volt"))

        ' Nine values fail and clear the readings: "run" becomes four empty fields joined, ",,,".
        Assert.False(main.ParsingRowRead(9, "1,2,3,4,5,6,7,8,25"))
        Assert.Equal("", main.GetUtsData("tempre"))
        Assert.Equal(",,,", main.GetUtsData("run"))

        ' Row 0 is the header and row 11 is past the last command, so neither can be parsed.
        Assert.False(main.ParsingRowRead(0, "No"))
        Assert.False(main.ParsingRowRead(11, "RUN"))
    End Sub

    <Fact>
    Public Sub SetsStatusLabelFromWorkerThread()
        Using form As New Form, strip As New StatusStrip
            Dim label As New ToolStripStatusLabel("COM1")
            strip.Items.Add(label)
            form.Controls.Add(strip)
            form.Show()
            Dim client As New Uart_1089_Client(New IO.Ports.SerialPort, New RichTextBox, New Grid, Nothing)
            Dim worker As New Threading.Thread(Sub() client.MTSetUILabeltext(label, "已连接", Color.Green))
            worker.Start()
            ' Keeps the form's thread handling messages while the worker runs, so that anything
            ' the worker hands to that thread can finish before the asserts.
            Do While worker.IsAlive
                Application.DoEvents()
            Loop
            Assert.Equal("已连接", label.Text)
            Assert.Equal(Color.Green, label.ForeColor)
            client.TaskClose(True)
        End Using
    End Sub

    <Fact>
    Public Sub TestRecordRejectsRepeatedColumnUntilCleared()
        Dim record As New TestTableAttribute
        record.AddSelfAttribute("Weight", "1250")
        ' A second value for the same column throws until AddSelfClear empties the record.
        Assert.Throws(Of ArgumentException)(Sub() record.AddSelfAttribute("Weight", "1300"))
        record.AddSelfClear()
        record.AddSelfAttribute("Weight", "1300")
        Assert.Equal("1300", record.AddSelf("Weight"))
    End Sub

    <Fact>
    Public Sub JsonRepliesFillFieldsByName()
        ' Each JSON key fills the property of the same name.
        Dim access = JsonConvert.DeserializeObject(Of JsonAccessApi)("{""Mars_ColorBox_BarCode"":""CB01"",""Message"":""ok"",""Barcodeas"":""SN9""}")
        Assert.Equal("CB01", access.Mars_ColorBox_BarCode)
        Assert.Equal("SN9", access.Barcodeas)
        Dim allocation = JsonConvert.DeserializeObject(Of AllocationAPI)("{""Status"":""1"",""Message"":""done"",""Barcodeas"":""SN9""}")
        Assert.Equal("1", allocation.Status)
        Assert.Equal("done", allocation.Message)
    End Sub
End Class
