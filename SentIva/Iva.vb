' Stores and reads VAT (IVA) rows in SQL Server for one company at a time. Insertar and Modificar
' each open a connection from ser, may run the priority step in sentFuncion, build a parameterized
' command and close the connection in Finally. Empty account codes become DBNull, and comma
' decimals become dots. Eliminar deletes by code. The two DsRecorrer functions fill a fresh
' DataSet from a query and close the connection before returning it.
Imports System.Data.sqlclient
Public Class Iva


#Region "Declaraciones"
    'Variable que contendra la consulta sql
    Dim sql As String
    ''' <summary>
    ''' Every method takes its open connection from ser.Abrir and closes it itself, so no connection
    ''' stays open between calls.
    ''' </summary>
    Dim ser As New BD.ABD
    Dim sentFuncion As New Funcion.Funcion
    Dim Sentfuncion2 As New Funcion.Cadenas
    'Se usa para aplicar la sentecia sql a la base de datos
    Dim cmd As SqlCommand
    ''' <summary>
    ''' cmd, ds, dr, da and cnn are shared by all methods but reassigned at the start of each use,
    ''' so no call relies on what an earlier call left in them.
    ''' </summary>
    Dim ds As DataSet
    Dim dr As SqlDataReader
    'Este es el adaptador
    Dim da As SqlDataAdapter
    'Este es el que hace la conexión con la base de datos
    Dim cnn As SqlConnection
    'Esto es para convertir la fecha a un formato permitido por la base de datos
    Dim strFecha As String
    'Esta parte es para los formatos de fecha
    Dim formato As New System.Globalization.CultureInfo("es-PY", True)
    Dim fecha As Date
    'Esta variable solo se hizo para que me deje instanciar una fecha, ¡Respetarla!
    Dim b As Date
#End Region


#Region "Insertar"

    'Metodo para insertar datos
    Public Function Insertar(ByVal codUsuario As Integer, ByVal EmpCodigo As String, ByVal numIva As String, ByVal desIva As String, ByVal PorcentajeIVa As String, ByVal Coeficiente As String, ByVal Prioridad As String, ByVal Codigo_Cuenta_Debito As String, ByVal Codigo_Cuenta_Credito As String) As Integer
        Dim codigo As Long
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        ' A result of 0 is replaced by 1, so the code passed to the INSERT is never 0.
        codigo = sentFuncion.MaximoMas1("CODIVA", "IVA", cnn)
        If codigo = 0 Then
            codigo = 1
        End If
        ' Val returns 0 for "", "0" or text that does not start with a digit, so all of these
        ' become the "NULL" marker. "12" stays "12". The marker is turned into DBNull when the
        ' parameters are added below.
        If Val(Codigo_Cuenta_Debito) = 0 Then Codigo_Cuenta_Debito = "NULL"
        If Val(Codigo_Cuenta_Credito) = 0 Then Codigo_Cuenta_Credito = "NULL"
        ' The string Prioridad is converted for the comparison with 1. The priority step runs
        ' before the INSERT, so it sees the table without the new row.
        If Prioridad = 1 Then
            If sentFuncion.ExistePrioridad("IVA", "CODIVA", EmpCodigo, "codempresa", "prioridad") = True Then
                sentFuncion.EstablerPrioridad("IVA", codUsuario, EmpCodigo, "CODUSUARIO", "FECGRA", "codempresa", "prioridad", False)
            End If
        End If
        Try
            sql = ""
            sql = "INSERT INTO IVA(CODIVA, CODUSUARIO, CODEMPRESA, NUMIVA, DESIVA, FECGRA, PORCENTAJEIVA, COHEFICIENTE, PRIORIDAD, CUENTADEBE, CUENTAHABER) VALUES( @CODIVA, @CODUSUARIO, @CODEMPRESA, @NUMIVA, @DESIVA, GETDATE(), @PORCENTAJEIVA, @COHEFICIENTE, @PRIORIDAD, @CUENTADEBE, @CUENTAHABER )"
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@CODIVA", codigo)
            cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
            cmd.Parameters.AddWithValue("@CODEMPRESA", EmpCodigo)
            cmd.Parameters.AddWithValue("@NUMIVA", numIva)
            cmd.Parameters.AddWithValue("@DESIVA", desIva)
            ' The decimal separator is normalized before sending, for example "10,5" becomes
            ' "10.5". The same is done for the coefficient.
            cmd.Parameters.AddWithValue("@PORCENTAJEIVA", Funcion.Cadenas.Reemplazar(PorcentajeIVa, ",", "."))
            cmd.Parameters.AddWithValue("@COHEFICIENTE", Funcion.Cadenas.Reemplazar(Coeficiente, ",", "."))
            cmd.Parameters.AddWithValue("@PRIORIDAD", Prioridad)
            ' IIf evaluates both branches, but only the one chosen by the "NULL" test is passed as
            ' the value.
            cmd.Parameters.AddWithValue("@CUENTADEBE", IIf(Codigo_Cuenta_Debito = "NULL", DBNull.Value, Codigo_Cuenta_Debito))
            cmd.Parameters.AddWithValue("@CUENTAHABER", IIf(Codigo_Cuenta_Credito = "NULL", DBNull.Value, Codigo_Cuenta_Credito))
            cmd.ExecuteNonQuery()
        Catch
            ' On any failure the function returns 0 instead of the new code. Finally still closes
            ' the connection.
            Return 0
        Finally
            cnn.Close()
        End Try
        ' Returns the code computed before the insert, not a value read back from the database.
        Return codigo
    End Function
