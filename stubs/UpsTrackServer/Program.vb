' Starts the stand-in for UPS's Track service (TrackServer.vb): PORT [DATAFILE], until Ctrl+C.
Module Program
    Sub Main(ByVal args() As String)
        Dim dataPath As String = If(args.Length > 1, args(1), IO.Path.Combine(AppContext.BaseDirectory, "shipments.xml"))
        Dim server As New TrackServer(CInt(args(0)), dataPath)
        Dim stopped As New Threading.ManualResetEvent(False)
        AddHandler Console.CancelKeyPress, Sub(sender, e)
                                               e.Cancel = True
                                               stopped.Set()
                                           End Sub
        server.Start()
        ' It serves plain HTTP on loopback only, unlike UPS's service at an HTTPS address.
        Console.WriteLine("UPS Track stand-in on http://127.0.0.1:" & server.Port & "/ups.app/xml/Track, data " & dataPath & "; Ctrl+C stops it")
        stopped.WaitOne()
        server.Stop()
    End Sub
End Module
