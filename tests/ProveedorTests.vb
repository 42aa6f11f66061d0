Imports NUnit.Framework

''' <summary>
''' SentProveedor.Proveedor on the stand-in, through BD_Ventas.ABD. Its rows: zone and account 7100
''' of company 1. Supplier codes are the library's own (MAX + 1).
''' </summary>
<TestFixture>
Public Class ProveedorTests
    Private Proveedor As New SentProveedor.Proveedor

    <Test>
    Public Sub ProveedorSeGrabaListaDescribeModificaYBorra()
        BaseDeDatos.Ejecutar("INSERT INTO ZONA (CODZONA, CODEMPRESA, NUMZONA, DESZONA) VALUES (7100, 1, 'Z71', 'Zona 71')")
        BaseDeDatos.Ejecutar("INSERT INTO PLANCUENTAS (CODPLANCUENTA, CODEMPRESA, NUMPLANCUENTA, DESPLANCUENTA) VALUES (7100, 1, '2.1.1', 'Proveedores')")
        ' Insertar is called with zone "7100" to match the ZONA row added above, and with a last
        ' argument of "0", which is why the row later reads CODPLANCUENTA 0.
        Dim Codigo As Integer = Proveedor.Insertar(0, 1, "1", "P71 NC", "Gomez", "Ana", "1234567", "80071000-1", "Calle 1", "021 111",
                                                   "0981 111", "", "ana@correo.py", "", "Nota", "7100", "0")
        ' A code of 0 means the insert failed, as the second test shows, so any other value is the
        ' new supplier's code.
        Assert.AreNotEqual(0, Codigo)
        Assert.AreEqual(1, Proveedor.DsRecorrerCodigo(1).Tables(0).Select("CODPROVEEDOR = " & Codigo).Length)
        Assert.AreEqual(1, Proveedor.Dsstock1().Tables(0).Select("CODPROVEEDOR = " & Codigo).Length)
        ' DsRecorrerDescripcion returns the supplier with the zone and account descriptions, so
        ' DESZONA shows that the zone code was stored.
        Dim Fila As DataRow = Proveedor.DsRecorrerDescripcion(Codigo, 1).Tables(0).Rows(0)
        Assert.AreEqual("P71 NC", Fila("NUMPROVEEDOR"))
        Assert.AreEqual("Zona 71", Fila("DESZONA"))
        Assert.AreEqual(0, Fila("CODPLANCUENTA"))

        ' The same call with the last argument changed to "7100" links the supplier to the
        ' PLANCUENTAS row, so DESPLANCUENTA now reads "Proveedores".
        Assert.IsTrue(Proveedor.Modificar(Codigo, 1, "1", "P71 NC", "Gomez", "Ana Maria", "1234567", "80071000-1", "Calle 2", "021 111",
                                          "0981 111", "", "ana@correo.py", "", "Nota", "7100", "7100"))
        Fila = Proveedor.DsRecorrerDescripcion(Codigo, 1).Tables(0).Rows(0)
        Assert.AreEqual("Ana Maria", Fila("NOMBRE"))
        Assert.AreEqual("Proveedores", Fila("DESPLANCUENTA"))

        Assert.IsTrue(Proveedor.Eliminar(CStr(Codigo)))
        Assert.AreEqual(0, Proveedor.Dsstock1().Tables(0).Select("CODPROVEEDOR = " & Codigo).Length)
    End Sub

    <Test>
    Public Sub ProveedorQueNoSePuedeGrabarDaCeroYNoQueda()
        ' The zone given as "sin zona" makes Insertar fail and return 0.
        Assert.AreEqual(0, Proveedor.Insertar(0, 1, "1", "P72 NC", "Rios", "Luis", "", "", "", "", "", "", "", "", "", "sin zona", "0"))
        ' The count then proves that no supplier row was left behind.
        Assert.AreEqual(0, BaseDeDatos.Ejecutar("SELECT COUNT(*) FROM PROVEEDOR WHERE NUMPROVEEDOR = 'P72 NC'"))
    End Sub
End Class
