' A stand-in for SQL Server, for the tests and the example only: it listens on 127.0.0.1 (setting Port,
' 1433 by default), answers the part of TDS 7.4 that Mono's SqlClient uses, and runs what each client
' sends on a local MariaDB through MySqlConnector, one MariaDB connection for each client connection.
Imports System.Configuration
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Function Setting(ByVal name As String, ByVal fallback As String) As String
        Dim value As String = ConfigurationManager.AppSettings(name)
        Return If(String.IsNullOrEmpty(value), fallback, value)
    End Function

    Sub Main()
        Dim port As Integer = CInt(Setting("Port", "1433"))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim session As New Session(listener.AcceptTcpClient())
            Dim worker As New Thread(AddressOf session.Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub
End Module
