''' <summary>
''' Asks the question in lblMensaje and closes with DialogResult Yes or No. Escape answers No.
''' </summary>
Public Class frmMensaje

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

End Class
