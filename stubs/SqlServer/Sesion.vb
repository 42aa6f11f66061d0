' Stand-in for SQL Server, written for this project: SQL Server cannot run here. This file is one
' client's session: login, SQL batches, sp_executesql calls and named transactions, run on a
' SQLite connection whose main database is the session's catalog.

Imports System.IO
Imports System.Net.Sockets
Imports Microsoft.Data.Sqlite

''' <summary>
''' Serves one TDS connection on its own thread. Atender reads each message and hands it, by packet
''' type, to login, SQL batch, RPC or transaction-manager handling; each handler builds a Respuesta
''' and sends it as one reply. Statements are split by Traductor and run one at a time on a SQLite
''' connection. DECLAREd variables, SET ROWCOUNT, the open transaction and the attached catalogs
''' live in the session's fields across requests until a reset clears them.
''' </summary>
Public Class Sesion
    Private ReadOnly Cliente As TcpClient
    Private ReadOnly Catalogos As Catalogos
    Private Canal As Canal
    Private Conexion As SqliteConnection
    Private Principal As String                ' catalog that is SQLite's main database
    Private BaseLogin As String                ' catalog named at login
    Private ReadOnly Adjuntas As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ' DECLAREd variables: name (lower case) → type and value.
    Private ReadOnly Variables As New Dictionary(Of String, KeyValuePair(Of TipoSql, Object))
    Private FilasMaximas As Integer            ' SET ROWCOUNT
    Private Transaccion As String              ' name of the open transaction, or Nothing
    Private Descriptor As Long

    Public Sub New(ByVal Cliente As TcpClient, ByVal Catalogos As Catalogos)
        Me.Cliente = Cliente
        Me.Catalogos = Catalogos
    End Sub

    Public Sub Atender()
        Try
            Canal = New Canal(Cliente.GetStream())
            Do
                Dim Tipo As Byte
                Dim Mensaje() As Byte = Canal.Leer(Tipo)
                If Mensaje Is Nothing Then Exit Do
                Dim R As New Respuesta
                If (Canal.Estado And &H18) <> 0 Then Restablecer((Canal.Estado And &H10) = 0, R)
                Select Case Tipo
                    Case &H12 : Canal.Enviar(4, PreLogin())
                    Case &H10 : Login(Mensaje, R)
                    Case &H1 : Lote(Mensaje, R)
                    Case &H3 : Llamada(Mensaje, R)
                    Case &HE : Transacciones(Mensaje, R)
                    ' An attention is answered at once with DONE and the attention flag. Each
                    ' request here runs to its end before the next message is read, so nothing is
                    ' cancelled, unlike SQL Server, which stops the batch still running.
                    Case &H6 : R.Terminar(Respuesta.DONE, &H20, 0) : Canal.Enviar(4, R.Bytes())
                    Case Else : Exit Do
                End Select
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As Exception
            Console.Error.WriteLine("SqlServer: sesión terminada por un error: " & ex.ToString())
        Finally
            If Conexion IsNot Nothing Then Conexion.Dispose()
            Cliente.Close()
        End Try
    End Sub

    ' PRELOGIN: version 11.0, no encryption (ENCRYPT_NOT_SUP), no instance, no MARS.
    Private Function PreLogin() As Byte()
        Dim Opciones() As Byte = {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF}
        Dim Valores() As Byte = {11, 0, 0, 0, 0, 0, 2, 0, 0}
        Return Opciones.Concat(Valores).ToArray()
    End Function

    ' LOGIN7: the database named there becomes the session's; any user and password are let in.
    Private Sub Login(ByVal Mensaje() As Byte, ByVal R As Respuesta)
        Dim L As New Lector(Mensaje)
        Dim Paquete As Integer = BitConverter.ToInt32(Mensaje, 8)
        L.Pos = 68
        Dim Desde As Integer = L.Corto()
        Dim Largo As Integer = L.Corto()
        L.Pos = Desde
        Dim Base As String = L.Unicode(Largo)
        ' A login that names no database opens the fixed catalog CONTA49, whereas SQL Server opens
        ' the login's default database.
        If Base = "" Then Base = "CONTA49"
        Try
            AbrirCatalogo(Base)
        Catch ex As Exception
            R.Errar(4060, "Cannot open database """ & Base & """ requested by the login. The login failed. " & ex.Message)
            R.Terminar(Respuesta.DONE, Respuesta.ERRONEO, 0)
            Canal.Enviar(4, R.Bytes())
            Return
        End Try
        BaseLogin = Principal
        If Paquete >= 512 AndAlso Paquete <= 32767 Then Canal.TamanoPaquete = Paquete
        R.Entorno(1, Principal, "master")
        ' The language change is always reported as Español, and the language the client sent in
        ' LOGIN7 is never read; SQL Server reports the language the login actually gets.
        R.Entorno(2, "Español", "us_english")
        R.Entorno(7, Respuesta.Intercalacion, New Byte() {})
        R.Entorno(4, Canal.TamanoPaquete.ToString(), "4096")
        R.AceptarLogin()
        R.Terminar(Respuesta.DONE, 0, 0)
        Canal.Enviar(4, R.Bytes())
    End Sub

    ' SQLBatch: ALL_HEADERS, then the text.
    Private Sub Lote(ByVal Mensaje() As Byte, ByVal R As Respuesta)
        Dim L As New Lector(Mensaje)
        L.SaltarCabeceras()
        Ejecutar(L.Unicode((Mensaje.Length - L.Pos) \ 2), New Dictionary(Of String, Object), R, Respuesta.DONE)
        R.Cerrar()
        Canal.Enviar(4, R.Bytes())
    End Sub

    ' RPC: only sp_executesql (ProcID 10): @stmt, @params, then the values of int, bigint and
    ' nvarchar parameters (NULL or not).
    Private Sub Llamada(ByVal Mensaje() As Byte, ByVal R As Respuesta)
        Dim Error1 As ErrorSql = Nothing
        Dim Texto As String = Nothing
        Dim Parametros As New Dictionary(Of String, Object)
        Try
            Dim L As New Lector(Mensaje)
            L.SaltarCabeceras()
            Dim Nombre As Integer = L.Corto()
            If Nombre <> &HFFFF OrElse L.Corto() <> 10 Then Throw New ErrorSql(2812, "Could not find stored procedure.")
            L.Corto()
            Dim Orden As Integer = 0
            While Not L.Fin
                Dim Clave As String = L.Unicode(L.Byte1()).ToLowerInvariant()
                L.Byte1()
                Dim Valor As Object = LeerValor(L)
                If Orden = 0 Then
                    Texto = CStr(Valor)
                ElseIf Orden > 1 Then
                    If Not Clave.StartsWith("@") Then Clave = "@" & Clave
                    Parametros(Clave) = Valor
                End If
                Orden += 1
            End While
        Catch ex As ErrorSql
            Error1 = ex
        End Try
        If Error1 IsNot Nothing Then
            R.Errar(Error1.Numero, Error1.Message)
        Else
            Ejecutar(Texto, Parametros, R, Respuesta.DONEINPROC)
        End If
        R.EstadoRetorno()
        R.Terminar(Respuesta.DONEPROC, If(Error1 Is Nothing, 0S, Respuesta.ERRONEO), 0)
        Canal.Enviar(4, R.Bytes())
    End Sub

    Private Function LeerValor(ByVal L As Lector) As Object
        Dim Tipo As Byte = L.Byte1()
        Select Case Tipo
            Case &H26   ' INTN
                L.Byte1()
                Select Case L.Byte1()
                    Case 0 : Return DBNull.Value
                    Case 1 : Return CLng(L.Byte1())
                    Case 2 : Return CLng(CShort(L.Corto()))
                    Case 4 : Return CLng(L.Entero())
                    Case Else : Return L.Largo()
                End Select
            Case &HE7, &HEF   ' NVARCHAR, NCHAR
                Dim Maximo As Integer = L.Corto()
                L.Pos += 5
                If Maximo = &HFFFF Then
                    ' PLP: total length, then chunks up to one of length 0.
                    If L.Largo() = -1 Then Return DBNull.Value
                    Dim Partes As New Text.StringBuilder
                    Do
                        Dim Trozo As Integer = L.Entero()
                        If Trozo = 0 Then Exit Do
                        Partes.Append(L.Unicode(Trozo \ 2))
                    Loop
                    Return Partes.ToString()
                End If
                Dim Largo As Integer = L.Corto()
                If Largo = &HFFFF Then Return DBNull.Value
                Return L.Unicode(Largo \ 2)
            Case &H63   ' NTEXT (a long @stmt)
                L.Entero()
                L.Pos += 5
                Dim Largo As Integer = L.Entero()
                If Largo = -1 Then Return DBNull.Value
                Return L.Unicode(Largo \ 2)
            Case Else
                Throw New ErrorSql(8016, "The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Parameter type 0x" & Tipo.ToString("X2") & " is not supported here.")
        End Select
    End Function

    ' TransactionManager: begin (5), commit (7) and rollback (8) of a named transaction (the
    ' name's length is given in bytes).
    Private Sub Transacciones(ByVal Mensaje() As Byte, ByVal R As Respuesta)
        Dim L As New Lector(Mensaje)
        L.SaltarCabeceras()
        Dim Pedido As Integer = L.Corto()
        Try
            Select Case Pedido
                Case 5
                    L.Byte1()
                    Dim Nombre As String = L.Unicode(L.Byte1() \ 2)
                    If Transaccion IsNot Nothing Then Throw New ErrorSql(3902, "This stand-in does not nest transactions.")
                    Catalogos.Ejecutar(Conexion, "BEGIN")
                    Transaccion = Nombre
                    Descriptor += 1
                    R.Entorno(8, BitConverter.GetBytes(Descriptor), New Byte() {})
                Case 7, 8
                    Dim Nombre As String = L.Unicode(L.Byte1() \ 2)
                    If Transaccion Is Nothing Then
                        Throw New ErrorSql(If(Pedido = 7, 3902, 3903), "The " & If(Pedido = 7, "COMMIT", "ROLLBACK") & " TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                    End If
                    If Pedido = 8 AndAlso Nombre <> "" AndAlso Nombre <> Transaccion Then
                        Throw New ErrorSql(6401, "Cannot roll back " & Nombre & ". No transaction or savepoint of that name was found.")
                    End If
                    Catalogos.Ejecutar(Conexion, If(Pedido = 7, "COMMIT", "ROLLBACK"))
                    Transaccion = Nothing
                    R.Entorno(CByte(If(Pedido = 7, 9, 10)), New Byte() {}, BitConverter.GetBytes(Descriptor))
                Case Else
                    Throw New ErrorSql(8016, "Transaction request " & Pedido & " is not supported here.")
            End Select
            R.Terminar(Respuesta.DONE, 0, 0)
        Catch ex As Exception
            R.Errar(If(TypeOf ex Is ErrorSql, CType(ex, ErrorSql).Numero, 50000), ex.Message)
            R.Terminar(Respuesta.DONE, Respuesta.ERRONEO, 0)
        End Try
        Canal.Enviar(4, R.Bytes())
    End Sub

    ' RESETCONNECTION (a pooled connection used again): no variables, no ROWCOUNT, the login's
    ' catalog, and an open transaction rolled back (unless the client asked to keep it).
    Private Sub Restablecer(ByVal ConTransaccion As Boolean, ByVal R As Respuesta)
        Variables.Clear()
        FilasMaximas = 0
        If ConTransaccion AndAlso Transaccion IsNot Nothing Then
            Catalogos.Ejecutar(Conexion, "ROLLBACK")
            Transaccion = Nothing
            R.Entorno(10, New Byte() {}, BitConverter.GetBytes(Descriptor))
        End If
        If Transaccion Is Nothing AndAlso Principal <> BaseLogin Then AbrirCatalogo(BaseLogin)
        R.Entorno(18, New Byte() {}, New Byte() {})
    End Sub

    Private Sub AbrirCatalogo(ByVal Nombre As String)
        Dim Ruta As String = Catalogos.Archivo(Nombre)
        If Conexion IsNot Nothing Then Conexion.Dispose()
        Conexion = Catalogos.Abrir(Ruta)
        Adjuntas.Clear()
        Principal = Nombre.Trim().ToUpperInvariant()
    End Sub

    ' Catalog of a three-part name: main, or attached under its own name.
    Private Function Esquema(ByVal Nombre As String) As String
        Nombre = Nombre.Trim().ToUpperInvariant()
        If Nombre = Principal Then Return "main"
        If Not Adjuntas.Contains(Nombre) Then
            Using Comando As SqliteCommand = Conexion.CreateCommand()
                Comando.CommandText = "ATTACH DATABASE @ruta AS [" & Nombre & "]"
                Comando.Parameters.AddWithValue("@ruta", Catalogos.Archivo(Nombre))
                Comando.ExecuteNonQuery()
            End Using
            Adjuntas.Add(Nombre)
        End If
        Return "[" & Nombre & "]"
    End Function

    ''' <summary>Runs a batch statement by statement; an error ends it with an ERROR token.</summary>
    Private Sub Ejecutar(ByVal Texto As String, ByVal Parametros As Dictionary(Of String, Object), ByVal R As Respuesta, ByVal TokenFin As Byte)
        Try
            For Each Sentencia As List(Of Token) In Traductor.Dividir(Traductor.Leer(Texto))
                EjecutarSentencia(Sentencia, Parametros, R, TokenFin)
            Next
        Catch ex As ErrorSql
            Errar(ex.Numero, ex.Message, Texto, R, TokenFin)
        Catch ex As SqliteException
            ErrarSqlite(ex, Texto, R, TokenFin)
        Catch ex As Exception When Not TypeOf ex Is IOException
            ' A statement this stand-in cannot read (it only knows the T-SQL the code sends).
            Errar(102, "Incorrect syntax: " & ex.Message, Texto, R, TokenFin)
        End Try
    End Sub

    ' The error goes to the client, and to the console with the text that caused it.
    Private Sub Errar(ByVal Numero As Integer, ByVal Mensaje As String, ByVal Texto As String, ByVal R As Respuesta, ByVal TokenFin As Byte)
        Console.Error.WriteLine("SqlServer: error " & Numero & ": " & Mensaje & " | " & Texto.Replace(vbCr, " ").Replace(vbLf, " "))
        R.Errar(Numero, Mensaje)
        R.Terminar(TokenFin, Respuesta.ERRONEO, 0)
    End Sub

    ' SQL Server's numbers of the errors this stand-in meets, by the start of their message.
    Private Shared ReadOnly Numeros As New Dictionary(Of String, Integer) From {
        {"Invalid object name", 208}, {"Invalid column name", 207}, {"Violation of PRIMARY KEY", 2627},
        {"Cannot insert the value NULL", 515}, {"Conversion failed when converting date", 241},
        {"Conversion failed when converting the", 245}, {"Error converting data type", 8114},
        {"String or binary data", 8152}}

    ' SQLite's message (or that of this stand-in's functions, which SQLite passes on) as SQL Server gives it.
    Private Sub ErrarSqlite(ByVal ex As SqliteException, ByVal Texto As String, ByVal R As Respuesta, ByVal TokenFin As Byte)
        Dim Mensaje As String = ex.Message
        Dim k As Integer = Mensaje.IndexOf("'")
        If k >= 0 AndAlso Mensaje.EndsWith("'.") Then Mensaje = Mensaje.Substring(k + 1, Mensaje.Length - k - 3)
        If Mensaje.StartsWith("no such table: ") Then Mensaje = "Invalid object name '" & Mensaje.Substring(15) & "'."
        If Mensaje.StartsWith("no such column: ") Then Mensaje = "Invalid column name '" & Mensaje.Substring(16) & "'."
        If Mensaje.StartsWith("UNIQUE constraint failed: ") Then Mensaje = "Violation of PRIMARY KEY constraint. Cannot insert duplicate key in " & Mensaje.Substring(26) & "."
        If Mensaje.StartsWith("NOT NULL constraint failed: ") Then Mensaje = "Cannot insert the value NULL into column " & Mensaje.Substring(28) & "."
        Dim Numero As Integer = Numeros.Where(Function(n) Mensaje.StartsWith(n.Key)).Select(Function(n) n.Value).FirstOrDefault()
        Errar(If(Numero = 0, 50000, Numero), Mensaje, Texto, R, TokenFin)
    End Sub

    Private Sub EjecutarSentencia(ByVal S As List(Of Token), ByVal Parametros As Dictionary(Of String, Object), ByVal R As Respuesta, ByVal TokenFin As Byte)
        Dim Primera As String = S(0).Texto.ToUpperInvariant()
        Select Case Primera
            Case "DECLARE"
                ' DECLARE @a [AS] type, @b [AS] type
                For Each Parte As List(Of Nodo) In Traductor.Partes(Traductor.Arbol(S.GetRange(1, S.Count - 1)))
                    Dim k As Integer = If(Parte(1).Es("AS"), 2, 1)
                    Variables(Parte(0).Token.Texto) = New KeyValuePair(Of TipoSql, Object)(New TipoSql(Traductor.TextoTipo(Parte.GetRange(k, Parte.Count - k))), DBNull.Value)
                Next
            Case "SET"
                ' Any other SET, such as SET NOCOUNT or SET DATEFORMAT, is accepted here and does
                ' nothing, while SQL Server applies it.
                If S(1).Clase = Clase.Variable Then
                    ' SET @a = expression: worked out by SQLite, then kept in the variable's type.
                    If Not Variables.ContainsKey(S(1).Texto) Then Throw New ErrorSql(137, "Must declare the scalar variable """ & S(1).Texto & """.")
                    Dim Valor As Object = Consultar(New List(Of Token) From {New Token(Clase.Palabra, "SELECT")}.Concat(S.Skip(3)).ToList(), Parametros, Nothing)(0)(0)
                    Dim Tipo As TipoSql = Variables(S(1).Texto).Key
                    If Tipo.EsTexto AndAlso EsFechaIso(Valor) Then Valor = Funciones.ATexto(Valor)
                    Variables(S(1).Texto) = New KeyValuePair(Of TipoSql, Object)(Tipo, If(Funciones.Convertir(Tipo, Valor), DBNull.Value))
                ElseIf S(1).Es("ROWCOUNT") Then
                    FilasMaximas = CInt(If(S(2).Clase = Clase.Variable, Valor(S(2).Texto, Parametros), S(2).Texto))
                End If
            Case "USE"
                Dim Viejo As String = Principal
                If Transaccion IsNot Nothing Then Throw New ErrorSql(3906, "USE is not allowed inside a transaction here.")
                If S(1).Texto.ToUpperInvariant() <> Principal Then AbrirCatalogo(S(1).Texto)
                R.Entorno(1, Principal, Viejo)
            Case "BACKUP"
                ' BACKUP DATABASE name TO DISK = file: a copy of the catalog in that file.
                Dim Base As String = Funciones.ATexto(If(S(2).Clase = Clase.Variable, Valor(S(2).Texto, Parametros), S(2).Texto)).Trim()
                Dim Destino As String = Funciones.ATexto(If(S(6).Clase = Clase.Variable, Valor(S(6).Texto, Parametros), S(6).Texto)).Trim()
                Destino = Destino.Replace("\"c, Path.DirectorySeparatorChar)
                File.Delete(Destino)
                Using Comando As SqliteCommand = Conexion.CreateCommand()
                    ' The file written is a SQLite database, not the backup format that SQL
                    ' Server's RESTORE reads.
                    Comando.CommandText = "VACUUM " & Esquema(Base) & " INTO @destino"
                    Comando.Parameters.AddWithValue("@destino", Destino)
                    Comando.ExecuteNonQuery()
                End Using
                R.Terminar(TokenFin, Respuesta.MAS, 0)
            Case "SELECT"
                Dim Columnas As New List(Of Columna)
                Dim Filas As List(Of Object()) = Consultar(S, Parametros, Columnas)
                R.Columnas(Columnas)
                For Each F As Object() In Filas
                    R.Fila(Columnas, F)
                Next
                R.Terminar(TokenFin, Respuesta.MAS Or Respuesta.CUENTA, Filas.Count)
            Case "INSERT", "UPDATE", "DELETE"
                Using Comando As SqliteCommand = Preparar(S, Parametros)
                    R.Terminar(TokenFin, Respuesta.MAS Or Respuesta.CUENTA, Comando.ExecuteNonQuery())
                End Using
            Case Else
                ' Any statement not handled above, such as IF, EXEC or CREATE, which SQL Server
                ' runs, is answered here with error 156.
                Throw New ErrorSql(156, "Incorrect syntax near the keyword '" & S(0).Texto & "'.")
        End Select
    End Sub

    Private Function Valor(ByVal Nombre As String, ByVal Parametros As Dictionary(Of String, Object)) As Object
        If Variables.ContainsKey(Nombre) Then Return Variables(Nombre).Value
        If Parametros.ContainsKey(Nombre) Then Return Parametros(Nombre)
        Throw New ErrorSql(137, "Must declare the scalar variable """ & Nombre & """.")
    End Function

    ' The statement for SQLite, with the variables and parameters it names bound.
    Private Function Preparar(ByVal S As List(Of Token), ByVal Parametros As Dictionary(Of String, Object)) As SqliteCommand
        Dim Comando As SqliteCommand = Conexion.CreateCommand()
        Comando.CommandText = Traductor.ASqlite(S, AddressOf Esquema)
        For Each Nombre As String In S.Where(Function(t) t.Clase = Clase.Variable).Select(Function(t) t.Texto).Distinct()
            If Not Comando.Parameters.Contains(Nombre) Then Comando.Parameters.AddWithValue(Nombre, Valor(Nombre, Parametros))
        Next
        Return Comando
    End Function

    ''' <summary>
    ''' Runs a SELECT and reads all its rows (so that no read stays open on SQLite between requests),
    ''' then fills Columnas with each column's type: the declared one for a column of a table, or
    ''' one that fits the values for an expression.
    ''' </summary>
    Private Function Consultar(ByVal S As List(Of Token), ByVal Parametros As Dictionary(Of String, Object), ByVal Columnas As List(Of Columna)) As List(Of Object())
        Dim Filas As New List(Of Object())
        Dim Declarados As New List(Of String)
        Dim Nombres As New List(Of String)
        Using Comando As SqliteCommand = Preparar(S, Parametros)
            Using Lector As SqliteDataReader = Comando.ExecuteReader()
                For i As Integer = 0 To Lector.FieldCount - 1
                    Nombres.Add(Lector.GetName(i))
                    Dim Tipo As String = ""
                    Try
                        Tipo = Lector.GetDataTypeName(i)
                    Catch ex As Exception
                    End Try
                    Declarados.Add(Tipo)
                Next
                While Lector.Read()
                    ' SET ROWCOUNT limits only the rows a SELECT returns here; in SQL Server it
                    ' also limits the rows that INSERT, UPDATE and DELETE affect.
                    If FilasMaximas > 0 AndAlso Filas.Count >= FilasMaximas Then Exit While
                    Dim Valores(Lector.FieldCount - 1) As Object
                    Lector.GetValues(Valores)
                    Filas.Add(Valores)
                End While
            End Using
        End Using
        If Columnas Is Nothing Then
            If Filas.Count = 0 Then Filas.Add(New Object() {DBNull.Value})
            Return Filas
        End If
        For i As Integer = 0 To Nombres.Count - 1
            Dim C As New Columna With {.Nombre = Nombres(i)}
            Dim Declarado As String = Declarados(i).ToUpperInvariant()
            Dim Tipo As TipoSql = If(Declarado.Contains("_") OrElse Declarado = "INT" OrElse Declarado = "BIGINT" OrElse Declarado = "BIT", New TipoSql(Declarado), Nothing)
            If Tipo IsNot Nothing AndAlso Tipo.Nombre = "DATETIME" Then
                C.Tipo = TipoTds.Fecha
            ElseIf Tipo IsNot Nothing AndAlso Tipo.EsTexto Then
                C.Tipo = TipoTds.Texto
                C.Largo = Tipo.Largo
                C.Relleno = Not Tipo.Nombre.Contains("VAR")
            ElseIf Tipo IsNot Nothing AndAlso Tipo.Nombre = "NUMERIC" Then
                C.Tipo = TipoTds.Numerico
                C.Largo = Tipo.Largo
                C.Escala = Tipo.Escala
            ElseIf Tipo IsNot Nothing AndAlso Tipo.Nombre = "BIT" Then
                C.Tipo = TipoTds.Bit
            ElseIf Tipo IsNot Nothing AndAlso Tipo.Nombre = "BIGINT" Then
                C.Tipo = TipoTds.EnteroLargo
            ElseIf Tipo IsNot Nothing Then
                C.Tipo = TipoTds.Entero
            Else
                C.Tipo = TipoPorValores(Filas, i)
            End If
            ' Values in the column's kind; text longer than a declared length widens the column.
            For Each F As Object() In Filas
                F(i) = ValorTds(C, F(i))
                If C.Tipo = TipoTds.Texto AndAlso TypeOf F(i) Is String Then C.Largo = Math.Max(C.Largo, CStr(F(i)).Length)
            Next
            Columnas.Add(C)
        Next
        Return Filas
    End Function

    ' The type of an expression's column, from its values: whole numbers, numbers, dates or text.
    Private Function TipoPorValores(ByVal Filas As List(Of Object()), ByVal i As Integer) As TipoTds
        Dim Enteros, Reales, Fechas, Textos As Integer
        Dim Grande As Boolean = False
        For Each F As Object() In Filas
            Dim v As Object = F(i)
            If TypeOf v Is Long Then
                Enteros += 1
                If CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue Then Grande = True
            ElseIf TypeOf v Is Double Then
                Reales += 1
            ElseIf EsFechaIso(v) Then
                Fechas += 1
            ElseIf Not Funciones.EsNulo(v) Then
                Textos += 1
            End If
        Next
        If Textos > 0 OrElse (Fechas > 0 AndAlso Enteros + Reales > 0) Then Return TipoTds.Texto
        If Fechas > 0 Then Return TipoTds.Fecha
        If Reales > 0 Then Return TipoTds.Real
        Return If(Grande, TipoTds.EnteroLargo, TipoTds.Entero)
    End Function

    Private Function ValorTds(ByVal C As Columna, ByVal v As Object) As Object
        If Funciones.EsNulo(v) Then Return DBNull.Value
        Select Case C.Tipo
            Case TipoTds.Texto : Return Funciones.ATexto(v)
            Case TipoTds.Fecha : Return Funciones.FechaDe(v)
            Case TipoTds.Numerico : Return CDec(Funciones.Convertir(New TipoSql("NUMERIC(" & C.Largo & "," & C.Escala & ")"), v))
            Case TipoTds.Real : Return CDbl(Funciones.ANumero(v))
            Case TipoTds.Bit : Return CLng(Funciones.ANumero(v)) <> 0
            Case Else : Return CLng(Funciones.Convertir(New TipoSql("BIGINT"), v))
        End Select
    End Function
End Class
