Imports NUnit.Framework

''' <summary>
''' SentClientes.Clientes on the stand-in. Its rows: account 8100 of company 1, and a currency of
''' company 8 with decimals. Customer codes are the library's own (MAX + 1).
''' </summary>
<TestFixture>
Public Class ClientesTests
    ''' <summary>
    ''' Both tests share this Clientes instance and read their results back through its own Ds
    ''' methods.
    ''' </summary>
    Private Clientes As New SentClientes.Clientes

    <Test>
    Public Sub ClienteSeGrabaListaDescribeModificaYBorra()
        ' Account 8100 is seeded so that the customer's "8100" comes back as NUMPLANCUENTA '1.1.4'
        ' in the description row.
        BaseDeDatos.Ejecutar("INSERT INTO PLANCUENTAS (CODPLANCUENTA, CODEMPRESA, NUMPLANCUENTA, DESPLANCUENTA) VALUES (8100, 1, '1.1.4', 'Deudores por ventas')")
        ' Insertar returns the new code, and 0 means nothing was saved. The limit and the date go
        ' in as text and come back typed: "1500.5" as the decimal 1500.5, and the date as the same
        ' dd/MM/yyyy text.
        Dim Codigo As Integer = Clientes.Insertar("C81", "Maria", "Lopez", 1, 1, "8100", 0, 0, 0, 0, "2345678", "80081000-1", "Calle 3",
                                                  "021 222", "", "", "maria@correo.py", "", "1500.5", "01/02/2024", "", "Nota", 30, "CREDITO")
        Assert.AreNotEqual(0, Codigo)
        ' Exactly one row with the new code in company 1's list shows the insert did not repeat.
        Assert.AreEqual(1, Clientes.DsRecorrerCodigo(1).Tables(0).Select("CODCLIENTE = " & Codigo).Length)
        Dim Fila As DataRow = Clientes.DsRecorrerDescripcion(Codigo, 1).Tables(0).Rows(0)
        Assert.AreEqual("C81", Fila("NUMCLIENTE"))
        Assert.AreEqual("01/02/2024", Fila("FECHAINGRESO"))
        Assert.AreEqual(1500.5D, Fila("LIMCREDITO"))
        Assert.AreEqual(0D, Fila("PORCENTAJE"))
        Assert.AreEqual("1.1.4", Fila("NUMPLANCUENTA"))

        ' The account "0" reads back as an empty NUMPLANCUENTA, and the due days change from 30 to
        ' 60.
        Assert.IsTrue(Clientes.Modificar(Codigo, "C81", "Maria Jose", "Lopez", 1, 1, "0", 0, 0, 0, 0, "2345678", "80081000-1", "Calle 4",
                                         "021 222", "", "", "maria@correo.py", "", "2000", "01/02/2024", "5", "Nota", 60, "CREDITO"))
        Fila = Clientes.DsRecorrerDescripcion(Codigo, 1).Tables(0).Rows(0)
        Assert.AreEqual("Maria Jose", Fila("NOMBRE"))
        Assert.AreEqual("", Fila("NUMPLANCUENTA"))
        Assert.AreEqual(60, Fila("DIASVENCIMIENTO"))

        ' After Eliminar, which takes the code as text, the description query returns an empty
        ' table rather than failing.
        Assert.IsTrue(Clientes.Eliminar(CStr(Codigo)))
        Assert.AreEqual(0, Clientes.DsRecorrerDescripcion(Codigo, 1).Tables(0).Rows.Count)
    End Sub

    <Test>
    Public Sub DecimalesDeLaMonedaPredeterminada()
        ' Only company 8 gets this two-decimal currency, so DecimalPredeterminada is true for
        ' company 8 and false for company 1 as seeded.
        BaseDeDatos.Ejecutar("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA, PRIORIDAD, DECIMALES) VALUES (8001, 8, 'USD', 'Dolares', 1, 2)")
        Assert.IsFalse(Clientes.DecimalPredeterminada(1))
        Assert.IsTrue(Clientes.DecimalPredeterminada(8))
    End Sub
End Class
