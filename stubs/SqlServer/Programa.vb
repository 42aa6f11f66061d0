' Stand-in for SQL Server, written for this project: SQL Server cannot run here. This console
' program listens on 127.0.0.1 and serves each client's session (TDS 7.4) from SQLite files.
'
'     dotnet SqlServer.dll <port> <data folder> <schema folder>
'
' Each catalog is one SQLite file in the data folder, made the first time it is named from the
' T-SQL schema file of the same name in the schema folder (the project's BaseDatos).

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Programa
    Sub Main(ByVal Argumentos() As String)
        If Argumentos.Length < 3 Then
            Console.Error.WriteLine("uso: dotnet SqlServer.dll <puerto> <carpeta de datos> <carpeta de esquemas>")
            Environment.Exit(2)
        End If
        Dim Catalogos As New Catalogos(Argumentos(1), Argumentos(2))
        Dim Escucha As New TcpListener(IPAddress.Loopback, Integer.Parse(Argumentos(0)))
        Escucha.Start()
        Console.WriteLine("SqlServer escuchando en 127.0.0.1:" & Argumentos(0))
        Do
            Dim Cliente As TcpClient = Escucha.AcceptTcpClient()
            Cliente.NoDelay = True
            Dim Hilo As New Thread(AddressOf New Sesion(Cliente, Catalogos).Atender)
            Hilo.IsBackground = True
            Hilo.Start()
        Loop
    End Sub
End Module
