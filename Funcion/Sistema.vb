Imports System.IO

''' <summary>
''' Facts about the running program.
''' </summary>
Public Class Sistema
    ''' <summary>
    ''' The program's folder, with a closing "\" only when ConBarra is True.
    ''' </summary>
    Public Function AppPath(ByVal ConBarra As Boolean) As String
        Dim Carpeta As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar, "\"c)
        If ConBarra Then Return Carpeta & "\"
        Return Carpeta
    End Function
End Class
