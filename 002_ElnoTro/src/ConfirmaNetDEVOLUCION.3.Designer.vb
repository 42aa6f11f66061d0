Partial Class ConfirmaNetDEVOLUCION
    Inherits System.Windows.Forms.Form

    Private campo_descripcion_tabla As String
    Private CODCOMPROBANTE As Long

    Public Sub New()
        InitializeComponent()
        Skin()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
End Class
