Imports System.Windows.Forms
Imports NUnit.Framework
Imports ElnoTro

''' <summary>
''' The start of the program: the login fills Principal's user, company and branch, and the
''' company's settings come from its CONFIGURACION row.
''' </summary>
<TestFixture, Apartment(System.Threading.ApartmentState.STA)>
Public Class AccesoTests

    ''' <summary>
    ''' Entrar is reset to 0 first, so a login from an earlier test cannot make these checks pass.
    ''' Show and the first DoEvents let the form load before its boxes are filled. The second
    ''' DoEvents handles the messages the click leaves pending before the caller reads Principal or
    ''' the form's visibility.
    ''' </summary>
    Private Function Ingresar(ByVal Usuario As String, ByVal Clave As String) As Acceso
        Principal.Entrar = 0
        Dim Login As New Acceso
        Login.Show()
        Application.DoEvents()
        Login.txtUsuario.Text = Usuario
        Login.txtPassword.Text = Clave
        Login.cmdAceptar.PerformClick()
        Application.DoEvents()
        Return Login
    End Function

    <Test>
    Public Sub UsuarioYClaveCorrectosEntran()
        ' A good login fills all three pairs of Principal (user, company, branch) in one click,
        ' and hides the form rather than leaving it open.
        Dim Login As Acceso = Ingresar("ADMIN", "admin")
        Assert.AreEqual(1, Principal.Entrar)
        Assert.AreEqual(1, Principal.UsuCodigo)
        Assert.AreEqual("ADMIN", Principal.UsuDescripcion)
        Assert.AreEqual(1, Principal.UsuNivel)
        Assert.AreEqual(1, Principal.EmpCodigo)
        Assert.AreEqual("EMPRESA PRINCIPAL", Principal.EmpDescripcion)
        Assert.AreEqual(1, Principal.SucCodigo)
        Assert.AreEqual("1 CASA CENTRAL", Principal.SucDescripcion)
        Assert.IsFalse(Login.Visible)
    End Sub

    <Test>
    Public Sub ClaveErradaNoEntra()
        ' A failed login keeps the form open with its message, so it is disposed in the Finally
        ' block even when an assertion fails.
        Dim Login As Acceso = Ingresar("ADMIN", "otra")
        Try
            Assert.AreEqual(0, Principal.Entrar)
            Assert.AreEqual(0, Principal.UsuCodigo)
            Assert.AreEqual(0, Principal.EmpCodigo)
            Assert.AreEqual(0, Principal.SucCodigo)
            Assert.IsNull(Principal.UsuDescripcion)
            Assert.IsTrue(Login.Visible)
            Assert.AreEqual("Usuario o contraseña incorrectos", Login.lblMensaje.Text)
        Finally
            Login.Dispose()
        End Try
    End Sub

    <Test>
    Public Sub ConfiguracionesDeLaEmpresa()
        ' CargarConfiguraciones reads the CONFIGURACION row of Principal.EmpCodigo. The three
        ' fields are set to Nothing first, so a value left by an earlier load cannot pass the
        ' comparison.
        Principal.EmpCodigo = 1
        Principal.FORMATOCUENTA = Nothing : Principal.CONCOLOR1 = Nothing : Principal.TAMANO1 = Nothing
        Principal.CargarConfiguraciones()
        ' The expected values are read straight from the database through Ejecutar, so the check
        ' holds whatever company 1's row contains.
        Assert.AreEqual(BaseDeDatos.Ejecutar("SELECT FORMATOCUENTA FROM CONFIGURACION WHERE CODEMPRESA = 1"), Principal.FORMATOCUENTA)
        Assert.AreEqual(BaseDeDatos.Ejecutar("SELECT COLOR1 FROM CONFIGURACION WHERE CODEMPRESA = 1"), Principal.CONCOLOR1)
        Assert.AreEqual(BaseDeDatos.Ejecutar("SELECT TAMANO1 FROM CONFIGURACION WHERE CODEMPRESA = 1"), Principal.TAMANO1)

        ' Columns left empty do not keep the later ones from being read.
        BaseDeDatos.Ejecutar("INSERT INTO CONFIGURACION (CODEMPRESA, FORMATOCUENTA, COLOR1) VALUES (97, '#.##', '1,2,3')")
        ' Company 97's row sets only FORMATOCUENTA and COLOR1. MONEDA1, left empty, must come back
        ' as "", and the two set columns must still arrive, COLOR1 landing in CONCOLOR1.
        Principal.EmpCodigo = 97
        Principal.CargarConfiguraciones()
        Assert.AreEqual("", Principal.MONEDA1)
        Assert.AreEqual("#.##", Principal.FORMATOCUENTA)
        Assert.AreEqual("1,2,3", Principal.CONCOLOR1)

        ' Settings that cannot be read at all are not passed over in silence.
        Dim Avisado As Boolean = False
        ' The load below blocks while it shows its modal message. This 50 ms timer runs on the
        ' same STA message loop, records that a modal form appeared, and closes it through
        ' DialogResult, so the test cannot hang.
        Using Reloj As New Timer With {.Interval = 50}
            AddHandler Reloj.Tick, Sub()
                                       For Each Dialogo As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If Dialogo.Modal Then Avisado = True : Dialogo.DialogResult = DialogResult.OK
                                       Next
                                   End Sub
            Reloj.Start()
            ' Port 1 with a one-second Connect Timeout makes the load fail to connect. ConConect
            ' restores Conexion in Total.xml afterwards, even if the load throws.
            BaseDeDatos.ConConect("Data Source=127.0.0.1,1;Connect Timeout=1", AddressOf Principal.CargarConfiguraciones)
        End Using
        Assert.IsTrue(Avisado)
    End Sub
End Class
