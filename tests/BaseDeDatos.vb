Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports NUnit.Framework

''' <summary>
''' Before any test: starts the SQL Server stand-in (stubs/SqlServer) on a free port with a fresh
''' data folder, and writes the Total.xml that BD.ABD and BD_Ventas.ABD read beside their DLLs.
''' After the last test: stops it. Ejecutar puts test rows in and reads values back.
''' </summary>
<SetUpFixture>
Public Class BaseDeDatos
    Private Shared Servidor As Process
    Private Shared Datos As String
    Public Shared Conexion As String

    ''' <summary>Total.xml beside BD.dll (the test output folder, where BD_Ventas.dll is too).</summary>
    Public Shared ReadOnly Property ArchivoTotal As String
        Get
            Return Path.Combine(Path.GetDirectoryName(GetType(BD.ABD).Assembly.Location), "Total.xml")
        End Get
    End Property

    <OneTimeSetUp>
    Public Sub Iniciar()
        Dim Raiz As String = TestContext.CurrentContext.TestDirectory
        While Not File.Exists(Path.Combine(Raiz, "ElnoTro.slnx"))
            Raiz = Path.GetDirectoryName(Raiz)
        End While
        Dim Escucha As New TcpListener(IPAddress.Loopback, 0)
        Escucha.Start()
        Dim Puerto As Integer = CType(Escucha.LocalEndpoint, IPEndPoint).Port
        Escucha.Stop()
        Datos = Path.Combine(Path.GetTempPath(), "ElnoTro-" & Guid.NewGuid().ToString("N"))
        Dim Programa As String = Path.Combine(Raiz, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll")
        Servidor = Process.Start(New ProcessStartInfo("dotnet", String.Format("""{0}"" {1} ""{2}"" ""{3}""", Programa, Puerto, Datos, Path.Combine(Raiz, "BaseDatos"))) With {.UseShellExecute = False})
        ' Ready when it accepts a connection.
        Dim Limite As Date = Now.AddSeconds(60)
        Do
            Try
                Using Cliente As New TcpClient("127.0.0.1", Puerto)
                End Using
                Exit Do
            Catch ex As SocketException
                If Servidor.HasExited OrElse Now > Limite Then Throw New InvalidOperationException("The SQL Server stand-in did not start: " & Programa)
                Thread.Sleep(200)
            End Try
        Loop
        Conexion = "Data Source=127.0.0.1," & Puerto & ";Initial Catalog=CONTA49;User ID=conta;Password=conta"
        Dim Total = <configuration>
                        <Usuario>
                            <add key="Total" value="0"/>
                            <add key="Nombre" value="CONTA49"/>
                            <add key="Base" value="CONTA49"/>
                            <add key="Conect" value=<%= Conexion %>/>
                        </Usuario>
                    </configuration>
        Total.Save(ArchivoTotal)
    End Sub

    <OneTimeTearDown>
    Public Sub Terminar()
        SqlConnection.ClearAllPools()
        If Servidor IsNot Nothing AndAlso Not Servidor.HasExited Then
            Servidor.Kill()
            Servidor.WaitForExit()
        End If
        If Datos IsNot Nothing AndAlso Directory.Exists(Datos) Then Directory.Delete(Datos, True)
    End Sub

    ''' <summary>
    ''' Runs Accion while the Conect of Total.xml is Cadena, then puts Conexion back. With a small Max
    ''' Pool Size and Connect Timeout, a call that leaves its connection open makes a later one fail.
    ''' </summary>
    Public Shared Sub ConConect(ByVal Cadena As String, ByVal Accion As Action)
        Conect(Cadena)
        Try
            Accion()
        Finally
            Conect(Conexion)
        End Try
    End Sub

    Private Shared Sub Conect(ByVal Cadena As String)
        Dim Total As XDocument = XDocument.Load(ArchivoTotal)
        Total.<configuration>.<Usuario>.<add>.First(Function(x) x.@key = "Conect").@value = Cadena
        Total.Save(ArchivoTotal)
    End Sub

    ''' <summary>Runs a SQL text whose values are @p0, @p1… and gives the first value it returns, if any.</summary>
    Public Shared Function Ejecutar(ByVal Sql As String, ByVal ParamArray Valores() As Object) As Object
        Using Cnn As New SqlConnection(Conexion), Cmd As New SqlCommand(Sql, Cnn)
            For i As Integer = 0 To Valores.Length - 1
                Cmd.Parameters.AddWithValue("@p" & i, Valores(i))
            Next
            Cnn.Open()
            Return Cmd.ExecuteScalar()
        End Using
    End Function
End Class
