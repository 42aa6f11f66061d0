' Stand-in for SQL Server, written for this project: SQL Server cannot run here. This file holds
' SQL Server's rules that the project's code relies on, as SQLite functions and collations: the
' T-SQL functions it calls, conversions between text, numbers and dates (dates day first, as a
' Spanish login reads them), and comparisons of text that ignore case and trailing blanks.

Imports System.Globalization
Imports Microsoft.Data.Sqlite

''' <summary>A T-SQL error: its number and message reach the client as an ERROR token.</summary>
Public Class ErrorSql
    Inherits Exception
    Public Numero As Integer

    Public Sub New(ByVal Numero As Integer, ByVal Mensaje As String)
        MyBase.New(Mensaje)
        Me.Numero = Numero
    End Sub
End Class

''' <summary>A T-SQL type such as char(10), numeric(18,2) or datetime.</summary>
Public Class TipoSql
    Public Nombre As String
    Public Largo As Integer      ' char/varchar length, or numeric precision
    Public Escala As Integer

    ''' <summary>Reads "numeric(18,2)", "char(4)" or this stand-in's SQLite names "NUMERIC_18_2", "CHAR_10".</summary>
    Public Sub New(ByVal Texto As String)
        Dim Partes() As String = Texto.ToUpperInvariant().Replace(")", "").Split({"("c, ","c, "_"c}, StringSplitOptions.RemoveEmptyEntries)
        Nombre = If(Partes.Length > 0, Partes(0).Trim(), "")
        If Partes.Length > 1 Then Integer.TryParse(Partes(1), Largo)
        If Partes.Length > 2 Then Integer.TryParse(Partes(2), Escala)
        If Nombre = "INTEGER" Then Nombre = "INT"
        If Nombre = "DECIMAL" Then Nombre = "NUMERIC"
        If Nombre = "NUMERIC" AndAlso Largo = 0 Then Largo = 18
    End Sub

    Public ReadOnly Property EsTexto As Boolean
        Get
            Return Nombre.EndsWith("CHAR")
        End Get
    End Property

    Public ReadOnly Property EsEntero As Boolean
        Get
            Return Nombre = "INT" OrElse Nombre = "BIGINT" OrElse Nombre = "SMALLINT" OrElse Nombre = "TINYINT" OrElse Nombre = "BIT"
        End Get
    End Property

    ''' <summary>The column type this stand-in gives SQLite, so that the declared type comes back whole.</summary>
    Public Function EnSqlite() As String
        If Nombre = "DATETIME" Then Return "DATETIME_TEXT COLLATE FECHA"
        Dim Texto As String = Nombre
        If Largo > 0 Then Texto &= "_" & Largo
        If Nombre = "NUMERIC" Then Texto &= "_" & Escala
        If EsTexto Then Texto &= " COLLATE TSQL"
        Return Texto
    End Function
End Class

