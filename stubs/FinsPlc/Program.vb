''' <summary>
''' The PLC stand-in as a console program: FinsPlc [port], 9600 when none.
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        Dim Server As New PlcServer()
        Dim Port As Integer = Server.Start(If(args.Length > 0, CInt(args(0)), 9600))
        Console.WriteLine("FINS/TCP PLC stand-in listening on 127.0.0.1:" & Port)
        Thread.Sleep(Timeout.Infinite)
    End Sub

End Module
