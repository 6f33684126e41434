' The stand-in station: a small server that answers DorviRio's requests on 127.0.0.1 at the port it
' is given, from its data folder (stubs/Station/data, or the folder given second). It starts no
' program and touches no path outside that folder.
'   Station.exe <port> [data folder]
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Module Program

    Public Sub Main(args As String())
        Dim port = Integer.Parse(args(0))
        Dim folder = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))
        Dim server As New StationServer(folder)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("Station '" & server.Name & "' listening on 127.0.0.1:" & port & ", data in " & server.DataFolder)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() server.Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

End Module
