''' <summary>
''' Tests the station test form's scale reading in two ways. The first leaves the form to find the
''' scale on /dev/ttyUSB0 by itself, and checks that the parsed weight is within the 100 g to 2000 g
''' range that the Scale device keeps. The second opens the form's port on one end of a socat pair
''' through its non-public OpenClose_CommPort. It then writes frames from the other end and reads
''' updateCnt, isStable and weight_g after each frame, so a rejected frame shows up as an unchanged
''' count.
''' </summary>
Public Class ScaleTests

    <Fact>
    Public Sub FindsScaleAndReadsItsFrames()
        Using app = Host.Host.CreateHost({"项目A", "站位1", "测试包1"})
            app.Show()
            Dim form = HostTests.StationForms(app)(1)
            Dim label = CType(HostTests.Field(form, "_tss_CommPort"), ToolStripStatusLabel)
            ' Waits up to 40 s for the status label to name the port the form settled on.
            HostTests.WaitFor(Function() label.Text = "/dev/ttyUSB0", 40)
            Assert.Equal("/dev/ttyUSB0", label.Text)
            Dim data = HostTests.Field(form, "g_ScaleData")
            Assert.True(HostTests.Field(data, "isDataReady"))
            Assert.InRange(CDbl(HostTests.Field(data, "weight_g")), 100.0, 2000.0)
            Assert.Contains(HostTests.Field(data, "isStable").ToString, {"stable", "unstable"})
        End Using
    End Sub

    <Fact>
    Public Sub FrameRulesKeepOnlyWholeFrames()
        Dim pair = HostTests.PtyPair("/tmp/scale_a", "/tmp/scale_b")
        Try
            Using app = Host.Host.CreateHost({"项目A", "站位1", "测试包1"}), scale As New IO.Ports.SerialPort("/tmp/scale_b")
                Dim form = HostTests.StationForms(app)(1)
                form.GetType.GetMethod("OpenClose_CommPort", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(form, {"/tmp/scale_a", 1})
                scale.Open()
                Dim send = Function(frame As String)
                               scale.Write(frame & vbLf)
                               ' 400 ms leaves time for the 20 ms pump poll and the form's handler
                               ' before the fields are read.
                               Threading.Thread.Sleep(400)
                               Dim data = HostTests.Field(form, "g_ScaleData")
                               Return $"{HostTests.Field(data, "updateCnt")} {HostTests.Field(data, "isStable")} {HostTests.Field(data, "weight_g")}"
                           End Function
                ' "+1.250kg" is kilograms, so 1.250 becomes 1250 g; this is the first accepted
                ' frame.
                Assert.Equal("1 stable 1250", send("WT01 ST,GS,  +1.250kg"))
                Assert.Equal("2 unstable 125", send("WT01 US,GS,  +125.0 g"))
                ' Each of these four frames is malformed, so updateCnt stays at 2: unknown status
                ' XX, unit lb, a letter in the number, and a line of 20 characters, one space
                ' short.
                Assert.StartsWith("2 ", send("WT01 XX,GS,  +125.0 g"))
                Assert.StartsWith("2 ", send("WT01 ST,GS,  +125.0lb"))
                Assert.StartsWith("2 ", send("WT01 ST,GS,  +12x.0 g"))
                Assert.StartsWith("2 ", send("WT01 ST,GS, +125.0 g"))
                ' The short line stays in the buffer and the next line is dropped with it.
                send("WT01 ST,GS,  +0.500kg")
                ' The frame before this one was lost with the short line, so this is only the
                ' third accepted frame, and 0.500 kg gives 500 g.
                Assert.Equal("3 stable 500", send("WT01 ST,GS,  +0.500kg"))
            End Using
        Finally
            pair.Kill()
        End Try
    End Sub
End Class
