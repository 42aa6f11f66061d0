Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Writes zip files; Funcion.Backup packs its backup file with it.
''' </summary>
Public Class ZipUtil
    ''' <summary>
    ''' Writes the zip NombreZip holding the given files, each under its file name, or under its
    ''' whole path when ConRuta is True. The files themselves stay where they are.
    ''' </summary>
    Public Sub Comprimir(ByVal Archivos() As String, ByVal NombreZip As String, ByVal ConRuta As Boolean)
        Using Zip As ZipArchive = ZipFile.Open(NombreZip, ZipArchiveMode.Create)
            For Each Archivo As String In Archivos
                Zip.CreateEntryFromFile(Archivo, If(ConRuta, Archivo, Path.GetFileName(Archivo)))
            Next
        End Using
    End Sub
End Class