#End Region

#Region "Eliminar"
    'Metodo para eliminar datos
    Public Function Eliminar(ByVal valor_de_la_clave_primaria As String) As Boolean
        cnn = ser.Abrir
        sql = ""

        Try
            sql = "DELETE FROM IVA WHERE CODIVA = @CODIVA"
            cmd = New SqlClient.SqlCommand(sql, cnn)
            ' Trim is inside the Try, so a Nothing key is caught and gives False. A key with no
            ' matching row still gives True, because the affected-row count is ignored.
            cmd.Parameters.AddWithValue("@CODIVA", valor_de_la_clave_primaria.Trim)
            cmd.ExecuteNonQuery()
        Catch
            Return False
        Finally
            cnn.Close()
        End Try
        Return True
    End Function
#End Region

#Region "Modificar"
    'Metodo para modificar datos
    Public Function Modificar(ByVal codIva As Integer, ByVal codUsuario As Integer, _
                              ByVal EmpCodigo As Long, ByVal numIva As String, _
                              ByVal desIva As String, ByVal PorcentajeIva As String, _
                              ByVal Coeficiente As String, ByVal Prioridad As String, _
                              ByVal Codigo_Cuenta_Debito As String, ByVal Codigo_Cuenta_Credito As String) As Boolean
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir()

        ' Formatting Now with the default pattern and parsing it back with the same culture drops
        ' fractions of a second. The result is kept in b and strFecha.
        b = Date.Parse(Now.ToString(formato), formato)
        strFecha = b

        ' Same priority step as in Insertar. It runs before the account codes are normalized and
        ' before the UPDATE.
        If Prioridad = 1 Then
            If sentFuncion.ExistePrioridad("IVA", "CODIVA", EmpCodigo, "codempresa", "prioridad") = True Then
                sentFuncion.EstablerPrioridad("IVA", codUsuario, EmpCodigo, "CODUSUARIO", "FECGRA", "codempresa", "prioridad", False)
            End If

        End If
        If Val(Codigo_Cuenta_Debito) = 0 Then Codigo_Cuenta_Debito = "NULL"
        If Val(Codigo_Cuenta_Credito) = 0 Then Codigo_Cuenta_Credito = "NULL"
        Try

            sql = ""
            ' NUMIVA and CODEMPRESA are not changed here. EmpCodigo only scopes the priority step.
            sql = "UPDATE IVA SET CODUSUARIO = @CODUSUARIO, DESIVA = @DESIVA, FECGRA = GETDATE(), PORCENTAJEIVA = @PORCENTAJEIVA, COHEFICIENTE = @COHEFICIENTE, PRIORIDAD = @PRIORIDAD, CUENTADEBE = @CUENTADEBE, CUENTAHABER = @CUENTAHABER WHERE CODIVA=@CODIVA"

            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
            cmd.Parameters.AddWithValue("@DESIVA", desIva)
            cmd.Parameters.AddWithValue("@PORCENTAJEIVA", Funcion.Cadenas.Reemplazar(PorcentajeIva, ",", "."))
            cmd.Parameters.AddWithValue("@COHEFICIENTE", Funcion.Cadenas.Reemplazar(Coeficiente, ",", "."))
            cmd.Parameters.AddWithValue("@PRIORIDAD", Prioridad)
            cmd.Parameters.AddWithValue("@CUENTADEBE", IIf(Codigo_Cuenta_Debito = "NULL", DBNull.Value, Codigo_Cuenta_Debito))
            cmd.Parameters.AddWithValue("@CUENTAHABER", IIf(Codigo_Cuenta_Credito = "NULL", DBNull.Value, Codigo_Cuenta_Credito))
            cmd.Parameters.AddWithValue("@CODIVA", codIva)
            cmd.ExecuteNonQuery()

        Catch
            Return False
        Finally
            cnn.Close()
        End Try
        ' True also when no row has codIva, since the row count is not checked.
        Return True
    End Function
