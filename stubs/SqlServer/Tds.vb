' Stand-in for SQL Server, written for this project: SQL Server cannot run here. This file speaks
' the part of TDS 7.4 that the client (Mono's System.Data.SqlClient) uses: packets, and the tokens
' of a server's answer (ENVCHANGE, LOGINACK, COLMETADATA, ROW, DONE, ERROR).

Imports System.IO
Imports System.Text

''' <summary>TDS packets over the client's socket.</summary>
Public Class Canal
    Private ReadOnly Red As Stream
    Public TamanoPaquete As Integer = 4096
    Public Estado As Byte    ' status of the first packet of the last message read

    Public Sub New(ByVal Red As Stream)
        Me.Red = Red
    End Sub

    ''' <summary>Reads one whole message (its packets up to the one marked last); Nothing when the client has gone.</summary>
    Public Function Leer(ByRef Tipo As Byte) As Byte()
        Dim Mensaje As New MemoryStream
        Dim Primero As Boolean = True
        Do
            Dim Cabecera(7) As Byte
            If Not LeerTodo(Cabecera, 8) Then Return Nothing
            Dim Largo As Integer = Cabecera(2) * 256 + Cabecera(3) - 8
            Dim Cuerpo(Math.Max(Largo, 0) - 1) As Byte
            If Not LeerTodo(Cuerpo, Cuerpo.Length) Then Return Nothing
            Mensaje.Write(Cuerpo, 0, Cuerpo.Length)
            If Primero Then
                Tipo = Cabecera(0)
                Estado = Cabecera(1)
                Primero = False
            End If
            If (Cabecera(1) And 1) = 1 Then Return Mensaje.ToArray()
        Loop
    End Function

    Private Function LeerTodo(ByVal Buffer() As Byte, ByVal Cuanto As Integer) As Boolean
        Dim Leidos As Integer = 0
        While Leidos < Cuanto
            Dim n As Integer = Red.Read(Buffer, Leidos, Cuanto - Leidos)
            If n <= 0 Then Return False
            Leidos += n
        End While
        Return True
    End Function

    ''' <summary>Sends a message, cut into packets of the size agreed at login.</summary>
    Public Sub Enviar(ByVal Tipo As Byte, ByVal Datos() As Byte)
        Dim Maximo As Integer = TamanoPaquete - 8
        Dim Desde As Integer = 0
        Dim Numero As Byte = 1
        Do
            Dim Parte As Integer = Math.Min(Maximo, Datos.Length - Desde)
            Dim Ultimo As Boolean = Desde + Parte >= Datos.Length
            Dim Paquete(Parte + 7) As Byte
            Paquete(0) = Tipo
            Paquete(1) = If(Ultimo, CByte(1), CByte(0))
            Paquete(2) = CByte((Parte + 8) >> 8)
            Paquete(3) = CByte((Parte + 8) And &HFF)
            ' Bytes 4 and 5 of every packet sent here, the SPID, are left at zero, while SQL
            ' Server puts the session's SPID there.
            Paquete(6) = Numero
            Buffer.BlockCopy(Datos, Desde, Paquete, 8, Parte)
            Red.Write(Paquete, 0, Paquete.Length)
            Desde += Parte
            Numero = CByte((Numero + 1) And &HFF)
            If Ultimo Then Exit Do
        Loop
        Red.Flush()
    End Sub
End Class

''' <summary>Kind of a result column on the wire.</summary>
Public Enum TipoTds
    Entero      ' INTN 4
    EnteroLargo ' INTN 8
    Numerico    ' DECIMALN(p,s)
    Real        ' FLTN 8
    Texto       ' NVARCHAR(n)
    Fecha       ' DATETIMN 8
    Bit         ' BITN
End Enum

Public Class Columna
    Public Nombre As String
    Public Tipo As TipoTds
    Public Largo As Integer = 1   ' text: characters; numeric: precision
    Public Escala As Integer
    Public Relleno As Boolean     ' CHAR(n): padded with blanks to n
End Class

