''' <summary>
''' The login dialog that Principal.main shows first. For now it is an empty dialog; the login
''' itself comes later.
''' </summary>
Public Class Acceso

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

End Class
