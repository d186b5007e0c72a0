' Starts the SQL Server stand-in (TdsServer) on the port and data folder that App.config names and
' serves until the process is stopped.
Imports System.Configuration
Imports System.IO
Imports System.Threading

Module Program
    Sub Main()
        Dim port As Integer = CInt(If(ConfigurationManager.AppSettings("Port"), "1433"))
        Dim folder As String = Path.GetFullPath(If(ConfigurationManager.AppSettings("DataFolder"), "data"))
        Dim server As New TdsServer(port, folder)
        server.Start()
        Console.WriteLine("SQL Server stand-in on loopback port " & server.Port & ", databases in " & folder)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
