Imports System.Data.SqlClient
Imports NUnit.Framework

''' <summary>
''' The database jobs the libraries rest on, through their own code and the SQL Server stand-in:
''' opening from Total.xml, looking codes up, a day-first date range, a transaction rolled back.
''' </summary>
<TestFixture>
Public Class BaseDeDatosTests
    Private Fn As New Funcion.Funcion

    Private Function Total() As Long
        Return CLng(XDocument.Load(BaseDeDatos.ArchivoTotal).<configuration>.<Usuario>.<add>.First(Function(x) x.@key = "Total").@value)
    End Function

    <Test>
    Public Sub AbrirConectaConTotalXmlYCuentaLaApertura()
        Dim Antes As Long = Total()
        Dim Cnn As SqlConnection = New BD.ABD().Abrir()
        Try
            Assert.AreEqual(ConnectionState.Open, Cnn.State)
            Assert.AreEqual("CONTA49", Cnn.Database)
            Assert.AreEqual(Antes + 1, Total())
        Finally
            Cnn.Close()
        End Try
    End Sub

    <Test>
    Public Sub AbrirVentasConectaConTotalXmlYSigueLaCuenta()
        Dim Antes As Long = Total()
        Dim Cnn As SqlConnection = New BD_Ventas.ABD().Abrir()
        Try
            Assert.AreEqual(ConnectionState.Open, Cnn.State)
            Assert.AreEqual("CONTA49", Cnn.Database)
            Assert.AreEqual(Antes + 1, Total())
        Finally
            Cnn.Close()
        End Try
    End Sub

    <Test>
    Public Sub CodigoExistenteDaSuCodigoYSuDescripcion()
        BaseDeDatos.Ejecutar("INSERT INTO CENTROCOSTO (CODCENTRO, CODEMPRESA, NUMCENTRO, DESCENTRO, PRIORIDAD) VALUES (@p0, @p1, @p2, @p3, @p4)",
                             71, 1, "CC71", "Centro de prueba", 0)
        ' The code as the user types it: case and trailing blanks do not count.
        Assert.AreEqual(71, Fn.Validar_Tabla("CODCENTRO", "CENTROCOSTO", "NUMCENTRO", "cc71 ", "1"))
        Assert.AreEqual("Centro de prueba", Fn.Descripcion_Tabla("DESCENTRO", "CENTROCOSTO", "NUMCENTRO", "CC71", 1))
    End Sub

    <Test>
    Public Sub CodigoInexistenteDaCero()
        Assert.AreEqual(0, Fn.Validar_Tabla("CODCENTRO", "CENTROCOSTO", "NUMCENTRO", "NOHAY", "1"))
        Assert.AreEqual("0", Fn.Descripcion_Tabla("DESCENTRO", "CENTROCOSTO", "NUMCENTRO", "NOHAY", 1))
    End Sub

    <Test>
    Public Sub ComprobanteSeBuscaEnUnRangoDeFechasDiaPrimero()
        BaseDeDatos.Ejecutar("INSERT INTO CONCOMPRAS (CODCONCOMPRA, CODEMPRESA, CODCOMPROBANTE, NUMCOMPROBANTE, FECCOMPROBANTE) VALUES (@p0, @p1, @p2, @p3, @p4)",
                             501, 1, 4, "001-001-0000501", "05/03/2024")
        Dim Libro As New SentLibroCompra.LibroCompra
        Assert.AreEqual(501, Libro.Existe_ComprobanteCOPIA(4, "001-001-0000501", 1, "01/03/2024", "10/03/2024"))
        Assert.AreEqual(0, Libro.Existe_ComprobanteCOPIA(4, "001-001-0000501", 1, "06/03/2024", "31/03/2024"))
    End Sub

    <Test>
    Public Sub InsercionDeUnaTransaccionRevertidaNoQueda()
        ' Funcion.Insertar runs its text inside the transaction "InsertarGlobal", and rolls it back by
        ' name when a statement fails: here the second one repeats the first one's key.
        Assert.IsFalse(Fn.Insertar("INSERT INTO CENTROCOSTO (CODCENTRO, CODEMPRESA, NUMCENTRO, DESCENTRO) VALUES (81, 1, 'CC81', 'Centro 81') " &
                                   "INSERT INTO CENTROCOSTO (CODCENTRO, CODEMPRESA, NUMCENTRO, DESCENTRO) VALUES (81, 1, 'CC81', 'Centro 81')"))
        Assert.AreEqual(0, BaseDeDatos.Ejecutar("SELECT COUNT(*) FROM CENTROCOSTO WHERE CODCENTRO = @p0", 81))
        Assert.IsTrue(Fn.Insertar("INSERT INTO CENTROCOSTO (CODCENTRO, CODEMPRESA, NUMCENTRO, DESCENTRO) VALUES (81, 1, 'CC81', 'Centro 81')"))
        Assert.AreEqual(1, BaseDeDatos.Ejecutar("SELECT COUNT(*) FROM CENTROCOSTO WHERE CODCENTRO = @p0", 81))
    End Sub
End Class
