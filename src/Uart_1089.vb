''' <summary>
''' Holds the send state for one table row; Rowid 0 is the grid header, which ParsingRowRead
''' rejects.
''' </summary>
Public Class Uart_1089
    '执行的Key
    Public DataKey As String
    '所在行
    Public Rowid As Integer = 0
    '已发送
    Public SendNumber As Integer = 0
    '最后一次的发送时间
    Public SendDate As DateTime
    '发送间隔
    Public SendInterval As Integer = 8000
    '等待时间
    Public WaitInterval As Integer = 100
    '发送的帧
    Public SendData As String
    Public SendFrame As Integer = 0
    '发送的cmd
    Public SendCmd As Integer = 0
    '发送中
    Public CmdStat As Boolean = False
    '发送并读取中
    Public CmdReadStat As Boolean = False
    '发送并读取结果 true成功 false失败
    Public CmdReadResult As Boolean = False
    '循环测试标志
    Public Cycleflag As Boolean = False
    '重试次数
    Public Resendnum As Integer = 3
End Class
