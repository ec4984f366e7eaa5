Imports AUTS_Package
Imports UTS_Core.UTSModule.Application
Imports UTS_Core.UTSModule.Station

''' <summary>
''' Stand-in host: does the host test program's part and no more. Arguments: project, station,
''' packet, and "noplan" for a packet without a station plan.
''' </summary>
Public Module Host
    Public Sub Main(args() As String)
        Application.Run(CreateHost(args))
    End Sub

    Public Function CreateHost(args() As String) As UtsAppForm
        Dim app As New UtsAppForm With {.Text = "UTS", .ClientSize = New Size(1000, 640)}
        app.ProcessStation.ParentProject.Name = args(0)
        app.ProcessStation.Name = args(1)
        app.ProcessStation.Packet.Name = args(2)
        If args.Length < 4 OrElse args(3) <> "noplan" Then app.ProcessStation.Packet.Plan = New StationPackagePlan
        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        app.Controls.Add(tabs)
        For Each station As IProcessStation In {New ZQ_Phobos_T2_FrmStationPlan, New ZQ_Phobos_T2_FrmStationTest}
            Dim page As New TabPage(CType(station, Form).Text)
            tabs.TabPages.Add(page)
            station.ShowForm(page)
            station.StationChanged()
            SerialDataPump.Start(station)
        Next
        Return app
    End Function
End Module
