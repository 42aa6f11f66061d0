Imports NUnit.Framework

''' <summary>
''' SentLibroCompra.LibroCompra on the stand-in, for company 1. Its rows: branch 7 (of company 7, so
''' that company 1's branch list stays as it is). Purchase codes are the library's own (MAX + 1).
''' </summary>
<TestFixture>
Public Class LibroCompraTests
    Private Libro As New SentLibroCompra.LibroCompra

    ''' <summary>An imported credit note (voucher type 4, LOCALES = 1) of 1000 + 100 VAT, as the program sends it.</summary>
    Private Function Comprar(ByVal Numero As String, ByVal Sucursal As String) As String()
        Return Libro.Insertar(1, 1, "4", Sucursal, "1", "8700", "8702", "Haber", "8701", "Debe", "", Numero, "20/03/2024", "1",
                              "0", "0", "1000", "100", "1", "1", "1000", 8700, 0, "10", "11", 0, 0, "12345678", 1, "1",
                              "", "", "1", "0", "0", "0", 0)
    End Function

    Private Function Cuenta(ByVal Tabla As String, ByVal Codigo As Long) As Integer
        Return CInt(BaseDeDatos.Ejecutar("SELECT COUNT(*) FROM " & Tabla & " WHERE CODCONCOMPRA = @p0", Codigo))
    End Function

    <Test>
    Public Sub CompraSeGrabaConSusLineasYSuMagicIVA()
        Dim Numero As Long = Libro.NuevaCompra(1)
        Dim Compra() As String = Comprar("001-001-0008701", "1")
        Dim Codigo As Long = CLng(Compra(0))
        Assert.AreEqual(CStr(Numero), Compra(1))
        Assert.AreEqual(Numero + 1, Libro.NuevaCompra(1))
        Assert.AreEqual(Codigo, Libro.Existe_ComprobanteCOPIA(4, "001-001-0008701", 1, "01/03/2024", "31/03/2024"))
        Assert.AreEqual(2, Cuenta("CONCOMPRASDETALLE", Codigo))
        Assert.AreEqual(1, Cuenta("DETTIPOOPERACION", Codigo))
        Assert.AreEqual(100D, BaseDeDatos.Ejecutar("SELECT IMPUESTO FROM MAGICIVA WHERE CODCONCOMPRA = @p0", Codigo))
    End Sub

    <Test>
    Public Sub ImportacionRevertidaBorraLasComprasDeLaCondicion()
        BaseDeDatos.Ejecutar("INSERT INTO SUCURSAL (CODSUCURSAL, CODEMPRESA, NUMSUCURSAL, DESSUCURSAL) VALUES (7, 7, '7', 'Sucursal 7')")
        Dim Codigo As Long = CLng(Comprar("001-001-0008702", "7")(0))
        Assert.IsTrue(Libro.REVERTIRIMPORT(" AND S.CODSUCURSAL = 7"))
        For Each Tabla As String In {"CONCOMPRAS", "CONCOMPRASDETALLE", "DETTIPOOPERACION", "MAGICIVA"}
            Assert.AreEqual(0, Cuenta(Tabla, Codigo), Tabla)
        Next
    End Sub
End Class
