' Stand-in for the ZQ Phobos T2 test board: reads each command as it arrives on standard input (the
' station sends them without a line end, one at a time) and answers with one line. RUN gives four
' channel currents, four peak currents (mA), temperature and humidity, from the set voltage (mV)
' and current limit (mA) and changing from call to call.
Public Module Board
    Public Sub Run()
        Dim input = Console.OpenStandardInput()
        Dim buffer(255) As Byte
        Dim rnd As New Random
        Dim volt = 0, limit = 0, outputOn = False
        Dim peaks(3) As Integer
        Do
            Dim count = input.Read(buffer, 0, buffer.Length)
            If count <= 0 Then Return
            Dim cmd = Text.Encoding.ASCII.GetString(buffer, 0, count).Trim()
            Dim parts = cmd.Split(":"c)
            Dim reply = "ERROR"
            If cmd = "*IDN?" Then
                reply = "uts-Phobos-rev01"
            ElseIf cmd = "RUN" Then
                Dim currents(3) As Integer
                For ch = 0 To 3
                    currents(ch) = If(outputOn, Math.Min(limit, volt \ (10 * (ch + 1)) + rnd.Next(0, 5)), 0)
                    peaks(ch) = Math.Max(peaks(ch), currents(ch))
                Next
                reply = String.Join(",", currents) & "," & String.Join(",", peaks) & $",{24 + rnd.Next(0, 3)},{55 + rnd.Next(0, 10)}"
            ElseIf parts.Length = 2 AndAlso (cmd.StartsWith("SET_") OrElse cmd.StartsWith("CLR_")) Then
                Select Case parts(0)
                    Case "SET_PPS_VOLT" : volt = CInt(parts(1))
                    Case "SET_PPS_CURR" : limit = CInt(parts(1))
                    Case "SET_PPS_OUTP" : outputOn = parts(1) = "ON"
                    Case "CLR_PPS_CURR_PEAK" : peaks(CInt(parts(1)) - 1) = 0
                End Select
                reply = cmd & ":TRUE"
            End If
            Console.Out.Write(reply & vbLf)
        Loop
    End Sub
End Module
