' Lets a host embed this form as a station page: StationChanged logs and reloads the current
' packet's station plan, and ShowForm docks the form borderless inside a given control.
Imports UTS_Core.UTSModule.Station
Imports UTS_Core.UTSModule
Imports UTS_Core.DebugLog
Imports UTS_Core.UTSModule.Application

Public Class ZQ_Phobos_T2_FrmStationPlan
    Implements IProcessStation

    Private _utsApp As UtsAppForm = UtsAppForm.AppForm
    Private _stationPlan As StationPackagePlan

    Public Sub StationChanged() Implements IProcessStation.StationChanged

        WriteInfoLog($"编辑页面站位变更中，PN：{_utsApp.ProcessStation.ParentProject.Name} - SN:{_utsApp.ProcessStation.Name} - TP:{_utsApp.ProcessStation.Packet.Name}!")

        ' If reading the plan fails, the error only appears in a message box and the previously
        ' loaded plan stays in place.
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
End Class
