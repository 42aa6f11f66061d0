' Opens SQL Server connections with a connection string read from Total.xml beside the executing
' assembly, and counts opens in that file's "Total" entry. Abrir() first calls Leer to load the
' Total, Nombre, Base and Conect keys into fields, then opens the shared connection if it is
' closed. When it does open it, Grabar reloads the file, increments the counter and saves it back.
' Leer must run before Grabar, because Grabar adds to whatever value Leer last stored in actual.
Imports System.Data.SqlClient
Imports System.Xml
Imports System.IO
Imports System.Reflection

Public Class ABD
    Dim cnn As New SqlClient.SqlConnection
    ''' <summary>
    ''' Holds the "Total" counter value; Leer sets it and Grabar increments it.
    ''' </summary>
    Private actual As Long
    Private Nombre As String
    Private Base As String
    Public Conect As String
    Public Function Abrir() As SqlClient.SqlConnection
        Leer()
        ' Grabar runs only when this call opens the connection.
        If cnn.State = ConnectionState.Closed Then
            cnn.ConnectionString = Conect
            cnn.Open()
            Grabar()
        End If
        Return cnn
    End Function
    ''' <summary>
    ''' Does not call Leer, so it uses whatever Conect already holds; Leer must have run on this
    ''' instance first.
    ''' </summary>
    Public Sub Abrir(ByRef sqlc As SqlConnection)
        If sqlc.State = ConnectionState.Closed Then
            sqlc.ConnectionString = Conect
            sqlc.Open()
        End If
    End Sub
    Public Sub Cerrar(ByRef cnn As SqlClient.SqlConnection)
        cnn.Close()
    End Sub
    Public Sub Leer()
        Dim DirAssembly As Assembly
        DirAssembly = Assembly.GetExecutingAssembly()
        Dim FileD As FileInfo = New FileInfo(Path.GetDirectoryName(DirAssembly.Location) & "\" & "Total.xml")
        Dim xmlDoc As XmlDocument = New XmlDocument
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(FileD.FullName)
        Dim Xnod As XmlNode
        ' Reads only "add" children of configuration/Usuario, and a key that is absent leaves its
        ' field unchanged. For example, key="Total" value="5" sets actual to 5 through implicit
        ' conversion.
        For Each Xnod In xmlDoc.Item("configuration").Item("Usuario")
            If Xnod.Name = "add" Then
                If Xnod.Attributes.GetNamedItem("key").Value = "Total" Then
                    actual = Xnod.Attributes.GetNamedItem("value").Value
                End If
                If Xnod.Attributes.GetNamedItem("key").Value = "Nombre" Then
                    Nombre = Xnod.Attributes.GetNamedItem("value").Value
                End If
                If Xnod.Attributes.GetNamedItem("key").Value = "Base" Then
                    Base = Xnod.Attributes.GetNamedItem("value").Value
                End If
                If Xnod.Attributes.GetNamedItem("key").Value = "Conect" Then
                    Conect = Xnod.Attributes.GetNamedItem("value").Value
                End If
            End If
        Next
    End Sub
    Public Sub Grabar()
        Dim DirAssembly As Assembly
        DirAssembly = Assembly.GetExecutingAssembly()
        Dim FileD As FileInfo = New FileInfo(Path.GetDirectoryName(DirAssembly.Location) & "\" & "Total.xml")
        Dim xmlDoc As XmlDocument = New XmlDocument
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(FileD.FullName)
        Dim Xnod As XmlNode
        For Each Xnod In xmlDoc.Item("configuration").Item("Usuario")
            If Xnod.Name = "add" Then
                If Xnod.Attributes.GetNamedItem("key").Value = "Total" Then
                    ' If Leer read 5, this writes "6" back into the node's value attribute.
                    actual += 1
                    Xnod.Attributes.GetNamedItem("value").Value = actual.ToString
                End If
            End If
        Next
        ' Saves the whole document over Total.xml, so every other node and key is kept as loaded.
        xmlDoc.Save(FileD.FullName)
    End Sub
End Class
