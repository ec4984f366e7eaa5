' Stand-in for the electronic scale: writes a weight frame to standard output every 300 ms, the
' weight wandering between 100 g and 2000 g, stable and unstable mixed. A frame is 21 characters
' and a line end, e.g. "WT01 ST,GS,  +1.250kg" or "WT01 US,GS,  +125.0 g".
Public Module Scale
    Public Sub Run()
        Dim rnd As New Random
        Dim grams = 500.0
        Do
            Dim stable = rnd.Next(3) > 0
            If Not stable Then grams = Math.Min(2000, Math.Max(100, grams + rnd.Next(-300, 301)))
            Dim weight = If(grams >= 1000, (grams / 1000).ToString("+0.000"), grams.ToString("+0.0"))
            Console.Out.Write($"WT01 {If(stable, "ST", "US")},GS,{weight.PadLeft(8)}{If(grams >= 1000, "kg", " g")}" & vbLf)
            Threading.Thread.Sleep(300)
        Loop
    End Sub
End Module
