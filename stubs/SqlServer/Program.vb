' Stand-in for Microsoft SQL Server, which can't be had here. It listens on 127.0.0.1, speaks as much TDS
' as Mono's System.Data.SqlClient uses, and runs each statement on SQLite (Mono.Data.Sqlite): one file
' DATAFOLDER/<database>.db for each database, named by the login. It translates only the T-SQL that the
' service's queries use and SQLite lacks; see TdsSession.Translate.
'
' Usage: mono SqlServer.exe PORT DATAFOLDER
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program

    Sub Main(ByVal Args() As String)
        Dim Listener As New TcpListener(IPAddress.Loopback, CInt(Args(0)))
        Listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & Args(0) & ", databases in " & Args(1))
        Do
            Dim Session As New TdsSession(Listener.AcceptTcpClient(), Args(1))
            Dim Worker As New Thread(AddressOf Session.Run) With {.IsBackground = True}
            Worker.Start()
        Loop
    End Sub

End Module
