Imports NUnit.Framework

''' <summary>
''' Funcion.Funcion jobs that need no database: colours, dates, the MagicIVA table; and the rounding
''' of the two ledgers.
''' </summary>
<TestFixture>
Public Class FuncionTests
    Private Fn As New Funcion.Funcion

    <Test>
    Public Sub ColoresDeTextoRGB()
        Assert.AreEqual(255, Fn.ColorRed("255,128,64"))
        Assert.AreEqual(128, Fn.ColorGreen("255,128,64"))
        Assert.AreEqual(64, Fn.ColorBlue("255,128,64"))
        Assert.AreEqual(7, Fn.ColorBlue("1,2,7"))
    End Sub

    <Test>
    Public Sub ColorMalFormadoDaCero()
        Assert.AreEqual(0, Fn.ColorRed("rojo"))
        Assert.AreEqual(0, Fn.ColorGreen("rojo"))
        Assert.AreEqual(0, Fn.ColorBlue("rojo"))
    End Sub

    <Test>
    Public Sub FechasDiaPrimeroYMesPrimero()
        Assert.AreEqual("03/15/2024", Fn.MMddyyyy("15/03/2024"))
        Assert.AreEqual("05/03/2024", Fn.ddMMyyyy("5/3/2024"))
    End Sub

    <Test>
    Public Sub TablaMIVASeCreaUnaVez()
        Dim Tabla As DataTable = Nothing
        Tabla = Fn.MakeTableMIVA(Tabla)
        Assert.AreEqual("IVA", Tabla.TableName)
        Assert.AreEqual(7, Tabla.Columns.Count)
        Assert.AreEqual(GetType(Decimal), Tabla.Columns("Importe").DataType)
        Tabla.Rows.Add(1, "10", "IVA 10", 100D, 10D, 1L, 2L)
        Assert.AreSame(Tabla, Fn.MakeTableMIVA(Tabla))
        Assert.AreEqual(1, Tabla.Rows.Count)
    End Sub

    <Test>
    Public Sub AjusteRedondeaLaMitadHaciaArriba()
        ' Math.Round alone gives 2 for 2.5 (to even); both ledgers nudge an exact half up first.
        Assert.AreEqual(3D, New SentLibroVentas.LibroVenta().Ajuste(2.5D, 0))
        Assert.AreEqual(3D, New SentLibroCompra.LibroCompra().Ajuste(2.5D, 0))
        Assert.AreEqual(1.23D, New SentLibroVentas.LibroVenta().Ajuste(1.234D, 2))
    End Sub
End Class