#End Region

#Region "Recorrer"
    ''' <summary>
    ''' Returns one table with the CODIVA of every IVA row of the given company. It is empty if the
    ''' company has none.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal cod_empresa As Long) As DataSet
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        ' cod_empresa is a Long, so the concatenated text is always a number.
        da = New SqlDataAdapter("SELECT CODIVA FROM IVA WHERE CODEMPRESA = " & cod_empresa & "", cnn)

        ds = New DataSet

        da.Fill(ds)
        cnn.Close()

        Return ds
    End Function
    ''' <summary>
    ''' Returns one table holding the row that matches both the code and the company, or no rows if
    ''' there is no match.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal cod_empresa As Long) As DataSet
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        sql = ""
        ' For each account, ISNULL gives 0 as the code when the account is missing. The number and
        ' description subqueries then find nothing and yield NULL.
        sql = " SELECT I.CODUSUARIO, RTRIM(I.DESIVA) AS DESIVA, RTRIM(I.NUMIVA) AS NUMIVA,  " & _
              " I.FECGRA, I.PORCENTAJEIVA, I.COHEFICIENTE, I.PRIORIDAD,  " & _
              " ISNULL(I.CUENTADEBE,0) AS CODCUENTADEBE,  " & _
              " RTRIM((SELECT PLA.numplancuenta from PLANCUENTAS PLA where I.CUENTADEBE = PLA.codplancuenta)) as NUMCUENTADEBE, " & _
              " RTRIM((SELECT PLA.DESplancuenta from PLANCUENTAS PLA where I.CUENTADEBE = PLA.codplancuenta)) as DESCUENTADEBE, " & _
              " ISNULL(I.CUENTAHABER,0) AS CODCUENTAHABER, " & _
              " RTRIM((SELECT PLA.numplancuenta from PLANCUENTAS PLA where I.CUENTAHABER = PLA.codplancuenta)) as NUMCUENTAHABER, " & _
              " RTRIM((SELECT PLA.DESplancuenta from PLANCUENTAS PLA where I.CUENTAHABER = PLA.codplancuenta)) as DESCUENTAHABER " & _
              " FROM IVA I " & _
              " WHERE I.CODIVA = " & codigo_de_busqueda & " AND I.CODEMPRESA = " & cod_empresa & ""

        da = New SqlClient.SqlDataAdapter(sql, cnn)
        ds = New DataSet

        da.Fill(ds)
        cnn.Close()

        Return ds
    End Function
#End Region

End Class
