' Holds three public string fields that Json.NET would map by field name by default.
Imports Newtonsoft.Json
Imports UTS_Core.UTS

Public Class JsonAccessApi
    Public Mars_ColorBox_BarCode As String
    Public Message As String
    Public Barcodeas As String
End Class
