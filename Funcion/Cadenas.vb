''' <summary>
''' Text helpers for the SQL libraries.
''' </summary>
Public Class Cadenas
    ''' <summary>
    ''' Replaces every buscado in texto with reemplazo, e.g. the decimal comma of "10,5" with a point.
    ''' </summary>
    Public Shared Function Reemplazar(ByVal texto As String, ByVal buscado As String, ByVal reemplazo As String) As String
        If texto Is Nothing Then Return Nothing
        Return texto.Replace(buscado, reemplazo)
    End Function
End Class
