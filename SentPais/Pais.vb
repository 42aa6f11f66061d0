Imports System.Data.SqlClient
''' <summary>
''' Saves countries in the PAIS table. Each call opens its own connection through ser.Abrir and
''' closes it before returning.
''' </summary>
Public Class Pais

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
    Public Function Insertar(ByVal codPais As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal numPais As String, ByVal desPais As String, ByVal prioridad As Integer) As Integer
        ' The first argument is the store's own code. As in Proveedor.Insertar, the row gets the
        ' next free code here instead, because store codes are not copied: the local row is
        ' found again by its number or description.
        Dim codigo As Long
        cnn = ser.Abrir
        codigo = sentFuncion.MaximoMas1("CODPAIS", "PAIS", cnn)
        ' A result of 0 is replaced with 1, so a successful insert never returns 0.
        If codigo = 0 Then
            codigo = 1
        End If
        sql = "INSERT INTO PAIS(CODPAIS, CODUSUARIO, CODEMPRESA, NUMPAIS, DESPAIS, PRIORIDAD, FECGRA) VALUES(@CODPAIS, @CODUSUARIO, @CODEMPRESA, @NUMPAIS, @DESPAIS, @PRIORIDAD, GETDATE())"
        cmd = New SqlClient.SqlCommand(sql, cnn)
        cmd.Parameters.AddWithValue("@CODPAIS", codigo)
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        cmd.Parameters.AddWithValue("@NUMPAIS", numPais)
        cmd.Parameters.AddWithValue("@DESPAIS", desPais)
        cmd.Parameters.AddWithValue("@PRIORIDAD", prioridad)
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
