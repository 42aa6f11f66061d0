' Stand-in for SQL Server, written for this project: SQL Server cannot run here. This file reads
' the T-SQL that the project's code sends and rewrites it for SQLite; it knows only that T-SQL
' and is no general translator.

Imports System.Text

Public Enum Clase
    Palabra     ' name or keyword
    Corchete    ' [name] or "name"
    Variable    ' @name, kept in lower case: T-SQL matches names without case
    Cadena      ' 'text' (the value, without quotes)
    Numero
    Simbolo
End Enum

Public Class Token
    Public Clase As Clase
    Public Texto As String

    Public Sub New(ByVal Clase As Clase, ByVal Texto As String)
        Me.Clase = Clase
        Me.Texto = Texto
    End Sub

    ''' <summary>True for the keyword or symbol given, without case.</summary>
    Public Function Es(ByVal Palabra As String) As Boolean
        Return (Clase = Clase.Palabra OrElse Clase = Clase.Simbolo) AndAlso String.Equals(Texto, Palabra, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>A name, bracketed or not.</summary>
    Public ReadOnly Property EsNombre As Boolean
        Get
            Return Clase = Clase.Corchete OrElse (Clase = Clase.Palabra AndAlso Not Traductor.Reservadas.Contains(Texto))
        End Get
    End Property

    Public Overrides Function ToString() As String
        Select Case Clase
            Case Clase.Cadena : Return "'" & Texto.Replace("'", "''") & "'"
            Case Clase.Corchete : Return "[" & Texto & "]"
            Case Else : Return Texto
        End Select
    End Function
End Class

''' <summary>A token, or a parenthesised group of nodes.</summary>
Public Class Nodo
    Public Token As Token
    Public Hijos As List(Of Nodo)

    Public Sub New(ByVal Token As Token)
        Me.Token = Token
    End Sub

    Public Sub New(ByVal Hijos As List(Of Nodo))
        Me.Hijos = Hijos
    End Sub

    Public ReadOnly Property EsGrupo As Boolean
        Get
            Return Hijos IsNot Nothing
        End Get
    End Property

    Public Function Es(ByVal Palabra As String) As Boolean
        Return Token IsNot Nothing AndAlso Token.Es(Palabra)
    End Function
End Class

