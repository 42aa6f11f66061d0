Imports System.Data.SqlClient
''' <summary>
''' Saves sales zones in the ZONA table. Each call opens its own connection through ser.Abrir and
''' closes it before returning.
''' </summary>
Public Class Zona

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
    Public Function Insertar(ByVal codZona As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal numZona As String, ByVal desZona As String, ByVal codCiudad As Long) As Integer
        ' The first argument is the store's own code. As in Proveedor.Insertar, the row gets the
        ' next free code here instead, because store codes are not copied: the local row is
        ' found again by its number or description.
        Dim codigo As Long
        cnn = ser.Abrir
        codigo = sentFuncion.MaximoMas1("CODZONA", "ZONA", cnn)
        ' A result of 0 is replaced with 1, so a successful insert never returns 0.
        If codigo = 0 Then
            codigo = 1
        End If
        sql = "INSERT INTO ZONA(CODZONA, CODUSUARIO, CODEMPRESA, NUMZONA, DESZONA, CODCIUDAD, FECGRA) VALUES(@CODZONA, @CODUSUARIO, @CODEMPRESA, @NUMZONA, @DESZONA, @CODCIUDAD, GETDATE())"
        cmd = New SqlClient.SqlCommand(sql, cnn)
        cmd.Parameters.AddWithValue("@CODZONA", codigo)
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        cmd.Parameters.AddWithValue("@NUMZONA", numZona)
        cmd.Parameters.AddWithValue("@DESZONA", desZona)
        cmd.Parameters.AddWithValue("@CODCIUDAD", codCiudad)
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
