Imports NUnit.Framework

''' <summary>
''' SentLibroVentas.LibroVenta on the stand-in, for company 1 (its period is 2020-2039). Its rows:
''' customer, voucher type, cost centre and VAT rate 8600 (the rate is deleted again at the end, as
''' IvaTests needs an empty IVA table), and branch 6 for the reverted import. Sale codes are the
''' library's own (MAX + 1); voucher numbers are digits, as NuevoComprobante reads them as numbers.
''' </summary>
<TestFixture>
Public Class LibroVentaTests
    ''' <summary>
    ''' NUnit shares one fixture instance between its tests, so every test here uses this same
    ''' LibroVenta object.
    ''' </summary>
    Private Libro As New SentLibroVentas.LibroVenta

    <OneTimeSetUp>
    Public Sub Datos()
        ' Every row uses code 8600 so that the arguments of Vender and InsertarMIVA resolve:
        ' customer Perez, Juan; voucher type F86; cost centre CC86.
        BaseDeDatos.Ejecutar("INSERT INTO CLIENTES (CODCLIENTE, CODEMPRESA, NUMCLIENTE, APELLIDO, NOMBRE, RUC) VALUES (8600, 1, 'C86', 'Perez', 'Juan', '80086000-1')")
        BaseDeDatos.Ejecutar("INSERT INTO TIPOCOMPROBANTE (CODCOMPROBANTE, CODEMPRESA, NUMTIPOCOMPRO, DESCOMPROBANTE) VALUES (8600, 1, 'F86', 'Factura')")
        BaseDeDatos.Ejecutar("INSERT INTO CENTROCOSTO (CODCENTRO, CODEMPRESA, NUMCENTRO, DESCENTRO, PRIORIDAD) VALUES (8600, 1, 'CC86', 'Ventas', 0)")
        ' The rate is 10 percent with coefficient 11, matching the "10" and "11" that Vender
        ' passes.
        BaseDeDatos.Ejecutar("INSERT INTO IVA (CODIVA, CODEMPRESA, NUMIVA, DESIVA, PORCENTAJEIVA, COHEFICIENTE, PRIORIDAD) VALUES (8600, 1, '86', 'IVA 10%', 10, 11, 0)")
    End Sub

    <OneTimeTearDown>
    Public Sub Borrar()
        ' Only the rate is removed; the customer, voucher type and cost centre stay.
        BaseDeDatos.Ejecutar("DELETE FROM IVA WHERE CODIVA = 8600")
    End Sub

    ''' <summary>A sale of 1000 + 100 VAT to customer 8600, through LibroVenta.Insertar.</summary>
    Private Function Vender(ByVal Numero As String, ByVal Fecha As String, Optional ByVal Sucursal As String = "1", Optional ByVal Comentario As String = "Debe") As String()
        ' Result (0) is the new sale code and (1) the sale number; both are "-1" when the sale
        ' cannot be written. Totals are 1100 with 100 VAT on 1000 taxable.
        Return Libro.Insertar(0, 1, 1, "8600", Sucursal, "1", "8600", "8602", "8601", "8603", Numero, Fecha, "1", "0", "0",
                              "1100", "100", "1", "1", "1000", 8600, "", "", 8600, "10", "11", 0, Comentario, "Haber", 0, "1", "12345")
    End Function

    Private Function InsertarMIVA(ByVal Numero As String, ByVal Detalle As DataTable) As String()
        ' Same shape as Vender, but the VAT comes from the Detalle table instead of a single rate.
        ' The date is fixed at 12 March.
        Return Libro.InsertarMIVA(0, 1, 1, "8600", "1", "1", "8600", "8602", "8601", Numero, "12/03/2024", "1", "0", "0",
                                  "1000", "100", "1", "1", "1000", 8600, "", "", 0, "Debe", "Haber", 0, Detalle)
    End Function

    ''' <summary>LibroVenta.ModificarMIVA on a new object, as a screen that opens an existing entry calls it.</summary>
    Private Function ModificarMIVA(ByVal Codigo As Long, ByVal Numero As String, ByVal Detalle As DataTable) As Boolean
        ' Rewrites the sale with totals of 2000 plus 200 VAT and the given VAT lines.
        Return New SentLibroVentas.LibroVenta().ModificarMIVA(Codigo, 1, 1, "8600", "1", "1", "8600", "8602", "8601", Numero, "12/03/2024", "1", "0", "0",
                                   "2000", "200", "1", "1", "2000", 8600, "", "", 0, "Debe", "Haber", 0, Detalle)
    End Function

    ''' <summary>
    ''' CodIva is an Object so DBNull.Value can be passed to make the VAT line unwritable.
    ''' </summary>
    Private Function DetalleMIVA(ByVal CodIva As Object, ByVal Importe As Decimal) As DataTable
        Dim Tabla As DataTable = Nothing
        Tabla = New Funcion.Funcion().MakeTableMIVA(Tabla)
        ' The tax is a tenth of the amount (1000 gives 100). The last two values are accounts 8601
        ' and 8602.
        Tabla.Rows.Add(CodIva, "86", "IVA 10%", Importe, Importe / 10, 8601L, 8602L)
        Return Tabla
    End Function

    Private Function Cuenta(ByVal Tabla As String, ByVal Codigo As Long) As Integer
        ' The table name is concatenated; the sale code travels as parameter @p0.
        Return CInt(BaseDeDatos.Ejecutar("SELECT COUNT(*) FROM " & Tabla & " WHERE CODCONVENTAS = @p0", Codigo))
    End Function

    <Test>
    Public Sub VentaSeGrabaListaDescribeModificaYBorra()
        ' A comment is kept as typed, apostrophe included.
        Dim Codigo As Long = CLng(Vender("860001", "10/03/2024", Comentario:="Venta de D'Ana")(0))
        Assert.AreEqual(1, Cuenta("CONVENTAS", Codigo))
        ' A sale writes two detail lines and one MAGICIVA row.
        Assert.AreEqual(2, Cuenta("CONVENTASDETALLE", Codigo))
        Assert.AreEqual("Venta de D'Ana", BaseDeDatos.Ejecutar("SELECT COMENTARIO FROM CONVENTASDETALLE WHERE CODCONVENTAS = @p0 AND CONLINEA = 1", Codigo))
        Assert.AreEqual(1, Cuenta("MAGICIVA", Codigo))

        Assert.AreEqual(1, Libro.DsRecorrerCodigo(1, "01/03/2024", "31/03/2024").Tables(0).Select("CODCONVENTAS = " & Codigo).Length)
        Dim Venta As DataRow = Libro.DsRecorrerDescripcion(Codigo, 1).Tables(0).Rows(0)
        Assert.AreEqual("F86", Venta("NUMTIPOCOMPRO"))
        Assert.AreEqual("Perez, Juan", Venta("NOMBRE"))
        Assert.AreEqual(1100D, Venta("TOTALCOMPROBANTE"))
        ' "10/03/2024" was stored as 10 March, so the library reads the date day-first.
        Assert.AreEqual(#3/10/2024#, Venta("FECCOMPROBANTE"))

        ' Moves the sale to 11 March with 1500 taxable, 150 VAT and 1650 in total.
        Assert.IsTrue(Libro.Modificar(Codigo, 1, 1, "8600", "1", "1", "8600", "8602", "8601", "8603", "860001", "11/03/2024", "1", "0", "0",
                                      "1650", "150", "1", "1", "1500", 8600, "", "", 8600, "10", "11", 0, "Venta de D'Ana", "Haber", 0))
        Assert.AreEqual(150D, BaseDeDatos.Ejecutar("SELECT IMPORTEIVA FROM CONVENTAS WHERE CODCONVENTAS = @p0", Codigo))
        Assert.AreEqual("Venta de D'Ana", BaseDeDatos.Ejecutar("SELECT COMENTARIOD FROM CONVENTAS WHERE CODCONVENTAS = @p0", Codigo))

        ' Its lines go with it, and the next sale takes the freed number with lines of its own.
        Assert.IsTrue(Libro.Eliminar(CStr(Codigo)))
        Assert.AreEqual(0, Cuenta("CONVENTAS", Codigo))
        Assert.AreEqual(0, Cuenta("CONVENTASDETALLE", Codigo))
        Assert.AreEqual(0, Cuenta("MAGICIVA", Codigo))
        ' Codes are MAX + 1, so once the deleted sale was the highest, the next sale gets its code
        ' again.
        Assert.AreEqual(CStr(Codigo), Vender("860008", "10/03/2024")(0))
        ' The two lines are new ones; a missed delete would have left four.
        Assert.AreEqual(2, Cuenta("CONVENTASDETALLE", Codigo))
        Assert.AreEqual(1, Cuenta("MAGICIVA", Codigo))
    End Sub

    <Test>
    Public Sub ComprobanteExisteEnElRangoYDesconocidoDaCero()
        Dim Codigo As Long = CLng(Vender("860002", "10/03/2024")(0))
        Assert.AreEqual(Codigo, Libro.Existe_Comprobante(8600, "F86", "860002", 1, "01/03/2024", "31/03/2024"))
        ' The sale is dated 10 March, so a range starting on 11 March misses it and gives 0.
        Assert.AreEqual(0, Libro.Existe_Comprobante(8600, "F86", "860002", 1, "11/03/2024", "31/03/2024"))
        Assert.AreEqual(0, Libro.Existe_Comprobante(8600, "F86", "869999", 1, "01/03/2024", "31/03/2024"))
        ' An apostrophe in the number gives 0, not a SQL error.
        Assert.AreEqual(0, Libro.Existe_Comprobante(8600, "F86", "86'0002", 1, "01/03/2024", "31/03/2024"))
    End Sub

    <Test>
    Public Sub NumerosSiguientesDeVentaYComprobante()
        Dim Venta As Long = Libro.NuevaVenta(1)
        Dim Comprobante As Long = Libro.NuevoComprobante(1)
        ' The voucher number predicted by NuevoComprobante is used, and the sale number returned
        ' must be the one NuevaVenta predicted.
        Assert.AreEqual(CStr(Venta), Vender(CStr(Comprobante), "10/03/2024")(1))
        Assert.AreEqual(Venta + 1, Libro.NuevaVenta(1))
        Assert.AreEqual(Comprobante + 1, Libro.NuevoComprobante(1))
        ' Each number is read on a connection that is given back, so a pool of two is enough.
        BaseDeDatos.ConConect(BaseDeDatos.Conexion & ";Max Pool Size=2;Connect Timeout=1",
                              Sub()
                                  For i As Integer = 1 To 3
                                      ' Nothing is inserted in the loop, so each read must give
                                      ' the same next number.
                                      Assert.AreEqual(Comprobante + 1, Libro.NuevoComprobante(1))
                                  Next
                              End Sub)
    End Sub

    <Test>
    Public Sub VentaMIVASeGrabaListaDescribeModificaYBorra()
        Dim Codigo As Long = CLng(InsertarMIVA("860003", DetalleMIVA(8600, 1000D))(0))
        Assert.AreEqual(1, Libro.DsRecorrerCodigoMIVA(1, "01/03/2024", "31/03/2024").Tables(0).Select("CODCONVENTAS = " & Codigo).Length)
        Assert.AreEqual("Perez, Juan", Libro.DsRecorrerDescripcionCMIVA(Codigo, 1).Tables(0).Rows(0)("NOMBRE"))
        ' The VAT lines are listed by sale code passed as a string; the first argument is left
        ' empty.
        Dim Tasa As DataRow = Libro.DsRecorrerDescripcionMIVA("", CStr(Codigo)).Tables(0).Rows(0)
        Assert.AreEqual("IVA 10%", Tasa("DESIVA"))
        Assert.AreEqual(1000D, Tasa("IMPORTE"))

        Assert.IsTrue(ModificarMIVA(Codigo, "860003", DetalleMIVA(8600, 2000D)))
        Assert.AreEqual(2000D, BaseDeDatos.Ejecutar("SELECT IMPORTEGRABADA FROM CONVENTAS WHERE CODCONVENTAS = @p0", Codigo))
        Assert.AreEqual(2000D, BaseDeDatos.Ejecutar("SELECT IMPORTE FROM MAGICIVA WHERE CODCONVENTAS = @p0", Codigo))
        ' Modifying replaces the VAT line, leaving one row and not two.
        Assert.AreEqual(1, Cuenta("MAGICIVA", Codigo))

        Assert.IsTrue(Libro.EliminarMIVA(CStr(Codigo)))
        Assert.AreEqual(0, Cuenta("CONVENTAS", Codigo))
        Assert.AreEqual(0, Cuenta("MAGICIVA", Codigo))
    End Sub

    <Test>
    Public Sub ImportacionRevertidaBorraLasVentasDeLaSucursalYElPeriodo()
        ' Branch 6 and a January date, so reverting January for branch 6 touches no other sale.
        Dim Codigo As Long = CLng(Vender("860004", "15/01/2024", "6")(0))
        Assert.IsTrue(Libro.REVERTIRIMPORT("01/01/2024", "31/01/2024", 6))
        Assert.AreEqual(0, Cuenta("CONVENTAS", Codigo))
        Assert.AreEqual(0, Cuenta("CONVENTASDETALLE", Codigo))
        Assert.AreEqual(0, Cuenta("MAGICIVA", Codigo))
    End Sub

    <Test>
    Public Sub VentaQueNoSePuedeGrabarDaMenosUnoYNoQueda()
        ' 31 February does not exist, so nothing is written and both results are "-1".
        Assert.AreEqual({"-1", "-1"}, Vender("860005", "31/02/2024"))
        Assert.AreEqual(0, BaseDeDatos.Ejecutar("SELECT COUNT(*) FROM CONVENTAS WHERE NUMCOMPROBANTE = '860005'"))
    End Sub

    <Test>
    Public Sub DetalleMIVAQueFallaRevierteTodo()
        ' A VAT line without a rate code cannot be written: the whole entry is rolled back.
        Assert.AreEqual({"-1", "-1"}, InsertarMIVA("860006", DetalleMIVA(DBNull.Value, 1000D)))
        Assert.AreEqual(0, BaseDeDatos.Ejecutar("SELECT COUNT(*) FROM CONVENTAS WHERE NUMCOMPROBANTE = '860006'"))

        Dim Codigo As Long = CLng(InsertarMIVA("860007", DetalleMIVA(8600, 1000D))(0))
        ' A failed change returns False and leaves the earlier amounts of 1000 in both the header
        ' and the VAT line.
        Assert.IsFalse(ModificarMIVA(Codigo, "860007", DetalleMIVA(DBNull.Value, 2000D)))
        Assert.AreEqual(1000D, BaseDeDatos.Ejecutar("SELECT IMPORTEGRABADA FROM CONVENTAS WHERE CODCONVENTAS = @p0", Codigo))
        Assert.AreEqual(1000D, BaseDeDatos.Ejecutar("SELECT IMPORTE FROM MAGICIVA WHERE CODCONVENTAS = @p0", Codigo))
    End Sub
End Class
