''' <summary>
''' Holds the record of one test run: who and which station ran it, the DUT serial, app and plan,
''' start time and duration, result and error code, and the line and order IDs. Extra named values
''' go into AddSelf, where adding the same name twice throws until AddSelfClear empties it.
''' </summary>
Public Class TestTableAttribute

    '用户id '登录时收到USer的信息。1089时上传用的。
    Public UserID As String
    'PCID
    Public ServiceID As String
    'DUT sn
    Public _dutSn As String

    'App名称
    Public AppName As String
    'App测试模式
    Public TestPlan As String
    'App开始测试时间
    Public StartTime As DateTime
    Public TotalSeconds As Double
    '测试结果。
    Public TestResult As UTS_Core.UTSModule.Test.TestResult.TestResultEnum
    '测试ErrorCode
    Public ErrCode As String
    '产品线ID，	
    Public ProductionLineID As Integer
    '当前测试订单ID
    Public OrderID As Integer

    Public rownum As Integer

    Public TertResult As String

    Public UpVal As String

    Public loadVal As String

    Public AddSelf As New Dictionary(Of String, String)

    Public Sub AddSelfAttribute(colName As String, val As String)
        AddSelf.Add(colName, val)
    End Sub

    Public Sub AddSelfClear()
        AddSelf.Clear()
    End Sub
End Class