''' <summary>The tokens of one answer, written little-endian as TDS wants them.</summary>
Public Class Respuesta
    Private ReadOnly Memoria As New MemoryStream
    Private ReadOnly Escritor As New BinaryWriter(Memoria, Encoding.Unicode)
    Private UltimoDone As Long = -1
    ' SQL_Latin1_General_CP1_CI_AS
    Public Shared ReadOnly Intercalacion() As Byte = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly Base1900 As New Date(1900, 1, 1)

    Public Const DONE As Byte = &HFD
    Public Const DONEPROC As Byte = &HFE
    Public Const DONEINPROC As Byte = &HFF
    Public Const MAS As Short = &H1
    Public Const ERRONEO As Short = &H2
    Public Const CUENTA As Short = &H10

    Public Function Bytes() As Byte()
        Escritor.Flush()
        Return Memoria.ToArray()
    End Function

    Private Sub BVarchar(ByVal s As String)
        Escritor.Write(CByte(s.Length))
        Escritor.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>ENVCHANGE with text values (1 database, 2 language, 4 packet size).</summary>
    Public Sub Entorno(ByVal Tipo As Byte, ByVal Nuevo As String, ByVal Viejo As String)
        Escritor.Write(CByte(&HE3))
        Escritor.Write(CShort(3 + 2 * (Nuevo.Length + Viejo.Length)))
        Escritor.Write(Tipo)
        BVarchar(Nuevo)
        BVarchar(Viejo)
    End Sub

    ''' <summary>ENVCHANGE with binary values (7 collation, 8/9/10 transaction, 18 reset).</summary>
    Public Sub Entorno(ByVal Tipo As Byte, ByVal Nuevo() As Byte, ByVal Viejo() As Byte)
        Escritor.Write(CByte(&HE3))
        Escritor.Write(CShort(3 + Nuevo.Length + Viejo.Length))
        Escritor.Write(Tipo)
        Escritor.Write(CByte(Nuevo.Length))
        Escritor.Write(Nuevo)
        Escritor.Write(CByte(Viejo.Length))
        Escritor.Write(Viejo)
    End Sub

    Public Sub AceptarLogin()
        Dim Nombre As String = "SqlServer"
        Escritor.Write(CByte(&HAD))
        Escritor.Write(CShort(1 + 4 + 1 + 2 * Nombre.Length + 4))
        Escritor.Write(CByte(1))
        ' The program name (SqlServer) and the version bytes 11,0,0,0 are fixed in this stub,
        ' while SQL Server reports its own product name and build.
        Escritor.Write(New Byte() {&H74, 0, 0, 4})   ' TDS 7.4
        BVarchar(Nombre)
        Escritor.Write(New Byte() {11, 0, 0, 0})
    End Sub

    Public Sub Terminar(ByVal Token As Byte, ByVal Estado As Short, ByVal Filas As Long)
        Escritor.Flush()
        UltimoDone = Memoria.Position
        Escritor.Write(Token)
        Escritor.Write(Estado)
        Escritor.Write(CShort(0))
        Escritor.Write(Filas)
    End Sub

    ''' <summary>Ends a batch: its last DONE loses the "more" bit, or a final DONE is added.</summary>
    Public Sub Cerrar()
        Escritor.Flush()
        If UltimoDone >= 0 AndAlso UltimoDone = Memoria.Length - 13 AndAlso Memoria.GetBuffer()(CInt(UltimoDone)) = DONE Then
            Memoria.GetBuffer()(CInt(UltimoDone) + 1) = CByte(Memoria.GetBuffer()(CInt(UltimoDone) + 1) And Not MAS)
        Else
            Terminar(DONE, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' The status written is always 0 here, while SQL Server sends the value the procedure
    ''' returned.
    ''' </summary>
    Public Sub EstadoRetorno()
        Escritor.Write(CByte(&H79))
        Escritor.Write(0)
    End Sub

    Public Sub Errar(ByVal Numero As Integer, ByVal Mensaje As String)
        If Mensaje.Length > 2000 Then Mensaje = Mensaje.Substring(0, 2000)
        Dim Servidor As String = "SqlServer"
        Escritor.Write(CByte(&HAA))
        Escritor.Write(CShort(4 + 1 + 1 + 2 + 2 * Mensaje.Length + 1 + 2 * Servidor.Length + 1 + 4))
        Escritor.Write(Numero)
        ' This stub fixes state 1, severity 16, an empty procedure name and line number 1 for
        ' every error, while SQL Server sends the real state, severity, procedure and batch line.
        Escritor.Write(CByte(1))
        Escritor.Write(CByte(16))
        Escritor.Write(CShort(Mensaje.Length))
        Escritor.Write(Encoding.Unicode.GetBytes(Mensaje))
        BVarchar(Servidor)
        BVarchar("")
        Escritor.Write(1)
    End Sub

    Public Sub Columnas(ByVal Lista As List(Of Columna))
        Escritor.Write(CByte(&H81))
        Escritor.Write(CShort(Lista.Count))
        For Each C As Columna In Lista
            Escritor.Write(0)            ' user type
            ' Every column is declared nullable, with user type 0, in this stub, while SQL Server
            ' sets these flags from the column's real nullability.
            Escritor.Write(CShort(1))    ' nullable
            Select Case C.Tipo
                Case TipoTds.Entero : Escritor.Write(New Byte() {&H26, 4})
                Case TipoTds.EnteroLargo : Escritor.Write(New Byte() {&H26, 8})
                ' DECIMALN always gets a length of 17 bytes here, in the metadata and in each row,
                ' whatever the precision; SQL Server uses 5, 9, 13 or 17 bytes according to the
                ' precision.
                Case TipoTds.Numerico : Escritor.Write(New Byte() {&H6A, 17, CByte(C.Largo), CByte(C.Escala)})
                Case TipoTds.Real : Escritor.Write(New Byte() {&H6D, 8})
                Case TipoTds.Fecha : Escritor.Write(New Byte() {&H6F, 8})
                Case TipoTds.Bit : Escritor.Write(New Byte() {&H68, 1})
                Case TipoTds.Texto
                    Escritor.Write(CByte(&HE7))
                    Escritor.Write(CShort(Math.Min(Math.Max(C.Largo, 1), 4000) * 2))
                    ' Every text column carries this one fixed collation, while SQL Server sends
                    ' the column's own collation.
                    Escritor.Write(Intercalacion)
            End Select
            BVarchar(If(C.Nombre, ""))
        Next
    End Sub

    ''' <summary>One ROW; the values are already of the column's kind (Long, Decimal, Double, String, Date, Boolean) or DBNull.</summary>
    Public Sub Fila(ByVal Lista As List(Of Columna), ByVal Valores() As Object)
        Escritor.Write(CByte(&HD1))
        For i As Integer = 0 To Lista.Count - 1
            Dim v As Object = Valores(i)
            Dim Nulo As Boolean = v Is Nothing OrElse TypeOf v Is DBNull
            Select Case Lista(i).Tipo
                Case TipoTds.Entero
                    If Nulo Then Escritor.Write(CByte(0)) Else Escritor.Write(CByte(4)) : Escritor.Write(CInt(v))
                Case TipoTds.EnteroLargo
                    If Nulo Then Escritor.Write(CByte(0)) Else Escritor.Write(CByte(8)) : Escritor.Write(CLng(v))
                Case TipoTds.Real
                    If Nulo Then Escritor.Write(CByte(0)) Else Escritor.Write(CByte(8)) : Escritor.Write(CDbl(v))
                Case TipoTds.Bit
                    If Nulo Then Escritor.Write(CByte(0)) Else Escritor.Write(CByte(1)) : Escritor.Write(CByte(If(CBool(v), 1, 0)))
                Case TipoTds.Numerico
                    If Nulo Then
                        Escritor.Write(CByte(0))
                    Else
                        Dim d As Decimal = Math.Round(CDec(v), Lista(i).Escala, MidpointRounding.AwayFromZero)
                        Dim Entero As Decimal = Decimal.Truncate(Math.Abs(d) * CDec(Math.Pow(10, Lista(i).Escala)))
                        Dim Bits() As Integer = Decimal.GetBits(Entero)
                        Escritor.Write(CByte(17))
                        Escritor.Write(CByte(If(d < 0, 0, 1)))
                        Escritor.Write(Bits(0)) : Escritor.Write(Bits(1)) : Escritor.Write(Bits(2)) : Escritor.Write(0)
                    End If
                Case TipoTds.Fecha
                    If Nulo Then
                        Escritor.Write(CByte(0))
                    Else
                        Dim f As Date = CDate(v)
                        Dim Tics As Long = CLng(Math.Round(f.TimeOfDay.TotalMilliseconds * 0.3))
                        Escritor.Write(CByte(8))
                        Escritor.Write(CInt((f.Date - Base1900).TotalDays))
                        Escritor.Write(CInt(Tics))
                    End If
                Case TipoTds.Texto
                    If Nulo Then
                        Escritor.Write(CShort(-1))
                    Else
                        Dim s As String = CStr(v)
                        If Lista(i).Relleno Then s = s.PadRight(Lista(i).Largo)
                        Escritor.Write(CShort(2 * s.Length))
                        Escritor.Write(Encoding.Unicode.GetBytes(s))
                    End If
            End Select
        Next
    End Sub