Public Module Funciones
    Private ReadOnly Invariante As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly Base1900 As New Date(1900, 1, 1)
    Public Const FormatoIso As String = "yyyy-MM-dd HH:mm:ss.fff"

    ''' <summary>Gives a SQLite connection this stand-in's functions and collations.</summary>
    Public Sub Registrar(ByVal Conexion As SqliteConnection)
        Conexion.CreateCollation("TSQL", Function(a As String, b As String) CompararTexto(a, b))
        Conexion.CreateCollation("FECHA", Function(a As String, b As String) CompararFechas(a, b))
        Conexion.CreateFunction("tgetdate", Function() Now.ToString(FormatoIso, Invariante))
        Conexion.CreateFunction("tgetutcdate", Function() Date.UtcNow.ToString(FormatoIso, Invariante))
        Conexion.CreateFunction("tlen", Function(x As Object) If(EsNulo(x), Nothing, CObj(CLng(ATexto(x).TrimEnd(" "c).Length))))
        Conexion.CreateFunction("tcharindex", Function(a As Object, b As Object) If(EsNulo(a) OrElse EsNulo(b), Nothing,
                                    CObj(CLng(ATexto(b).IndexOf(ATexto(a), StringComparison.OrdinalIgnoreCase) + 1))))
        Conexion.CreateFunction("tsubstring", Function(x As Object, d As Object, l As Object) Subcadena(x, d, l))
        Conexion.CreateFunction("tyear", Function(x As Object) Parte(x, "y"))
        Conexion.CreateFunction("tmonth", Function(x As Object) Parte(x, "m"))
        Conexion.CreateFunction("tday", Function(x As Object) Parte(x, "d"))
        Conexion.CreateFunction("trtrim", Function(x As Object) If(EsNulo(x), Nothing, CObj(ATexto(x).TrimEnd(" "c))))
        Conexion.CreateFunction("tltrim", Function(x As Object) If(EsNulo(x), Nothing, CObj(ATexto(x).TrimStart(" "c))))
        Conexion.CreateFunction("tsuma", Function(a As Object, b As Object) Sumar(a, b))
        Conexion.CreateFunction("tconvert", Function(Args() As Object) Convertir(New TipoSql(CStr(Args(0))), Args(1), If(Args.Length > 2, Args(2), Nothing)))
        Conexion.CreateFunction("tguardar", Function(t As String, x As Object) Guardar(New TipoSql(t), x))
    End Sub

    Public Function EsNulo(ByVal x As Object) As Boolean
        Return x Is Nothing OrElse TypeOf x Is DBNull
    End Function

    ''' <summary>Text comparison of SQL Server's case-insensitive collations: case and trailing blanks do not count.</summary>
    Public Function CompararTexto(ByVal a As String, ByVal b As String) As Integer
        Return String.Compare(a.TrimEnd(" "c), b.TrimEnd(" "c), Invariante, CompareOptions.IgnoreCase)
    End Function

    Private Function CompararFechas(ByVal a As String, ByVal b As String) As Integer
        Dim Fa, Fb As Date
        If LeerFecha(a, Fa) AndAlso LeerFecha(b, Fb) Then Return Fa.CompareTo(Fb)
        Return CompararTexto(a, b)
    End Function

    ''' <summary>True for text in the form this stand-in stores dates in.</summary>
    Public Function EsFechaIso(ByVal x As Object) As Boolean
        Dim s As String = TryCast(x, String)
        Return s IsNot Nothing AndAlso s.Length = 23 AndAlso s(4) = "-"c AndAlso s(7) = "-"c AndAlso s(10) = " "c AndAlso s(13) = ":"c AndAlso s(19) = "."c
    End Function

    ''' <summary>
    ''' Reads a date as SQL Server does under a day-first login language: d/M/yyyy[ H:mm[:ss]]
    ''' (with "a. m."/"p. m." or AM/PM), yyyy-MM-dd[ HH:mm:ss.fff], yyyyMMdd and 'Mon dd yyyy
    ''' hh:miAM' (what a date turned into char gives). Blank text is 1 Jan 1900.
    ''' </summary>
    Public Function LeerFecha(ByVal Texto As String, ByRef Fecha As Date) As Boolean
        Dim s As String = Texto.Trim().ToLowerInvariant()
        If s = "" Then
            Fecha = Base1900
            Return True
        End If
        If s.Length >= 10 AndAlso s(4) = "-"c AndAlso Date.TryParseExact(s.Replace("t", " "), {"yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm"}, Invariante, DateTimeStyles.None, Fecha) Then Return True
        ' a. m. / p. m. (how es-PY writes them), a.m., am, pm
        Dim Tarde As Integer = 0
        Dim Compacto As String = s.Replace(".", "").Replace(" ", "")
        If Compacto.EndsWith("pm") OrElse Compacto.EndsWith("am") Then
            Tarde = If(Compacto.EndsWith("pm"), 2, 1)
            Dim k As Integer = s.LastIndexOfAny("ap".ToCharArray())
            s = s.Substring(0, k).Trim()
        End If
        Dim Partes() As String = s.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If Partes.Length = 0 Then Return False
        Dim Dia, Mes, Anio As Integer
        Dim Meses As String = "jan feb mar apr may jun jul aug sep oct nov dec"
        Dim iHora As Integer = 1
        If Partes(0).Length = 3 AndAlso Meses.Contains(Partes(0)) AndAlso Partes.Length >= 3 Then
            Mes = Meses.IndexOf(Partes(0)) \ 4 + 1
            If Not Integer.TryParse(Partes(1), Dia) OrElse Not Integer.TryParse(Partes(2), Anio) Then Return False
            iHora = 3
        ElseIf Partes(0).Length = 8 AndAlso Partes(0).All(AddressOf Char.IsDigit) Then
            ' yyyymmdd, which SQL Server reads the same in every language
            Anio = CInt(Partes(0).Substring(0, 4))
            Mes = CInt(Partes(0).Substring(4, 2))
            Dia = CInt(Partes(0).Substring(6, 2))
        Else
            Dim F() As String = Partes(0).Split("/"c, "-"c, "."c)
            If F.Length <> 3 OrElse Not Integer.TryParse(F(0), Dia) OrElse Not Integer.TryParse(F(1), Mes) OrElse Not Integer.TryParse(F(2), Anio) Then Return False
            If F(2).Length <= 2 Then Anio += If(Anio < 50, 2000, 1900)
        End If
        Dim Hora, Minuto As Integer
        Dim Segundo As Double
        If Partes.Length > iHora Then
            Dim H() As String = Partes(iHora).Split(":"c)
            If Not Integer.TryParse(H(0), Hora) Then Return False
            If H.Length > 1 AndAlso Not Integer.TryParse(H(1), Minuto) Then Return False
            If H.Length > 2 AndAlso Not Double.TryParse(H(2), NumberStyles.Float, Invariante, Segundo) Then Return False
        End If
        If Tarde = 2 AndAlso Hora < 12 Then Hora += 12
        If Tarde = 1 AndAlso Hora = 12 Then Hora = 0
        If Mes < 1 OrElse Mes > 12 OrElse Dia < 1 OrElse Anio < 1753 OrElse Anio > 9999 OrElse Dia > Date.DaysInMonth(Anio, Mes) OrElse Hora > 23 OrElse Minuto > 59 OrElse Segundo >= 60 Then Return False
        Fecha = New Date(Anio, Mes, Dia, Hora, Minuto, 0).AddMilliseconds(Math.Round(Segundo * 1000))
        Return True
    End Function

    Public Function FechaDe(ByVal x As Object) As Date
        Dim Fecha As Date
        If Not LeerFecha(If(TypeOf x Is String, CStr(x), ATexto(x)), Fecha) Then Throw New ErrorSql(241, "Conversion failed when converting date and/or time from character string.")
        Return Fecha
    End Function

    ''' <summary>Text of a value; a stored date as SQL Server writes it by default ('Mon dd yyyy hh:miAM').</summary>
    Public Function ATexto(ByVal x As Object, Optional ByVal Estilo As Integer = 0) As String
        If TypeOf x Is Double Then Return CDbl(x).ToString("0.############", Invariante)
        If TypeOf x Is Long Then Return CLng(x).ToString(Invariante)
        If TypeOf x Is Byte() Then Return Convert.ToBase64String(CType(x, Byte()))
        Dim s As String = CStr(x)
        If Not EsFechaIso(s) Then Return s
        Dim F As Date = Date.ParseExact(s, FormatoIso, Invariante)
        Select Case Estilo
            Case 103 : Return F.ToString("dd/MM/yyyy", Invariante)
            Case 108 : Return F.ToString("HH:mm:ss", Invariante)
            Case 120 : Return F.ToString("yyyy-MM-dd HH:mm:ss", Invariante)
            Case Else : Return F.ToString("MMM", Invariante) & " " & F.Day.ToString().PadLeft(2) & " " & F.Year & " " &
                               F.ToString("%h", Invariante).PadLeft(2) & F.ToString(":mm", Invariante) & F.ToString("tt", Invariante)
        End Select
    End Function

    ''' <summary>A number from a value, as T-SQL converts text to a number; Nothing when the text is no number.</summary>
    Public Function ANumero(ByVal x As Object) As Object
        If TypeOf x Is Long OrElse TypeOf x Is Double Then Return x
        Dim s As String = ATexto(x).Trim()
        Dim Entero As Long
        If Long.TryParse(s, NumberStyles.AllowLeadingSign, Invariante, Entero) Then Return Entero
        Dim Real As Double
        If s <> "" AndAlso Double.TryParse(s, NumberStyles.Float, Invariante, Real) Then Return Real
        Return Nothing
    End Function

    ''' <summary>CONVERT and CAST: a value in the T-SQL type given.</summary>
    Public Function Convertir(ByVal Tipo As TipoSql, ByVal x As Object, Optional ByVal Estilo As Object = Nothing) As Object
        If EsNulo(x) Then Return Nothing
        If Tipo.EsTexto Then
            Dim s As String = ATexto(x, If(EsNulo(Estilo), 0, CInt(Estilo)))
            Dim Largo As Integer = If(Tipo.Largo > 0, Tipo.Largo, 30)
            If s.Length > Largo Then s = s.Substring(0, Largo)
            If Not Tipo.Nombre.StartsWith("VAR") AndAlso Not Tipo.Nombre.StartsWith("NVAR") Then s = s.PadRight(Largo)
            Return s
        End If
        If Tipo.Nombre = "DATETIME" Then Return FechaDe(x).ToString(FormatoIso, Invariante)
        If Tipo.EsEntero AndAlso ATexto(x).Trim() = "" Then Return 0L
        Dim n As Object = ANumero(x)
        If n Is Nothing Then
            If Tipo.EsEntero Then Throw New ErrorSql(245, "Conversion failed when converting the varchar value '" & ATexto(x) & "' to data type int.")
            Throw New ErrorSql(8114, "Error converting data type varchar to numeric.")
        End If
        If Tipo.EsEntero Then Return CLng(Math.Truncate(CDbl(n)))
        If Tipo.Nombre = "NUMERIC" Then
            Dim Redondo As Double = Math.Round(CDbl(n), Tipo.Escala, MidpointRounding.AwayFromZero)
            If Tipo.Escala = 0 Then Return CLng(Redondo)
            Return Redondo
        End If
        Return CDbl(n)
    End Function

    ''' <summary>What a typed column keeps (the triggers of each table call it): text that fits, numbers, dates.</summary>
    Private Function Guardar(ByVal Tipo As TipoSql, ByVal x As Object) As Object
        If EsNulo(x) Then Return Nothing
        If Tipo.EsTexto Then
            If Tipo.Largo > 0 AndAlso ATexto(x).TrimEnd(" "c).Length > Tipo.Largo Then Throw New ErrorSql(8152, "String or binary data would be truncated.")
            Return x
        End If
        If Tipo.Nombre = "NUMERIC" AndAlso Not TypeOf x Is String Then Return x
        Return Convertir(Tipo, x)
    End Function

    ' T-SQL +: text and text join, otherwise the text becomes a number; NULL gives NULL.
    Private Function Sumar(ByVal a As Object, ByVal b As Object) As Object
        If EsNulo(a) OrElse EsNulo(b) Then Return Nothing
        If TypeOf a Is String AndAlso TypeOf b Is String Then Return CStr(a) & CStr(b)
        Dim x As Object = ANumero(a)
        Dim y As Object = ANumero(b)
        If x Is Nothing OrElse y Is Nothing Then Throw New ErrorSql(245, "Conversion failed when converting the varchar value '" & ATexto(If(x Is Nothing, a, b)) & "' to data type int.")
        If TypeOf x Is Long AndAlso TypeOf y Is Long Then Return CLng(x) + CLng(y)
        Return CDbl(x) + CDbl(y)
    End Function

    ' T-SQL SUBSTRING: positions before 1 count, so SUBSTRING(x, 0, n) gives n - 1 characters.
    Private Function Subcadena(ByVal x As Object, ByVal Desde As Object, ByVal Largo As Object) As Object
        If EsNulo(x) OrElse EsNulo(Desde) OrElse EsNulo(Largo) Then Return Nothing
        Dim s As String = ATexto(x)
        Dim Inicio As Long = CLng(ANumero(Desde))
        Dim Fin As Long = Inicio + CLng(ANumero(Largo))
        If CLng(ANumero(Largo)) < 0 Then Throw New ErrorSql(537, "Invalid length parameter passed to the LEFT or SUBSTRING function.")
        Inicio = Math.Max(Inicio, 1)
        Fin = Math.Min(Fin, s.Length + 1)
        If Fin <= Inicio Then Return ""
        Return s.Substring(CInt(Inicio - 1), CInt(Fin - Inicio))
    End Function

    Private Function Parte(ByVal x As Object, ByVal Cual As String) As Object
        If EsNulo(x) Then Return Nothing
        Dim F As Date = FechaDe(x)
        Return CLng(If(Cual = "y", F.Year, If(Cual = "m", F.Month, F.Day)))
    End Function
End Module
