' Stand-in for SQL Server, written for this project: SQL Server cannot run here. This file keeps
' the catalogs (databases): each one is a SQLite file in the data folder, made from the project's
' T-SQL schema file of the same name (BaseDatos/NAME.sql) the first time it is named.

Imports System.IO
Imports Microsoft.Data.Sqlite

Public Class Catalogos
    Private ReadOnly Datos As String
    Private ReadOnly Esquemas As String
    Private ReadOnly Cerrojo As New Object

    Public Sub New(ByVal Datos As String, ByVal Esquemas As String)
        Me.Datos = Datos
        Me.Esquemas = Esquemas
        Directory.CreateDirectory(Datos)
    End Sub

    ''' <summary>The SQLite file of a catalog, made from its schema file when it does not exist yet.</summary>
    Public Function Archivo(ByVal Nombre As String) As String
        Nombre = Nombre.Trim().ToUpperInvariant()
        Dim Ruta As String = Path.Combine(Datos, Nombre & ".db")
        SyncLock Cerrojo
            If File.Exists(Ruta) Then Return Ruta
            Dim Esquema As String = Path.Combine(Esquemas, Nombre & ".sql")
            If Nombre = "" OrElse Nombre.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 OrElse Not File.Exists(Esquema) Then
                Throw New ErrorSql(911, "Database '" & Nombre & "' does not exist. Make sure that the name is entered correctly.")
            End If
            Dim Nuevo As String = Ruta & ".nuevo"
            File.Delete(Nuevo)
            Using Conexion As SqliteConnection = Abrir(Nuevo)
                Ejecutar(Conexion, "PRAGMA journal_mode=WAL")
                For Each Sentencia As List(Of Token) In Traductor.Dividir(Traductor.Leer(File.ReadAllText(Esquema)))
                    If Sentencia(0).Es("CREATE") Then
                        CrearTabla(Conexion, Sentencia)
                    Else
                        Ejecutar(Conexion, Traductor.ASqlite(Sentencia, Function(c) "main"))
                    End If
                Next
            End Using
            File.Move(Nuevo, Ruta)
            Return Ruta
        End SyncLock
    End Function

    ''' <summary>A connection to a SQLite file, with this stand-in's functions and collations, that
    ''' honours the relations the schema declares (REFERENCES … ON DELETE CASCADE).</summary>
    Public Shared Function Abrir(ByVal Ruta As String) As SqliteConnection
        Dim Cadena As New SqliteConnectionStringBuilder With {.DataSource = Ruta, .Pooling = False, .DefaultTimeout = 60, .ForeignKeys = True}
        Dim Conexion As New SqliteConnection(Cadena.ToString())
        Conexion.Open()
        Funciones.Registrar(Conexion)
        Return Conexion
    End Function

    Public Shared Sub Ejecutar(ByVal Conexion As SqliteConnection, ByVal Sql As String)
        Using Comando As SqliteCommand = Conexion.CreateCommand()
            Comando.CommandText = Sql
            Comando.ExecuteNonQuery()
        End Using
    End Sub

    ' CREATE TABLE of the T-SQL schema, for SQLite: the declared types kept whole in the column type
    ' (NUMERIC_18_2, CHAR_10), text compared as SQL Server does, IDENTITY as INTEGER PRIMARY KEY, and
    ' triggers that keep numbers as numbers, dates as dates and text within its length.
    Private Sub CrearTabla(ByVal Conexion As SqliteConnection, ByVal Sentencia As List(Of Token))
        Dim Nodos As List(Of Nodo) = Traductor.Arbol(Sentencia)
        Dim Tabla As String = Nodos(2).Token.Texto
        Dim Columnas As New List(Of String)
        Dim Condiciones As New List(Of String)
        Dim Cambios As New List(Of String)
        For Each Definicion As List(Of Nodo) In Traductor.Partes(Nodos(3).Hijos)
            If Definicion(0).Es("PRIMARY") Then
                Columnas.Add(Traductor.Texto(Definicion))
                Continue For
            End If
            Dim Nombre As String = "[" & Definicion(0).Token.Texto & "]"
            Dim k As Integer = 2
            If k < Definicion.Count AndAlso Definicion(k).EsGrupo Then k += 1
            Dim Tipo As New TipoSql(Traductor.TextoTipo(Definicion.GetRange(1, k - 1)))
            Dim Resto As String = Traductor.Texto(Definicion.GetRange(k, Definicion.Count - k))
            If Resto.ToUpperInvariant().Contains("IDENTITY") Then
                Columnas.Add(Nombre & " INTEGER PRIMARY KEY")
                Continue For
            End If
            Columnas.Add(Nombre & " " & Tipo.EnSqlite() & " " & Resto)
            Dim Nuevo As String = "NEW." & Nombre
            If Tipo.Nombre = "DATETIME" Then
                Condiciones.Add("(" & Nuevo & " IS NOT NULL AND NOT (typeof(" & Nuevo & ") = 'text' AND " & Nuevo &
                                " GLOB '[0-9][0-9][0-9][0-9]-[0-9][0-9]-[0-9][0-9] [0-9][0-9]:[0-9][0-9]:[0-9][0-9].[0-9][0-9][0-9]'))")
            ElseIf Tipo.EsTexto Then
                If Tipo.Largo = 0 Then Continue For
                Condiciones.Add("length(" & Nuevo & ") > " & Tipo.Largo)
            ElseIf Tipo.EsEntero Then
                Condiciones.Add("typeof(" & Nuevo & ") IN ('text', 'real')")
            Else
                Condiciones.Add("typeof(" & Nuevo & ") = 'text'")
            End If
            Cambios.Add(Nombre & " = tguardar('" & Tipo.Nombre & "(" & Tipo.Largo & "," & Tipo.Escala & ")', " & Nombre & ")")
        Next
        Ejecutar(Conexion, "CREATE TABLE [" & Tabla & "] (" & String.Join(", ", Columnas) & ")")
        If Cambios.Count = 0 Then Return
        For Each Cuando As String In {"INSERT", "UPDATE"}
            Ejecutar(Conexion, "CREATE TRIGGER [" & Tabla & "_" & Cuando & "] AFTER " & Cuando & " ON [" & Tabla & "] WHEN " &
                     String.Join(" OR ", Condiciones) & " BEGIN UPDATE [" & Tabla & "] SET " & String.Join(", ", Cambios) &
                     " WHERE rowid = NEW.rowid; END")
        Next
    End Sub
End Class
