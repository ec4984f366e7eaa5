' Stand-in for the serial event thread that .NET Framework runs and Mono does not: for each
' SerialPort field of a form, a background thread polls BytesToRead while the port is open and
' raises SerialPort.DataReceived through its non-public OnDataReceived.
Imports System.IO.Ports
Imports System.Reflection

Public Class SerialDataPump
    Public Shared Sub Start(form As Form)
        Dim flags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim raise = GetType(SerialPort).GetMethod("OnDataReceived", flags, Nothing, {GetType(SerialDataReceivedEventArgs)}, Nothing)
        Dim args = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), flags, Nothing, {SerialData.Chars}, Nothing)
        For Each field In form.GetType.GetFields(flags)
            If field.FieldType IsNot GetType(SerialPort) Then Continue For
            Dim port = CType(field.GetValue(form), SerialPort)
            Dim pump As New Threading.Thread(
                Sub()
                    Do Until form.IsDisposed
                        Try
                            If port.IsOpen AndAlso port.BytesToRead > 0 Then raise.Invoke(port, {args})
                        Catch ex As Exception
                            ' A port that closes or goes away under the handler; the form sees the silence.
                        End Try
                        Threading.Thread.Sleep(20)
                    Loop
                End Sub) With {.IsBackground = True}
            pump.Start()
        Next
    End Sub
End Class
