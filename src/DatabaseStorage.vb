' Declares three plain data holders with public fields and no methods: a queue entry with IDs, a
' string dictionary, credentials and a result, plus two message-and-status response shapes.
Imports UTS_Core
Imports Newtonsoft.Json
Public Class QueueNode
    Public g_QueueID As Integer
    Public g_QueueType As Integer
    Public g_QueueDic As Dictionary(Of String, String)
    Public g_QueueProjectID As String
    Public g_Queuekey As String
    Public g_pwd As String
    Public G_dbname As String
    Public g_ResultObject As Object
End Class
Public Class CombindSnInfo
    ''' <summary>
    ''' Created with each instance, so it starts empty rather than Nothing.
    ''' </summary>
    Public data As New Dictionary(Of String, String)
    Public Message As String
    Public State As String
End Class
Public Class AllocationAPI
    Public Mars_ColorBox_BarCode As String
    Public Message As String
    Public Barcodeas As String
    Public Status As String

End Class
