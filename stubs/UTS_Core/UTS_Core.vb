' Stand-in for UTS_Core, the host test program's own library: only the part that AUTSPackage uses.

Public Module DebugLog
    ''' <summary>Writes one timestamped line to standard output.</summary>
    Public Sub WriteInfoLog(text As String)
        Console.WriteLine($"{Now:yyyy-MM-dd HH:mm:ss.fff} [Info] {text}")
    End Sub
End Module

Namespace UTSModule.Station
    Public Interface IProcessStation
        Sub StationChanged()
        Sub ShowForm(parentControl As Control)
    End Interface

    Public Class StationPackagePlan
    End Class

    Public Class ProcessProject
        Public Property Name As String
    End Class

    Public Class StationPacket
        Public Property Name As String
        Public Property Plan As StationPackagePlan

        ''' <summary>Throws when the packet holds no plan.</summary>
        Public ReadOnly Property StationPlan As StationPackagePlan
            Get
                If Plan Is Nothing Then Throw New InvalidOperationException($"测试包{Name}没有站位流程")
                Return Plan
            End Get
        End Property
    End Class

    Public Class ProcessStation
        Public Property Name As String
        Public Property ParentProject As New ProcessProject
        Public Property Packet As New StationPacket
    End Class
End Namespace

Namespace UTSModule.Application
    ''' <summary>The host's main window.</summary>
    Public Class UtsAppForm
        Inherits Form

        Private Shared _appForm As UtsAppForm

        ''' <summary>The running host window, set when it is created.</summary>
        Public Shared ReadOnly Property AppForm As UtsAppForm
            Get
                Return _appForm
            End Get
        End Property

        Public Property ProcessStation As New UTSModule.Station.ProcessStation

        Public Sub New()
            _appForm = Me
        End Sub
    End Class
End Namespace

Namespace UTSModule.Test
    Public Class TestResult
        Public Enum TestResultEnum
            Fail
            Pass
        End Enum
    End Class
End Namespace
