' Stand-in for the Rent Manager REST service, written from the program's callers.
' Program: the console entry point. Usage: RentManager.exe PORT [DATAFILE] [OUTBOXFOLDER]
Imports System.IO
Imports System.Threading

Public Module Program
    Public Function Main(args As String()) As Integer
        Dim port As Integer
        If args.Length < 1 OrElse Not Integer.TryParse(args(0), port) OrElse port < 0 Then
            Console.Error.WriteLine("Usage: RentManager.exe PORT [DATAFILE] [OUTBOXFOLDER]   (PORT 0 picks a free one)")
            Return 2
        End If
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        Dim dataFile = If(args.Length > 1, args(1), Path.Combine(folder, "data.json"))
        Dim outbox = If(args.Length > 2, args(2), Path.Combine(folder, "outbox"))
        Dim server As New StandInServer(dataFile, outbox) With {.Log = Console.Out}
        server.Start(port)
        Console.WriteLine($"Rent Manager stand-in listening on {server.BaseUrl} (data {dataFile}, outbox {outbox})")
        Console.Out.Flush()
        ' Serves until the process is ended.
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function
End Module
