Imports System.Data.SqlClient
''' <summary>
''' Saves voucher types in the TIPOCOMPROBANTE table. Each call opens its own connection through
''' ser.Abrir and closes it before returning.
''' </summary>
Public Class Comprobante

#Region "Declaraciones"
    'Variable que contendra la consulta sql
    Dim sql As String
    Dim ser As New BD.ABD
    Dim sentFuncion As New Funcion.Funcion
    'Se usa para aplicar la sentecia sql a la base de datos
    Dim cmd As SqlCommand
    'Este es el que hace la conexión con la base de datos
    Dim cnn As SqlConnection
#End Region

#Region "Insertar"

    'Metodo para insertar datos
    ''' <summary>
    ''' Compras to Otros are the 0/1 flags of the books the voucher type is used in.
    ''' </summary>
    Public Function Insertar(ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal numTipoCompro As String, ByVal desComprobante As String, ByVal compras As Integer, ByVal ventas As Integer, ByVal cobros As Integer, ByVal pagos As Integer, ByVal inventario As Integer, ByVal conVentas As Integer, ByVal conCompras As Integer, ByVal nCredito As Integer, ByVal nDebito As Integer, ByVal otros As Integer, ByVal Codigo_Cuenta As String) As Integer
        Dim codigo As Long
        cnn = ser.Abrir
        codigo = sentFuncion.MaximoMas1("CODCOMPROBANTE", "TIPOCOMPROBANTE", cnn)
        ' A result of 0 is replaced with 1, so a successful insert never returns 0.
        If codigo = 0 Then
            codigo = 1
        End If
        ' An empty or zero account code means the type has no account, saved as NULL.
        If Val(Codigo_Cuenta) = 0 Then Codigo_Cuenta = "NULL"
        sql = "INSERT INTO TIPOCOMPROBANTE(CODCOMPROBANTE, CODEMPRESA, NUMTIPOCOMPRO, DESCOMPROBANTE, CODPLANCUENTA, CODUSUARIO, COMPRAS, VENTAS, COBROS, PAGOS, INVENTARIO, CONVENTAS, CONCOMPRAS, NCREDITO, NDEBITO, OTROS) VALUES(@CODCOMPROBANTE, @CODEMPRESA, @NUMTIPOCOMPRO, @DESCOMPROBANTE, @CODPLANCUENTA, @CODUSUARIO, @COMPRAS, @VENTAS, @COBROS, @PAGOS, @INVENTARIO, @CONVENTAS, @CONCOMPRAS, @NCREDITO, @NDEBITO, @OTROS)"
        cmd = New SqlClient.SqlCommand(sql, cnn)
        cmd.Parameters.AddWithValue("@CODCOMPROBANTE", codigo)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        cmd.Parameters.AddWithValue("@NUMTIPOCOMPRO", numTipoCompro)
        cmd.Parameters.AddWithValue("@DESCOMPROBANTE", desComprobante)
        cmd.Parameters.AddWithValue("@CODPLANCUENTA", IIf(Codigo_Cuenta = "NULL", DBNull.Value, Codigo_Cuenta))
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@COMPRAS", compras)
        cmd.Parameters.AddWithValue("@VENTAS", ventas)
        cmd.Parameters.AddWithValue("@COBROS", cobros)
        cmd.Parameters.AddWithValue("@PAGOS", pagos)
        cmd.Parameters.AddWithValue("@INVENTARIO", inventario)
        cmd.Parameters.AddWithValue("@CONVENTAS", conVentas)
        cmd.Parameters.AddWithValue("@CONCOMPRAS", conCompras)
        cmd.Parameters.AddWithValue("@NCREDITO", nCredito)
        cmd.Parameters.AddWithValue("@NDEBITO", nDebito)
        cmd.Parameters.AddWithValue("@OTROS", otros)
        Try
            cmd.ExecuteNonQuery()
        Catch
            ' 0 tells the caller the insert failed; the Finally still closes the connection.
            Return 0
        Finally
            cnn.Close()
        End Try
        ' Returns the code given to the new row.
        Return codigo
    End Function
#End Region

End Class