Public Module Traductor
    ''' <summary>Keywords that end an operand; everything else that is a word may be a name.</summary>
    Public ReadOnly Reservadas As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "THEN", "ELSE", "WHEN", "END", "AS", "SET", "ON", "BY",
        "IN", "BETWEEN", "LIKE", "IS", "VALUES", "INTO", "JOIN", "INNER", "LEFT", "RIGHT", "OUTER", "CROSS",
        "FULL", "HAVING", "ORDER", "GROUP", "DISTINCT", "TOP", "UNION", "ALL", "ASC", "DESC", "INSERT",
        "UPDATE", "DELETE", "DECLARE", "EXISTS", "ESCAPE", "CASE", "NULL"}

    ' Statements begin with these words; the code sends several in one text with no separator.
    Private ReadOnly Inicios As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "DECLARE", "SET", "USE", "BACKUP", "CREATE"}

    ' T-SQL functions that become this stand-in's SQLite functions of another name.
    Private ReadOnly Nombres As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"ISNULL", "ifnull"}, {"GETDATE", "tgetdate"}, {"GETUTCDATE", "tgetutcdate"}, {"LEN", "tlen"},
        {"CHARINDEX", "tcharindex"}, {"SUBSTRING", "tsubstring"}, {"YEAR", "tyear"}, {"MONTH", "tmonth"},
        {"DAY", "tday"}, {"RTRIM", "trtrim"}, {"LTRIM", "tltrim"}}

    ''' <summary>Splits T-SQL text into tokens, leaving out blanks and comments.</summary>
    Public Function Leer(ByVal Texto As String) As List(Of Token)
        Dim Lista As New List(Of Token)
        Dim i As Integer = 0
        Dim n As Integer = Texto.Length
        While i < n
            Dim c As Char = Texto(i)
            Dim Sig As Char = If(i + 1 < n, Texto(i + 1), ChrW(0))
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso Sig = "-"c Then
                While i < n AndAlso Texto(i) <> vbLf : i += 1 : End While
            ElseIf c = "/"c AndAlso Sig = "*"c Then
                ' A block comment left open silently swallows the rest of the text here, while SQL
                ' Server stops the batch with a missing end comment mark error.
                Dim Nivel As Integer = 0
                Do
                    If i + 1 < n AndAlso Texto(i) = "/"c AndAlso Texto(i + 1) = "*"c Then
                        Nivel += 1 : i += 2
                    ElseIf i + 1 < n AndAlso Texto(i) = "*"c AndAlso Texto(i + 1) = "/"c Then
                        Nivel -= 1 : i += 2
                    Else
                        i += 1
                    End If
                Loop While Nivel > 0 AndAlso i < n
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso Sig = "'"c) Then
                If c <> "'"c Then i += 1
                Dim Valor As New StringBuilder
                i += 1
                Do
                    If i >= n Then Throw New ErrorSql(105, "Unclosed quotation mark after the character string '" & Valor.ToString() & "'.")
                    If Texto(i) = "'"c Then
                        If i + 1 < n AndAlso Texto(i + 1) = "'"c Then
                            Valor.Append("'"c) : i += 2
                        Else
                            i += 1 : Exit Do
                        End If
                    Else
                        Valor.Append(Texto(i)) : i += 1
                    End If
                Loop
                Lista.Add(New Token(Clase.Cadena, Valor.ToString()))
            ElseIf c = "["c OrElse c = """"c Then
                ' A double-quoted run is always read as a name here, which SQL Server does only
                ' with QUOTED_IDENTIFIER on; with it off, SQL Server reads it as a string.
                Dim Cierre As Char = If(c = "["c, "]"c, """"c)
                ' The first closing mark ends the name, so a doubled ]] is not read as an escaped
                ' ] the way SQL Server reads it, and a name left open runs to the end of the text
                ' with no error.
                Dim Fin As Integer = Texto.IndexOf(Cierre, i + 1)
                If Fin < 0 Then Fin = n
                Lista.Add(New Token(Clase.Corchete, Texto.Substring(i + 1, Fin - i - 1)))
                i = Fin + 1
            ElseIf c = "@"c Then
                Dim j As Integer = i + 1
                While j < n AndAlso (Char.IsLetterOrDigit(Texto(j)) OrElse Texto(j) = "_"c OrElse Texto(j) = "@"c) : j += 1 : End While
                Lista.Add(New Token(Clase.Variable, Texto.Substring(i, j - i).ToLowerInvariant()))
                i = j
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(Sig)) Then
                Dim j As Integer = i
                While j < n AndAlso (Char.IsDigit(Texto(j)) OrElse Texto(j) = "."c) : j += 1 : End While
                Lista.Add(New Token(Clase.Numero, Texto.Substring(i, j - i)))
                i = j
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim j As Integer = i
                While j < n AndAlso (Char.IsLetterOrDigit(Texto(j)) OrElse Texto(j) = "_"c OrElse Texto(j) = "#"c OrElse Texto(j) = "$"c) : j += 1 : End While
                Lista.Add(New Token(Clase.Palabra, Texto.Substring(i, j - i)))
                i = j
            Else
                Dim Dos As String = c & Sig
                If Dos = "<=" OrElse Dos = ">=" OrElse Dos = "<>" OrElse Dos = "!=" Then
                    Lista.Add(New Token(Clase.Simbolo, Dos)) : i += 2
                Else
                    Lista.Add(New Token(Clase.Simbolo, c.ToString())) : i += 1
                End If
            End If
        End While
        Return Lista
    End Function

    ''' <summary>Cuts a batch into statements: a statement keyword outside parentheses starts the next one.</summary>
    Public Function Dividir(ByVal Tokens As List(Of Token)) As List(Of List(Of Token))
        Dim Lote As New List(Of List(Of Token))
        Dim Actual As New List(Of Token)
        Dim Nivel As Integer = 0
        Dim ConSet As Boolean = False
        For Each T As Token In Tokens
            If T.Es("(") Then Nivel += 1
            If T.Es(")") Then Nivel -= 1
            If Nivel = 0 AndAlso T.Es(";") Then
                If Actual.Count > 0 Then Lote.Add(Actual)
                Actual = New List(Of Token)
                Continue For
            End If
            ' Statements are told apart by these keywords rather than by SQL Server's grammar, so
            ' INSERT INTO t SELECT … is cut here into an INSERT and a separate SELECT, while SQL
            ' Server runs it as one statement; only the UPDATE … SET and UNION SELECT cases below
            ' stay together.
            If Nivel = 0 AndAlso T.Clase = Clase.Palabra AndAlso Inicios.Contains(T.Texto) AndAlso Actual.Count > 0 Then
                Dim Sigue As Boolean = False
                ' UPDATE t SET …: the first SET belongs to the UPDATE.
                If T.Es("SET") AndAlso Actual(0).Es("UPDATE") AndAlso Not ConSet Then Sigue = True
                ' … UNION SELECT …
                If T.Es("SELECT") AndAlso (Actual(Actual.Count - 1).Es("UNION") OrElse Actual(Actual.Count - 1).Es("ALL")) Then Sigue = True
                If Not Sigue Then
                    Lote.Add(Actual)
                    Actual = New List(Of Token)
                    ConSet = False
                End If
            End If
            If T.Es("SET") Then ConSet = True
            Actual.Add(T)
        Next
        If Actual.Count > 0 Then Lote.Add(Actual)
        Return Lote
    End Function

    ''' <summary>Builds the tree of parenthesised groups.</summary>
    Public Function Arbol(ByVal Tokens As List(Of Token)) As List(Of Nodo)
        Dim i As Integer = 0
        Dim Raiz As List(Of Nodo) = Arbol(Tokens, i)
        If i < Tokens.Count Then Throw New ErrorSql(102, "Incorrect syntax near ')'.")
        Return Raiz
    End Function

    Private Function Arbol(ByVal Tokens As List(Of Token), ByRef i As Integer) As List(Of Nodo)
        Dim Lista As New List(Of Nodo)
        While i < Tokens.Count
            Dim T As Token = Tokens(i)
            If T.Es(")") Then Return Lista
            i += 1
            If T.Es("(") Then
                Lista.Add(New Nodo(Arbol(Tokens, i)))
                If i >= Tokens.Count Then Throw New ErrorSql(102, "Incorrect syntax near '('.")
                i += 1
            Else
                Lista.Add(New Nodo(T))
            End If
        End While
        Return Lista
    End Function

    ''' <summary>SQL text of a list of nodes.</summary>
    Public Function Texto(ByVal Nodos As List(Of Nodo)) As String
        Dim Sb As New StringBuilder
        For Each N As Nodo In Nodos
            If Sb.Length > 0 Then Sb.Append(" "c)
            If N.EsGrupo Then
                Sb.Append("(").Append(Texto(N.Hijos)).Append(")")
            Else
                Sb.Append(N.Token.ToString())
            End If
        Next
        Return Sb.ToString()
    End Function

    ''' <summary>T-SQL text of a type such as char(4) or numeric(18,2).</summary>
    Public Function TextoTipo(ByVal Nodos As List(Of Nodo)) As String
        Return Texto(Nodos).Replace(" ", "")
    End Function

    ''' <summary>
    ''' Rewrites one statement for SQLite. Catalogo turns the catalog of a three-part name into the
    ''' SQLite schema name ("main" or an attached catalog).
    ''' </summary>
    Public Function ASqlite(ByVal Tokens As List(Of Token), ByVal Catalogo As Func(Of String, String)) As String
        Dim Lista As List(Of Token) = Nombres3(Tokens, Catalogo)
        Lista = BorrarConJoin(Lista)
        Dim Nodos As List(Of Nodo) = Arbol(Lista)
        Nodos = Funciones(Nodos)
        Nodos = Sumas(Nodos)
        Return Texto(Nodos)
    End Function

    ' TELVEZA.dbo.X becomes TELVEZA.X (an attached catalog) or main.X; dbo.X becomes X.
    Private Function Nombres3(ByVal Tokens As List(Of Token), ByVal Catalogo As Func(Of String, String)) As List(Of Token)
        Dim Lista As New List(Of Token)
        Dim i As Integer = 0
        While i < Tokens.Count
            Dim T As Token = Tokens(i)
            Dim Anterior As Boolean = Lista.Count > 0 AndAlso Lista(Lista.Count - 1).Es(".")
            ' Only the schema dbo is rewritten; a name with another schema reaches SQLite
            ' unchanged, and there the part before the dot names an attached database, not a
            ' schema as in SQL Server.
            If Not Anterior AndAlso T.EsNombre AndAlso i + 4 < Tokens.Count AndAlso Tokens(i + 1).Es(".") AndAlso
               Tokens(i + 2).Texto.Equals("dbo", StringComparison.OrdinalIgnoreCase) AndAlso Tokens(i + 3).Es(".") Then
                Lista.Add(New Token(Clase.Palabra, Catalogo(T.Texto)))
                Lista.Add(Tokens(i + 1))
                i += 4
            ElseIf Not Anterior AndAlso T.Texto.Equals("dbo", StringComparison.OrdinalIgnoreCase) AndAlso i + 2 < Tokens.Count AndAlso Tokens(i + 1).Es(".") Then
                i += 2
            Else
                Lista.Add(T)
                i += 1
            End If
        End While
        Return Lista
    End Function

    ' DELETE T FROM T alias JOIN … WHERE … becomes DELETE FROM T WHERE rowid IN (SELECT alias.rowid FROM …).
    Private Function BorrarConJoin(ByVal Tokens As List(Of Token)) As List(Of Token)
        If Tokens.Count < 4 OrElse Not Tokens(0).Es("DELETE") OrElse Not Tokens(1).EsNombre Then Return Tokens
        Dim Desde As Integer = 2
        While Desde + 1 < Tokens.Count AndAlso Tokens(Desde).Es(".") : Desde += 2 : End While
        If Not Tokens(Desde).Es("FROM") Then Return Tokens
        Dim Tabla As String = Tokens(Desde - 1).Texto
        Dim Apodo As String = Tabla
        For k As Integer = Desde + 1 To Tokens.Count - 2
            If Tokens(k).EsNombre AndAlso Tokens(k).Texto.Equals(Tabla, StringComparison.OrdinalIgnoreCase) AndAlso Not Tokens(k - 1).Es(".") Then
                Dim j As Integer = k + 1
                If Tokens(j).Es("AS") Then j += 1
                If j < Tokens.Count AndAlso Tokens(j).EsNombre Then Apodo = Tokens(j).Texto
                Exit For
            End If
        Next
        Dim Lista As New List(Of Token)
        Lista.Add(Tokens(0))
        Lista.Add(New Token(Clase.Palabra, "FROM"))
        Lista.AddRange(Tokens.GetRange(1, Desde - 1))
        For Each Palabra As String In {"WHERE", "rowid", "IN", "(", "SELECT", Apodo, ".", "rowid"}
            Lista.Add(New Token(If(Palabra = "(" OrElse Palabra = ".", Clase.Simbolo, Clase.Palabra), Palabra))
        Next
        Lista.AddRange(Tokens.GetRange(Desde, Tokens.Count - Desde))
        Lista.Add(New Token(Clase.Simbolo, ")"))
        Return Lista
    End Function

    ''' <summary>Splits the content of a group at its commas.</summary>
    Public Function Partes(ByVal Nodos As List(Of Nodo)) As List(Of List(Of Nodo))
        Dim Lista As New List(Of List(Of Nodo))
        Dim Actual As New List(Of Nodo)
        For Each N As Nodo In Nodos
            If N.Es(",") Then
                Lista.Add(Actual)
                Actual = New List(Of Nodo)
            Else
                Actual.Add(N)
            End If
        Next
        Lista.Add(Actual)
        Return Lista
    End Function

    Private Function Coma() As Nodo
        Return New Nodo(New Token(Clase.Simbolo, ","))
    End Function

    Private Function Llamada(ByVal Nombre As String, ByVal ParamArray Argumentos() As List(Of Nodo)) As List(Of Nodo)
        Dim Dentro As New List(Of Nodo)
        For Each A As List(Of Nodo) In Argumentos
            If Dentro.Count > 0 Then Dentro.Add(Coma())
            Dentro.AddRange(A)
        Next
        Return New List(Of Nodo) From {New Nodo(New Token(Clase.Palabra, Nombre)), New Nodo(Dentro)}
    End Function

    ' ISNULL, GETDATE, LEN, CHARINDEX, SUBSTRING, YEAR/MONTH/DAY, RTRIM/LTRIM, CONVERT, CAST and IIF.
    Private Function Funciones(ByVal Nodos As List(Of Nodo)) As List(Of Nodo)
        Dim Lista As New List(Of Nodo)
        Dim i As Integer = 0
        While i < Nodos.Count
            Dim N As Nodo = Nodos(i)
            If N.EsGrupo Then
                Lista.Add(New Nodo(Funciones(N.Hijos)))
                i += 1
                Continue While
            End If
            Dim Llama As Boolean = N.Token.Clase = Clase.Palabra AndAlso i + 1 < Nodos.Count AndAlso Nodos(i + 1).EsGrupo AndAlso
                                   Not (Lista.Count > 0 AndAlso Lista(Lista.Count - 1).Es("."))
            If Not Llama Then
                Lista.Add(N)
                i += 1
                Continue While
            End If
            Dim Args As List(Of Nodo) = Funciones(Nodos(i + 1).Hijos)
            Dim Nombre As String = N.Token.Texto.ToUpperInvariant()
            If Nombres.ContainsKey(Nombre) Then
                Lista.AddRange(Llamada(Nombres(Nombre), Args))
            ElseIf Nombre = "CONVERT" Then
                Dim P As List(Of List(Of Nodo)) = Partes(Args)
                Dim Tipo As New List(Of Nodo) From {New Nodo(New Token(Clase.Cadena, TextoTipo(P(0))))}
                If P.Count > 2 Then
                    Lista.AddRange(Llamada("tconvert", Tipo, P(1), P(2)))
                Else
                    Lista.AddRange(Llamada("tconvert", Tipo, P(1)))
                End If
            ElseIf Nombre = "CAST" Then
                Dim k As Integer = Args.FindLastIndex(Function(x) x.Es("AS"))
                Dim Tipo As New List(Of Nodo) From {New Nodo(New Token(Clase.Cadena, TextoTipo(Args.GetRange(k + 1, Args.Count - k - 1))))}
                Lista.AddRange(Llamada("tconvert", Tipo, Args.GetRange(0, k)))
            ElseIf Nombre = "IIF" Then
                Dim P As List(Of List(Of Nodo)) = Partes(Args)
                Dim Caso As New List(Of Nodo) From {New Nodo(New Token(Clase.Palabra, "CASE")), New Nodo(New Token(Clase.Palabra, "WHEN"))}
                Caso.AddRange(P(0))
                Caso.Add(New Nodo(New Token(Clase.Palabra, "THEN")))
                Caso.AddRange(P(1))
                Caso.Add(New Nodo(New Token(Clase.Palabra, "ELSE")))
                Caso.AddRange(P(2))
                Caso.Add(New Nodo(New Token(Clase.Palabra, "END")))
                Lista.Add(New Nodo(Caso))
            Else
                Lista.Add(N)
                Lista.Add(New Nodo(Args))
            End If
            i += 2
        End While
        Return Lista
    End Function

    ' `+` is concatenation in T-SQL where an operand is text, which is known only when it runs:
    ' every chain with a binary + becomes tsuma(a, b), which adds or joins as T-SQL does.
    Private Function Sumas(ByVal Nodos As List(Of Nodo)) As List(Of Nodo)
        Dim Lista As New List(Of Nodo)
        Dim i As Integer = 0
        While i < Nodos.Count
            If Not EmpiezaOperando(Nodos, i) Then
                Lista.Add(Recorrer(Nodos(i)))
                i += 1
                Continue While
            End If
            Dim Operandos As New List(Of List(Of Nodo))
            Dim Operadores As New List(Of String)
            Dim Fin As Integer = FinOperando(Nodos, i)
            Operandos.Add(Tramo(Nodos, i, Fin))
            While Fin < Nodos.Count AndAlso Nodos(Fin).Token IsNot Nothing AndAlso Nodos(Fin).Token.Clase = Clase.Simbolo AndAlso
                  "+-*/%".Contains(Nodos(Fin).Token.Texto) AndAlso EmpiezaOperando(Nodos, Fin + 1)
                Operadores.Add(Nodos(Fin).Token.Texto)
                Dim Siguiente As Integer = FinOperando(Nodos, Fin + 1)
                Operandos.Add(Tramo(Nodos, Fin + 1, Siguiente))
                Fin = Siguiente
            End While
            If Operadores.Contains("+") Then
                ' Terms joined by * / % first, then + and - from the left.
                Dim Terminos As New List(Of List(Of Nodo)) From {Operandos(0)}
                Dim Signos As New List(Of String)
                For k As Integer = 0 To Operadores.Count - 1
                    If "*/%".Contains(Operadores(k)) Then
                        Terminos(Terminos.Count - 1).Add(New Nodo(New Token(Clase.Simbolo, Operadores(k))))
                        Terminos(Terminos.Count - 1).AddRange(Operandos(k + 1))
                    Else
                        Signos.Add(Operadores(k))
                        Terminos.Add(Operandos(k + 1))
                    End If
                Next
                Dim Acumulado As List(Of Nodo) = Terminos(0)
                For k As Integer = 0 To Signos.Count - 1
                    If Signos(k) = "+" Then
                        Acumulado = Llamada("tsuma", Acumulado, Terminos(k + 1))
                    Else
                        Acumulado.Add(New Nodo(New Token(Clase.Simbolo, "-")))
                        Acumulado.AddRange(Terminos(k + 1))
                    End If
                Next
                Lista.AddRange(Acumulado)
            Else
                Lista.AddRange(Operandos(0))
                For k As Integer = 0 To Operadores.Count - 1
                    Lista.Add(New Nodo(New Token(Clase.Simbolo, Operadores(k))))
                    Lista.AddRange(Operandos(k + 1))
                Next
            End If
            i = Fin
        End While
        Return Lista
    End Function

    Private Function Recorrer(ByVal N As Nodo) As Nodo
        If N.EsGrupo Then Return New Nodo(Sumas(N.Hijos))
        Return N
    End Function

    Private Function Tramo(ByVal Nodos As List(Of Nodo), ByVal Desde As Integer, ByVal Hasta As Integer) As List(Of Nodo)
        Dim Lista As New List(Of Nodo)
        Dim k As Integer = Desde
        While k < Hasta
            If Nodos(k).Es("CASE") Then
                ' CASE … END: its inside is read the same way.
                Dim Fin As Integer = FinCaso(Nodos, k)
                Lista.Add(Nodos(k))
                Lista.AddRange(Sumas(Nodos.GetRange(k + 1, Fin - k - 1)))
                Lista.Add(Nodos(Fin))
                k = Fin + 1
            Else
                Lista.Add(Recorrer(Nodos(k)))
                k += 1
            End If
        End While
        Return Lista
    End Function

    Private Function EmpiezaOperando(ByVal Nodos As List(Of Nodo), ByVal i As Integer) As Boolean
        If i >= Nodos.Count Then Return False
        Dim N As Nodo = Nodos(i)
        If N.EsGrupo Then Return True
        Select Case N.Token.Clase
            Case Clase.Cadena, Clase.Numero, Clase.Variable, Clase.Corchete : Return True
            Case Clase.Palabra : Return N.Token.EsNombre OrElse N.Es("CASE") OrElse N.Es("NULL")
            Case Else : Return (N.Es("-") OrElse N.Es("+")) AndAlso EmpiezaOperando(Nodos, i + 1) AndAlso Not (i > 0 AndAlso EmpiezaOperando(Nodos, i - 1))
        End Select
    End Function

    Private Function FinOperando(ByVal Nodos As List(Of Nodo), ByVal i As Integer) As Integer
        Dim N As Nodo = Nodos(i)
        If N.Es("-") OrElse N.Es("+") Then Return FinOperando(Nodos, i + 1)
        If N.Es("CASE") Then Return FinCaso(Nodos, i) + 1
        If N.EsGrupo OrElse N.Token.Clase <> Clase.Palabra AndAlso N.Token.Clase <> Clase.Corchete Then Return i + 1
        Dim k As Integer = i + 1
        While k + 1 < Nodos.Count AndAlso Nodos(k).Es(".") AndAlso Not Nodos(k + 1).EsGrupo AndAlso Nodos(k + 1).Token.EsNombre
            k += 2
        End While
        If k < Nodos.Count AndAlso Nodos(k).EsGrupo Then k += 1
        Return k
    End Function

    Private Function FinCaso(ByVal Nodos As List(Of Nodo), ByVal i As Integer) As Integer
        Dim Nivel As Integer = 0
        For k As Integer = i To Nodos.Count - 1
            If Nodos(k).Es("CASE") Then Nivel += 1
            If Nodos(k).Es("END") Then
                Nivel -= 1
                If Nivel = 0 Then Return k
            End If
        Next
        Throw New ErrorSql(156, "Incorrect syntax near the keyword 'CASE'.")
    End Function
End Module
