' Device stand-ins, each talking on standard input and output, which socat ties to a
' pseudo-terminal: "Devices.exe scale" is the scale, "Devices.exe board" the test board.
Module Devices
    Sub Main(args() As String)
        If args(0) = "scale" Then Scale.Run() Else Board.Run()
    End Sub
End Module
