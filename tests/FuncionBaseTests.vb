Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Windows.Forms
Imports NUnit.Framework

''' <summary>
''' Funcion.Funcion jobs on the stand-in. Its rows: cost centre 91 and account 9100 of company 1,
''' cost centres 9201 and 9205 of company 92, the settings of company 93 (currencies 2 and 1) with
''' their quotes, currencies 9401 and 9402 of company 94, system S95 with module 95 and the rights of
''' users 1 and 2 on it, supplier,
''' customer, purchase and sale 9600.
''' </summary>
<TestFixture>
Public Class FuncionBaseTests
    Private Fn As New Funcion.Funcion

    <OneTimeSetUp>
    Public Sub Datos()
        ' Runs once before any test of the fixture. Cost centre 91 of company 1 (number CC91,
        ' description 'Centro 91') is the row every lookup in CodigosSeValidanYDescriben and
        ' ListasParaBuscar looks for.
        BaseDeDatos.Ejecutar("INSERT INTO CENTROCOSTO (CODCENTRO, CODEMPRESA, NUMCENTRO, DESCENTRO, PRIORIDAD) VALUES (91, 1, 'CC91', 'Centro 91', 0)")
        ' Company 93's settings name currency 2 first and currency 1 second.
        ' MonedaPredeterminadaYCotizaciones relies on that order: the '1' columns carry currency
        ' 2's quotes (DOLARES) and the '2' columns carry currency 1's. DecimalPrincipal(93) is
        ' also checked against this row.
        BaseDeDatos.Ejecutar("INSERT INTO CONFIGURACION (CODEMPRESA, MONEDA1, MONEDA2) VALUES (93, 2, 1)")
    End Sub

    ''' <summary>The values of one column of a reader the library hands back, which is then closed.</summary>
    Private Function Valores(ByVal Lector As SqlDataReader, ByVal Columna As String) As List(Of String)
        ' Collects one column of every row as strings, so CollectionAssert can test membership
        ' without caring about row order.
        Dim Lista As New List(Of String)
        While Lector.Read()
            ' Concatenating with "" turns DBNull into an empty string instead of throwing. Trim
            ' strips any padding, so the value compares equal to plain literals such as "CC91".
            Lista.Add(Trim(Lector(Columna) & ""))
        End While
        ' Closing the reader here is what lets the lookup's connection go back to the pool; the
        ' Max Pool Size=2 check in MovimientosDelPeriodoYOrigenDelAsiento depends on it.
        Lector.Close()
        Return Lista
    End Function

    <Test>
    Public Sub CodigosSeValidanYDescriben()
        Assert.IsTrue(Fn.Validar_Tabla_cod_string("CODCENTRO", "CENTROCOSTO", "NUMCENTRO", "CC91", "1"))
        Assert.IsFalse(Fn.Validar_Tabla_cod_string("CODCENTRO", "CENTROCOSTO", "NUMCENTRO", "NOHAY", "1"))
        ' This variant returns the found code (91) rather than a Boolean, and 0 when nothing
        ' matches.
        Assert.AreEqual(91, Fn.Validar_Tabla_Sin_Empresa("CODCENTRO", "CENTROCOSTO", "NUMCENTRO", "CC91"))
        Assert.AreEqual(0, Fn.Validar_Tabla_Sin_Empresa("CODCENTRO", "CENTROCOSTO", "NUMCENTRO", "NOHAY"))
        ' The third argument is a WHERE fragment ending in "CODEMPRESA ="; the company number
        ' passed last completes it.
        Assert.IsTrue(Fn.Validar_NumCodigo("CODCENTRO", "CENTROCOSTO", "NUMCENTRO = 'CC91' AND CODEMPRESA =", 1))
        Assert.IsFalse(Fn.Validar_NumCodigo("CODCENTRO", "CENTROCOSTO", "NUMCENTRO = 'NOHAY' AND CODEMPRESA =", 1))
        ' Company 999 has no cost centre, so the same table gives False.
        Assert.IsTrue(Fn.ExisteResgistroParaMiEmpresa("CENTROCOSTO", 1))
        Assert.IsFalse(Fn.ExisteResgistroParaMiEmpresa("CENTROCOSTO", 999))
        Assert.AreEqual("Centro 91", Fn.Descripcion_Tabla_VENTAS("DESCENTRO", "CENTROCOSTO", "NUMCENTRO", "CC91", 1))
        ' The looked-up column comes back under the alias NUMCODIGO, in the adapter's default
        ' table name "Table".
        Assert.AreEqual("CC91", Fn.DsRecorrerTabla("NUMCENTRO", "CENTROCOSTO", "CODCENTRO", "91", 1).Tables("Table").Rows(0)("NUMCODIGO"))
    End Sub

    <Test>
    Public Sub ListasParaBuscar()
        ' Account 9100 carries sub-account '9.1.1', which BuscarCuenta lists under its SubCuenta
        ' column.
        BaseDeDatos.Ejecutar("INSERT INTO PLANCUENTAS (CODPLANCUENTA, CODEMPRESA, NUMPLANCUENTA, DESPLANCUENTA, SUBCUENTA) VALUES (9100, 1, '9.1', 'Cuenta 91', '9.1.1')")
        CollectionAssert.Contains(Valores(Fn.Buscar("CODCENTRO", "NUMCENTRO", "DESCENTRO", "CENTROCOSTO", "1", 1), "NumCodigo"), "CC91")
        CollectionAssert.Contains(Valores(Fn.ConBuscar("CODCENTRO", "DESCENTRO", "CENTROCOSTO", 1), "Descripcion"), "Centro 91")
        ' An empty condition still yields a listing that includes code 91.
        CollectionAssert.Contains(Valores(Fn.Buscar_Where("CODCENTRO", "NUMCENTRO", "DESCENTRO", "CENTROCOSTO", "", 1), "Codigo"), "91")
        CollectionAssert.Contains(Valores(Fn.Buscar_Tabla("CODCENTRO", "NUMCENTRO", "DESCENTRO", "CENTROCOSTO", "CODEMPRESA =", 1), "Codigo"), "91")
        CollectionAssert.Contains(Valores(Fn.BuscarCuenta("1", 2), "SubCuenta"), "9.1.1")
        ' Buscar2 returns a DataTable rather than a reader, so it is filtered with Select instead
        ' of Valores.
        Assert.AreEqual(1, Fn.Buscar2("CODCENTRO", "NUMCENTRO", "DESCENTRO", "CENTROCOSTO", "1").Select("Codigo = 91").Length)
        Assert.AreEqual(1, Fn.CargarBuscadorGrilla("CENTROCOSTO", "CODCENTRO", "NUMCENTRO", "DESCENTRO", "1", 1).Select("DESCRIPCION = 'Centro 91'").Length)
        ' The grid loader closes the connection it opened.
        Dim Conexion As SqlConnection = GetType(Funcion.Funcion).GetField("cnn", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Fn)
        ' The connection is read through reflection from the private field cnn. It must be Closed
        ' once CargarBuscadorGrilla has returned.
        Assert.AreEqual(ConnectionState.Closed, Conexion.State)
    End Sub

    <Test>
    Public Sub ClavesMayores()
        ' Only the keys and the company are filled. 9205 being larger than 9201 is what
        ' UltimoAsiento must pick.
        BaseDeDatos.Ejecutar("INSERT INTO CENTROCOSTO (CODCENTRO, CODEMPRESA) VALUES (9201, 92), (9205, 92)")
        ' Maximo works over the whole table, whatever the company, so the expected value is read
        ' from the database instead of assumed; other fixtures also add cost centres.
        Dim Mayor As Long = CLng(BaseDeDatos.Ejecutar("SELECT MAX(CODCENTRO) FROM CENTROCOSTO"))
        Assert.AreEqual(Mayor, Fn.Maximo("CODCENTRO", "CENTROCOSTO"))
        Dim Cnn As SqlConnection = New BD.ABD().Abrir()
        Try
            ' MaximoMas1 runs on a connection the caller opened, and the caller closes it in
            ' Finally.
            Assert.AreEqual(Mayor + 1, Fn.MaximoMas1("CODCENTRO", "CENTROCOSTO", Cnn))
        Finally
            Cnn.Close()
        End Try
        ' Restricted to company "92", the highest code is 9205, returned as a string even though
        ' rows of other companies exist.
        Assert.AreEqual("9205", Fn.UltimoAsiento("CODCENTRO", "CENTROCOSTO", "92"))
    End Sub

    <Test>
    Public Sub PeriodoDeLaEmpresa()
        ' Company 1's period runs from 1 Jan 2020 to the last second of 31 Dec 2039.
        Assert.AreEqual(#1/1/2020#, CDate(Fn.Periodo_Fecha_Inicio(1)))
        Assert.AreEqual(#12/31/2039 11:59:59 PM#, CDate(Fn.Periodo_Fecha_Fin(1)))
        ' Dates are read day-first: "10/03/2024" is 10 March 2024, inside the period. "31/12/2019"
        ' is one day before its start, so it gives False.
        Assert.IsTrue(Fn.FechaEnPeriodo("10/03/2024", 1))
        Assert.IsFalse(Fn.FechaEnPeriodo("31/12/2019", 1))
    End Sub

    <Test>
    Public Sub MonedaPredeterminadaYCotizaciones()
        ' Currency 2 has quotes on 1 March (7000 sale, 6900 purchase) and 5 March (7100/7050);
        ' currency 1 has a flat 1 from 1 January.
        BaseDeDatos.Ejecutar("INSERT INTO COTIZACION (CODEMPRESA, CODMONEDA, FECHAMOVIMIENTO, FACTORVENTA, FACTORCOBRO) VALUES " &
                             "(93, 2, '01/03/2024', 7000, 6900), (93, 2, '05/03/2024', 7100, 7050), (93, 1, '01/01/2024', 1, 1)")
        Assert.AreEqual(1, Fn.Moneda_Predeterminada(1).Tables(0).Rows(0)("CODMONEDA"))
        ' For 4 March, the 5 March quote is still in the future. The 1 March one (7000/6900) is
        ' the latest on or before that date.
        Dim Cotizacion As DataRow = Fn.Moneda_Cotizacion(93, 2, "04/03/2024").Tables("Table").Rows(0)
        Assert.AreEqual("DOLARES", Cotizacion("DesMoneda1"))
        Assert.AreEqual(7000, Cotizacion("Cotizacion1Venta"))
        Assert.AreEqual(6900, Cotizacion("Cotizacion1Compra"))
        Assert.AreEqual(1, Cotizacion("Cotizacion2Venta"))
        ' For 10 March, the latest quote of currency 2 is the 5 March one: 7100 sale and 7050
        ' purchase.
        Cotizacion = Fn.Moneda_Cotizacion_RALRELIX(93, "10/03/2024").Tables(0).Rows(0)
        Assert.AreEqual(7100, Cotizacion("Cotizacion1Venta"))
        Assert.AreEqual(7050, Cotizacion("Cotizacion1Compra"))
    End Sub

    <Test>
    Public Sub PrioridadSeBuscaYSeQuita()
        ' Only 9401 has PRIORIDAD 1, so it is company 94's default currency.
        BaseDeDatos.Ejecutar("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA, PRIORIDAD) VALUES (9401, 94, 'G94', 'Guaranies', 1), (9402, 94, 'D94', 'Dolares', 0)")
        Assert.AreEqual(9401, Fn.Predeterminado("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", 94).Tables("Table").Rows(0)("CODMONEDA"))
        Assert.IsTrue(Fn.ExistePrioridad("MONEDA", "CODMONEDA", 94))
        ' After this call no currency of company 94 keeps the priority mark.
        Assert.IsTrue(Fn.EstablerPrioridad("MONEDA", "1", "94"))
        Assert.IsFalse(Fn.ExistePrioridad("MONEDA", "CODMONEDA", 94))
        ' With no default left, Predeterminado returns an empty table rather than failing.
        Assert.AreEqual(0, Fn.Predeterminado("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", 94).Tables(0).Rows.Count)
    End Sub

    <Test>
    Public Sub PermisosDeSistemasYModulos()
        Assert.IsTrue(Fn.InsertarSistemas(1, 1, "S95", "SISTEMA 95"))
        Assert.IsTrue(Fn.SistemasExiste("SISTEMA 95", 1))
        ' The system's code is assigned on insert, so it is read back by its number before the
        ' module is attached to it.
        Dim Sistema As Long = CLng(BaseDeDatos.Ejecutar("SELECT CODSISTEMAS FROM SISTEMAS WHERE NUMSISTEMAS = 'S95'"))
        Assert.IsTrue(Fn.InsertarModulo(95, Sistema, "MODULO 95", 1, 1))
        Assert.IsTrue(Fn.ModulosExiste(95, Sistema, 1))
        Assert.IsTrue(Fn.ModificarModulos(95, Sistema, 1, 1, 1, 0, 0, 1, 0, 0, 0, 1, 1))
        ' PRINT is a T-SQL keyword, hence the brackets; the same applies to SELECT, INSERT,
        ' UPDATE, DELETE and DESC.
        Assert.AreEqual(1, BaseDeDatos.Ejecutar("SELECT [PRINT] FROM MODULOS WHERE CODMODULO = 95"))
        ' The user's rights on the module: see, add, print and void.
        BaseDeDatos.Ejecutar("INSERT INTO MODULOUSUARIO (CODMODULO, CODUSUARIO, CODEMPRESA, [SELECT], [INSERT], [UPDATE], [DELETE], [PRINT], VENCIDAS, LIMITECREDITO, [DESC], ANULAR) " &
                             "VALUES (95, 1, 1, 1, 1, 0, 0, 1, 0, 0, 0, 1)")
        ' Nine buttons: B(0)..B(7) serve the variants with eight buttons, and B(8) is the report
        ' or void button.
        Dim B() As Button = Enumerable.Range(0, 9).Select(Function(i) New Button).ToArray()
        Assert.IsTrue(Fn.Otorgarpermisos_sin_reporte("MODULO 95", "S95", 1, "", "", "", "", B(0), B(1), B(2), B(3), B(4), B(5), B(6), B(7), 1))
        ' Only B(4) and B(7) end up hidden under the rights row above (see, add, print and void
        ' granted).
        Assert.AreEqual({True, True, True, True, False, True, True, False}, B.Take(8).Select(Function(x) x.Visible).ToArray())
        Assert.IsTrue(Fn.Otorgarpermisos_reportes("MODULO 95", "S95", 1, "", "", "", "", B(8), 1))
        Assert.IsTrue(Fn.Otorgarpermisos_sin_AlgunBoton("MODULO 95", "S95", 1, "", "", "", "", B(0), B(1), B(2), B(3), B(4), B(5), B(6), 1))
        ' B(8) is hidden first, so its becoming visible again proves the void right was applied.
        B(8).Visible = False
        Assert.IsTrue(Fn.Otorgarpermisos_sin_reporte_anular("MODULO 95", "S95", 1, "", "", "", "", B(0), B(1), B(2), B(3), B(4), B(5), B(6), B(7), B(8), 1))
        Assert.IsTrue(B(8).Visible)
        ' Those rights are company 1's: in company 2 the user gets none.
        Assert.IsFalse(Fn.Otorgarpermisos_sin_reporte("MODULO 95", "S95", 1, "", "", "", "", B(0), B(1), B(2), B(3), B(4), B(5), B(6), B(7), 2))
        ' A refused check hides all eight buttons instead of leaving them as they were.
        Assert.IsTrue(B.Take(8).All(Function(x) Not x.Visible))
        Assert.AreEqual(95, Fn.Entrar_OpciondeMenu(1, "MODULO 95", 1, "S95"))
        ' The module code 95 comes back only for the system it belongs to; under S96 the answer is
        ' 0.
        Assert.AreEqual(0, Fn.Entrar_OpciondeMenu(1, "MODULO 95", 1, "S96"))
        ' User 2 may only give discounts on the module, and that is enough to enter it.
        BaseDeDatos.Ejecutar("INSERT INTO MODULOUSUARIO (CODMODULO, CODUSUARIO, CODEMPRESA, [SELECT], [INSERT], [UPDATE], [DELETE], [PRINT], VENCIDAS, LIMITECREDITO, [DESC], ANULAR) " &
                             "VALUES (95, 2, 1, 0, 0, 0, 0, 0, 0, 0, 1, 0)")
        Assert.AreEqual(95, Fn.Entrar_OpciondeMenu(2, "MODULO 95", 1, "S95"))
    End Sub

    <Test>
    Public Sub DatosDeLaEmpresa()
        ' Company 1 is named 'EMPRESA PRINCIPAL', and its branch 1 is '1 CASA CENTRAL'.
        Assert.AreEqual(1, Fn.Empresa().Tables(0).Select("CODIGO = 1 AND NOMBRE = 'EMPRESA PRINCIPAL'").Length)
        Assert.AreEqual(1, Fn.Sucursal(1).Tables(0).Select("Codigo = 1 AND Nombre = '1 CASA CENTRAL'").Length)
        CollectionAssert.AreEqual({"1"}, Valores(Fn.DatosEmpresa(1, 1), "Codigo"))
        ' A row comes back only when the password matches; with a wrong one the reader is empty.
        CollectionAssert.AreEqual({"ADMIN"}, Valores(Fn.usuario("ADMIN", "admin", 1), "usuario"))
        CollectionAssert.IsEmpty(Valores(Fn.usuario("ADMIN", "otra", 1), "usuario"))
        ' Company 1 gives False and company 93, whose settings were written in Datos, gives True.
        Assert.IsFalse(Fn.DecimalPrincipal(1))
        Assert.IsTrue(Fn.DecimalPrincipal(93))
    End Sub

    <Test>
    Public Sub MovimientosDelPeriodoYOrigenDelAsiento()
        ' The supplier has a cedula: one without it hides a customer without RUC from the import
        ' screen's supplier job (see ConfirmaNetDevolucionTests).
        BaseDeDatos.Ejecutar("INSERT INTO PROVEEDOR (CODPROVEEDOR, CODEMPRESA, APELLIDO, NOMBRE, NUMCEDULA, RUC) VALUES (9600, 1, 'Zarate', 'Eva', '9600000', '80096000-1')")
        ' The purchase points at entry 9600 and the sale at entry 9601; AsientoDeDonde maps those
        ' entries back to their ledger.
        BaseDeDatos.Ejecutar("INSERT INTO CONCOMPRAS (CODCONCOMPRA, CODEMPRESA, CODPROVEEDOR, FECCOMPROBANTE, CODASIENTO) VALUES (9600, 1, 9600, '05/03/2024', 9600)")
        BaseDeDatos.Ejecutar("INSERT INTO CLIENTES (CODCLIENTE, CODEMPRESA, APELLIDO, NOMBRE) VALUES (9600, 1, 'Zarate', 'Luis')")
        BaseDeDatos.Ejecutar("INSERT INTO CONVENTAS (CODCONVENTAS, CODEMPRESA, CODCLIENTE, CODIVA, NUMCOMPROBANTE, FECCOMPROBANTE, CODASIENTO) VALUES (9600, 1, 9600, 1, '9600', '05/03/2024', 9601)")
        ' DESCRIPCION is built as "Apellido, Nombre".
        CollectionAssert.Contains(Valores(Fn.BuscarMovimientoCompra(1, 1, MIVA:=True), "DESCRIPCION"), "Zarate, Eva")
        CollectionAssert.Contains(Valores(Fn.BuscarMovimientoVenta(1, 1), "DESCRIPCION"), "Zarate, Luis")
        ' The ledger name comes back with a leading space.
        Assert.AreEqual(" Compras", Fn.AsientoDeDonde(1, 9600))
        Assert.AreEqual(" Ventas", Fn.AsientoDeDonde(1, 9601))
        ' An entry of neither ledger gets no name.
        Assert.IsNull(Fn.AsientoDeDonde(1, 9699))
        ' Closing the lookup's reader gives its connection back, so a pool of two is enough.
        BaseDeDatos.ConConect(BaseDeDatos.Conexion & ";Max Pool Size=2;Connect Timeout=1",
                              Sub()
                                  ' Three lookups exceed a pool of two. A connection that was
                                  ' never given back would make the third wait out the one-second
                                  ' timeout and fail.
                                  For i As Integer = 1 To 3
                                      CollectionAssert.IsNotEmpty(Valores(Fn.BuscarMovimientoCompra(1, 1, MIVA:=True), "DESCRIPCION"))
                                  Next
                              End Sub)
    End Sub

    <Test>
    Public Sub RespaldoSeEscribeSeComprimeYSeBorra()
        ' A GUID in "N" format gives each run its own folder, so leftovers of an earlier run
        ' cannot be counted.
        Dim Carpeta As String = Path.Combine(Path.GetTempPath(), "ElnoTro-respaldo-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Carpeta)
        Try
            ' A destination folder that does not exist yields False instead of an exception.
            Assert.IsFalse(New Funcion.Funcion().Backup(Path.Combine(Carpeta, "no-existe"), False, False))
            Assert.IsTrue(Fn.Backup(Carpeta, False, False))
            Assert.AreEqual(1, Directory.GetFiles(Carpeta, "*.ondabck").Length)
            ' With both flags on, the backup is compressed into a zip and the loose .ondabck file
            ' is removed, so none remains.
            Assert.IsTrue(Fn.Backup(Carpeta, True, True))
            Assert.AreEqual(0, Directory.GetFiles(Carpeta, "*.ondabck").Length)
            ' Single() fails unless exactly one zip exists, and then unless it holds exactly one
            ' entry.
            Using Zip As ZipArchive = ZipFile.OpenRead(Directory.GetFiles(Carpeta, "*.zip").Single())
                StringAssert.EndsWith(".ondabck", Zip.Entries.Single().Name)
                Assert.Greater(Zip.Entries.Single().Length, 0)
            End Using
        Finally
            ' The recursive delete in Finally removes the folder even when an assertion fails.
            Directory.Delete(Carpeta, True)
        End Try
    End Sub
End Class
