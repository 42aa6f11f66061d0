Imports System.Reflection
Imports System.Windows.Forms
Imports NUnit.Framework

''' <summary>
''' The jobs of the import screen, driven as the program drives it after the login: the boxes are
''' filled, Validated is raised as a change of focus raises it, the buttons are clicked, and a timer
''' answers the frmMensaje question (and closes the revert's MsgBox). Its rows: codes 9800-9899 in
''' both catalogs and notes of 2031 (January import, February missing supplier, March supplier job
''' with two notes of one customer, April revert, July bad input, August supplier job for customers
''' without cedula or RUC).
''' </summary>
<TestFixture, Apartment(System.Threading.ApartmentState.STA)>
Public Class ConfirmaNetDevolucionTests
    Private Pantalla As ElnoTro.ConfirmaNetDevolucion
    Private Preguntas As New List(Of String)
    Private Listado As List(Of String)

    <OneTimeSetUp>
    Public Sub CargarDatos()
        ' Accounting catalog: postable Debe and Haber accounts, a cost centre, the voucher types the
        ' revert deletes (4, 82) under the stores' numbers (30, 16), the suppliers of customers 9801
        ' and 9802 by RUC, and a branch of another company for the revert.
        Ejecutar("INSERT INTO PLANCUENTAS (CODPLANCUENTA, CODEMPRESA, NUMPLANCUENTA, DESPLANCUENTA, ASENTABLE) VALUES (9801, 1, '98001', 'Devoluciones 98', 1), (9802, 1, '98002', 'Caja 98', 1), (9803, 1, '98003', 'Caja 98 resumen', 0)")
        Ejecutar("INSERT INTO CENTROCOSTO (CODCENTRO, CODEMPRESA, NUMCENTRO, DESCENTRO, PRIORIDAD) VALUES (9800, 1, 'CC98', 'Centro 98', 0)")
        Ejecutar("INSERT INTO TIPOCOMPROBANTE (CODCOMPROBANTE, CODEMPRESA, NUMTIPOCOMPRO, DESCOMPROBANTE) VALUES (4, 1, '30', 'Nota de credito'), (82, 1, '16', 'Nota de credito mayorista')")
        Ejecutar("INSERT INTO PROVEEDOR (CODPROVEEDOR, CODEMPRESA, NUMPROVEEDOR, NUMCEDULA, RUC) VALUES (9801, 1, 'C9801 NC', '9801000', '8009801-1'), (9802, 1, 'C9802 NC', '9802000', '8009802-2')")
        Ejecutar("INSERT INTO SUCURSAL (CODSUCURSAL, CODEMPRESA, NUMSUCURSAL, DESSUCURSAL) VALUES (9800, 98, '98', 'Sucursal 98')")
        ' Stores' catalog: customers 9801-9804 and 9805, which has no RUC, and their credit notes.
        Ejecutar("INSERT INTO TELVEZA.dbo.SUCURSAL (CODSUCURSAL, NUMSUCURSAL) VALUES (9800, '98')")
        Ejecutar("INSERT INTO TELVEZA.dbo.TIPOCOMPROBANTE (CODCOMPROBANTE, NUMTIPOCOMPRO) VALUES (30, '30'), (16, '16')")
        For c As Integer = 9801 To 9804
            Ejecutar("INSERT INTO TELVEZA.dbo.CLIENTES (CODCLIENTE, NUMCLIENTE, NOMBRE, APELLIDO, NUMCEDULA, RUC, CODZONA, DIRECCION, TELEFONO, CELULAR, FAX, EMAIL, WEB, OBSERVACION, CODEMPRESA) " &
                     "VALUES (@p0, @p1, 'Cliente', @p1, @p2, @p3, 0, '', '', '', '', '', '', '', 1)", c, "C" & c, c & "000", "800" & c & "-" & (c - 9800))
        Next
        Ejecutar("INSERT INTO TELVEZA.dbo.CLIENTES (CODCLIENTE, NUMCLIENTE, NOMBRE, APELLIDO, NUMCEDULA, RUC, CODZONA, DIRECCION, TELEFONO, CELULAR, FAX, EMAIL, WEB, OBSERVACION, CODEMPRESA) " &
                 "VALUES (9805, 'C9805', 'Cliente', 'C9805', '9805000', '', 0, '', '', '', '', '', '', '', 1)")
        Nota("001-098-0000001", 30, 9801, "10/01/2031")
        Nota("001-098-0000002", 16, 9802, "31/01/2031")
        Nota("001-098-0000003", 30, 9801, "05/06/2031")
        Nota("001-098-0000004", 30, 9803, "10/02/2031")
        Nota("001-098-0000005", 30, 9804, "10/03/2031")
        Nota("001-098-0000006", 16, 9804, "20/03/2031")
        Nota("001-098-0000008", 30, 9805, "25/03/2031")
        Nota("001-098-0000007", 30, 9801, "10/07/2031")
        ' August: customers 9806 and 9807 with a RUC and a blank cedula, 9808 with a cedula and no RUC.
        Ejecutar("INSERT INTO TELVEZA.dbo.CLIENTES (CODCLIENTE, NUMCLIENTE, NOMBRE, APELLIDO, NUMCEDULA, RUC, CODZONA, DIRECCION, TELEFONO, CELULAR, FAX, EMAIL, WEB, OBSERVACION, CODEMPRESA) VALUES " &
                 "(9806, 'C9806', 'Cliente', 'C9806', '', '8009806-6', 0, '', '', '', '', '', '', '', 1), (9807, 'C9807', 'Cliente', 'C9807', '', '8009807-7', 0, '', '', '', '', '', '', '', 1), " &
                 "(9808, 'C9808', 'Cliente', 'C9808', '9808000', NULL, 0, '', '', '', '', '', '', '', 1)")
        Nota("001-098-0000009", 30, 9806, "10/08/2031")
        Nota("001-098-0000010", 30, 9807, "11/08/2031")
        Nota("001-098-0000011", 30, 9808, "12/08/2031")
    End Sub

    Private Sub Nota(ByVal Numero As String, ByVal Tipo As Integer, ByVal Cliente As Integer, ByVal Fecha As String)
        Ejecutar("INSERT INTO TELVEZA.dbo.DEVOLUCION (CODEMPRESA, CODSUCURSAL, CODCOMPROBANTE, CODCLIENTE, CODVENTA, NUMDEVOLUCION, FECHADEVOLUCION, TOTALEXENTA, " &
                 "TOTALDEVOLUCION, TOTALIVA, TOTALGRAVADA, TOTALDESCUENTO, COTIZACION1, COTIZACION2, TIMBRADO, ESTADO) " &
                 "VALUES (1, 9800, @p0, @p1, 0, @p2, @p3, 0, 110000, 10000, 110000, 10000, 1, 1, '12345678', 0)", Tipo, Cliente, Numero, Fecha)
    End Sub

    Private Shared Function Ejecutar(ByVal Sql As String, ByVal ParamArray Valores() As Object) As Object
        Return BaseDeDatos.Ejecutar(Sql, Valores)
    End Function

    Private Shared Function Compras(ByVal Numero As String) As Integer
        Return CInt(Ejecutar("SELECT COUNT(*) FROM CONCOMPRAS WHERE NUMCOMPROBANTE = @p0", Numero))
    End Function

    ''' <summary>As main does after the login: the user, company and branch, the settings, the screen.</summary>
    <SetUp>
    Public Sub Abrir()
        ElnoTro.Principal.UsuCodigo = 1 : ElnoTro.Principal.UsuDescripcion = "ADMIN" : ElnoTro.Principal.UsuNivel = 1
        ElnoTro.Principal.EmpCodigo = 1 : ElnoTro.Principal.EmpDescripcion = "EMPRESA PRINCIPAL"
        ElnoTro.Principal.SucCodigo = 1 : ElnoTro.Principal.SucDescripcion = "CASA CENTRAL"
        ElnoTro.Principal.Entrar = 1
        ElnoTro.Principal.CargarConfiguraciones()
        Pantalla = New ElnoTro.ConfirmaNetDevolucion
        Pantalla.Show()
        Application.DoEvents()
        Preguntas.Clear()
    End Sub

    <TearDown>
    Public Sub Cerrar()
        Pantalla.Close()
        Pantalla.Dispose()
    End Sub

    ''' <summary>Types into a box and leaves it: Validated runs as when the focus moves on.</summary>
    Private Sub Escribir(ByVal Caja As Control, ByVal Texto As String)
        If TypeOf Caja Is TxtConta.TxtConta Then
            DirectCast(Caja, TxtConta.TxtConta).SetText(Texto)
        Else
            Caja.Text = Texto
        End If
        GetType(Control).GetMethod("OnValidated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Caja, {EventArgs.Empty})
    End Sub

    Private Sub Llenar(ByVal Desde As String, ByVal Hasta As String)
        Escribir(Pantalla.TextBox1, "cc98")
        Escribir(Pantalla.TxtConta1, "98001")
        Escribir(Pantalla.TextBox4, "Devolucion de tiendas")
        Escribir(Pantalla.TxtConta2, "98002")
        Escribir(Pantalla.TextBox5, "Credito de tiendas")
        Escribir(Pantalla.TextBox7, Desde)
        Escribir(Pantalla.TextBox8, Hasta)
    End Sub

    ''' <summary>
    ''' Runs Accion while a timer answers its modal dialogs: the frmMensaje question gets Respuesta,
    ''' a search (Buscar, BuscarCuenta) is closed on the entry whose description starts with Elegir,
    ''' any other dialog (a MsgBox) is closed. Gives the screen's popup message.
    ''' </summary>
    Private Function Responder(ByVal Accion As Action, ByVal Respuesta As DialogResult, Optional ByVal Elegir As String = "") As String
        Pantalla.WinPopup1.WinPopupMensaje = ""
        Using Reloj As New Timer With {.Interval = 50}
            AddHandler Reloj.Tick, Sub()
                                       For Each Dialogo As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If Dialogo Is Pantalla OrElse Not Dialogo.Modal Then Continue For
                                           If TypeOf Dialogo Is ElnoTro.frmMensaje Then
                                               Preguntas.Add(DirectCast(Dialogo, ElnoTro.frmMensaje).lblMensaje.Text)
                                               Dialogo.DialogResult = Respuesta
                                           ElseIf TypeOf Dialogo Is ElnoTro.Buscar Then
                                               Dim Busca As ElnoTro.Buscar = DirectCast(Dialogo, ElnoTro.Buscar)
                                               Listado = Busca.lstDetalle1.Items.Cast(Of String).ToList()
                                               Busca.txtBuscar.Text = Elegir
                                               Busca.Close()
                                           Else
                                               Dialogo.DialogResult = DialogResult.OK
                                           End If
                                       Next
                                   End Sub
            Reloj.Start()
            Accion()
        End Using
        Return Pantalla.WinPopup1.WinPopupMensaje
    End Function

    Private Function Pulsar(ByVal Boton As Button, ByVal Respuesta As DialogResult) As String
        Return Responder(AddressOf Boton.PerformClick, Respuesta)
    End Function

    ''' <summary>Presses a key in a box, as typing it does.</summary>
    Private Function Tecla(ByVal Caja As Control, ByVal Letra As Char, Optional ByVal Elegir As String = "") As String
        Return Responder(Sub() GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Caja, {New KeyPressEventArgs(Letra)}),
                         DialogResult.None, Elegir)
    End Function

    <Test>
    Public Sub ImportarCopiaLasNotasDelRangoUnaSolaVez()
        Llenar("01/01/2031", "31/01/2031")
        Assert.AreEqual("Centro 98", Pantalla.Label8.Text)
        Assert.AreEqual("Devoluciones 98", Pantalla.Label9.Text)
        Assert.AreEqual("Se copiaron correctamente  2 notas de creditos de las tiendas", Pulsar(Pantalla.cmdImportar, DialogResult.Yes))
        Assert.AreEqual({"Desea importar las notas de creditos de mayorista?"}, Preguntas)
        Assert.AreEqual(1, Compras("001-098-0000001"))
        Assert.AreEqual(1, Compras("001-098-0000002"))
        Assert.AreEqual(0, Compras("001-098-0000003"))
        Assert.AreEqual(82, Ejecutar("SELECT CODCOMPROBANTE FROM CONCOMPRAS WHERE NUMCOMPROBANTE = '001-098-0000002'"))
        Assert.AreEqual(9802, Ejecutar("SELECT CODPROVEEDOR FROM CONCOMPRAS WHERE NUMCOMPROBANTE = '001-098-0000002'"))

        Assert.AreEqual("Se copiaron 0 notas de creditos de las tiendas", Pulsar(Pantalla.cmdImportar, DialogResult.Yes))
        Assert.AreEqual(1, Compras("001-098-0000001"))
    End Sub

    <Test>
    Public Sub ImportarSeDetieneEnLaNotaSinProveedor()
        Llenar("01/02/2031", "28/02/2031")
        Assert.AreEqual("Existen proveedores de TELVEZA que no se transfirieron a CONTABILIDAD. Favor actualizar.", Pulsar(Pantalla.cmdImportar, DialogResult.Yes))
        Assert.AreEqual(0, Compras("001-098-0000004"))
    End Sub

    <Test>
    Public Sub ProveedoresFaltantesSeAgreganUnaVez()
        Escribir(Pantalla.TextBox7, "01/03/2031")
        Escribir(Pantalla.TextBox8, "31/03/2031")
        Assert.AreEqual("Se actualizaron correctamente los datos", Pulsar(Pantalla.cmdClientes, DialogResult.Yes))
        Assert.AreEqual({"Desea actualizar la lista de Proveedores?"}, Preguntas)
        Assert.AreEqual("C9804 NC", Ejecutar("SELECT RTRIM(NUMPROVEEDOR) FROM PROVEEDOR WHERE RUC = '8009804-4'"))
        Assert.AreEqual("Los datos ya han sido actualizados", Pulsar(Pantalla.cmdClientes, DialogResult.Yes))
        Assert.AreEqual(1, Ejecutar("SELECT COUNT(*) FROM PROVEEDOR WHERE RUC = '8009804-4'"))
        ' The import then finds both: the customer without RUC by its cedula.
        Llenar("01/03/2031", "31/03/2031")
        Assert.AreEqual("Se copiaron correctamente  3 notas de creditos de las tiendas", Pulsar(Pantalla.cmdImportar, DialogResult.Yes))

        ' Each customer with only a RUC gets a supplier of its own, and the one without RUC one
        ' keyed by its cedula, also beside a supplier that has only a RUC.
        Ejecutar("INSERT INTO PROVEEDOR (CODPROVEEDOR, CODEMPRESA, NUMPROVEEDOR, NUMCEDULA, RUC) VALUES (9899, 1, 'P9899 NC', '', '80098990-9')")
        Escribir(Pantalla.TextBox7, "01/08/2031")
        Escribir(Pantalla.TextBox8, "31/08/2031")
        Assert.AreEqual("Se actualizaron correctamente los datos", Pulsar(Pantalla.cmdClientes, DialogResult.Yes))
        Assert.AreEqual(3, Ejecutar("SELECT COUNT(*) FROM PROVEEDOR WHERE RUC IN ('8009806-6', '8009807-7', '9808000')"))
    End Sub

    <Test>
    Public Sub RevertirQuitaLasImportacionesDeLaSucursalEnElRango()
        ' Imports as the import writes them (LOCALES = 1): two of branch 1 in April, one of branch 1
        ' in May, one of branch 9800 in April.
        Dim Filas = {New Object() {9801, 4, 1, "10/04/2031"}, New Object() {9802, 82, 1, "30/04/2031"},
                     New Object() {9803, 4, 1, "10/05/2031"}, New Object() {9804, 4, 9800, "15/04/2031"}}
        For Each Fila As Object() In Filas
            Ejecutar("INSERT INTO CONCOMPRAS (CODCONCOMPRA, CODEMPRESA, CODCOMPROBANTE, CODSUCURSAL, NUMCOMPROBANTE, FECCOMPROBANTE, LOCALES) VALUES (@p0, 1, @p1, @p2, @p0, @p3, 1)", Fila)
            Ejecutar("INSERT INTO CONCOMPRASDETALLE (CODCONCOMPRA, CONLINEA, CODPLANCUENTA) VALUES (@p0, 1, 9801)", Fila(0))
        Next
        Escribir(Pantalla.TextBox7, "01/04/2031")
        Escribir(Pantalla.TextBox8, "30/04/2031")
        Pulsar(Pantalla.Button1, DialogResult.Yes)
        Assert.AreEqual({"Desea revertir las devoluciones de las tiendas?"}, Preguntas)
        Assert.AreEqual(0, Ejecutar("SELECT COUNT(*) FROM CONCOMPRAS WHERE CODCONCOMPRA IN (9801, 9802)"))
        Assert.AreEqual(0, Ejecutar("SELECT COUNT(*) FROM CONCOMPRASDETALLE WHERE CODCONCOMPRA IN (9801, 9802)"))
        Assert.AreEqual(2, Ejecutar("SELECT COUNT(*) FROM CONCOMPRAS WHERE CODCONCOMPRA IN (9803, 9804)"))
    End Sub

    <Test>
    Public Sub DatoMaloDaSuMensajeYNoImporta()
        Llenar("31/02/2031", "31/07/2031")
        Assert.AreEqual("La fecha desde introducida no es válida", Pantalla.WinPopup1.WinPopupMensaje)
        Assert.AreEqual("La fecha desde introducida no es válida", Pulsar(Pantalla.cmdImportar, DialogResult.Yes))

        Escribir(Pantalla.TextBox7, "01/07/2031")
        Escribir(Pantalla.TextBox4, " ")
        Assert.AreEqual("Debe completar un comentario para el debe", Pulsar(Pantalla.cmdImportar, DialogResult.Yes))

        Escribir(Pantalla.TextBox4, "Devolucion de tiendas")
        Escribir(Pantalla.TxtConta2, "98999")
        Assert.AreEqual("La cuenta contable no existe, Verifique!!!", Pantalla.WinPopup1.WinPopupMensaje)
        Assert.AreEqual("Debe cargar una cuenta contable para el Haber", Pulsar(Pantalla.cmdImportar, DialogResult.Yes))

        Assert.IsEmpty(Preguntas)
        Assert.AreEqual(0, Compras("001-098-0000007"))
    End Sub

    <Test>
    Public Sub AsteriscoBuscaYValidarDescribe()
        Tecla(Pantalla.TxtConta2, "*"c, "Caja 98")
        CollectionAssert.Contains(Listado, "Caja 98")
        CollectionAssert.DoesNotContain(Listado, "Caja 98 resumen")
        Assert.AreEqual("98002", Pantalla.TxtConta2.Cuenta)
        Escribir(Pantalla.TxtConta2, "98002")
        Assert.AreEqual(9802, Pantalla.TxtConta2.Tag)
        Assert.AreEqual("Caja 98", Pantalla.Label10.Text)
        Assert.AreEqual("Fecha de hoy cargada como fecha del comprobante", Tecla(Pantalla.TextBox7, "*"c))
        Assert.AreEqual(Today.ToString("dd/MM/yyyy"), Pantalla.TextBox7.Text)
        Tecla(Pantalla.TextBox1, "*"c, "Centro 98")
        Assert.AreEqual("CC98", Pantalla.TextBox1.Text)
        Escribir(Pantalla.TextBox1, "NOHAY98")
        Assert.AreEqual(0, Pantalla.TextBox1.Tag)
        Assert.AreEqual("Codigo no existe...Verifique!!!", Pantalla.WinPopup1.WinPopupMensaje)
    End Sub

    <Test>
    Public Sub ColoresSeGuardanAlCerrarYSeLeenAlAbrir()
        Dim Antes As System.Drawing.Color = Pantalla.TopLeftColor.Color
        Try
            Pantalla.TopLeftColor.Color = System.Drawing.Color.Red
            Cerrar()
            Abrir()
            Assert.AreEqual(System.Drawing.Color.Red, Pantalla.TopLeftColor.Color)
        Finally
            Pantalla.TopLeftColor.Color = Antes
        End Try
    End Sub
End Class
