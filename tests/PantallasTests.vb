Imports System.Windows.Forms
Imports NUnit.Framework

''' <summary>
''' Each screen of the program, made and filled the way the program's own code does it, is shown,
''' painted and closed without an error.
''' </summary>
<TestFixture, Apartment(System.Threading.ApartmentState.STA)>
Public Class PantallasTests
    Private Errores As New List(Of Exception)

    Private Sub AlFallar(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Errores.Add(e.Exception)
    End Sub

    ''' <summary>
    ''' Shows the form, lets it load and paint, and closes it. Windows Forms hands an error in Load
    ''' or Paint to Application.ThreadException instead of throwing it here, so that is caught too.
    ''' </summary>
    Private Sub AbrirYCerrar(ByVal Pantalla As Form)
        Pantalla.Show()
        Pantalla.Refresh()
        Application.DoEvents()
        Pantalla.Close()
        Pantalla.Dispose()
        Application.DoEvents()
        Assert.IsEmpty(Errores, Pantalla.Name & ": " & String.Join(Environment.NewLine, Errores))
    End Sub

    <Test>
    Public Sub CadaPantallaAbreYCierra()
        AddHandler Application.ThreadException, AddressOf AlFallar
        Try
            ' As main does: the user, company and branch (read here from ElriVo.XML, as
            ' Principal.Configuraciones does), then the company's settings from the database.
            ElnoTro.Principal.Configuraciones()
            ElnoTro.Principal.CargarConfiguraciones()
            Assert.AreEqual("##&##&##&##&###", ElnoTro.Principal.FORMATOCUENTA)
            Dim Fn As New Funcion.Funcion

            Dim Confirma As New ElnoTro.ConfirmaNetDevolucion
            Confirma.Text = "Empresa = " & ElnoTro.Principal.EmpDescripcion
            AbrirYCerrar(Confirma)

            ' As ConfirmaNetDevolucion.buscar_tabla fills it for the branch search.
            Dim Busca As New ElnoTro.Buscar
            Busca.Text = "SUCURSAL"
            Busca.Cargar_Datos(Fn.Buscar("CODSUCURSAL", "NUMSUCURSAL", "DESSUCURSAL", "SUCURSAL", ElnoTro.Principal.EmpCodigo, 1, ""))
            Assert.AreEqual("CASA CENTRAL", Busca.lstDetalle1.Items(0))
            AbrirYCerrar(Busca)

            ' As the '*' key of TxtConta1 fills it.
            Dim Cuentas As New ElnoTro.BuscarCuenta
            Cuentas.Text = "Buscar cuenta contable"
            Cuentas.CargarConoSinAsentables("  and asentable = 1")
            Cuentas.Cargar_Datos(Fn.BuscarCuenta(ElnoTro.Principal.EmpCodigo, 1, "CODPLANCUENTA", "NUMPLANCUENTA", "DESPLANCUENTA", "SUBCUENTA", "PLANCUENTAS", "CODEMPRESA"))
            AbrirYCerrar(Cuentas)

            Dim Dialogo As New ElnoTro.frmMensaje
            Dialogo.lblMensaje.Text = "Desea importar las notas de creditos de mayorista?"
            AbrirYCerrar(Dialogo)

            AbrirYCerrar(New ElnoTro.Madre)
            AbrirYCerrar(New ElnoTro.XMVentasNet)
        Finally
            RemoveHandler Application.ThreadException, AddressOf AlFallar
        End Try
    End Sub

    <Test>
    Public Sub MadreSeAgrandaDesdeLaEsquina()
        Using Pantalla As New ElnoTro.Madre
            Pantalla.Show()
            ' Pressed on the corner grip and moved 5 right and 1 down inside it.
            Dim Esquina As Label = Pantalla.lblMov1
            Dim Esperado As New System.Drawing.Size(Esquina.Left + 5, Esquina.Top + 1)
            Dim Raton As New MouseEventArgs(MouseButtons.Left, 1, 5, 1, 0)
            For Each Evento As String In {"OnMouseDown", "OnMouseMove"}
                GetType(Control).GetMethod(Evento, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Esquina, {Raton})
            Next
            Assert.AreEqual(Esperado, Pantalla.Size)
        End Using
    End Sub
End Class
