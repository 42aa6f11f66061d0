Imports System.Data.SqlClient

''' <summary>
''' The login that Principal.main shows first: company, branch, user and password. The boxes start
''' with the last login from ElriVo.XML, and Principal's user, company and branch values stay
''' empty until Aceptar finds the user for that company.
''' </summary>
Public Class Acceso
    Dim sentFuncion As New Funcion.Funcion

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Acceso_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Principal.Configuraciones()
        Dim Empresa As Long = EmpCodigo
        Dim Sucursal As Long = SucCodigo
        txtUsuario.Text = UsuDescripcion
        UsuCodigo = 0 : UsuDescripcion = Nothing : UsuNivel = 0
        EmpCodigo = 0 : EmpDescripcion = Nothing : SucCodigo = 0 : SucDescripcion = Nothing

        cboEmpresa.DisplayMember = "NOMBRE"
        cboEmpresa.ValueMember = "CODIGO"
        cboEmpresa.DataSource = sentFuncion.Empresa().Tables(0)
        cboEmpresa.SelectedValue = CInt(Empresa)
        cboSucursal.SelectedValue = CInt(Sucursal)
        txtPassword.Focus()
    End Sub

    ''' <summary>
    ''' Each company lists its own branches.
    ''' </summary>
    Private Sub cboEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboEmpresa.SelectedIndexChanged
        If cboEmpresa.SelectedIndex < 0 Then Exit Sub
        cboSucursal.DisplayMember = "Nombre"
        cboSucursal.ValueMember = "Codigo"
        cboSucursal.DataSource = sentFuncion.Sucursal(cboEmpresa.SelectedValue).Tables(0)
    End Sub

    Private Sub cmdAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        Dim dr As SqlDataReader = sentFuncion.usuario(txtUsuario.Text.Trim, txtPassword.Text, cboEmpresa.SelectedValue)
        Try
            If dr.Read Then
                UsuCodigo = dr.Item("codigo")
                UsuDescripcion = dr.Item("usuario")
                UsuNivel = dr.Item("nivel")
                EmpCodigo = dr.Item("empresa")
                EmpDescripcion = cboEmpresa.Text
                SucCodigo = cboSucursal.SelectedValue
                SucDescripcion = cboSucursal.Text
                Entrar = 1
                Close()
            Else
                lblMensaje.Text = "Usuario o contraseña incorrectos"
                txtPassword.Focus()
            End If
        Finally
            dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Escape presses Cancelar, which ends the program as the other screens' Escape does.
    ''' </summary>
    Private Sub cmdCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        End
    End Sub

End Class
