' Stand-in for the MELNEZO access-control server: starts it on the port given on the command line
' (default 54321) with data.xml beside it, and sends the server messages typed on the console.
Imports System.IO

Module Program
    Sub Main(args As String())
        Dim port = If(args.Length > 0, CInt(args(0)), 54321)
        Dim dataFile = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.xml"))
        Dim server As New Server(dataFile, Console.Out)
        server.Start(port)
        Console.WriteLine("Type help for the commands, quit to stop.")
        Do
            Dim line = Console.ReadLine()
            If line Is Nothing OrElse line.Trim().Equals("quit", StringComparison.OrdinalIgnoreCase) Then Exit Do
            server.Execute(line)
        Loop
        server.Stop()
    End Sub
End Module
