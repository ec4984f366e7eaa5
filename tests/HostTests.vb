Imports UTS_Core.UTSModule.Application

Public Class HostTests

    ''' <summary>The host created as the example creates it, with both station forms.</summary>
    Public Shared Function StationForms(app As UtsAppForm) As Form()
        Dim tabs = CType(app.Controls(0), TabControl)
        Return {CType(tabs.TabPages(0).Controls(0), Form), CType(tabs.TabPages(1).Controls(0), Form)}
    End Function

    ''' <summary>Reads a non-public field, by name, of the station form or one of its records.</summary>
    Public Shared Function Field(target As Object, name As String) As Object
        Return target.GetType.GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(target)
    End Function

    ''' <summary>A pair of joined pseudo-terminals, linked as the two paths given.</summary>
    Public Shared Function PtyPair(a As String, b As String) As Process
        ' Links left by an earlier, killed pair may point at terminals in use again.
        IO.File.Delete(a)
        IO.File.Delete(b)
        Dim socat = Process.Start("socat", $"PTY,link={a},raw,echo=0 PTY,link={b},raw,echo=0")
        Do Until IO.File.Exists(a) AndAlso IO.File.Exists(b)
            Threading.Thread.Sleep(50)
        Loop
        Return socat
    End Function

    ''' <summary>Runs the host's messages until the condition holds or the seconds run out.</summary>
    Public Shared Sub WaitFor(condition As Func(Of Boolean), seconds As Integer)
        Dim deadline = Date.Now.AddSeconds(seconds)
        Do Until condition() OrElse Date.Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    <Fact>
    Public Sub ShowsBothFormsAndLogsStationChange()
        Dim log As New IO.StringWriter, stdout = Console.Out
        Console.SetOut(log)
        Dim app As UtsAppForm
        Try
            app = Host.Host.CreateHost({"项目A", "站位1", "测试包1"})
        Finally
            Console.SetOut(stdout)
        End Try
        Using app
            Dim tabs = CType(app.Controls(0), TabControl)
            For Each form In StationForms(app)
                Assert.Same(tabs, form.Parent.Parent)
                Assert.Equal(FormBorderStyle.None, form.FormBorderStyle)
                Assert.Equal(DockStyle.Fill, form.Dock)
            Next
            Dim lines = log.ToString.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Assert.Equal(4, lines.Length)
            Assert.EndsWith("编辑页面站位变更中，PN：项目A - SN:站位1 - TP:测试包1!", lines(2))
            Assert.EndsWith("编辑页面站位变更完成。", lines(3))
        End Using
    End Sub
End Class
