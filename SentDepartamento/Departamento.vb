Imports System.Data.SqlClient
''' <summary>
''' Saves departments (the regions of a country) in the DEPARTAMENTO table. Each call opens its own
''' connection through ser.Abrir and closes it before returning.
''' </summary>
Public Class Departamento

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
    Public Function Insertar(ByVal codDepartamento As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal numDepartamento As String, ByVal desDepartamento As String, ByVal codPais As Long) As Integer
        ' The first argument is the store's own code. As in Proveedor.Insertar, the row gets the
        ' next free code here instead, because store codes are not copied: the local row is
        ' found again by its number or description.
        Dim codigo As Long
        cnn = ser.Abrir
        codigo = sentFuncion.MaximoMas1("CODDEPARTAMENTO", "DEPARTAMENTO", cnn)
        ' A result of 0 is replaced with 1, so a successful insert never returns 0.
        If codigo = 0 Then
            codigo = 1
        End If
        sql = "INSERT INTO DEPARTAMENTO(CODDEPARTAMENTO, CODUSUARIO, CODEMPRESA, NUMDEPARTAMENTO, DESDEPARTAMENTO, CODPAIS, FECGRA) VALUES(@CODDEPARTAMENTO, @CODUSUARIO, @CODEMPRESA, @NUMDEPARTAMENTO, @DESDEPARTAMENTO, @CODPAIS, GETDATE())"
        cmd = New SqlClient.SqlCommand(sql, cnn)
        cmd.Parameters.AddWithValue("@CODDEPARTAMENTO", codigo)
        cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
        cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
        cmd.Parameters.AddWithValue("@NUMDEPARTAMENTO", numDepartamento)
        cmd.Parameters.AddWithValue("@DESDEPARTAMENTO", desDepartamento)
        cmd.Parameters.AddWithValue("@CODPAIS", codPais)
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
