' Handles saving, changing, deleting and looking up suppliers in the PROVEEDOR table over
' SqlClient. Each public method gets a connection from ser.Abrir, runs one statement or fill, and
' closes that connection before returning. Insertar, Modificar and Eliminar create cmd first and
' then fill it through AgregarParametro. The read methods build their SQL by concatenating numeric
' Long arguments and return a DataSet filled by an adapter. The connection, command, adapter,
' dataset and date fields are shared across calls, so one instance must not run two methods at the
' same time.
Imports System.Xml 'libreria para leer archivos xml
Imports System.Data.SqlClient

Public Class Proveedor

    'Creacion de plobales
    Private sql As String
    ''' <summary>
    ''' Every method gets its connection from ser.Abrir and closes it itself.
    ''' </summary>
    Private ser As New BD_Ventas.ABD
    Private sentFuncion As New Funcion.Funcion
    ''' <summary>
    ''' These fields are overwritten on each call and hold nothing that a later call relies on.
    ''' </summary>
    Private cmd As SqlClient.SqlCommand
    Private ds As DataSet
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private cnn As SqlConnection

    Private strFecha As String
    ''' <summary>
    ''' The date is parsed with the es-PY culture before it is stored in FECGRA.
    ''' </summary>
    Private formato As New System.Globalization.CultureInfo("es-PY", True)
    Private fecha As DateTime
    ''' <summary>
    ''' b holds the parsed current time, and strFecha holds its text form, which is what goes into
    ''' FECGRA.
    ''' </summary>
    Private b As DateTime

    ''' <summary>
    ''' Adds the parameter to whatever command is in cmd, so cmd must already be built for the
    ''' current statement. A Nothing value is sent as an empty string so the parameter still has a
    ''' value, while DBNull.Value is not Nothing and passes through unchanged.
    ''' </summary>
    Private Sub AgregarParametro(ByVal nombre As String, ByVal valor As Object)
        If valor Is Nothing Then
            valor = ""
        End If
        cmd.Parameters.Add(New SqlParameter(nombre, valor))
    End Sub

    ''' <summary>
    ''' The incoming codProveedor is replaced by a value computed here. Returns the new code, or 0
    ''' if any step inside the Try fails.
    ''' </summary>
    Public Function Insertar(ByVal codProveedor As Integer, ByVal codUsuario As Integer, ByVal codEmpresa As String, ByVal numProveedor As String, ByVal Apellido As String, ByVal Nombre As String, ByVal NumCedula As String, ByVal Ruc As String, ByVal Direccion As String, ByVal Telefono As String, ByVal Celular As String, ByVal Fax As String, ByVal Email As String, ByVal Web As String, ByVal observacion As String, ByVal codZona As String, ByVal codCuenta As String) As Integer

        cnn = New SqlConnection
        cnn = ser.Abrir()

        ' The code comes from sentFuncion.MaximoMas1 on the open connection, and a result of 0 is
        ' turned into 1.
        codProveedor = sentFuncion.MaximoMas1("CODPROVEEDOR", "PROVEEDOR", cnn)

        If (codProveedor = 0) Then
            codProveedor = 1
        End If

        ' Now() is turned into text and parsed back with formato, so FECGRA gets the text of the
        ' current time.
        b = Date.Parse(Now(), Me.formato)
        strFecha = b

        'agregar a sql
        Try
            ' An empty or non-numeric codCuenta fails here and returns 0. Any zero value ("0",
            ' "0.0") means no account and becomes the "NULL" marker.
            If CType(codCuenta, Double) = 0 Then
                codCuenta = "NULL"
            End If

            sql = ""
            sql = "INSERT INTO PROVEEDOR(CODPROVEEDOR, CODUSUARIO, CODEMPRESA, NUMPROVEEDOR, NOMBRE, FECGRA, " & _
                   "APELLIDO, NUMCEDULA, RUC, DIRECCION,  TELEFONO, CELULAR, FAX, EMAIL, WEB, CODZONA, CODPLANCUENTA, OBSERVACION) VALUES(" & _
                   "@CODPROVEEDOR, @CODUSUARIO, @CODEMPRESA, @NUMPROVEEDOR, @NOMBRE, @FECGRA, " & _
                   "@APELLIDO, @NUMCEDULA, @RUC, @DIRECCION, @TELEFONO, @CELULAR, @FAX, @EMAIL, @WEB, @CODZONA, @CODPLANCUENTA, @OBSERVACION )"

            cmd = New SqlCommand(sql, cnn)
            AgregarParametro("@CODPROVEEDOR", codProveedor)
            AgregarParametro("@CODUSUARIO", codUsuario)
            AgregarParametro("@CODEMPRESA", codEmpresa)
            AgregarParametro("@NUMPROVEEDOR", numProveedor)
            AgregarParametro("@NOMBRE", Nombre)
            AgregarParametro("@FECGRA", strFecha)
            AgregarParametro("@APELLIDO", Apellido)
            AgregarParametro("@NUMCEDULA", NumCedula)
            AgregarParametro("@RUC", Ruc)
            AgregarParametro("@DIRECCION", Direccion)
            AgregarParametro("@TELEFONO", Telefono)
            AgregarParametro("@CELULAR", Celular)
            AgregarParametro("@FAX", Fax)
            AgregarParametro("@EMAIL", Email)
            AgregarParametro("@WEB", Web)
            AgregarParametro("@CODZONA", codZona)
            ' Only a zero account reaches this branch, because text that is not a number already
            ' failed above. For example, "0.0" stores a database NULL in CODPLANCUENTA, and "15"
            ' is sent as the text "15".
            If codCuenta = "NULL" Then
                AgregarParametro("@CODPLANCUENTA", DBNull.Value)
            Else
                AgregarParametro("@CODPLANCUENTA", codCuenta)
            End If
            AgregarParametro("@OBSERVACION", observacion)
            cmd.ExecuteNonQuery()

        Catch
            ' Any failure, such as a conversion error or a constraint violation, gives 0. The
            ' Finally block still closes the connection.
            Return 0
        Finally
            cnn.Close()
        End Try
        ' For example, if MaximoMas1 returns 0, the row is saved with code 1 and 1 is returned.
        Return codProveedor
    End Function


    ''' <summary>
    ''' The key is trimmed and sent as a parameter. True only means the DELETE ran without an error;
    ''' it is also True when no row had that code.
    ''' </summary>
    Public Function Eliminar(ByVal valor_de_la_clave_primaria As String) As Boolean

        cnn = ser.Abrir()
        sql = ""

        Try
            sql = "DELETE FROM PROVEEDOR WHERE CODPROVEEDOR = @CODPROVEEDOR"

            cmd = New SqlCommand(sql, cnn)
            AgregarParametro("@CODPROVEEDOR", valor_de_la_clave_primaria.Trim)
            cmd.ExecuteNonQuery()

        Catch
            Return False
        Finally
            cnn.Close()
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Refreshes FECGRA to the current time and rewrites the other columns for the given code.
    ''' codEmpresa and numProveedor are accepted but are not in the UPDATE, so those columns keep
    ''' their stored values.
    ''' </summary>
    Public Function Modificar(ByVal codProveedor As Integer, ByVal codUsuario As Integer, ByVal codEmpresa As String, ByVal numProveedor As String, ByVal Apellido As String, ByVal Nombre As String, ByVal NumCedula As String, ByVal Ruc As String, ByVal Direccion As String, ByVal Telefono As String, ByVal Celular As String, ByVal Fax As String, ByVal Email As String, ByVal Web As String, ByVal observacion As String, ByVal codZona As String, ByVal codCuenta As String) As Boolean

        cnn = New SqlConnection
        cnn = ser.Abrir()

        b = Date.Parse(Now(), Me.formato)
        strFecha = b

        'agregar a sql
        Try
            ' Same account rule as Insertar: zero means NULL, and text that is not a number
            ' returns False.
            If CType(codCuenta, Double) = 0 Then
                codCuenta = "NULL"
            End If

            'agregar a sql
            sql = ""

            sql = "UPDATE PROVEEDOR SET CODUSUARIO = @CODUSUARIO" & _
                        ", NOMBRE = @NOMBRE" & _
                        ", FECGRA = @FECGRA" & _
                        ", APELLIDO = @APELLIDO" & _
                        ", NUMCEDULA = @NUMCEDULA" & _
                        ", RUC = @RUC" & _
                        ", DIRECCION = @DIRECCION" & _
                        ", TELEFONO = @TELEFONO" & _
                        ", CELULAR = @CELULAR" & _
                        ", FAX = @FAX" & _
                        ", EMAIL = @EMAIL" & _
                        ", WEB = @WEB" & _
                        ", OBSERVACION = @OBSERVACION" & _
                        ", codzona = @CODZONA" & _
                        ", CODPLANCUENTA = @CODPLANCUENTA" & _
                                " WHERE CODPROVEEDOR = @CODPROVEEDOR"

            cmd = New SqlCommand(sql, cnn)
            AgregarParametro("@CODUSUARIO", codUsuario)
            AgregarParametro("@NOMBRE", Nombre)
            AgregarParametro("@FECGRA", strFecha)
            AgregarParametro("@APELLIDO", Apellido)
            AgregarParametro("@NUMCEDULA", NumCedula)
            AgregarParametro("@RUC", Ruc)
            AgregarParametro("@DIRECCION", Direccion)
            AgregarParametro("@TELEFONO", Telefono)
            AgregarParametro("@CELULAR", Celular)
            AgregarParametro("@FAX", Fax)
            AgregarParametro("@EMAIL", Email)
            AgregarParametro("@WEB", Web)
            AgregarParametro("@OBSERVACION", observacion)
            AgregarParametro("@CODZONA", codZona)
            If codCuenta = "NULL" Then
                AgregarParametro("@CODPLANCUENTA", DBNull.Value)
            Else
                AgregarParametro("@CODPLANCUENTA", codCuenta)
            End If
            ' SqlClient matches parameters by name, so adding the key last does not change the
            ' result.
            AgregarParametro("@CODPROVEEDOR", codProveedor)
            cmd.ExecuteNonQuery()

        Catch
            Return False
        Finally
            cnn.Close()
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Returns one table with the CODPROVEEDOR of each supplier of the given company. Because
    ''' cod_empresa is a Long, only a number can end up in the concatenated SQL.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal cod_empresa As Long) As System.Data.DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir

        da = New SqlDataAdapter
        da = New SqlDataAdapter("SELECT CODPROVEEDOR FROM PROVEEDOR WHERE CODEMPRESA = " & cod_empresa & "", cnn)

        ds = New DataSet
        da.Fill(ds)
        cnn.Close()

        Return ds
    End Function

    ''' <summary>
    ''' Builds one supplier's detail row with its zone and account text. The supplier is joined to
    ''' ZONA in the WHERE clause, so a supplier whose CODZONA has no ZONA row returns an empty
    ''' table. With no account, CODPLANCUENTA comes back as 0, and NUMPLANCUENTA and DESPLANCUENTA
    ''' come back as ''. The account subqueries only look at accounts of the same company.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal cod_empresa As Long) As DataSet

        cnn = New SqlConnection
        cnn = ser.Abrir

        da = New SqlDataAdapter
        da = New SqlDataAdapter("SELECT P.CODUSUARIO, RTRIM(P.NOMBRE) AS NOMBRE, RTRIM(P.APELLIDO) AS APELLIDO, " & _
                                "RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, P.FECGRA, " & _
                                "RTRIM(P.NUMCEDULA) AS NUMCEDULA, RTRIM(P.RUC) AS RUC, " & _
                                "RTRIM(P.DIRECCION) AS DIRECCION, RTRIM(P.TELEFONO)AS TELEFONO, " & _
                                "RTRIM(P.CELULAR) AS CELULAR, RTRIM(P.FAX) AS FAX, " & _
                                "RTRIM(P.EMAIL) AS EMAIL, RTRIM(P.WEB) AS WEB, " & _
                                "RTRIM(P.OBSERVACION) AS OBSERVACION, RTRIM(P.CODZONA) AS CODZONA, " & _
                                 "RTRIM(Z.NUMZONA) AS NUMZONA, RTRIM(Z.DESZONA) AS DESZONA," & _
                                 "isnull(P.CODPLANCUENTA,0) as CODPLANCUENTA, " & _
                                 "isnull((Select rtrim(PLA.NUMPLANCUENTA) from PLANCUENTAS PLA " & _
                                "where PLA.CODPLANCUENTA = P.CODPLANCUENTA and PLA.CODEMPRESA = " & cod_empresa & "), '') as NUMPLANCUENTA, " & _
                                "isnull((Select rtrim(PLA.DESPLANCUENTA) from PLANCUENTAS PLA " & _
                                "where PLA.CODPLANCUENTA = P.CODPLANCUENTA and PLA.CODEMPRESA = " & cod_empresa & "), '') as DESPLANCUENTA " & _
                                "FROM PROVEEDOR P, ZONA Z " & _
                                "WHERE P.CODPROVEEDOR = " & codigo_de_busqueda & " AND P.CODEMPRESA = " & cod_empresa & _
                                " AND P.CODZONA = Z.CODZONA", cnn)

        ds = New DataSet
        da.Fill(ds)
        cnn.Close()

        Return ds
    End Function


    ''' <summary>
    ''' Returns the codes of every supplier in every company, with no filter.
    ''' </summary>
    Function Dsstock1() As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir

        da = New SqlDataAdapter
        da = New SqlDataAdapter("SELECT CODPROVEEDOR FROM PROVEEDOR", cnn)

        ' This local ds hides the shared field, so that field is not changed by this call.
        Dim ds As New DataSet
        da.Fill(ds)

        cnn.Close()

        Return ds
    End Function

End Class
