' Opens a SQL Server connection using a connection string read from Total.xml beside the executing
' assembly, and keeps an open counter in the same file. Abrir calls Leer to fill Conect. Only when
' the connection is closed does it apply that string, open it and call Grabar to increment the
' "Total" entry.
Imports System.Xml
Imports System.IO
Imports System.Reflection
Imports System.Data
Imports System.Data.SqlClient

Public Class ABD
#Region "Atributos"
    ''' <summary>
    ''' One connection per ABD instance; Abrir returns this same object on every call.
    ''' </summary>
    Dim cnn As New SqlConnection
    Dim Conect As String
    Dim actual As Long
#End Region

#Region "Metodos"
    Public Function Abrir() As SqlConnection
        'Abre la conexion con la base de datos
        Leer()
        ' An already open connection is returned as is, and the counter is not incremented.
        If cnn.State = ConnectionState.Closed Then
            cnn.ConnectionString = Conect
            cnn.Open()
            Grabar()
        End If
        Return cnn
    End Function
    Public Sub Cerrar(ByRef conexion As SqlConnection)
        conexion.Close()
    End Sub

    Public Sub Leer()
        'Lee la cadena de conexion del archivo Total.xml
        Dim assemblyInstance As [Assembly] = [Assembly].GetExecutingAssembly()
        Dim inf As FileInfo
        Dim Ruta As String = assemblyInstance.Location
        Dim rut As String = Path.GetDirectoryName(Ruta)

        inf = New FileInfo(rut & "\Total.xml")
        Dim reg As New Xml.XmlDocument
        reg.Load(inf.FullName)

        ' If several "add" nodes carry key "Conect", the last one wins; if none do, Conect keeps
        ' its earlier value.
        For Each Nodo As Xml.XmlNode In reg("configuration")("Usuario")
            If Nodo.Name = "add" Then
                If Nodo.Attributes.GetNamedItem("key").Value = "Conect" Then
                    Conect = Nodo.Attributes.GetNamedItem("value").Value
                End If
            End If
        Next
    End Sub

    Public Sub Grabar()
        Dim assemblyInstance As [Assembly] = [Assembly].GetExecutingAssembly()
        Dim inf As FileInfo
        Dim Ruta As String = assemblyInstance.Location
        Dim rut As String = Path.GetDirectoryName(Ruta)

        inf = New FileInfo(rut & "\Total.xml")
        Dim reg As New Xml.XmlDocument
        reg.Load(inf.FullName)

        For Each Nodo As Xml.XmlNode In reg("configuration")("Usuario")
            If Nodo.Name = "add" Then
                If Nodo.Attributes.GetNamedItem("key").Value = "Total" Then
                    ' Continues from the count stored in the file, as BD.ABD does.
                    actual = Nodo.Attributes.GetNamedItem("value").Value + 1
                    ' A stored 4 becomes 5 here.
                    Nodo.Attributes.GetNamedItem("value").Value = actual.ToString
                End If
            End If
        Next
        ' Rewrites Total.xml each time a connection is actually opened.
        reg.Save(inf.FullName)
    End Sub
#End Region

End Class