End Class

''' <summary>Reads the little-endian fields of a client's message.</summary>
Public Class Lector
    Public ReadOnly Datos() As Byte
    Public Pos As Integer

    Public Sub New(ByVal Datos() As Byte)
        Me.Datos = Datos
    End Sub

    Public ReadOnly Property Fin As Boolean
        Get
            Return Pos >= Datos.Length
        End Get
    End Property

    Public Function Byte1() As Byte
        Pos += 1
        Return Datos(Pos - 1)
    End Function

    Public Function Corto() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Datos, Pos - 2)
    End Function

    Public Function Entero() As Integer
        Pos += 4
        Return BitConverter.ToInt32(Datos, Pos - 4)
    End Function

    Public Function Largo() As Long
        Pos += 8
        Return BitConverter.ToInt64(Datos, Pos - 8)
    End Function

    Public Function Unicode(ByVal Caracteres As Integer) As String
        Pos += 2 * Caracteres
        Return Encoding.Unicode.GetString(Datos, Pos - 2 * Caracteres, 2 * Caracteres)
    End Function

    ''' <summary>Skips ALL_HEADERS (the transaction descriptor there is the session's own).</summary>
    Public Sub SaltarCabeceras()
        Dim Total As Integer = BitConverter.ToInt32(Datos, Pos)
        Pos += Total
    End Sub
End Class
