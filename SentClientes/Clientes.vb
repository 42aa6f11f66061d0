' Stores, changes, removes and reads rows of the clientes table, with each public method opening
' its own connection from ser.Abrir and closing it before it returns. The write methods run one
' statement inside a named ReadCommitted transaction. They commit on success and roll back by that
' name on any exception, signalling failure with 0 or False instead of rethrowing. The read
' methods fill a fresh DataSet through a SqlDataAdapter, and DsRecorrerDescripcion adds lookup
' numbers and descriptions for the same company. Connection, transaction, SQL text and timestamp
' live in instance fields that every call overwrites, so two overlapping calls on one instance
' would share them.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports BD.ABD
Public Class Clientes

    'Datos necesarios para la conexion a la base de datos
    Dim ser As New BD.ABD
    ''' <summary>
    ''' Used only by Insertar, which asks its MaximoMas1 for the new codcliente.
    ''' </summary>
    Dim sentFuncion As New Funcion.Funcion
    Dim sentFuncion2 As New Funcion.Cadenas
    Dim sql As String
    Dim cmd As SqlCommand
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim cnn As SqlConnection
    Dim max As New Funcion.Funcion
    ''' <summary>
    ''' Holds the transaction of whichever write method ran last; its name ("ClientesInsertar",
    ''' "ClientesEliminar" or "ClientesModificar") is reused by that method's Rollback call.
    ''' </summary>
    Dim myTrans As SqlTransaction

    'Datos para fecha
    Dim strFecha As String
    ''' <summary>
    ''' es-PY culture, used only to parse the current time before it is written to FECGRA.
    ''' </summary>
    Dim formato As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("es-PY", True)
    Dim fecha As DateTime
    Dim b As DateTime


    ''' <summary>
    ''' Adds one client and returns the codcliente it was given, or 0 when the insert fails.
    ''' Exceptions from opening the connection, computing the key or parsing the date come before
    ''' the Try, so they reach the caller instead of turning into 0.
    ''' </summary>
    Public Function Insertar( _
        ByVal numcliente As String, _
        ByVal nombre As String, _
        ByVal apellido As String, _
        ByVal usugra As Integer, _
        ByVal codempresa As Integer, _
        ByVal codplancuenta As String, _
        ByVal codzona As Integer, _
        ByVal codcobrador As Integer, _
        ByVal codvendedor As Integer, _
        ByVal codtipocliente As Integer, _
        ByVal numcedula As String, _
        ByVal ruc As String, _
        ByVal direccion As String, _
        ByVal telefono As String, _
        ByVal celular As String, _
        ByVal fax As String, _
        ByVal email As String, _
        ByVal web As String, _
        ByVal limcredito As String, _
        ByVal fechaingreso As String, _
        ByVal porcentaje As String, _
        ByVal observacion As String, _
    ByVal diasVencimiento As Integer, ByVal condicionVenta As String) As Integer

        cnn = New SqlConnection
        cnn = ser.Abrir()

        Dim cmd As SqlCommand = cnn.CreateCommand
        Dim cod As Long

        ' The new key comes from MaximoMas1 over codcliente in Clientes and is read before the
        ' transaction begins; it is both written into the row and returned.
        cod = sentFuncion.MaximoMas1("codcliente", "Clientes", cnn)

        ' Now is implicitly turned into text and parsed back with es-PY, and CStr then formats it
        ' with the thread's current culture. That text is pasted between quotes into the FECGRA
        ' value, so the server has to accept that date layout.
        b = DateTime.Parse(Now, formato)
        strFecha = CStr(b)

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ClientesInsertar")

        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try
            ' A codplancuenta that CDbl cannot convert fails here: the error is shown and 0 returned.
            If CDbl(codplancuenta) = 0 Then
                ' The word NULL is pasted unquoted into the statement, so a value of "0" or "0.0"
                ' stores SQL NULL in CODPLANCUENTA, while "15" is written as the number 15.
                codplancuenta = "NULL"
            End If

            ' A blank porcentaje becomes "0", so the parameter carries a number instead of an empty
            ' string. A Nothing porcentaje fails here as well.
            If porcentaje.Trim = "" Then
                porcentaje = 0
            End If

            sql = ""
            ' The numeric arguments (cod, usugra, the five codes and diasVencimiento) and the
            ' timestamp are concatenated into the text, while the text fields go through
            ' parameters. The 26 column names and the 26 values are matched by position, so a new
            ' column needs its value added at the same place.
            sql = "INSERT INTO clientes(" & _
    "CODCLIENTE, " & _
    "NUMCLIENTE, " & _
    "NOMBRE, " & _
    "APELLIDO, " & _
    "CODUSUARIO, " & _
    "CODEMPRESA, " & _
    "CODPLANCUENTA, " & _
    "CODZONA, " & _
    "CODCOBRADOR, " & _
    "CODVENDEDOR, " & _
    "CODTIPOCLIENTE, " & _
    "NUMCEDULA, " & _
    "RUC, " & _
    "DIRECCION, " & _
    "TELEFONO, " & _
    "CELULAR, " & _
    "FAX, " & _
    "EMAIL, " & _
    "WEB, " & _
    "LIMCREDITO, " & _
    "FECHAINGRESO, " & _
    "FECGRA, " & _
    "PORCENTAJE, " & _
    "OBSERVACION, " & _
    "DIASVENCIMIENTO, " & _
    "CONDICIONVENTA" & _
    ")  VALUES (" & _
    cod & ", " & _
    "@numcliente, " & _
    "@nombre, " & _
    "@apellido, " & _
    usugra & "," & _
    codempresa & ", " & codplancuenta & " , " & _
    codzona & ", " & _
    codcobrador & ", " & _
    codvendedor & ", " & _
    codtipocliente & ", " & _
    "@numcedula, " & _
    "@ruc, " & _
    "@direccion, " & _
    "@telefono, " & _
    "@celular, " & _
    "@fax, " & _
    "@email, " & _
    "@web, " & _
    "@limcredito, " & _
    "@fechaingreso, '" & _
    strFecha & " ', " & _
    "@porcentaje, " & _
    "@observacion, " & _
    diasVencimiento & ", " & _
    "@condicionVenta)"

            cmd.CommandText = sql
            ' If(x, "") sends an empty string in place of Nothing. AddWithValue types each
            ' parameter from its String value, so limcredito, fechaingreso and porcentaje reach
            ' the server as text and are converted there to the column types.
            cmd.Parameters.AddWithValue("@numcliente", If(numcliente, ""))
            cmd.Parameters.AddWithValue("@nombre", If(nombre, ""))
            cmd.Parameters.AddWithValue("@apellido", If(apellido, ""))
            cmd.Parameters.AddWithValue("@numcedula", If(numcedula, ""))
            cmd.Parameters.AddWithValue("@ruc", If(ruc, ""))
            cmd.Parameters.AddWithValue("@direccion", If(direccion, ""))
            cmd.Parameters.AddWithValue("@telefono", If(telefono, ""))
            cmd.Parameters.AddWithValue("@celular", If(celular, ""))
            cmd.Parameters.AddWithValue("@fax", If(fax, ""))
            cmd.Parameters.AddWithValue("@email", If(email, ""))
            cmd.Parameters.AddWithValue("@web", If(web, ""))
            cmd.Parameters.AddWithValue("@limcredito", If(limcredito, ""))
            cmd.Parameters.AddWithValue("@fechaingreso", If(fechaingreso, ""))
            cmd.Parameters.AddWithValue("@porcentaje", If(porcentaje, ""))
            cmd.Parameters.AddWithValue("@observacion", If(observacion, ""))
            cmd.Parameters.AddWithValue("@condicionVenta", If(condicionVenta, ""))
            cmd.ExecuteNonQuery()
            ' Commit comes before the return value is set, so a failing commit lands in the Catch
            ' and the method returns 0.
            myTrans.Commit()
            Insertar = cod

        Catch Ex As Exception
            ' Insertar is the only write method that shows the full exception text to the user,
            ' and it does so before rolling back.
            MsgBox(Ex.ToString)
            ' A SqlException from the rollback, such as when the connection is already gone, is
            ' swallowed; the result is 0 either way.
            Try
                myTrans.Rollback("ClientesInsertar")
            Catch Exc As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Insertar = 0
                End If
            End Try
            Insertar = 0
        Finally
            ' Runs on success and on failure, so the connection opened at the start is closed
            ' before returning.
            cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the client whose codcliente equals the trimmed argument and returns True once the
    ''' transaction commits. The number of affected rows is not checked, so a code matching no row
    ''' still yields True. A Nothing argument fails at Trim and yields False after the rollback.
    ''' </summary>
    Public Function Eliminar(ByVal valor_de_la_clave_primaria As String) As Boolean

        cnn = New SqlConnection
        cnn = ser.Abrir()
        Dim cmd As SqlCommand = cnn.CreateCommand

        b = DateTime.Parse(Now, formato)
        strFecha = CStr(b)

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ClientesEliminar")

        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try

            sql = ""
            sql = "DELETE FROM " & "clientes" & " WHERE " & "codcliente" & " = @codcliente"

            cmd.CommandText = sql
            ' Leading and trailing spaces are dropped, so " 42 " matches codcliente 42; the value
            ' travels as a string parameter, and the server compares it with the column.
            cmd.Parameters.AddWithValue("@codcliente", valor_de_la_clave_primaria.Trim)
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Eliminar = True

        Catch ex As Exception
            Try
                myTrans.Rollback("ClientesEliminar")
            Catch ExRollback As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Eliminar = False
                End If
            End Try
            Eliminar = False
        Finally
            cnn.Close()
        End Try

    End Function
    ''' <summary>
    ''' Rewrites the client identified by codcliente, applies the same codplancuenta and porcentaje
    ''' rules as Insertar, and returns True on commit. Like Eliminar, it ignores the affected row
    ''' count, so an unknown codcliente still returns True.
    ''' </summary>
    Public Function Modificar( _
        ByVal codcliente As Integer, _
        ByVal numcliente As String, _
        ByVal nombre As String, _
        ByVal apellido As String, _
        ByVal usugra As Integer, _
        ByVal codempresa As Integer, _
        ByVal codplancuenta As String, _
        ByVal codzona As Integer, _
        ByVal codcobrador As Integer, _
        ByVal codvendedor As Integer, _
        ByVal codtipocliente As Integer, _
        ByVal numcedula As String, _
        ByVal ruc As String, _
        ByVal direccion As String, _
        ByVal telefono As String, _
        ByVal celular As String, _
        ByVal fax As String, _
        ByVal email As String, _
        ByVal web As String, _
        ByVal limcredito As String, _
        ByVal fechaingreso As String, _
        ByVal porcentaje As String, _
        ByVal observacion As String, _
 ByVal diasVencimiento As Integer, _
            ByVal condicionVenta As String) As Boolean

        cnn = New SqlConnection
        cnn = ser.Abrir()

        Dim cmd As SqlCommand = cnn.CreateCommand

        b = DateTime.Parse(Now, formato)
        strFecha = CStr(b)

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ClientesModificar")

        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try
            If CDbl(codplancuenta) = 0 Then
                codplancuenta = "NULL"
            End If

            If porcentaje.Trim = "" Then
                porcentaje = 0
            End If

            sql = ""
            ' Most numeric codes are written as quoted literals such as CODZONA = '5', and the
            ' server converts them. CODPLANCUENTA and DIASVENCIMIENTO stay unquoted so that
            ' CODPLANCUENTA can take the bare word NULL. FECGRA gets the same culture-formatted
            ' timestamp as in Insertar.
            sql = "UPDATE CLIENTES SET " & _
            "NOMBRE = @nombre, " & _
            "APELLIDO = @apellido, " & _
            "CODUSUARIO = '" & usugra & "', " & _
            "CODEMPRESA = '" & codempresa & "', " & _
            "CODPLANCUENTA = " & codplancuenta & ", " & _
            "CODZONA = '" & codzona & "', " & _
            "CODCOBRADOR = '" & codcobrador & "', " & _
            "CODVENDEDOR = '" & codvendedor & "', " & _
            "CODTIPOCLIENTE = '" & codtipocliente & "', " & _
            "NUMCEDULA = @numcedula, " & _
            "RUC = @ruc, " & _
            "DIRECCION = @direccion, " & _
            "TELEFONO = @telefono, " & _
            "CELULAR = @celular, " & _
            "FAX = @fax, " & _
            "EMAIL = @email, " & _
            "WEB = @web, " & _
            " LIMCREDITO =  @limcredito," & _
            " FECHAINGRESO = @fechaingreso, " & _
            "FECGRA = '" & strFecha & "'," & _
            " PORCENTAJE = @porcentaje, " & _
            "OBSERVACION = @observacion, " & _
            "DIASVENCIMIENTO = " & diasVencimiento & ", " & _
            "CONDICIONVENTA = @condicionVenta " & _
            "WHERE CODCLIENTE = '" & codcliente & "'"


            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@nombre", If(nombre, ""))
            cmd.Parameters.AddWithValue("@apellido", If(apellido, ""))
            cmd.Parameters.AddWithValue("@numcedula", If(numcedula, ""))
            cmd.Parameters.AddWithValue("@ruc", If(ruc, ""))
            cmd.Parameters.AddWithValue("@direccion", If(direccion, ""))
            cmd.Parameters.AddWithValue("@telefono", If(telefono, ""))
            cmd.Parameters.AddWithValue("@celular", If(celular, ""))
            cmd.Parameters.AddWithValue("@fax", If(fax, ""))
            cmd.Parameters.AddWithValue("@email", If(email, ""))
            cmd.Parameters.AddWithValue("@web", If(web, ""))
            cmd.Parameters.AddWithValue("@limcredito", If(limcredito, ""))
            cmd.Parameters.AddWithValue("@fechaingreso", If(fechaingreso, ""))
            cmd.Parameters.AddWithValue("@porcentaje", If(porcentaje, ""))
            cmd.Parameters.AddWithValue("@observacion", If(observacion, ""))
            cmd.Parameters.AddWithValue("@condicionVenta", If(condicionVenta, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Modificar = True

        Catch ex As Exception
            Try
                myTrans.Rollback("ClientesModificar")
            Catch ExRollback As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Modificar = False
                End If
            End Try
            Modificar = False
        Finally
            cnn.Close()
        End Try

    End Function
    ''' <summary>
    ''' Returns a DataSet whose single table lists the CODCLIENTE of every client in the given
    ''' company. It has no exception handling of its own, so any error reaches the caller.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal CodigoEmpresa As Long) As DataSet

        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        da = New SqlDataAdapter("SELECT CODCLIENTE FROM CLIENTES WHERE CODEMPRESA = " & CodigoEmpresa & "", cnn)
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()

        Return ds

    End Function
    ''' <summary>
    ''' Returns one client of one company, with every lookup code resolved to its number and
    ''' description; the table is empty when no client of that company has that code.
    ''' </summary>
    Public Function DsRecorrerDescripcion( _
       ByVal codigo_de_busqueda As Long, _
       ByVal codigo_empresa As Long) As DataSet

        cnn = New SqlConnection
        cnn = ser.Abrir()

        da = New SqlDataAdapter

        ' @empre is declared in the batch so each correlated subquery can filter the lookup tables
        ' by company. Each subquery must yield at most one row, or SQL Server raises an error.
        ' isnull turns a missing code into 0 and a missing lookup into '', so the caller never
        ' sees NULL in those columns. FECHAINGRESO comes back as dd/mm/yyyy text through CONVERT
        ' style 103.
        sql = " declare @empre numeric(9)  set @empre = " & codigo_empresa & _
        "  select c.CODCLIENTE, " & _
        "c.CODUSUARIO, c.CODEMPRESA, " & _
        " isnull(c.CODPLANCUENTA, 0) as CODPLANCUENTA, " & _
        "isnull((Select rtrim(PLA.NUMPLANCUENTA) from PLANCUENTAS PLA where PLA.CODPLANCUENTA = c.CODPLANCUENTA and PLA.CODEMPRESA = @empre), '') as NUMPLANCUENTA, " & _
        "isnull((Select rtrim(PLA.DESPLANCUENTA) from PLANCUENTAS PLA where PLA.CODPLANCUENTA = c.CODPLANCUENTA and PLA.CODEMPRESA = @empre), '') as DESPLANCUENTA, " & _
        " isnull(c.CODZONA, 0) as CODZONA, " & _
        "isnull((Select rtrim(ZO.NUMZONA) from ZONA ZO where ZO.CODZONA = c.CODZONA and ZO.CODEMPRESA = @empre), '') as NUMZONA, " & _
        "isnull((Select rtrim(ZO.DESZONA) from ZONA ZO where ZO.CODZONA = c.CODZONA and ZO.CODEMPRESA = @empre), '') as DESZONA, " & _
        " isnull(c.CODCOBRADOR, 0) as CODCOBRADOR, " & _
        "isnull((Select rtrim(co.numcobrador) from cobrador co where co.codcobrador = c.codcobrador and co.codempresa = @empre), '') as NUMCOBRADOR, " & _
        "isnull((Select rtrim(co.descobrador) from cobrador co where co.codcobrador = c.codcobrador and co.codempresa = @empre), '') as DESCOBRADOR," & _
        " isnull(c.CODVENDEDOR, 0) as CODVENDEDOR, " & _
        "isnull((Select rtrim(ve.numVENDEDOR) from VENDEDOR ve where ve.codVENDEDOR = c.codVENDEDOR and ve.codempresa = @empre), '') as NUMVENDEDOR, " & _
        "isnull((Select rtrim(ve.desVENDEDOR) from VENDEDOR ve where ve.codVENDEDOR = c.codVENDEDOR and ve.codempresa = @empre), '') as DESVENDEDOR," & _
        " isnull(c.codtipocliente, 0) as CODTIPOCLIENTE, " & _
        "isnull((Select rtrim(ti.NUMTIPOCLIENTE) from TIPOCLIENTE ti where ti.CODTIPOCLIENTE = c.CODTIPOCLIENTE and ti.CODEMPRESA = @empre), '') as NUMTIPOCLIENTE, " & _
        "isnull((Select rtrim(ti.DESTIPOCLIENTE) from TIPOCLIENTE ti where ti.CODTIPOCLIENTE = c.CODTIPOCLIENTE and ti.CODEMPRESA = @empre), '') as DESTIPOCLIENTE, " & _
        "rtrim(c.numcliente) as NUMCLIENTE, " & _
        "rtrim(c.nombre) as NOMBRE, " & _
        "rtrim(c.apellido) as APELLIDO, " & _
        "rtrim(c.numcedula) as NUMCEDULA, " & _
        "RTRIM(c.ruc) as RUC, " & _
        "rtrim(c.direccion) as DIRECCION, " & _
        "rtrim(c.telefono) as TELEFONO, " & _
        "rtrim(c.celular) as CELULAR, " & _
        "rtrim(c.fax) as FAX, " & _
        "rtrim(c.email) as EMAIL, " & _
        "rtrim(c.web) AS WEB, " & _
        " c.limcredito as LIMCREDITO, " & _
        "rtrim(CONVERT(VARCHAR(10),c.fechaingreso,103)) AS FECHAINGRESO, c.fecgra, " & _
        "c.porcentaje as PORCENTAJE, " & _
        "RTRIM(c.observacion) as OBSERVACION, " & _
        "DIASVENCIMIENTO AS DIASVENCIMIENTO, " & _
        "RTRIM(CONDICIONVENTA) AS CONDICIONVENTA " & _
        "from clientes c where c.codempresa = @empre and c.codcliente = " & codigo_de_busqueda & ""

        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()

        Return ds

    End Function

    ''' <summary>
    ''' Returns True when the company's currency with PRIORIDAD = 1 has a DECIMALES value other than
    ''' 0, and False when it is 0. When no such row exists, reading the column throws and the
    ''' message is shown. The function then ends without a Return, which yields the default False.
    ''' </summary>
    Public Function DecimalPredeterminada(ByVal Codigo_Empresa As Long) As Boolean
        ' Replaces the shared BD.ABD instance before opening, so later calls on this object use
        ' the new one too.
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT DECIMALES AS DECIMALES FROM MONEDA WHERE PRIORIDAD = 1 AND CODEMPRESA = " & Codigo_Empresa & ""
        Try
            cmd = New SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            dr.Read()
            ' Only the first row read is inspected, and the comparison with 0 uses late binding on
            ' the Object from the reader.
            If dr("DECIMALES") = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString())
        Finally
            ' Runs after either Return, closing the reader before the connection.
            dr.Close()
            cnn.Close()
        End Try
    End Function
End Class
