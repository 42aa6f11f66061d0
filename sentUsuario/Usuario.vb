Imports System.Data.SqlClient
''' <summary>
''' Saves users in the USUARIO table. Each call opens its own connection through ser.Abrir and
''' closes it before returning.
''' </summary>
Public Class Usuario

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
    ''' desUsuario is the login name and passUsuario its password; usuGrabacion is the user who
    ''' records the new one.
    ''' </summary>
    Public Function Insertar(ByVal codUsuario As Long, ByVal desUsuario As String, ByVal passUsuario As String, ByVal nivelCuenta As Integer, ByVal usuGrabacion As Long) As Integer
        ' The first argument is the store's own code. As in Proveedor.Insertar, the row gets the
        ' next free code here instead, because store codes are not copied: the local user is
        ' found again by its name.
        Dim codigo As Long
        cnn = ser.Abrir
        codigo = sentFuncion.MaximoMas1("CODUSUARIO", "USUARIO", cnn)
        ' A result of 0 is replaced with 1, so a successful insert never returns 0.
        If codigo = 0 Then
            codigo = 1
        End If
        sql = "INSERT INTO USUARIO(CODUSUARIO, DESUSUARIO, PASSUSUARIO, NIVELCUENTA, USUGRA, FECGRA) VALUES(@CODUSUARIO, @DESUSUARIO, @PASSUSUARIO, @NIVELCUENTA, @USUGRA, GETDATE())"
        cmd = New SqlClient.SqlCommand(sql, cnn)
        cmd.Parameters.AddWithValue("@CODUSUARIO", codigo)
        cmd.Parameters.AddWithValue("@DESUSUARIO", desUsuario)
        cmd.Parameters.AddWithValue("@PASSUSUARIO", passUsuario)
        cmd.Parameters.AddWithValue("@NIVELCUENTA", nivelCuenta)
        cmd.Parameters.AddWithValue("@USUGRA", usuGrabacion)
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
