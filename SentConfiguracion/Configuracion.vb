Imports System.Data.SqlClient
''' <summary>
''' Reads a company's general settings from the CONFIGURACION table.
''' </summary>
Public Class Configuracion

#Region "Declaraciones"
    'Variable que contendra la consulta sql
    Dim sql As String
    Dim ser As New BD.ABD
    'Se usa para aplicar la sentecia sql a la base de datos
    Dim cmd As SqlCommand
    'Este es el que hace la conexión con la base de datos
    Dim cnn As SqlConnection
#End Region

#Region "Buscar"
    ''' <summary>
    ''' The settings row of company codEmpresa, or no row. NUMDIFCAMPAGO/NUMDIFCAMCOBRO and
    ''' DESDIFCAMPAGO/DESDIFCAMCOBRO are the number and description of the exchange-difference
    ''' accounts CUEDIFCAMPAGO and CUEDIFCAMCOBRO, '' when the account is not in PLANCUENTAS.
    ''' Closing the reader also closes its connection.
    ''' </summary>
    Public Function BuscarConfiguracion(ByVal codEmpresa As Long) As SqlDataReader
        cnn = ser.Abrir
        sql = "SELECT C.MONEDA1, C.MONEDA2, C.CANDECIMALESIMPORTE, C.CANDECIMALESCANTIDAD, C.PRODUCTO1, " & _
              "C.FORMATOFECHA, C.FORMATOCUENTA, C.PRODUCTO2, C.PRODUCTO3, C.CALCIVA, C.CALCDESC, C.COSTOPP, " & _
              "C.COLOR1, C.COLOR2, C.COLOR3, C.COLOR4, C.COLOR5, C.COLOR6, C.COLOR7, C.COLOR8, C.COLOR9, C.COLOR10, " & _
              "C.TAMANO1, C.TAMANO2, C.TAMANO3, C.TAMANO4, C.TAMANO5, C.TAMANO6, " & _
              "C.CONCOMPRAS, C.CONVENTAS, C.CONCAJA, C.CONCOBROS, C.CONPAGOS, C.CONBANCOS, C.CONDEVO, " & _
              "C.CONTRANSFER, C.CONAJUSTE, C.CONTARJE, C.CONNDEBITO, C.CONNCREDITO, C.CONRETENPRO, C.CONRETENCLI, " & _
              "C.CUEDIFCAMPAGO, C.CUEDIFCAMCOBRO, " & _
              "ISNULL(P.NUMPLANCUENTA, '') AS NUMDIFCAMPAGO, ISNULL(R.NUMPLANCUENTA, '') AS NUMDIFCAMCOBRO, " & _
              "ISNULL(P.DESPLANCUENTA, '') AS DESDIFCAMPAGO, ISNULL(R.DESPLANCUENTA, '') AS DESDIFCAMCOBRO " & _
              "FROM CONFIGURACION C " & _
              "LEFT JOIN PLANCUENTAS P ON P.CODPLANCUENTA = C.CUEDIFCAMPAGO " & _
              "LEFT JOIN PLANCUENTAS R ON R.CODPLANCUENTA = C.CUEDIFCAMCOBRO " & _
              "WHERE C.CODEMPRESA = @CODEMPRESA"
        cmd = New SqlClient.SqlCommand(sql, cnn)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
    End Function
#End Region

End Class
