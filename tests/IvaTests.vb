Imports System.Globalization
Imports System.Threading
Imports NUnit.Framework

''' <summary>
''' SentIva.Iva on the stand-in. Its rows: accounts 3001 and 3002 of company 1. Every rate it saves is
''' deleted again, so the IVA table is empty before and after (the first code is 1 only then).
''' </summary>
<TestFixture>
Public Class IvaTests
    Private Iva As New SentIva.Iva

    <Test>
    Public Sub TasaSeGrabaModificaListaDescribeYBorra()
        BaseDeDatos.Ejecutar("INSERT INTO PLANCUENTAS (CODPLANCUENTA, CODEMPRESA, NUMPLANCUENTA, DESPLANCUENTA) VALUES (@p0, 1, '2.1.3', 'IVA a pagar'), (@p1, 1, '1.1.5', 'IVA credito fiscal')", 3001, 3002)
        ' The first rate gets code 1; the second one, saved as the company's preferred rate, takes
        ' that mark from the first.
        Assert.AreEqual(1, Iva.Insertar(1, "1", "10", "IVA 10%", "10", "0,0909", "1", "3001", "3002"))
        Assert.AreEqual(2, Iva.Insertar(1, "1", "5", "IVA 5%", "5", "0,0476", "1", "0", "0"))
        Assert.AreEqual(0, BaseDeDatos.Ejecutar("SELECT PRIORIDAD FROM IVA WHERE CODIVA = 1"))
        Assert.AreEqual(1, BaseDeDatos.Ejecutar("SELECT PRIORIDAD FROM IVA WHERE CODIVA = 2"))

        Assert.IsTrue(Iva.Modificar(2, 1, 1, "5", "IVA 5% servicios", "5,5", "0,0521", "0", "3001", "0"))
        Assert.AreEqual(5.5D, BaseDeDatos.Ejecutar("SELECT PORCENTAJEIVA FROM IVA WHERE CODIVA = 2"))
        ' On a machine whose culture writes the time otherwise, the change is made all the same.
        Dim Cultura As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("ko-KR")
        Try
            Assert.IsTrue(Iva.Modificar(2, 1, 1, "5", "IVA 5% bienes", "5", "0,0476", "0", "3001", "0"))
        Finally
            Thread.CurrentThread.CurrentCulture = Cultura
        End Try
        Assert.AreEqual("IVA 5% bienes", BaseDeDatos.Ejecutar("SELECT DESIVA FROM IVA WHERE CODIVA = 2"))

        Assert.AreEqual(2, Iva.DsRecorrerCodigo(1).Tables(0).Select("CODIVA IN (1, 2)").Length)
        Dim Tasa As DataRow = Iva.DsRecorrerDescripcion(1, 1).Tables(0).Rows(0)
        Assert.AreEqual("IVA 10%", Tasa("DESIVA"))
        Assert.AreEqual(0.0909D, Tasa("COHEFICIENTE"))
        Assert.AreEqual("2.1.3", Tasa("NUMCUENTADEBE"))
        Assert.AreEqual("IVA credito fiscal", Tasa("DESCUENTAHABER"))

        Assert.IsTrue(Iva.Eliminar("1 "))
        Assert.IsTrue(Iva.Eliminar("2"))
        Assert.AreEqual(0, BaseDeDatos.Ejecutar("SELECT COUNT(*) FROM IVA WHERE CODIVA IN (1, 2)"))
    End Sub

    <Test>
    Public Sub TasaQueNoSePuedeGrabarDaCeroYNoQueda()
        Assert.AreEqual(0, Iva.Insertar(1, "1", "99", "IVA mal escrito", "diez", "0", "0", "0", "0"))
        Assert.AreEqual(0, BaseDeDatos.Ejecutar("SELECT COUNT(*) FROM IVA WHERE DESIVA = @p0", "IVA mal escrito"))
    End Sub
End Class
