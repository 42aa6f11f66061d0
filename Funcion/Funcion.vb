Imports System.Windows.Forms

''' <summary>
''' Database and form helpers for the accounting screens. Almost every query method opens its own
''' connection through ser.Abrir, or SERVENTAS.Abrir for the two sales variants. It builds SQL from
''' the table and column names the caller passes. It returns a scalar, a DataSet or DataTable, or an
''' open SqlDataReader. The instance fields below are rewritten by each call, so a reader or DataSet
''' a method leaves in dr, ds or dt is replaced as soon as another method runs on the same instance.
''' </summary>
Public Class Funcion

    ''' <summary>
    ''' Factory whose Abrir supplies the connection for most methods. Many methods first replace it
    ''' with a new BD.ABD. Empresa, Sucursal, Predeterminado, DsRecorrerTabla, the Moneda_ methods,
    ''' Insertar, ModificarModulos and the Otorgarpermisos methods reuse whatever instance is
    ''' current.
    ''' </summary>
    Dim ser As New BD.ABD

    ''' <summary>
    ''' Factory for the sales connection; only Buscar2 and Descripcion_Tabla_VENTAS open connections
    ''' through it.
    ''' </summary>
    Private SERVENTAS As New BD_Ventas.ABD
    ''' <summary>
    ''' Statement text of the latest call; each method assigns it before running a command, so
    ''' nothing from an earlier call carries into a new statement.
    ''' </summary>
    Dim sql As String
    Dim cmd As SqlClient.SqlCommand
    Dim ds As DataSet
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Shared connection. Methods that return a reader without CommandBehavior.CloseConnection
    ''' (ConBuscar, Buscar, BuscarCuenta, Buscar_Where, Buscar_Tabla, DatosEmpresa) leave it open
    ''' after the reader is returned. Closing that reader therefore does not close this connection.
    ''' </summary>
    Dim cnn As New SqlClient.SqlConnection
    ''' <summary>
    ''' Scratch strings. b also receives the current date and time for the FECGRA stamps before it
    ''' is copied into strFecha.
    ''' </summary>
    Dim a, b, c As String
    Dim dt As New DataTable
    Dim strFecha As String
    ''' <summary>
    ''' Spanish (Paraguay) culture with user overrides enabled. The text of Now is parsed with it
    ''' when stamping FECGRA in Insertar, EstablerPrioridad, ModificarModulos and the Moneda_
    ''' methods.
    ''' </summary>
    Dim formato As New Globalization.CultureInfo("es-PY", True)
    Dim fecha, bb As Date
    ''' <summary>
    ''' temp is the character index and cual the component being read (1, 2, 3, or 0 after the end)
    ''' in ColorRed, ColorGreen and ColorBlue.
    ''' </summary>
    Dim temp, cual As Integer
    ''' <summary>
    ''' The three numbers parsed from an "R,G,B" text; each Color method resets them to 0 before
    ''' parsing.
    ''' </summary>
    Dim A1, A2, A3 As Integer
    ''' <summary>
    ''' Characters collected for the component currently being parsed; they are converted to Integer
    ''' when a comma or the end of the text is reached.
    ''' </summary>
    Dim cargando As String
    Dim TextoCuenta1, TextoCuenta2 As String

    ''' <summary>
    ''' Code computed by InsertarSistemas as the table maximum plus one; it keeps its value after
    ''' the call.
    ''' </summary>
    Private Codigo_De_Sistemas As Long
    ''' <summary>
    ''' Transaction of InsertarSistemas, held so its Catch can roll back by the name
    ''' "InsertarSistemas".
    ''' </summary>
    Dim myTrans As SqlClient.SqlTransaction

    ''' <summary>
    ''' Makes sure mIva has the IVA structure. A table that already has at least one column is
    ''' returned as it is, and its columns are not checked. An empty table, or Nothing, is replaced
    ''' through ByRef by a new table named "IVA" with seven typed columns, so the caller's variable
    ''' and the return value point to the same new table.
    ''' </summary>
    Function MakeTableMIVA(ByRef mIva As DataTable) As DataTable
        Dim VerifTab As Boolean
        Try
            ' Reading Columns of Nothing throws; the Catch below turns that into a rebuild too.
            If mIva.Columns.Count > 0 Then
                'verifica si existe la estructura
                VerifTab = False
            Else
                VerifTab = True
            End If
        Catch ex As Exception
            VerifTab = True
        End Try
        If VerifTab Then
            'No exite la estructura
            mIva = New DataTable("IVA")
            ' Codigo is Integer, while the two account columns added further down are Long, so
            ' account values must fit Long and codes must fit Integer.
            Dim dcCodigo As New DataColumn("Codigo", GetType(Integer))
            mIva.Columns.Add(dcCodigo)
            Dim dcNumIva As New DataColumn("NumIVA", GetType(String))
            mIva.Columns.Add(dcNumIva)
            Dim dcDescripcion As New DataColumn("Descripcion", GetType(String))
            mIva.Columns.Add(dcDescripcion)
            ' Importe and Impuesto are Decimal to keep monetary amounts exact.
            Dim dcImporte As New DataColumn("Importe", GetType(Decimal))
            mIva.Columns.Add(dcImporte)
            Dim dcImpuesto As New DataColumn("Impuesto", GetType(Decimal))
            mIva.Columns.Add(dcImpuesto)
            Dim CuentaDebe As New DataColumn("CuentaDebe", GetType(Long))
            mIva.Columns.Add(CuentaDebe)
            Dim CuentaHaber As New DataColumn("CuentaHaber", GetType(Long))
            mIva.Columns.Add(CuentaHaber)
        End If
        Return mIva
    End Function

    ''' <summary>
    ''' Backs up the database of the connection from ser.Abrir into the folder Direccion, reads back
    ''' the full path of the file, and optionally zips and/or deletes it. It returns True only when
    ''' the batch, the read, the optional zip and the optional delete all succeed; any exception
    ''' returns False. The Finally closes the reader and the connection.
    ''' </summary>
    Public Function Backup(ByVal Direccion As String, ByVal Comprimir As Boolean, ByVal Eliminar As Boolean) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        ' The file name is year, month and day, then UTC time as hhmmss (style 108 with the colons
        ' removed), plus the .ondabck extension, joined to @direccion with a backslash. SET
        ' ROWCOUNT 1 makes the final SELECT return the path once. That SELECT runs against
        ' usuario, so that table needs at least one row or Read finds nothing and the method
        ' returns False.
        sql = "USE [" & cnn.Database & "] declare @temp as char(30), @nombre as char(250), @base as char(25) " & _
                " set @temp = convert(char(4), year(GETDATE())) " & _
                " + convert(char(2), month(GETDATE())) " & _
                "+ convert(char(2), day(GETDATE())) + " & _
                " REPLACE(CONVERT(char(20), GETUTCDATE(), 108),':','')  " & _
                " set @base = '" & cnn.Database & "'" & _
                " set @nombre = @direccion + '\' + RTRIM(@temp) + '.ondabck'" & _
                " BACKUP DATABASE @base TO DISK=@nombre " & _
                " SET ROWCOUNT 1 " & _
                " select RTRIM(@nombre) as Nombre from usuario "

        'Comprimir la Base de datos
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            ' The folder goes in as a parameter; Nothing becomes an empty string, which places the
            ' file at a root-relative path starting with a backslash.
            cmd.Parameters.AddWithValue("@direccion", If(Direccion, ""))
            dr = cmd.ExecuteReader
            dr.Read()
            ' The backup path is wrapped in a one-element String array because ZipUtil.Comprimir
            ' is called with an array of paths.
            Dim NombreCompleto(0) As String
            NombreCompleto(0) = dr.Item("Nombre")
            If Comprimir = True Then
                Dim Obj As New ZipUtil
                ' The zip name is the full backup path with ".zip" appended, for example
                ' name.ondabck becomes name.ondabck.zip in the same folder.
                Obj.Comprimir(NombreCompleto, dr.Item("Nombre") & ".zip", False)
            End If
            If Eliminar = True Then
                ' Deletes the .ondabck file whether or not a zip was made, so Eliminar True with
                ' Comprimir False leaves no copy on disk.
                IO.File.Delete(NombreCompleto(0))
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            If Not dr Is Nothing Then dr.Close()
            cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any row of nombre_tabla in the given empresa has campo_buscado equal to
    ''' variable_ingresada. The result comes from a CASE that yields the text 'True' or 'False'. If
    ''' reading fails, the empty Catch swallows the error, the method ends without a Return, and the
    ''' Boolean default False comes back.
    ''' </summary>
    Public Function Validar_Tabla_cod_string(ByVal nombre_campo As String, ByVal nombre_tabla As String, ByVal campo_buscado As String, ByVal variable_ingresada As String, ByVal codigo_empresa As String) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        ' The two CASE branches cover counts of zero or less and counts above zero, so Existe is
        ' always one of the two strings whenever the statement runs.
        sql = "select case when (select count(*) from " & nombre_tabla _
                 & " where " & campo_buscado & " = @valor AND codempresa = " _
                 & codigo_empresa & " ) <= 0  then 'False'" & _
                 " when (select count(*) from " & nombre_tabla _
                & " where " & campo_buscado & " = @valor AND codempresa = " _
                & codigo_empresa & " ) > 0  then 'True' end as Existe"

        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            ' The searched value is a parameter (Nothing becomes ""). codigo_empresa is pasted
            ' into the text unquoted, so it must be numeric text.
            cmd.Parameters.AddWithValue("@valor", If(variable_ingresada, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                If dr.Item("Existe") = "True" Then
                    Return True
                Else
                    Return False
                End If
            Catch
            Finally
                ' The inner Finally closes the reader and connection even when the method returns
                ' from inside the Try.
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Runs whatever statement text String_Global holds inside a ReadCommitted transaction on the
    ''' connection from ser.Abrir. It returns True after Commit and False after any failure,
    ''' including a failed rollback. The connection is always closed in the Finally.
    ''' </summary>
    Function Insertar(ByVal String_Global As String) As Boolean
        Dim Obj_Commando As SqlClient.SqlCommand
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir

        Obj_Commando = cnn.CreateCommand()

        b = Date.Parse(CStr(Now()), formato)
        strFecha = b

        ' The transaction name "InsertarGlobal" must match the name passed to Rollback in the
        ' Catch.
        Dim MiTransaccion As SqlClient.SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarGlobal")

        Obj_Commando.Connection = cnn
        Obj_Commando.Transaction = MiTransaccion

        Try
            sql = ""
            sql = String_Global
            Obj_Commando.CommandText = sql
            Obj_Commando.ExecuteNonQuery()
            MiTransaccion.Commit()
            Return True
        Catch ex As Exception
            Try
                ' A rollback that itself raises SqlException, for example because the connection
                ' has already dropped, still ends in False through either path.
                MiTransaccion.Rollback("InsertarGlobal")
            Catch el As SqlClient.SqlException
                If Not MiTransaccion.Connection Is Nothing Then
                    Return False

                End If
            End Try
            Return False
        Finally
            cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Parses the text with CDate three times, using the current culture, and joins the parts as
    ''' month/day/four-digit year. A date with day 7 and month 3 yields "03/07/" followed by the
    ''' year. Text CDate cannot read throws InvalidCastException to the caller.
    ''' </summary>
    Public Function MMddyyyy(ByVal fecha_como_string As String) As String
        Dim CadenaTemporal As String = Format(CDate(fecha_como_string), "MM")
        CadenaTemporal = CadenaTemporal & "/" & Format(CDate(fecha_como_string), "dd")
        CadenaTemporal = CadenaTemporal & "/" & Format(CDate(fecha_como_string), "yyyy")
        Return CadenaTemporal
    End Function

    ''' <summary>
    ''' Same parsing as MMddyyyy with day and month swapped, so day 7 and month 3 yields "07/03/"
    ''' followed by the year.
    ''' </summary>
    Public Function ddMMyyyy(ByVal fecha_como_string As String) As String
        Dim CadenaTemporal As String = Format(CDate(fecha_como_string), "dd")
        CadenaTemporal = CadenaTemporal & "/" & Format(CDate(fecha_como_string), "MM")
        CadenaTemporal = CadenaTemporal & "/" & Format(CDate(fecha_como_string), "yyyy")
        Return CadenaTemporal
    End Function

    ''' <summary>
    ''' Builds the current day/month/year and hour:minute:second without zero padding; at 9:05:03
    ''' the time part reads "9:5:3". It overwrites the shared fields a, b and c on the way.
    ''' </summary>
    Public Function fechahora() As String
        b = Now.Hour & ":" & Now.Minute & ":" & Now.Second
        a = Now.Day & "/" & Now.Month & "/" & Now.Year
        c = a & " " & b
        Return c
    End Function

    ''' <summary>
    ''' Returns MAX of nombre_campo over the whole table, with no empresa filter. On an empty table
    ''' MAX is NULL, the conversion to Long fails inside the inner Try, and 0 is returned. A return
    ''' of 0 therefore means an empty table or a failure, which InsertarSistemas relies on when it
    ''' adds 1.
    ''' </summary>
    Public Function Maximo(ByVal nombre_campo As String, ByVal nombre_tabla As String) As Long
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT MAX(" & nombre_campo & ") AS maximo FROM " & nombre_tabla & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr.Item("maximo")
            Catch
                Return 0
            Finally
                ' ser.Cerrar gets the connection before the reader and connection are closed
                ' directly.
                ser.Cerrar(cnn)
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Maximum of a column for one empresa; the filter column defaults to CODEMPRESA and
    ''' codigo_empresa is pasted unquoted. The numeric result is returned as text, and no rows or a
    ''' failure gives "0".
    ''' </summary>
    Public Function UltimoAsiento(ByVal nombre_campo_a_buscar_maximo As String, ByVal nombre_tabla As String, ByVal codigo_empresa As String, Optional ByVal nombre_campo_empresa As String = "CODEMPRESA") As String
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT MAX(" & nombre_campo_a_buscar_maximo & ") " & _
              "AS maximo FROM " & nombre_tabla & " WHERE  " & nombre_campo_empresa & " = " & codigo_empresa & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr.Item("maximo")
            Catch
                Return 0
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Checks whether a date text lies within the company's accounting period, both ends included.
    ''' The period start and end come from CONPARAMETRO through two separate connections, and both
    ''' are read before the "0" check. If the period is day 1 to day 31 of a month, a date on day 31
    ''' counts as inside.
    ''' </summary>
    Public Function FechaEnPeriodo(ByVal Fecha_A_Analizar As String, ByVal Codigo_Empresa As Long) As Boolean
        Dim Fecha_Inicio As Date = Periodo_Fecha_Inicio(Codigo_Empresa)
        Dim Fecha_Fin As Date = Periodo_Fecha_Fin(Codigo_Empresa)

        ' "0" is the value the lookup helpers return when nothing is found, so it is rejected
        ' before any date conversion.
        If Fecha_A_Analizar = "0" Then
            Return False
        Else
            ' The text is converted to Date with the current culture; text that is not a date
            ' throws to the caller.
            Dim Fecha As Date = Fecha_A_Analizar
            If Fecha >= Fecha_Inicio And Fecha <= Fecha_Fin Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns MAX of nombre_campo plus one, using a connection the caller has already opened and
    ''' still owns. This method closes only its reader, never numcnn. A maximum of 41 returns 42. On
    ''' an empty table the NULL cannot be incremented, the Catch fires, and var keeps its starting
    ''' value of 1.
    ''' </summary>
    Public Function MaximoMas1(ByVal nombre_campo As String, ByVal nombre_tabla As String, ByVal numcnn As SqlClient.SqlConnection) As Long
        Dim var As Long = 1
        sql = ""
        sql = "SELECT MAX(" & nombre_campo & ") AS maximo FROM " & nombre_tabla & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, numcnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                var = (dr.Item("maximo") + 1)
                Return var
            Catch
                Return var
            Finally
                dr.Close()
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Tells which module an accounting entry came from by looking for its CODASIENTO first in
    ''' CONCOMPRAS and then in CONVENTAS. The result is " Compras" or " Ventas", each with a leading
    ''' space. When a lookup finds no row, dr.Item throws and the Catch closes that reader before
    ''' the next query. When neither table matches, the method ends without a Return and yields
    ''' Nothing; an exception outside the inner blocks returns " ".
    ''' </summary>
    Public Function AsientoDeDonde(ByVal Codigo_De_Empresa As Long, ByVal Codigo_De_Asiento As Long) As String
        ser = New BD.ABD
        cnn = ser.Abrir
        Dim ValorRetornado As String
        Try
            sql = ""
            'buscamos en COMPRAS
            sql = "select isnull(COM.CODconCOMPRA, 0) AS Resultado from concompras com " & _
                  "where  com.codempresa = " & CStr(Codigo_De_Empresa) & " AND com.CODASIENTO = " & CStr(Codigo_De_Asiento) & ""
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                ValorRetornado = dr.Item("Resultado")

                If ValorRetornado <> "" Or ValorRetornado <> 0 Then
                    'Es de Compras
                    Return " Compras"
                End If
            Catch
                'No se encontro en Compras, buscamos en VENTAS
                dr.Close()
            End Try
            'buscamos en VENTAS
            sql = ""
            ' The second query reuses the same connection, so the previous reader has to be closed
            ' first, which the Catch above does.
            sql = "select isnull(CON.CODCONVENTAS, 0) AS Resultado from CONVENTAS CON " & _
                  "where  CON.CODEMPRESA = " & CStr(Codigo_De_Empresa) & " AND CON.CODASIENTO = " & CStr(Codigo_De_Asiento) & ""
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                ValorRetornado = dr.Item("Resultado")

                If ValorRetornado <> "" Or ValorRetornado <> 0 Then
                    'Es de Ventas
                    Return " Ventas"
                End If
            Catch
                'No se encontro en Ventas
                dr.Close()

            End Try


        Catch
            Return " "
        Finally
            cnn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader for the USUARIO row that matches name, password and empresa, with
    ''' columns codigo, empresa, usuario, password and nivel. Name and password are parameters.
    ''' Because of CommandBehavior.CloseConnection, the caller must close the reader, and doing so
    ''' also closes the connection.
    ''' </summary>
    Public Function usuario(ByVal nombre_usuario As String, ByVal password As String, ByVal codigo_empresa As Long) As SqlClient.SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT CODUSUARIO AS codigo, " & _
              "CODEMPRESA AS empresa, rtrim(DESUSUARIO) AS usuario, " & _
              "rtrim(PASSUSUARIO) as password, " & _
              "NIVELCUENTA as nivel FROM USUARIO " & _
              "WHERE DESUSUARIO = @usuario " & _
              "AND PASSUSUARIO = @password " & _
              "AND CODEMPRESA = " & CStr(codigo_empresa) & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@usuario", If(nombre_usuario, ""))
            cmd.Parameters.AddWithValue("@password", If(password, ""))
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns MAX of nombre_campo among rows where campo_buscado equals the value, across all
    ''' empresas. A NULL result fails conversion, so no match or any error returns 0.
    ''' </summary>
    Public Function Validar_Tabla_Sin_Empresa(ByVal nombre_campo As String, ByVal nombre_tabla As String, ByVal campo_buscado As String, ByVal variable_ingresada As String) As Long

        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT MAX(" & nombre_campo & ") AS maximo FROM " & nombre_tabla & " where " & campo_buscado & " = @valor"
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@valor", If(variable_ingresada, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr.Item("maximo")
            Catch
                Return 0
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns CONPARAMETRO.INICIO for the empresa as text in the current culture, or "0" when no
    ''' row exists. If several rows match, only the first one read counts. FechaEnPeriodo and both
    ''' BuscarMovimiento methods depend on it.
    ''' </summary>
    Public Function Periodo_Fecha_Inicio(ByVal Codigo_de_Empresa As Long) As String
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT INICIO AS valor FROM CONPARAMETRO WHERE CODEMPRESA = " & Codigo_de_Empresa & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr.Item("valor")
            Catch
                Return 0
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Counterpart of Periodo_Fecha_Inicio for the period end (column Fin); it follows the same
    ''' rules for missing rows and multiple rows.
    ''' </summary>
    Public Function Periodo_Fecha_Fin(ByVal Codigo_de_Empresa As Long) As String
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT Fin AS valor FROM CONPARAMETRO WHERE CODEMPRESA = " & Codigo_de_Empresa & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr.Item("valor")
            Catch
                Return 0
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Counts non-NULL values of a column across the whole table (SISTEMAS by default), with no
    ''' empresa filter, since COUNT of a column skips NULLs. The count is returned as text, or "0"
    ''' on failure.
    ''' </summary>
    Public Function Cantidad_De_Registros_Sin_Empresa(ByVal Campo_a_Buscar_Cantidad As String, Optional ByVal Nombre_De_Tabla As String = "SISTEMAS") As String
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT COUNT(" & Campo_a_Buscar_Cantidad & ") as CANTIDAD FROM " & Nombre_De_Tabla & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr.Item("CANTIDAD")
            Catch
                Return 0
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Parses comma-separated "R,G,B" text and returns the first number. Trace for "12,34,56": the
    ''' comma at index 2 stores A1 = 12, the comma at index 5 stores A2 = 34, and the last index
    ''' stores A3 = 56, so the result is 12. Empty text skips the loop and returns 0. A text without
    ''' commas, such as "255", only fills A3, so this returns 0. Any conversion or index error is
    ''' swallowed, leaving the components parsed so far.
    ''' </summary>
    Public Function ColorRed(ByVal objeto As String) As Integer
        Try
            A1 = 0
            A2 = 0
            A3 = 0
            cual = 1
            cargando = ""
            ' The For bound is computed once, so the temp increments inside the body really skip
            ' characters, and the loop ends once temp passes the last index.
            For temp = 0 To Len(objeto) - 1
                If objeto.Substring(temp, 1) = "," Then
                    Select Case cual
                        Case 2
                            A2 = cargando
                            cargando = ""
                            cual = 3
                            ' Stepping past the comma makes the append below take the first
                            ' character of the next component instead of the comma.
                            temp = temp + 1
                        Case 1
                            A1 = cargando
                            cargando = ""
                            cual = 2
                            temp = temp + 1
                    End Select
                End If
                ' For strings, + concatenates, so this works like the & used in the sibling
                ' methods.
                cargando = cargando + objeto.Substring(temp, 1)
                ' At the last character the completed text becomes A3. Moving temp one past the
                ' end then stops the loop.
                If temp = (Len(objeto) - 1) Then
                    A3 = cargando
                    cargando = ""
                    cual = 0
                    temp = temp + 1
                End If
            Next
        Catch
        Finally
        End Try
        Return A1
    End Function

    ''' <summary>
    ''' Same parser as ColorRed, returning the second number: "0,128,64" gives 128. A text with only
    ''' one comma, such as "10,20", ends with A2 still 0 and A3 = 20, so it returns 0.
    ''' </summary>
    Public Function ColorGreen(ByVal objeto As String) As Integer
        Try
            A1 = 0
            A2 = 0
            A3 = 0
            cual = 1
            cargando = ""
            ' A trailing comma, as in "1,2,", stores A2 and then reads past the end; the
            ' ArgumentOutOfRangeException is swallowed and A2 is still returned.
            For temp = 0 To Len(objeto) - 1
                If objeto.Substring(temp, 1) = "," Then
                    Select Case cual
                        Case 2
                            A2 = cargando
                            cargando = ""
                            cual = 3
                            temp = temp + 1
                        Case 1
                            A1 = cargando
                            cargando = ""
                            cual = 2
                            temp = temp + 1
                    End Select
                End If
                cargando = cargando & objeto.Substring(temp, 1)
                If temp = (Len(objeto) - 1) Then
                    A3 = cargando
                    cargando = ""
                    cual = 0
                    temp = temp + 1
                End If
            Next
        Catch
        Finally
        End Try
        Return A2
    End Function

    ''' <summary>
    ''' Same parser returning the third number: "12,34,56" gives 56, and a single number without
    ''' commas, such as "255", gives 255 because the end-of-text branch always stores into A3.
    ''' </summary>
    Public Function ColorBlue(ByVal objeto As String) As Integer
        Try
            A1 = 0
            A2 = 0
            A3 = 0
            cual = 1
            cargando = ""
            ' Non-numeric parts make the Integer conversion throw; the Catch leaves the component
            ' that failed and any later ones at 0.
            For temp = 0 To Len(objeto) - 1
                If objeto.Substring(temp, 1) = "," Then
                    Select Case cual
                        Case 2
                            A2 = cargando
                            cargando = ""
                            cual = 3
                            temp = temp + 1
                        Case 1
                            A1 = cargando
                            cargando = ""
                            cual = 2
                            temp = temp + 1
                    End Select
                End If
                cargando = cargando & objeto.Substring(temp, 1)
                If temp = (Len(objeto) - 1) Then
                    A3 = cargando
                    cargando = ""
                    cual = 0
                    temp = temp + 1
                End If
            Next
        Catch
        Finally
        End Try
        Return A3
    End Function

    ''' <summary>
    ''' Returns a reader over purchase data within the company's current period. First it reads the
    ''' period start and end, then it chooses one of nine statements by MCUENTAS, MIVA and Orden.
    ''' Orden 1 lists suppliers as CODIGO and "Apellido, Nombre", Orden 2 reads caller-named
    ''' columns, and Orden 3 lists the distinct FECCOMPROBANTE dates. Any other Orden leaves sql
    ''' empty and ExecuteReader throws. The reader closes Conexion when it is closed.
    ''' </summary>
    Function BuscarMovimientoCompra(ByVal Codigo_De_Empresa As Long, ByVal Orden As Integer, Optional ByVal Nombre_Campo_Codigo As String = "", Optional ByVal Nombre_Campo_NumCodigo As String = "", Optional ByVal Nombre_Campo_Descripcion As String = "", Optional ByVal Nombre_Campo_Order As String = "", Optional ByVal Nombre_Tabla As String = "", Optional ByVal Nombre_Campo_Empresa As String = "", Optional ByVal MIVA As Boolean = False, Optional ByVal MCUENTAS As Boolean = False) As SqlClient.SqlDataReader
        ser = New BD.ABD
        Dim Conexion As New SqlClient.SqlConnection
        Conexion = ser.Abrir
        sql = ""
        ' The period values are pasted as quoted literals into the statements, so their text form
        ' must be one SQL Server can convert to datetime.
        Dim Periodo_Inicio As String = Periodo_Fecha_Inicio(Codigo_De_Empresa)
        Dim Periodo_Fin As String = Periodo_Fecha_Fin(Codigo_De_Empresa)

        ' MCUENTAS takes precedence over MIVA. It selects vouchers with no CODIVA that do have
        ' rows in CONCOMPRASDETALLE.
        If MCUENTAS = True Then
            Select Case Orden
                Case 1
                    sql = ""
                    sql = " DECLARE @Inicio datetime, @Fin  datetime, @empre numeric " & _
                    " set @Inicio = '" & Periodo_Inicio & "' " & _
                    " set @Fin    = '" & Periodo_Fin & "' " & _
                    " set @empre  = ' " & CStr(Codigo_De_Empresa) & "' " & _
                    " SELECT P.CODPROVEEDOR AS CODIGO, RTRIM(P.APELLIDO) + ', '+ RTRIM(P.NOMBRE) AS DESCRIPCION " & _
                    "  FROM PROVEEDOR P  WHERE P.CODPROVEEDOR IN  " & _
                    " (SELECT C.CODPROVEEDOR FROM CONCOMPRAS C WHERE C.CODIVA IS NULL AND C.CODPROVEEDOR = P.CODPROVEEDOR AND " & _
                    " C.CODEMPRESA = @empre AND C.CODCONCOMPRA IN(SELECT CODCONCOMPRA FROM CONCOMPRASDETALLE) AND C.FECCOMPROBANTE BETWEEN @Inicio AND @Fin AND P.CODEMPRESA = @empre  ) " & _
                    " GROUP BY CODPROVEEDOR, APELLIDO, NOMBRE ORDER BY APELLIDO, NOMBRE "


                Case 2
                    ' The WHERE refers to LC.CODIVA and LC.FECCOMPROBANTE, so Nombre_Tabla must
                    ' bring an LC alias, for example "CONCOMPRAS LC".
                    sql = "SELECT " & Nombre_Campo_Codigo & " AS Codigo, " & Nombre_Campo_NumCodigo & " AS NumCodigo," & Nombre_Campo_Descripcion & " as Descripcion, " & Nombre_Campo_Order & " AS Orden " _
                    & " FROM " & Nombre_Tabla & " WHERE " & Nombre_Campo_Empresa & "= " _
                    & Codigo_De_Empresa & " AND LC.CODIVA IS NULL AND LC.CODCONCOMPRA IN(SELECT CODCONCOMPRA FROM CONCOMPRASDETALLE) AND LC.FECCOMPROBANTE BETWEEN '" & Periodo_Inicio & "' AND '" & Periodo_Fin & "'" _
                    & " ORDER BY " & Nombre_Campo_NumCodigo & ""
                Case 3
                    sql = ""
                    sql = " DECLARE @Inicio datetime, @Fin  datetime, @empre numeric " & _
                   " set @Inicio = '" & Periodo_Inicio & "' " & _
                   " set @Fin    = '" & Periodo_Fin & "' " & _
                   " set @empre  = '" & CStr(Codigo_De_Empresa) & "' " & _
                    " SELECT FECCOMPROBANTE  " & _
                   "  FROM CONCOMPRAS  " & _
                    " WHERE CODIVA IS NULL AND CODCONCOMPRA IN(SELECT CODCONCOMPRA FROM CONCOMPRASDETALLE) AND CODEMPRESA = @empre AND CONCOMPRAS.FECCOMPROBANTE BETWEEN @inicio AND @fin " & _
                    " GROUP BY FECCOMPROBANTE ORDER BY FECCOMPROBANTE "


            End Select
        Else
            ' With MIVA False, only vouchers with a CODIVA that have no row in MAGICIVA qualify;
            ' with MIVA True, only vouchers without CODIVA, with no detail or MAGICIVA check.
            If MIVA = False Then
                Select Case Orden
                    Case 1
                        sql = ""
                        ' The GROUP BY on supplier code and name collapses suppliers with several
                        ' qualifying vouchers into one row.
                        sql = " DECLARE @Inicio datetime, @Fin  datetime, @empre numeric " & _
                        " set @Inicio = '" & Periodo_Inicio & "' " & _
                        " set @Fin    = '" & Periodo_Fin & "' " & _
                        " set @empre  = ' " & CStr(Codigo_De_Empresa) & "' " & _
                        " SELECT P.CODPROVEEDOR AS CODIGO, RTRIM(P.APELLIDO) + ', '+ RTRIM(P.NOMBRE) AS DESCRIPCION " & _
                        "  FROM PROVEEDOR P  WHERE P.CODPROVEEDOR IN  " & _
                        " (SELECT C.CODPROVEEDOR FROM CONCOMPRAS C WHERE C.CODIVA IS NOT NULL AND C.CODPROVEEDOR = P.CODPROVEEDOR AND  C.CODEMPRESA = @empre AND C.FECCOMPROBANTE BETWEEN @Inicio AND @Fin AND P.CODEMPRESA = @empre  AND C.CODCONCOMPRA NOT IN   (SELECT M.CODCONCOMPRA   FROM MAGICIVA M   WHERE M.CODCONCOMPRA = C.CODCONCOMPRA  )) GROUP BY CODPROVEEDOR, APELLIDO, NOMBRE ORDER BY APELLIDO, NOMBRE "


                    Case 2
                        sql = "SELECT " & Nombre_Campo_Codigo & " AS Codigo, " & Nombre_Campo_NumCodigo & " AS NumCodigo," & Nombre_Campo_Descripcion & " as Descripcion, " & Nombre_Campo_Order & " AS Orden " _
                        & " FROM " & Nombre_Tabla & " WHERE " & Nombre_Campo_Empresa & "= " _
                        & Codigo_De_Empresa & " AND LC.CODIVA IS NOT NULL AND LC.FECCOMPROBANTE BETWEEN '" & Periodo_Inicio & "' AND '" & Periodo_Fin & "' AND CODCONCOMPRA NOT IN (SELECT M.CODCONCOMPRA FROM MAGICIVA M WHERE M.CODCONCOMPRA = CODCONCOMPRA) ORDER BY " & Nombre_Campo_NumCodigo & ""
                    Case 3
                        sql = ""
                        sql = " DECLARE @Inicio datetime, @Fin  datetime, @empre numeric " & _
                       " set @Inicio = '" & Periodo_Inicio & "' " & _
                       " set @Fin    = '" & Periodo_Fin & "' " & _
                       " set @empre  = '" & CStr(Codigo_De_Empresa) & "' " & _
                        " SELECT FECCOMPROBANTE  " & _
                       "  FROM CONCOMPRAS  " & _
                        " WHERE CODIVA IS NOT NULL AND CODEMPRESA = @empre AND CONCOMPRAS.FECCOMPROBANTE BETWEEN @inicio AND @fin " & _
                        " AND CODCONCOMPRA NOT IN   (SELECT M.CODCONCOMPRA   FROM MAGICIVA M   WHERE M.CODCONCOMPRA = CODCONCOMPRA  ) " & _
                        " GROUP BY FECCOMPROBANTE ORDER BY FECCOMPROBANTE "
                End Select
            Else
                Select Case Orden
                    Case 1
                        sql = ""
                        sql = " DECLARE @Inicio datetime, @Fin  datetime, @empre numeric " & _
                        " set @Inicio = '" & Periodo_Inicio & "' " & _
                        " set @Fin    = '" & Periodo_Fin & "' " & _
                        " set @empre  = ' " & CStr(Codigo_De_Empresa) & "' " & _
                        " SELECT P.CODPROVEEDOR AS CODIGO, RTRIM(P.APELLIDO) + ', '+ RTRIM(P.NOMBRE) AS DESCRIPCION " & _
                        "  FROM PROVEEDOR P  WHERE P.CODPROVEEDOR IN  " & _
                        " (SELECT C.CODPROVEEDOR FROM CONCOMPRAS C WHERE  C.CODIVA IS NULL AND C.CODPROVEEDOR = P.CODPROVEEDOR AND  C.CODEMPRESA = @empre AND C.FECCOMPROBANTE BETWEEN @Inicio AND @Fin AND P.CODEMPRESA = @empre  ) " & _
                        " GROUP BY CODPROVEEDOR, APELLIDO, NOMBRE ORDER BY APELLIDO, NOMBRE "


                    Case 2
                        sql = "SELECT " & Nombre_Campo_Codigo & " AS Codigo, " & Nombre_Campo_NumCodigo & " AS NumCodigo," & Nombre_Campo_Descripcion & " as Descripcion, " & Nombre_Campo_Order & " AS Orden " _
                        & " FROM " & Nombre_Tabla & " WHERE " & Nombre_Campo_Empresa & "= " _
                        & Codigo_De_Empresa & " AND LC.CODIVA IS NULL AND  LC.FECCOMPROBANTE BETWEEN '" & Periodo_Inicio & "' AND '" & Periodo_Fin & "' ORDER BY " & Nombre_Campo_NumCodigo & ""
                    Case 3
                        sql = ""
                        sql = " DECLARE @Inicio datetime, @Fin  datetime, @empre numeric " & _
                       " set @Inicio = '" & Periodo_Inicio & "' " & _
                       " set @Fin    = '" & Periodo_Fin & "' " & _
                       " set @empre  = '" & CStr(Codigo_De_Empresa) & "' " & _
                        " SELECT FECCOMPROBANTE  " & _
                       "  FROM CONCOMPRAS  " & _
                        " WHERE CODIVA IS NULL AND CODEMPRESA = @empre AND CONCOMPRAS.FECCOMPROBANTE BETWEEN @inicio AND @fin " & _
                        " GROUP BY FECCOMPROBANTE ORDER BY FECCOMPROBANTE "
                End Select
            End If
        End If


        Try
            cmd = New SqlClient.SqlCommand(sql, Conexion)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Sales counterpart of BuscarMovimientoCompra. Orden 1 lists clients from CLIENTES, Orden 2
    ''' reads caller-named columns, and Orden 3 lists the distinct voucher dates in CONVENTAS, all
    ''' within the period. MIVA False keeps sales with a CODIVA and True keeps those without one.
    ''' There is no MAGICIVA or detail filter here. The reader closes Conexion when it is closed.
    ''' </summary>
    Function BuscarMovimientoVenta(ByVal Codigo_De_Empresa As Long, ByVal Orden As Integer, Optional ByVal Nombre_Campo_Codigo As String = "", Optional ByVal Nombre_Campo_NumCodigo As String = "", Optional ByVal Nombre_Campo_Descripcion As String = "", Optional ByVal Nombre_Campo_Order As String = "", Optional ByVal Nombre_Tabla As String = "", Optional ByVal Nombre_Campo_Empresa As String = "", Optional ByVal MIVA As Boolean = False) As SqlClient.SqlDataReader
        ser = New BD.ABD
        Dim Conexion As New SqlClient.SqlConnection
        Conexion = ser.Abrir
        sql = ""
        Dim Periodo_Inicio As String = Periodo_Fecha_Inicio(Codigo_De_Empresa)
        Dim Periodo_Fin As String = Periodo_Fecha_Fin(Codigo_De_Empresa)

        If MIVA = False Then
            Select Case Orden
                Case 1
                    sql = ""
                    sql = " DECLARE @Inicio datetime, @Fin  datetime, @empre numeric  " & _
                    " set @Inicio = '" & Periodo_Inicio & "'  " & _
                    " set @Fin    = '" & Periodo_Fin & "' " & _
                    " set @empre  = '" & CStr(Codigo_De_Empresa) & "'  " & _
                    " SELECT C.CODCLIENTE AS CODIGO, RTRIM(C.APELLIDO) + ', '+ RTRIM(C.NOMBRE) AS DESCRIPCION  " & _
                    "  FROM CLIENTES C  WHERE C.CODCLIENTE IN  " & _
                    " (SELECT C.CODCLIENTE FROM CONVENTAS V WHERE V.CODIVA IS NOT NULL AND V.CODCLIENTE = C.CODCLIENTE AND  " & _
                    " V.CODEMPRESA = @empre AND V.FECCOMPROBANTE BETWEEN @Inicio AND @Fin AND C.CODEMPRESA = @empre  " & _
                    " ) " & _
                    " GROUP BY CODCLIENTE, APELLIDO, NOMBRE ORDER BY APELLIDO, NOMBRE "
                Case 2
                    ' Only FECCOMPROBANTE is qualified with LC here, so Nombre_Tabla needs an LC
                    ' alias, and CODIVA must resolve without ambiguity in whatever it joins.
                    sql = "SELECT " & Nombre_Campo_Codigo & " AS Codigo, " & Nombre_Campo_NumCodigo & " AS NumCodigo," & Nombre_Campo_Descripcion & " as Descripcion, " & Nombre_Campo_Order & " AS Orden " _
                    & " FROM " & Nombre_Tabla & " WHERE " & Nombre_Campo_Empresa & " = " _
                    & Codigo_De_Empresa & " " & _
                    " AND LC.FECCOMPROBANTE BETWEEN '" & Periodo_Inicio & "' AND '" & Periodo_Fin & "' " & _
                    " AND CODIVA IS NOT NULL" & _
                    " ORDER BY " & Nombre_Campo_NumCodigo & ""
                Case 3
                    sql = ""
                    sql = " DECLARE @Inicio datetime, @Fin  datetime, @empre numeric  " & _
                   " set @Inicio = '" & Periodo_Inicio & "'  " & _
                   " set @Fin    = '" & Periodo_Fin & "' " & _
                   " set @empre  = '" & CStr(Codigo_De_Empresa) & "'  " & _
                    " SELECT FECCOMPROBANTE " & _
                   " FROM   CONVENTAS " & _
                    " WHERE CODIVA IS NOT NULL AND CODEMPRESA = @empre AND CONVENTAS.FECCOMPROBANTE BETWEEN @inicio AND @fin " & _
                    " GROUP BY FECCOMPROBANTE ORDER BY FECCOMPROBANTE "

            End Select
        Else
            Select Case Orden
                Case 1
                    sql = ""
                    sql = " DECLARE @Inicio datetime, @Fin  datetime, @empre numeric  " & _
                    " set @Inicio = '" & Periodo_Inicio & "'  " & _
                    " set @Fin    = '" & Periodo_Fin & "' " & _
                    " set @empre  = '" & CStr(Codigo_De_Empresa) & "'  " & _
                    " SELECT C.CODCLIENTE AS CODIGO, RTRIM(C.APELLIDO) + ', '+ RTRIM(C.NOMBRE) AS DESCRIPCION  " & _
                    "  FROM CLIENTES C  WHERE C.CODCLIENTE IN  " & _
                    " (SELECT C.CODCLIENTE FROM CONVENTAS V WHERE V.CODIVA IS NULL AND V.CODCLIENTE = C.CODCLIENTE AND  " & _
                    " V.CODEMPRESA = @empre AND V.FECCOMPROBANTE BETWEEN @Inicio AND @Fin AND C.CODEMPRESA = @empre  " & _
                    " ) " & _
                    " GROUP BY CODCLIENTE, APELLIDO, NOMBRE ORDER BY APELLIDO, NOMBRE "
                Case 2
                    sql = "SELECT " & Nombre_Campo_Codigo & " AS Codigo, " & Nombre_Campo_NumCodigo & " AS NumCodigo," & Nombre_Campo_Descripcion & " as Descripcion, " & Nombre_Campo_Order & " AS Orden " _
                    & " FROM " & Nombre_Tabla & " WHERE " & Nombre_Campo_Empresa & " = " _
                    & Codigo_De_Empresa & " " & _
                    " AND LC.FECCOMPROBANTE BETWEEN '" & Periodo_Inicio & "' AND '" & Periodo_Fin & "'" & _
                    " AND CODIVA IS NULL" & _
                    " ORDER BY " & Nombre_Campo_NumCodigo & ""
                Case 3
                    sql = ""
                    sql = " DECLARE @Inicio datetime, @Fin  datetime, @empre numeric  " & _
                   " set @Inicio = '" & Periodo_Inicio & "'  " & _
                   " set @Fin    = '" & Periodo_Fin & "' " & _
                   " set @empre  = '" & CStr(Codigo_De_Empresa) & "'  " & _
                    " SELECT FECCOMPROBANTE " & _
                   " FROM   CONVENTAS " & _
                    " WHERE CODIVA IS NULL AND CODEMPRESA = @empre AND CONVENTAS.FECCOMPROBANTE BETWEEN @inicio AND @fin " & _
                    " GROUP BY FECCOMPROBANTE ORDER BY FECCOMPROBANTE "

            End Select
        End If

        Try
            cmd = New SqlClient.SqlCommand(sql, Conexion)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns Codigo and Descripcion from a whole table with no empresa filter. Orden 0 sorts by
    ''' code and 1 by description; any other value leaves sql empty and the command fails. The
    ''' reader is returned with cnn still open.
    ''' </summary>
    Function ConBuscar(ByVal nombre_campo_codigo As String, ByVal nombre_campo_descripcion As String, ByVal nombre_tabla As String, Optional ByVal Orden As Integer = 0) As SqlClient.SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        Select Case Orden
            Case 0
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_descripcion & " AS Descripcion FROM " _
                       & nombre_tabla & "   ORDER BY  " & nombre_campo_codigo & ""
            Case 1
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_descripcion & " AS Descripcion FROM " _
                      & nombre_tabla & " ORDER BY " & nombre_campo_descripcion & ""
        End Select

        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader()
            Return dr
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns Codigo, NumCodigo and Descripcion for one CODEMPRESA, sorted by code (Orden 0) or
    ''' description (Orden 1). A non-empty last argument replaces the built statement entirely,
    ''' whatever Orden is, and then the column names are whatever that text selects. cnn stays open
    ''' after the reader is returned.
    ''' </summary>
    Function Buscar(ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, ByVal nombre_campo_descripcion As String, ByVal nombre_tabla As String, ByVal cod_empresa As String, Optional ByVal Orden As Integer = 0, Optional ByVal String_Aparte_Que_Reemplaza_A_Los_Otros_Parametros As String = "") As SqlClient.SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        Select Case Orden
            Case 0
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_numcodigo & " as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion FROM " _
                       & nombre_tabla & "  WHERE CODEMPRESA = " & cod_empresa & " ORDER BY  " & nombre_campo_codigo & ""
            Case 1
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_numcodigo & " as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion FROM " _
                      & nombre_tabla & " WHERE CODEMPRESA = " & cod_empresa & "  ORDER BY " & nombre_campo_descripcion & ""
        End Select

        Try
            If String_Aparte_Que_Reemplaza_A_Los_Otros_Parametros <> "" Then
                sql = String_Aparte_Que_Reemplaza_A_Los_Otros_Parametros
            End If
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader()
            Return dr
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same statement choice as Buscar, but on the sales connection. It fills a new DataTable,
    ''' which is also stored in the shared dt, and closes the connection in the Finally, so the
    ''' caller gets data that needs no open connection.
    ''' </summary>
    Function Buscar2(ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, ByVal nombre_campo_descripcion As String, ByVal nombre_tabla As String, ByVal cod_empresa As String, Optional ByVal Orden As Integer = 0, Optional ByVal String_Aparte_Que_Reemplaza_A_Los_Otros_Parametros As String = "") As DataTable
        SERVENTAS = New BD_Ventas.ABD
        cnn = SERVENTAS.Abrir
        sql = ""
        Select Case Orden
            Case 0
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_numcodigo & " as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion FROM " _
                       & nombre_tabla & "  WHERE CODEMPRESA = " & cod_empresa & " ORDER BY  " & nombre_campo_codigo & ""
            Case 1
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_numcodigo & " as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion FROM " _
                      & nombre_tabla & " WHERE CODEMPRESA = " & cod_empresa & "  ORDER BY " & nombre_campo_descripcion & ""
        End Select

        Try
            If String_Aparte_Que_Reemplaza_A_Los_Otros_Parametros <> "" Then
                sql = String_Aparte_Que_Reemplaza_A_Los_Otros_Parametros
            End If

            dt = New DataTable
            da = New SqlClient.SqlDataAdapter(sql, cnn)
            da.Fill(dt)
            Return dt
        Finally
            cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads a chart of accounts (PLANCUENTAS by default) for one empresa as CodCuenta, NumCuenta,
    ''' DesCuenta and SubCuenta. orden 1 sorts by description, 2 by number and 3 by subaccount;
    ''' other values leave the statement empty. cnn stays open after the reader is returned.
    ''' </summary>
    Function BuscarCuenta(ByVal codigo_empresa As String, ByVal orden As Integer, Optional ByVal nombre_campo_CodCuenta As String = "CODPLANCUENTA", Optional ByVal nombre_campo_NumCuenta As String = "NUMPLANCUENTA", Optional ByVal nombre_campo_DesCuenta As String = "DESPLANCUENTA", Optional ByVal nombre_campo_SubCuenta As String = "SUBCUENTA", Optional ByVal nombre_tabla As String = "PLANCUENTAS", Optional ByVal nombre_campo_empresa As String = "CODEMPRESA") As SqlClient.SqlDataReader

        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        Select Case orden
            Case 1
                sql = "SELECT " & nombre_campo_CodCuenta & " as CodCuenta, " & nombre_campo_NumCuenta & " AS NumCuenta," & nombre_campo_DesCuenta & " as DesCuenta, " & nombre_campo_SubCuenta & " AS SubCuenta " _
                & " FROM " & nombre_tabla & " WHERE " & nombre_campo_empresa & "= " _
                & codigo_empresa & " ORDER BY " & nombre_campo_DesCuenta & ""
            Case 2
                sql = "SELECT " & nombre_campo_CodCuenta & " as CodCuenta, " & nombre_campo_NumCuenta & " AS NumCuenta," & nombre_campo_DesCuenta & " as DesCuenta, " & nombre_campo_SubCuenta & " AS SubCuenta " _
                & " FROM " & nombre_tabla & " WHERE " & nombre_campo_empresa & "= " _
                & codigo_empresa & " ORDER BY " & nombre_campo_NumCuenta & ""
            Case 3
                sql = "SELECT " & nombre_campo_CodCuenta & " as CodCuenta, " & nombre_campo_NumCuenta & " AS NumCuenta," & nombre_campo_DesCuenta & " as DesCuenta, " & nombre_campo_SubCuenta & " AS SubCuenta " _
                & " FROM " & nombre_tabla & " WHERE " & nombre_campo_empresa & "= " _
                & codigo_empresa & " ORDER BY " & nombre_campo_SubCuenta & ""
        End Select

        Try

            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Return dr
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Fills a DataSet with every company as CODIGO and trimmed NOMFANTASIA as NOMBRE, sorted by
    ''' name. Fill(DataSet) puts the rows in a table named "Table".
    ''' </summary>
    Function Empresa() As DataSet
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT CODEMPRESA AS CODIGO, RTRIM(NOMFANTASIA) AS NOMBRE FROM EMPRESA ORDER BY NOMFANTASIA"
        da = New SqlClient.SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Lists an empresa's branches as Codigo and Nombre, where Nombre is the branch number, a space
    ''' and the description, sorted by description. The empresa code is written as a quoted literal,
    ''' which SQL Server converts for the comparison.
    ''' </summary>
    Function Sucursal(ByVal empresa As Long) As DataSet
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        sql = ""
        sql = "select rtrim(numsucursal) + ' ' + rtrim(dessucursal) as Nombre, codsucursal as Codigo " & _
              "from sucursal where codempresa = '" & CStr(empresa) & "' ORDER BY DESSUCURSAL"
        da = New SqlClient.SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Returns the empresa's rows whose priority column equals 1. The number and description are
    ''' trimmed and re-aliased with their own column names, so callers read them under the original
    ''' names.
    ''' </summary>
    Function Predeterminado(ByVal campo_Cod As String, ByVal campo_Num As String, ByVal campo_Des As String, ByVal nombre_tabla As String, ByVal valor_empresa As Long, Optional ByVal Nombre_Campo_Prioridad As String = "PRIORIDAD") As DataSet
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        da = New SqlClient.SqlDataAdapter
        sql = ""
        sql = "SELECT  " & campo_Cod & " , " & "rtrim(" & campo_Num & ") as " & campo_Num & " , " & "rtrim(" & campo_Des & ") as  " & campo_Des & " " & _
              " FROM " & nombre_tabla & "  WHERE CODEMPRESA = " & CStr(valor_empresa) & "  AND " & Nombre_Campo_Prioridad & " = 1"
        da = New SqlClient.SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()
        Return ds
    End Function

    ''' <summary>
    ''' True when at least one row of the empresa has the priority column set to 1. It uses the same
    ''' CASE pattern as Validar_Tabla_cod_string, so a read failure also ends in the Boolean default
    ''' False.
    ''' </summary>
    Function ExistePrioridad(ByVal nombre_tabla As String, ByVal nombre_campo As String, ByVal codigo_empresa As Integer, Optional ByVal nombre_campo_empresa As String = "codempresa", Optional ByVal campo_prioridad As String = "prioridad") As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "select case when (select count(*) from " & nombre_tabla _
                & " where " & nombre_campo_empresa & " = " & codigo_empresa _
                & " and " & campo_prioridad & " = 1) <= 0  then 'False'" & _
                " when (select count(*) from " & nombre_tabla _
                & " where " & nombre_campo_empresa & " = " & codigo_empresa _
               & " and " & campo_prioridad & " = 1) > 0  then 'True' end as Existe "

        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                If dr.Item("Existe") = "True" Then
                    Return True
                Else
                    Return False
                End If
            Catch
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Sets the user column, FECGRA and the priority column (0 by default) on every row of the
    ''' empresa in the table; nothing else narrows the UPDATE. It returns False only when executing
    ''' the statement throws, and True otherwise.
    ''' </summary>
    Function EstablerPrioridad(ByVal nombre_tabla As String, ByVal codigo_usuario As String, ByVal codigo_empresa As String, Optional ByVal nombre_campo_usuario As String = "CODUSUARIO", Optional ByVal nombre_campo_fecha_de_grabacion As String = "FECGRA", Optional ByVal nombre_campo_empresa As String = "codempresa", Optional ByVal nombre_campo_prioridad As String = "prioridad", Optional ByVal Valor_de_prioridad As Integer = 0) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir
        b = Date.Parse(CStr(Now()), formato)
        strFecha = b
        Try
            sql = ""
            ' codigo_usuario and codigo_empresa are pasted unquoted, so they must be numeric text.
            ' strFecha is quoted, so its text must be a format SQL Server accepts for FECGRA.
            sql = "UPDATE " & nombre_tabla & " SET " & nombre_campo_usuario & " = " & codigo_usuario & ", " & nombre_campo_fecha_de_grabacion & " = '" & strFecha & "', " & nombre_campo_prioridad & " = " & Valor_de_prioridad & " WHERE " & nombre_campo_empresa & " = " & codigo_empresa & " "
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.ExecuteNonQuery()
        Catch
            Return False
        Finally
            cnn.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Checks that the "desde" value is not greater than the "hasta" value. It returns "0" when
    ''' both are valid or either box is blank; otherwise it returns the message, clears Hasta and
    ''' focuses it. When both texts are numeric, Val compares them as numbers, so "10" after "9"
    ''' passes. Otherwise they are compared as text, so "ab10" from and "ab9" to passes because
    ''' "ab10" sorts first.
    ''' </summary>
    Function validacion_rango_informe(ByRef textbox_rango_desde As Control, ByRef textbox_rango_hasta As Control) As String
        Dim func As New Funcion
        Dim valor_devuelto As String
        valor_devuelto = "0"
        If textbox_rango_desde.Text.Trim.Length <> 0 And textbox_rango_hasta.Text.Trim.Length <> 0 Then
            If IsNumeric(textbox_rango_desde.Text) And IsNumeric(textbox_rango_hasta.Text) Then
                If Val(textbox_rango_desde.Text) > Val(textbox_rango_hasta.Text) Then
                    valor_devuelto = "El Hasta no puede ser menor al desde. Favor Verifique...."
                    textbox_rango_hasta.Text = ""
                    textbox_rango_hasta.Focus()
                End If
            Else
                ' This text comparison is also used when only one of the two boxes holds a number.
                If textbox_rango_desde.Text > textbox_rango_hasta.Text Then
                    valor_devuelto = "El Hasta no puede ser menor al desde. Favor Verifique...."
                    textbox_rango_hasta.Text = ""
                    textbox_rango_hasta.Focus()
                End If
            End If
        End If
        Return valor_devuelto
    End Function

    ''' <summary>
    ''' Shows in the label the description that Descripcion_Tabla finds for the code typed in the
    ''' box, blanking the label when the box is empty or the lookup returns "0". The lookup runs on
    ''' a separate Funcion, so this instance's shared fields are not touched. The return value is
    ''' always "0".
    ''' </summary>
    Function descripcion_rango(ByRef textbox_rango As TextBox, ByRef label_descripcion As Label, ByVal nombre_campo_numcodigo As String, ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal codigo_empresa As String) As String
        Dim func As New Funcion
        Dim valor_devuelto As String
        valor_devuelto = "0"
        If textbox_rango.Text.Trim.Length > 0 Then
            label_descripcion.Text = func.Descripcion_Tabla(nombre_campo_descripcion, nombre_tabla, nombre_campo_numcodigo, textbox_rango.Text, CLng(codigo_empresa))
            If label_descripcion.Text = "0" Then
                label_descripcion.Text = ""
            End If
        Else
            label_descripcion.Text = ""
        End If
        Return valor_devuelto
    End Function

    ''' <summary>
    ''' True when the company's main currency (CONFIGURACION.MONEDA1 joined to MONEDA) has a
    ''' non-zero DECIMALES. On any exception it shows the exception text in a message box and then
    ''' returns the Boolean default False.
    ''' </summary>
    Function DecimalPrincipal(ByVal Codigo_Empresa As Long) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT DECIMALES AS DECIMALES FROM CONFIGURACION C " & _
        "INNER JOIN MONEDA M " & _
        "ON C.MONEDA1 = M.CODMONEDA WHERE C.CODEMPRESA = " & CStr(Codigo_Empresa) & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            dr.Read()
            If dr.Item("DECIMALES") = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            dr.Close()
            cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Fills a DataSet with the trimmed nombre_campo, as NUMCODIGO, of each row where campo_buscado
    ''' equals the value, as a parameter, in the empresa. It uses whichever ser instance is current.
    ''' </summary>
    Function DsRecorrerTabla(ByVal nombre_campo As String, ByVal nombre_tabla As String, ByVal campo_buscado As String, ByVal variable_buscada As String, ByVal codigo_empresa As Long) As DataSet

        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        da = New SqlClient.SqlDataAdapter
        sql = ""
        sql = "SELECT RTRIM(" & nombre_campo & ") AS NUMCODIGO FROM " & nombre_tabla & " where " & campo_buscado & " = @valor and codempresa = '" & codigo_empresa & "' "
        da = New SqlClient.SqlDataAdapter(sql, cnn)
        da.SelectCommand.Parameters.AddWithValue("@valor", If(variable_buscada, ""))
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Reports whether the table has any row for the empresa. With matching rows, MAX of the
    ''' empresa column equals the code itself, for example 3 gives 3, and the assignment succeeds,
    ''' giving True. With no rows, MAX is NULL, the conversion to Long throws, and the Catch returns
    ''' False.
    ''' </summary>
    Public Function ExisteResgistroParaMiEmpresa(ByVal nombre_tabla As String, ByVal codigo_empresa As Long, Optional ByVal campo_de_empresa As String = "CODEMPRESA") As Boolean
        Dim Existe As Long = -1
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT MAX(" & campo_de_empresa & ") AS maximo FROM " & nombre_tabla & " where " & campo_de_empresa & " = " & codigo_empresa & " "
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Existe = dr.Item("maximo")
                Return True
            Catch
                Return False
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns Codigo, trimmed NumCodigo and Descripcion, sorted by number (Orden 0) or description
    ''' (Orden 1). A blank sentencia_where filters on CODEMPRESA. Otherwise the code is appended
    ''' right after sentencia_where, so that text must end in a comparison waiting for the code,
    ''' such as "ACTIVO = 1 AND CODEMPRESA =". A SqlException is shown in a message box and Nothing
    ''' is returned.
    ''' </summary>
    Function Buscar_Where(ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, ByVal nombre_campo_descripcion As String, ByVal nombre_tabla As String, ByVal sentencia_where As String, ByVal codigo_empresa As Long, Optional ByVal Orden As Integer = 0) As SqlClient.SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        Select Case Orden
            Case 0
                If sentencia_where.Trim = "" Then
                    sql = "SELECT " & nombre_campo_codigo & " as Codigo, rtrim(" & nombre_campo_numcodigo & ") as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion FROM " _
                    & nombre_tabla & " where CODEMPRESA = " & codigo_empresa & " " & sentencia_where & " ORDER BY " & nombre_campo_numcodigo & " "

                Else
                    sql = "SELECT " & nombre_campo_codigo & " as Codigo, rtrim(" & nombre_campo_numcodigo & ") as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion FROM " _
                    & nombre_tabla & " where " & sentencia_where & " " & codigo_empresa & " ORDER BY " & nombre_campo_numcodigo & " "
                End If
            Case 1

                If sentencia_where.Trim = "" Then

                    sql = "SELECT " & nombre_campo_codigo & " as Codigo, rtrim(" & nombre_campo_numcodigo & ") as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion FROM " _
                    & nombre_tabla & " where CODEMPRESA = " & codigo_empresa & " " & sentencia_where & " ORDER BY " & nombre_campo_descripcion & " "

                Else
                    sql = "SELECT " & nombre_campo_codigo & " as Codigo, rtrim(" & nombre_campo_numcodigo & ") as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion FROM " _
                    & nombre_tabla & " where " & sentencia_where & " " & codigo_empresa & " ORDER BY " & nombre_campo_descripcion & " "
                End If

        End Select
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader()
            Return dr
        Catch Err As SqlClient.SqlException
            MsgBox(Err.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns MAX of nombre_campo among the empresa's rows where campo_buscado equals the value,
    ''' or 0 when none match or the read fails. crear_validated_codigo and
    ''' validacion_codigo_tabla_dependiente use 0 to mean that the code does not exist, and any
    ''' other value as the internal code.
    ''' </summary>
    Public Function Validar_Tabla(ByVal nombre_campo As String, ByVal nombre_tabla As String, ByVal campo_buscado As String, ByVal variable_ingresada As String, ByVal codigo_empresa As String) As Long

        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT MAX(" & nombre_campo & ") AS maximo FROM " & nombre_tabla & " where " & campo_buscado & " = @valor and codempresa = " & codigo_empresa & " "
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@valor", If(variable_ingresada, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr.Item("maximo")
            Catch
                Return 0
            Finally
                ser.Cerrar(cnn)
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the empresa's MONEDA rows whose prioridad is 1, with text columns trimmed.
    ''' </summary>
    Function Moneda_Predeterminada(ByVal codigo_empresa As Long) As DataSet
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT  CODMONEDA, CODUSUARIO, CODEMPRESA, rtrim(NUMMONEDA) as NUMMONEDA, rtrim(DESMONEDA) as DESMONEDA, FECGRA, PRIORIDAD, rtrim(SIMBOLO) as SIMBOLO" & _
              " FROM MONEDA WHERE codempresa = " & CStr(codigo_empresa) & " AND prioridad = 1"
        da = New SqlClient.SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Returns one row per CONFIGURACION row of the empresa. Each row holds the codes,
    ''' descriptions, numbers and symbols of Moneda1 and Moneda2, plus four exchange rates. The "no
    ''' hay" default is replaced by the current date text. Cotizacion1 uses the currency passed in,
    ''' not necessarily Moneda1, and Cotizacion2 uses CONFIGURACION.moneda2.
    ''' </summary>
    Function Moneda_Cotizacion(ByVal codigo_empresa As Long, ByVal codigo_moneda As Long, Optional ByVal fecha As String = "no hay") As DataSet
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        If fecha = "no hay" Then
            b = Date.Parse(CStr(Now()), formato)
            strFecha = b
            fecha = strFecha
        End If
        sql = ""
        ' Each rate is factorventa (Venta) or factorCobro (Compra) from the newest COTIZACION row
        ' dated on or before @fecha, and ISNULL makes it 0 when there is none. With rates on day 1
        ' and day 10 and @fecha on day 5, the day 1 row is used. Two rows on the chosen date for
        ' the same empresa and currency make the scalar subquery fail.
        sql = "DECLARE @mone numeric(9), @mone2 numeric(9), @empre numeric(9), @fecha char(30) " & _
        "set @empre = " & CStr(codigo_empresa) & " " & _
        "set @mone =  " & CStr(codigo_moneda) & " /*(select codmoneda from moneda WHERE CODEMPRESA = @empre AND PRIORIDAD = 1)*/ " & _
         "set @mone2 = (SELECT moneda2 FROM CONFIGURACION WHERE CODEMPRESA = @empre) " & _
         "set @fecha = @pfecha select C.Moneda1, " & _
        "(SELECT rtrim(M.DESMONEDA) FROM MONEDA M WHERE C.Moneda1 = M.CODMONEDA) AS DesMoneda1, " & _
        " (SELECT rtrim(M.NUMMONEDA) FROM MONEDA M WHERE C.Moneda1 = M.CODMONEDA) AS NumMoneda1, " & _
        "(SELECT rtrim(M.SIMBOLO) FROM MONEDA M WHERE C.Moneda1 = M.CODMONEDA) AS SimMoneda1, " & _
        "C.Moneda2, (SELECT rtrim(M.DESMONEDA) FROM MONEDA M WHERE C.Moneda2 = M.CODMONEDA) as Desmoneda2, " & _
        "(SELECT rtrim(M.NUMMONEDA) FROM MONEDA M WHERE C.Moneda2 = M.CODMONEDA) AS NumMoneda2, " & _
        "(SELECT rtrim(M.SIMBOLO) FROM MONEDA M WHERE C.Moneda2 = M.CODMONEDA) AS SimMoneda2, " & _
        "ISNULL((select factorventa from cotizacion " & _
                "where fechamovimiento = (select max(fechamovimiento) as Maximo from " & _
                "cotizacion where codempresa = @empre and codmoneda = @mone " & _
                "and fechamovimiento <= @fecha)AND CODEMPRESA = @empre and codmoneda = @mone), 0) as Cotizacion1Venta, " & _
        "ISNULL((select factorCobro from cotizacion " & _
                  "where fechamovimiento = (select max(fechamovimiento) as Maximo from cotizacion " & _
                  "where codempresa = @empre and codmoneda = @mone " & _
                  "and fechamovimiento <= @fecha)AND CODEMPRESA = @empre and codmoneda = @mone), 0) as Cotizacion1Compra, " & _
         "ISNULL((select factorventa from cotizacion " & _
                 "where fechamovimiento = (select max(fechamovimiento) as Maximo from cotizacion " & _
                 "where codempresa = @empre and codmoneda = @mone2 " & _
                 "and fechamovimiento <= @fecha)AND CODEMPRESA = @empre and codmoneda = @mone2), 0) as Cotizacion2Venta, " & _
        "ISNULL((select factorCobro from cotizacion " & _
                "where fechamovimiento = (select max(fechamovimiento) as Maximo from cotizacion " & _
                "where codempresa = @empre and codmoneda = @mone2 " & _
                "and fechamovimiento <= @fecha) AND CODEMPRESA = @empre and codmoneda = @mone2), 0) as Cotizacion2Compra " & _
        "FROM Configuracion C WHERE C.CODEMPRESA = @empre "
        da = New SqlClient.SqlDataAdapter(sql, cnn)
        ' The date travels as a parameter and is copied into the char(30) @fecha, so its text must
        ' be one SQL Server can compare with fechamovimiento.
        da.SelectCommand.Parameters.AddWithValue("@pfecha", If(fecha, ""))
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()
        Return ds
    End Function

    Function Moneda_Cotizacion_RALRELIX(ByVal Codigo_De_Empresa As Long, Optional ByVal Fecha As String = "no hay") As DataSet
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        If Fecha = "no hay" Then
            b = Date.Parse(CStr(Now()), formato)
            strFecha = b
            Fecha = strFecha
        End If
        sql = ""
        sql = "DECLARE @mone numeric(9), @mone2 numeric(9), @empre numeric(9), @fecha char(30) " & _
        "set @empre = " & CStr(Codigo_De_Empresa) & " " & _
        "set @mone =  (SELECT moneda1 FROM CONFIGURACION WHERE CODEMPRESA = @empre) " & _
         "set @mone2 = (SELECT moneda2 FROM CONFIGURACION WHERE CODEMPRESA = @empre) " & _
         "set @fecha = @pfecha select C.Moneda1, " & _
        "(SELECT rtrim(M.DESMONEDA) FROM MONEDA M WHERE C.Moneda1 = M.CODMONEDA) AS DesMoneda1, " & _
        " (SELECT rtrim(M.NUMMONEDA) FROM MONEDA M WHERE C.Moneda1 = M.CODMONEDA) AS NumMoneda1, " & _
        "(SELECT rtrim(M.SIMBOLO) FROM MONEDA M WHERE C.Moneda1 = M.CODMONEDA) AS SimMoneda1, " & _
        "C.Moneda2, (SELECT rtrim(M.DESMONEDA) FROM MONEDA M WHERE C.Moneda2 = M.CODMONEDA) as Desmoneda2, " & _
        "(SELECT rtrim(M.NUMMONEDA) FROM MONEDA M WHERE C.Moneda2 = M.CODMONEDA) AS NumMoneda2, " & _
        "(SELECT rtrim(M.SIMBOLO) FROM MONEDA M WHERE C.Moneda2 = M.CODMONEDA) AS SimMoneda2, " & _
        "ISNULL((select factorventa from cotizacion " & _
                "where fechamovimiento = (select max(fechamovimiento) as Maximo from " & _
                "cotizacion where codempresa = @empre and codmoneda = @mone " & _
                "and fechamovimiento <= @fecha)AND CODEMPRESA = @empre and codmoneda = @mone), 0) as Cotizacion1Venta, " & _
        "ISNULL((select factorCobro from cotizacion " & _
                  "where fechamovimiento = (select max(fechamovimiento) as Maximo from cotizacion " & _
                  "where codempresa = @empre and codmoneda = @mone " & _
                  "and fechamovimiento <= @fecha)AND CODEMPRESA = @empre and codmoneda = @mone), 0) as Cotizacion1Compra, " & _
         "ISNULL((select factorventa from cotizacion " & _
                 "where fechamovimiento = (select max(fechamovimiento) as Maximo from cotizacion " & _
                 "where codempresa = @empre and codmoneda = @mone2 " & _
                 "and fechamovimiento <= @fecha)AND CODEMPRESA = @empre and codmoneda = @mone2), 0) as Cotizacion2Venta, " & _
        "ISNULL((select factorCobro from cotizacion " & _
                "where fechamovimiento = (select max(fechamovimiento) as Maximo from cotizacion " & _
                "where codempresa = @empre and codmoneda = @mone2 " & _
                "and fechamovimiento <= @fecha) AND CODEMPRESA = @empre and codmoneda = @mone2), 0) as Cotizacion2Compra " & _
        "FROM Configuracion C WHERE C.CODEMPRESA = @empre "
        da = New SqlClient.SqlDataAdapter(sql, cnn)
        da.SelectCommand.Parameters.AddWithValue("@pfecha", If(Fecha, ""))
        ds = New DataSet
        da.Fill(ds)
        cnn.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Returns the trimmed nombre_campo of the row where campo_buscado equals the value in the
    ''' empresa. No row, or a NULL value, lands in the Catch and becomes "0", which callers such as
    ''' descripcion_rango test for.
    ''' </summary>
    Function Descripcion_Tabla(ByVal nombre_campo As String, ByVal nombre_tabla As String, ByVal campo_buscado As String, ByVal variable_ingresada As String, ByVal codigo_empresa As Long) As String

        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT rtrim(" & nombre_campo & ") AS descripcion FROM " & nombre_tabla & " where " & campo_buscado & " = @valor and codempresa = '" & codigo_empresa & "' "
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@valor", If(variable_ingresada, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr.Item("descripcion")
            Catch
                Return 0
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Like the non-blank branch of Buscar_Where, without trimming NumCodigo. The code is always
    ''' appended after sentencia_where, so that text must end where the code completes it. cnn stays
    ''' open after the reader is returned.
    ''' </summary>
    Function Buscar_Tabla(ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String, ByVal nombre_campo_descripcion As String, ByVal nombre_tabla As String, ByVal sentencia_where As String, ByVal codigo_empresa As Long, Optional ByVal Orden As Integer = 0) As SqlClient.SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""

        Select Case Orden
            Case 0
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_numcodigo & " as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion FROM " _
                   & nombre_tabla & " where " & sentencia_where & " " & codigo_empresa & " ORDER BY " & nombre_campo_numcodigo & " "
            Case 1
                sql = "SELECT " & nombre_campo_codigo & " as Codigo, " & nombre_campo_numcodigo & " as NumCodigo, " & nombre_campo_descripcion & " AS Descripcion FROM " _
                   & nombre_tabla & " where " & sentencia_where & " " & codigo_empresa & " ORDER BY " & nombre_campo_descripcion & " "
        End Select


        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader()
            Return dr
        Finally

        End Try
    End Function

    ''' <summary>
    ''' True when the first row matching sentencia_where followed by the code has a code above 0.
    ''' With no row, dr.Item throws, the empty Catch swallows it, and the method falls through to
    ''' the Boolean default False.
    ''' </summary>
    Function Validar_NumCodigo(ByVal nombre_campo_codigo As String, ByVal nombre_tabla As String, ByVal sentencia_where As String, ByVal codigo_empresa As Long) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = "SELECT " & nombre_campo_codigo & " as Codigo  FROM " _
                    & nombre_tabla & " where " & sentencia_where & " " & codigo_empresa & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader()
            Try
                dr.Read()
                If dr.Item("Codigo") > 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

    Function SistemasExiste(ByVal Nombre_Del_Sistema_A_Buscar As String, ByVal Codigo_De_Empresa As Long) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = "SELECT ISNULL(CODSISTEMAS,0) AS CODIGO FROM SISTEMAS WHERE Dessistemas Like(@sistema) AND CODEMPRESA = " & CStr(Codigo_De_Empresa) & " "
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@sistema", If(Nombre_Del_Sistema_A_Buscar, ""))
            dr = cmd.ExecuteReader()
            Try
                dr.Read()
                If Val(dr.Item("Codigo")) > 0 Then
                    Return True
                Else
                    Return False

                End If
            Catch ex As Exception
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Adds a SISTEMAS row whose code is one above the current maximum of all empresas, taken from
    ''' Maximo. Since Maximo returns 0 for an empty table, the first code is 1. Maximo runs on its
    ''' own connection before the transaction starts, so the code is chosen outside the transaction.
    ''' The number and description are parameters and FECGRA comes from GETDATE.
    ''' </summary>
    Function InsertarSistemas(ByVal Codigo_De_Usuario As Long, ByVal Codigo_De_Empresa As Long, ByVal Num_Sistemas As String, ByVal Descripcion_De_Sistemas As String) As Boolean
        Dim Conexion As New SqlClient.SqlConnection
        Dim Obj_Commando As SqlClient.SqlCommand
        Dim objdb As New BD.ABD
        Obj_Commando = New SqlClient.SqlCommand
        Conexion = objdb.Abrir
        Codigo_De_Sistemas = Maximo("CODSISTEMAS", "SISTEMAS") + 1
        If Codigo_De_Sistemas = 0 Then
            Codigo_De_Sistemas = 1
        End If

        ' The name given here must match the one passed to Rollback in the Catch.
        myTrans = Conexion.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarSistemas")
        Obj_Commando.Connection = Conexion
        Obj_Commando.Transaction = myTrans
        Try
            sql = ""
            sql = "INSERT INTO SISTEMAS(CODSISTEMAS, CODUSUARIO, CODEMPRESA, NUMSISTEMAS, DESSISTEMAS, FECGRA) " & _
                  " VALUES (" & CStr(Codigo_De_Sistemas) & ", " & CStr(Codigo_De_Usuario) & ", " & CStr(Codigo_De_Empresa) & _
                  ", @numsistemas, " & _
                  " @dessistemas, GETDATE())"
            Obj_Commando.CommandText = sql
            Obj_Commando.Parameters.AddWithValue("@numsistemas", If(Num_Sistemas, ""))
            Obj_Commando.Parameters.AddWithValue("@dessistemas", If(Descripcion_De_Sistemas, ""))
            Obj_Commando.ExecuteNonQuery()
            myTrans.Commit()
            If Codigo_De_Sistemas <> 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarSistemas")
            Catch el As SqlClient.SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False

                End If
            End Try
            Return False
        Finally
            Conexion.Close()
        End Try

    End Function

    ''' <summary>
    ''' True when MODULOS has a row with a positive code for the module, system and empresa. No row
    ''' or any error returns False through the explicit Catch.
    ''' </summary>
    Function ModulosExiste(ByVal Codigo_De_Modulo As Long, ByVal Codigo_De_Sistemas As Long, ByVal Codigo_De_Empresa As Long) As Boolean
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = "SELECT CODMODULO AS CODIGO FROM MODULOS WHERE CODMODULO = " & CStr(Codigo_De_Modulo) & " AND CODSISTEMAS = " & CStr(Codigo_De_Sistemas) & " AND CODEMPRESA = " & CStr(Codigo_De_Empresa) & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader()
            Try
                dr.Read()
                If dr.Item("Codigo") > 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch
                Return False
            Finally
                dr.Close()
                cnn.Close()
                ser.Cerrar(cnn)
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Inserts a MODULOS row with the code the caller supplies, with no maximum lookup, inside the
    ''' "InsertarModulos" transaction. The user code goes into the USUARIO column. It returns True
    ''' after Commit, and False on any failure after attempting the rollback.
    ''' </summary>
    Function InsertarModulo(ByVal Codigo_De_Modulo As Long, ByVal Codigo_De_Sistemas As Long, ByVal Descripcion_De_Modulo As String, ByVal Codigo_De_Usuario As Long, ByVal Codigo_De_Empresa As Long) As Boolean
        ser = New BD.ABD
        Dim Conexion As New SqlClient.SqlConnection
        Conexion = ser.Abrir
        Dim Obj_Commando As SqlClient.SqlCommand
        Obj_Commando = Conexion.CreateCommand()

        Dim MiTransaccion As SqlClient.SqlTransaction = Conexion.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarModulos")
        Obj_Commando.Connection = Conexion
        Obj_Commando.Transaction = MiTransaccion
        Try
            sql = ""
            sql = "INSERT INTO MODULOS(CODMODULO, CODSISTEMAS, CODEMPRESA, DESMODULO, USUARIO, FECGRA) " & _
                  " VALUES (" & CStr(Codigo_De_Modulo) & ", " & CStr(Codigo_De_Sistemas) & ", " & CStr(Codigo_De_Empresa) & _
                  ", @desmodulo, " & _
                  CStr(Codigo_De_Usuario) & ", GETDATE())"
            Obj_Commando.CommandText = sql
            Obj_Commando.Parameters.AddWithValue("@desmodulo", If(Descripcion_De_Modulo, ""))
            Obj_Commando.ExecuteNonQuery()
            MiTransaccion.Commit()
            Return True
        Catch ex As Exception
            Try
                MiTransaccion.Rollback("InsertarModulos")
            Catch el As SqlClient.SqlException
                If Not MiTransaccion.Connection Is Nothing Then
                    Return False

                End If
            End Try
            Return False
        Finally
            Conexion.Close()
            ser.Cerrar(Conexion)

        End Try

    End Function

    ''' <summary>
    ''' Sets the nine permission flags of one MODULOS row, chosen by module, system and user, and
    ''' stamps FECGRA with the es-PY date text, all inside the "UpdateModulo" transaction.
    ''' Codigo_De_Empresa does not take part in the UPDATE.
    ''' </summary>
    Function ModificarModulos(ByVal Codigo_De_Modulo As Long, ByVal Codigo_De_Sistemas As Long, ByVal Codigo_De_Usuario As Long, ByVal ModSelect As Integer, ByVal ModInsert As Integer, ByVal ModUpdate As Integer, ByVal ModDelete As Integer, ByVal ModPrint As Integer, ByVal ModVencidas As Integer, ByVal ModLimiteCredito As Integer, ByVal ModDesc As Integer, ByVal ModAnular As Integer, ByVal Codigo_De_Empresa As Long) As Boolean
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        Dim Obj_Commando As SqlClient.SqlCommand
        Obj_Commando = cnn.CreateCommand()
        b = Date.Parse(CStr(Now()), formato)
        strFecha = b

        Dim MiTransaccion As SqlClient.SqlTransaction = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "UpdateModulo")
        Obj_Commando.Connection = cnn
        Obj_Commando.Transaction = MiTransaccion
        Try
            ' SELECT, INSERT, UPDATE, DELETE, PRINT and DESC are T-SQL reserved words, so those
            ' column names must stay in brackets.
            sql = "UPDATE MODULOS SET [SELECT] = " & ModSelect & ", [INSERT] = " & ModInsert & ", [UPDATE] = " & ModUpdate & ", [DELETE] = " & ModDelete & ", [PRINT] = " & ModPrint & ", VENCIDAS = " & ModVencidas & ", LIMITECREDITO = " & ModLimiteCredito & ", [DESC] = " & ModDesc & ", ANULAR = " & ModAnular & _
                  ", FECGRA = '" & strFecha & "' WHERE CODMODULO = " & CStr(Codigo_De_Modulo) & " AND CODSISTEMAS = " & CStr(Codigo_De_Sistemas) & " AND USUARIO = " & CStr(Codigo_De_Usuario) & ""
            Obj_Commando.CommandText = sql
            Obj_Commando.ExecuteNonQuery()
            MiTransaccion.Commit()
            Return True
        Catch ex As Exception
            Try
                MiTransaccion.Rollback("UpdateModulo")
            Catch el As SqlClient.SqlException
                If Not MiTransaccion.Connection Is Nothing Then
                    Return False

                End If
            End Try
            Return False
        Finally
            cnn.Close()
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Shows or hides a maintenance form's buttons from the user's MODULOUSUARIO flags for the
    ''' module (by description) and system (by number) in the empresa. The select flag drives the
    ''' navigation and search buttons, insert drives Nuevo, update drives Modificar and delete
    ''' drives Borrar. It returns False when none of those four flags is set.
    ''' </summary>
    Function Otorgarpermisos_sin_reporte(ByVal Descripcion_De_Modulo As String, ByVal Num_De_Sistemas As String, ByVal Codigo_De_Usuario As Long, ByVal nombre_tabla1 As String, ByVal nombre_tabla2 As String, ByVal nombre_tabla3 As String, ByVal nombre_tabla4 As String, ByRef BotonAnterior As Button, ByRef BotonPrimero As Button, ByRef BotonSiguiente As Button, ByRef BotonUltimo As Button, ByRef BotonBorrar As Button, ByRef BotonBuscar As Button, ByRef BotonNuevo As Button, ByRef BotonModificar As Button, ByVal Codigo_De_Empresa As Long) As Boolean
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        Dim Obj_Commando As SqlClient.SqlCommand
        Obj_Commando = cnn.CreateCommand()
        Obj_Commando.Connection = cnn
        Dim C, I, U, D, P, V, L, De, A As Integer
        Try
            sql = "SELECT M.CODMODULO, S.CODSISTEMAS, MU.CODUSUARIO, (MU.[SELECT])AS S, (MU.[INSERT])AS I , (MU.[UPDATE])AS U, (MU.[DELETE]) AS D, (MU.[PRINT])AS P, (MU.VENCIDAS)AS V, (MU.LIMITECREDITO)AS L, (MU.[DESC])AS D,(MU.ANULAR)AS A" & _
                  " FROM MODULOS M, SISTEMAS S, MODULOUSUARIO MU WHERE S.NUMSISTEMAS = @numsistemas" & _
                  " AND MU.CODUSUARIO = " & CStr(Codigo_De_Usuario) & " AND M.DESMODULO = @desmodulo" & _
                  " AND M.CODMODULO = MU.CODMODULO AND M.CODSISTEMAS = S.CODSISTEMAS AND MU.CODEMPRESA = @codempresa "
            Obj_Commando.CommandText = sql
            Obj_Commando.Parameters.AddWithValue("@codempresa", Codigo_De_Empresa)
            Obj_Commando.Parameters.AddWithValue("@numsistemas", If(Num_De_Sistemas, ""))
            Obj_Commando.Parameters.AddWithValue("@desmodulo", If(Descripcion_De_Modulo, ""))
            ' The statement runs once here, with failures ignored, and again below as a reader,
            ' whose exceptions propagate to the caller.
            Obj_Commando.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        dr = Obj_Commando.ExecuteReader()
        C = 0
        I = 0
        U = 0
        D = 0
        V = 0
        L = 0
        De = 0
        A = 0
        P = 0
        ' With several matching rows, the last one read sets the flags. With none, all flags stay
        ' 0, which hides every button and returns False.
        While dr.Read()
            C = dr.Item("S")
            I = dr.Item("I")
            U = dr.Item("U")
            D = dr.Item("D")
            P = dr.Item("P")
            V = dr.Item("V")
            L = dr.Item("L")
            De = dr.Item("D")
            A = dr.Item("A")
        End While


        Try
            If C = 0 Then
                BotonPrimero.Visible = False
                BotonAnterior.Visible = False
                BotonSiguiente.Visible = False
                BotonUltimo.Visible = False
                BotonBuscar.Visible = False
            Else
                BotonPrimero.Visible = True
                BotonAnterior.Visible = True
                BotonSiguiente.Visible = True
                BotonUltimo.Visible = True
                BotonBuscar.Visible = True
            End If
            If I = 0 Then
                BotonNuevo.Visible = False
            Else
                BotonNuevo.Visible = True
            End If
            If U = 0 Then
                BotonModificar.Visible = False
            Else
                BotonModificar.Visible = True
            End If
            If D = 0 Then
                BotonBorrar.Visible = False
            Else
                BotonBorrar.Visible = True
            End If
            If C = 0 And I = 0 And U = 0 And D = 0 Then
                Return False
            End If
            Return True
        Finally
            dr.Close()
            cnn.Close()
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Shows or hides a report form's Mostrar button from the user's print flag, P, and returns
    ''' False when P is 0. It runs the same permission query as Otorgarpermisos_sin_reporte.
    ''' </summary>
    Function Otorgarpermisos_reportes(ByVal Descripcion_De_Modulo As String, ByVal Num_De_Sistemas As String, ByVal Codigo_De_Usuario As Long, ByVal nombre_tabla1 As String, ByVal nombre_tabla2 As String, ByVal nombre_tabla3 As String, ByVal nombre_tabla4 As String, ByRef BotonMostrar As Button, ByVal Codigo_De_Empresa As Long) As Boolean
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        Dim Obj_Commando As SqlClient.SqlCommand
        Obj_Commando = cnn.CreateCommand()
        Obj_Commando.Connection = cnn
        Dim C, I, U, D, P, V, L, De, A As Integer
        Try
            sql = "SELECT M.CODMODULO, S.CODSISTEMAS, MU.CODUSUARIO, (MU.[SELECT])AS S, (MU.[INSERT])AS I , (MU.[UPDATE])AS U, (MU.[DELETE]) AS D, (MU.[PRINT])AS P, (MU.VENCIDAS)AS V, (MU.LIMITECREDITO)AS L, (MU.[DESC])AS D,(MU.ANULAR)AS A" & _
                  " FROM MODULOS M, SISTEMAS S, MODULOUSUARIO MU WHERE S.NUMSISTEMAS = @numsistemas" & _
                  " AND MU.CODUSUARIO = " & CStr(Codigo_De_Usuario) & " AND M.DESMODULO = @desmodulo" & _
                  " AND M.CODMODULO = MU.CODMODULO AND M.CODSISTEMAS = S.CODSISTEMAS AND MU.CODEMPRESA = @codempresa "
            Obj_Commando.CommandText = sql
            Obj_Commando.Parameters.AddWithValue("@codempresa", Codigo_De_Empresa)
            Obj_Commando.Parameters.AddWithValue("@numsistemas", If(Num_De_Sistemas, ""))
            Obj_Commando.Parameters.AddWithValue("@desmodulo", If(Descripcion_De_Modulo, ""))
            Obj_Commando.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        dr = Obj_Commando.ExecuteReader()

        C = 0
        I = 0
        U = 0
        D = 0
        V = 0
        L = 0
        De = 0
        A = 0
        P = 0
        While dr.Read()
            C = dr.Item("S")
            I = dr.Item("I")
            U = dr.Item("U")
            D = dr.Item("D")
            P = dr.Item("P")
            V = dr.Item("V")
            L = dr.Item("L")
            De = dr.Item("D")
            A = dr.Item("A")
        End While
        Try
            If P = 0 Then
                Try
                    ' GetType.Name is "Button" only for the exact Button class, so an instance of
                    ' a derived button class is left as it is. A Nothing button throws, and the
                    ' empty Catch ignores it.
                    If BotonMostrar.GetType.Name = "Button" Then
                        BotonMostrar.Visible = False
                    End If
                Catch ex As Exception
                End Try
            Else
                Try
                    If BotonMostrar.GetType.Name = "Button" Then
                        BotonMostrar.Visible = True
                    End If
                Catch ex As Exception
                End Try
            End If

            If P = 0 Then
                Return False
            End If
            Return True
        Finally
            dr.Close()
            cnn.Close()
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Same as Otorgarpermisos_sin_reporte for forms without a Modificar button. The update flag
    ''' still counts toward the False result even though no button shows it.
    ''' </summary>
    Function Otorgarpermisos_sin_AlgunBoton(ByVal Descripcion_De_Modulo As String, ByVal Num_De_Sistemas As String, ByVal Codigo_De_Usuario As Long, ByVal nombre_tabla1 As String, ByVal nombre_tabla2 As String, ByVal nombre_tabla3 As String, ByVal nombre_tabla4 As String, ByRef BotonAnterior As Button, ByRef BotonPrimero As Button, ByRef BotonSiguiente As Button, ByRef BotonUltimo As Button, ByRef BotonBorrar As Button, ByRef BotonBuscar As Button, ByRef BotonNuevo As Button, ByVal Codigo_De_Empresa As Long) As Boolean
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        Dim Obj_Commando As SqlClient.SqlCommand
        Obj_Commando = cnn.CreateCommand()
        Obj_Commando.Connection = cnn
        Dim C, I, U, D, P, V, L, De, A As Integer
        Try
            sql = "SELECT M.CODMODULO, S.CODSISTEMAS, MU.CODUSUARIO, (MU.[SELECT])AS S, (MU.[INSERT])AS I , (MU.[UPDATE])AS U, (MU.[DELETE]) AS D, (MU.[PRINT])AS P, (MU.VENCIDAS)AS V, (MU.LIMITECREDITO)AS L, (MU.[DESC])AS D,(MU.ANULAR)AS A" & _
                  " FROM MODULOS M, SISTEMAS S, MODULOUSUARIO MU WHERE S.NUMSISTEMAS = @numsistemas" & _
                  " AND MU.CODUSUARIO = " & CStr(Codigo_De_Usuario) & " AND M.DESMODULO = @desmodulo" & _
                  " AND M.CODMODULO = MU.CODMODULO AND M.CODSISTEMAS = S.CODSISTEMAS AND MU.CODEMPRESA = @codempresa "
            Obj_Commando.CommandText = sql
            Obj_Commando.Parameters.AddWithValue("@codempresa", Codigo_De_Empresa)
            Obj_Commando.Parameters.AddWithValue("@numsistemas", If(Num_De_Sistemas, ""))
            Obj_Commando.Parameters.AddWithValue("@desmodulo", If(Descripcion_De_Modulo, ""))
            Obj_Commando.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        dr = Obj_Commando.ExecuteReader()
        C = 0
        I = 0
        U = 0
        D = 0
        V = 0
        L = 0
        De = 0
        A = 0
        P = 0
        While dr.Read()
            C = dr.Item("S")
            I = dr.Item("I")
            U = dr.Item("U")
            D = dr.Item("D")
            P = dr.Item("P")
            V = dr.Item("V")
            L = dr.Item("L")
            De = dr.Item("D")
            A = dr.Item("A")
        End While

        Try
            If C = 0 Then
                BotonPrimero.Visible = False
                BotonAnterior.Visible = False
                BotonSiguiente.Visible = False
                BotonUltimo.Visible = False
                BotonBuscar.Visible = False
            Else
                BotonPrimero.Visible = True
                BotonAnterior.Visible = True
                BotonSiguiente.Visible = True
                BotonUltimo.Visible = True
                BotonBuscar.Visible = True
            End If
            If I = 0 Then
                BotonNuevo.Visible = False
            Else
                BotonNuevo.Visible = True
            End If
            If D = 0 Then
                BotonBorrar.Visible = False
            Else
                BotonBorrar.Visible = True
            End If
            If C = 0 And I = 0 And U = 0 And D = 0 Then
                Return False
            End If
            Return True
        Finally
            dr.Close()
            cnn.Close()
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Same as Otorgarpermisos_sin_reporte plus an Anular button driven by the anular flag. It
    ''' returns False only when the select, insert, update, delete and anular flags are all 0.
    ''' </summary>
    Function Otorgarpermisos_sin_reporte_anular(ByVal Descripcion_De_Modulo As String, ByVal Num_De_Sistemas As String, ByVal Codigo_De_Usuario As Long, ByVal nombre_tabla1 As String, ByVal nombre_tabla2 As String, ByVal nombre_tabla3 As String, ByVal nombre_tabla4 As String, ByRef BotonAnterior As Button, ByRef BotonPrimero As Button, ByRef BotonSiguiente As Button, ByRef BotonUltimo As Button, ByRef BotonBorrar As Button, ByRef BotonBuscar As Button, ByRef BotonNuevo As Button, ByRef BotonModificar As Button, ByRef BotonAnular As Button, ByVal Codigo_De_Empresa As Long) As Boolean
        cnn = New SqlClient.SqlConnection
        cnn = ser.Abrir
        Dim Obj_Commando As SqlClient.SqlCommand
        Obj_Commando = cnn.CreateCommand()
        Obj_Commando.Connection = cnn
        Dim C, I, U, D, P, V, L, De, A As Integer
        Try
            sql = "SELECT M.CODMODULO, S.CODSISTEMAS, MU.CODUSUARIO, (MU.[SELECT])AS S, (MU.[INSERT])AS I , (MU.[UPDATE])AS U, (MU.[DELETE]) AS D, (MU.[PRINT])AS P, (MU.VENCIDAS)AS V, (MU.LIMITECREDITO)AS L, (MU.[DESC])AS D,(MU.ANULAR)AS A" & _
                  " FROM MODULOS M, SISTEMAS S, MODULOUSUARIO MU WHERE S.NUMSISTEMAS = @numsistemas" & _
                    " AND MU.CODUSUARIO = " & CStr(Codigo_De_Usuario) & " AND M.DESMODULO = @desmodulo" & _
                    " AND M.CODMODULO = MU.CODMODULO AND M.CODSISTEMAS = S.CODSISTEMAS AND MU.CODEMPRESA = @codempresa "
            Obj_Commando.CommandText = sql
            Obj_Commando.Parameters.AddWithValue("@codempresa", Codigo_De_Empresa)
            Obj_Commando.Parameters.AddWithValue("@numsistemas", If(Num_De_Sistemas, ""))
            Obj_Commando.Parameters.AddWithValue("@desmodulo", If(Descripcion_De_Modulo, ""))
            Obj_Commando.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        dr = Obj_Commando.ExecuteReader()
        C = 0
        I = 0
        U = 0
        D = 0
        V = 0
        L = 0
        De = 0
        A = 0
        P = 0
        While dr.Read()
            C = dr.Item("S")
            I = dr.Item("I")
            U = dr.Item("U")
            D = dr.Item("D")
            P = dr.Item("P")
            V = dr.Item("V")
            L = dr.Item("L")
            De = dr.Item("D")
            A = dr.Item("A")
        End While

        Try
            If C = 0 Then
                BotonPrimero.Visible = False
                BotonAnterior.Visible = False
                BotonSiguiente.Visible = False
                BotonUltimo.Visible = False
                BotonBuscar.Visible = False
            Else
                BotonPrimero.Visible = True
                BotonAnterior.Visible = True
                BotonSiguiente.Visible = True
                BotonUltimo.Visible = True
                BotonBuscar.Visible = True
            End If
            If I = 0 Then
                BotonNuevo.Visible = False
            Else
                BotonNuevo.Visible = True
            End If
            If U = 0 Then
                BotonModificar.Visible = False
            Else
                BotonModificar.Visible = True
            End If
            If D = 0 Then
                BotonBorrar.Visible = False
            Else
                BotonBorrar.Visible = True
            End If
            If A = 0 Then
                BotonAnular.Visible = False
            Else
                BotonAnular.Visible = True
            End If
            If C = 0 And I = 0 And U = 0 And D = 0 And A = 0 Then
                Return False
            End If
            Return True
        Finally
            dr.Close()
            cnn.Close()
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Returns the module code when the user has at least one of the nine flags set for that module
    ''' description in that system and empresa. It returns 0 when every flag is 0, no row matches,
    ''' or reading fails.
    ''' </summary>
    Function Entrar_OpciondeMenu(ByVal CodUsuario As Long, ByVal CodModulo As String, ByVal CodEmpresa As Long, ByVal NumSistema As String) As Long
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        ' @pmodulo is copied into a CHAR(40) variable, so a description longer than 40 characters
        ' is silently truncated before the comparison with DESMODULO.
        sql = "declare @CodUsuario as numeric(18), @CodEmpresa as numeric(18), @CodModulo as CHAR(40) " & _
        "set @CodUsuario = " & CStr(CodUsuario) & " " & _
        "set @codempresa = " & CStr(CodEmpresa) & " " & _
        "set @codmodulo  = @pmodulo " & _
         "select isnull(MU.codmodulo,0) as modulo, (MU.[SELECT]) AS S, (MU.[INSERT]) AS I , (MU.[UPDATE]) AS U, (MU.[DELETE]) AS D, (MU.[PRINT]) AS P, (MU.VENCIDAS) AS V, (MU.LIMITECREDITO) AS L, (MU.[DESC]) AS De,(MU.ANULAR) AS A " & _
         "from MODULOUSUARIO MU, MODULOS M, SISTEMAS S " & _
         "WHERE MU.CODUSUARIO = @CODUSUARIO AND MU.CODMODULO = M.CODMODULO " & _
         "AND S.NUMSISTEMAS = @pnumsistema AND M.CODSISTEMAS = S.CODSISTEMAS " & _
         "AND MU.CODEMPRESA = @CODEMPRESA AND M.DESMODULO = @CODMODULO "
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@pmodulo", If(CodModulo, ""))
            cmd.Parameters.AddWithValue("@pnumsistema", If(NumSistema, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                If dr.Item("S") = 0 And dr.Item("I") = 0 And dr.Item("U") = 0 And dr.Item("D") = 0 And dr.Item("P") = 0 And dr.Item("V") = 0 And dr.Item("L") = 0 And dr.Item("De") = 0 And dr.Item("A") = 0 Then
                    Return 0
                Else
                    Return dr.Item("modulo")
                End If
            Catch
                Return 0
            Finally
                dr.Close()
                cnn.Close()
                ser.Cerrar(cnn)
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns a reader with the RUC, form number and order number from CONPARAMETRO for one
    ''' empresa and branch. cnn stays open after the reader is returned.
    ''' </summary>
    Function DatosEmpresa(ByVal empresa As Long, ByVal sucursal As Long) As SqlClient.SqlDataReader
        ser = New BD.ABD
        cnn = ser.Abrir
        sql = ""
        sql = "SELECT CODEMPRESA as Codigo, RTRIM(RUCCONTRIBUYENTE) AS RUC, RTRIM(FORMULARIONRO) AS FORMULARIONRO, RTRIM(NROORDEN2) AS NROORDEN2 " & _
                " FROM CONPARAMETRO WHERE CODEMPRESA = " & empresa & " and CODSUCURSAL = " & sucursal & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            dr = cmd.ExecuteReader
            Return dr
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Checks a code typed in a new record, but only while BotonGrabar is enabled, shows the
    ''' caption "&amp;Grabar" exactly (the &amp; marks the access key), and the box is not blank.
    ''' The lookup column is nombre_campo_numcodigo and the value returned is nombre_campo_codigo. A
    ''' result of 0 returns "Código Nuevo!!!" and moves focus on; anything else returns "Código
    ''' Existe..!!!", clears the box and refocuses it. Skipped checks return "0".
    ''' </summary>
    Function crear_validated_codigo(ByRef BotonGrabar As Button, ByRef textbox_codigo As TextBox, ByRef textbox_siguiente As TextBox, ByVal nombre_campo_codigo As String, ByVal nombre_tabla As String, ByVal nombre_campo_numcodigo As String, ByVal codigo_empresa As String) As String
        Dim func As New Funcion
        Dim valor_devuelto As String
        valor_devuelto = "0"
        If BotonGrabar.Enabled = True And textbox_codigo.Text.Trim <> "" Then
            If BotonGrabar.Text = "&Grabar" Then
                If func.Validar_Tabla(nombre_campo_codigo, nombre_tabla, nombre_campo_numcodigo, textbox_codigo.Text, codigo_empresa) = 0 Then
                    valor_devuelto = "Código Nuevo!!!"
                    textbox_siguiente.Focus()
                Else
                    valor_devuelto = "Código Existe..!!!"
                    textbox_codigo.Text = ""
                    textbox_codigo.Focus()
                End If
            End If
        End If
        Return valor_devuelto
    End Function

    ''' <summary>
    ''' Checks that a code typed in a dependent field exists, while BotonGrabar is enabled. The
    ''' internal code found by Validar_Tabla goes into the box's Tag, so callers can read it later.
    ''' A result of 0 returns "Codigo No Existe!!!" and clears the box and label. Otherwise the
    ''' label gets the description; a blank box just clears the label. Success returns "0".
    ''' </summary>
    Function validacion_codigo_tabla_dependiente(ByRef BotonGrabar As Button, ByRef textbox_codigo As TextBox, ByRef label_descripcion As Label, ByVal nombre_campo_codigo As String, ByVal nombre_tabla As String, ByVal nombre_campo_descripcion As String, ByVal nombre_campo_numcodigo As String, ByVal codigo_empresa As String) As String
        Dim func As New Funcion
        Dim valor_devuelto As String
        valor_devuelto = "0"
        If BotonGrabar.Enabled = True Then
            If textbox_codigo.Text.Trim <> "" Then
                textbox_codigo.Tag = func.Validar_Tabla(nombre_campo_codigo, nombre_tabla, nombre_campo_numcodigo, textbox_codigo.Text, codigo_empresa)
                If textbox_codigo.Tag = 0 Then
                    valor_devuelto = "Codigo No Existe!!!"
                    textbox_codigo.Text = ""
                    label_descripcion.Text = ""
                    textbox_codigo.Focus()
                Else
                    label_descripcion.Text = func.Descripcion_Tabla(nombre_campo_descripcion, nombre_tabla, nombre_campo_numcodigo, textbox_codigo.Text, CLng(codigo_empresa))
                End If
            Else
                label_descripcion.Text = ""
            End If
        End If
        Return valor_devuelto
    End Function

    ''' <summary>
    ''' Builds the statement for a search grid: CODIGO, NUMCODIGO and trimmed DESCRIPCION, plus up
    ''' to four extra columns aliased CAMPO1 to CAMPO4. Then come FROM, WHERE, optional GROUP BY and
    ''' HAVING, and an ORDER BY chosen by Orden. It fills and returns a new DataTable, which is also
    ''' stored in dt, and closes the connection in the Finally.
    ''' </summary>
    Function CargarBuscadorGrilla(ByVal nombre_tabla As String, ByVal nombre_codigo As String, ByVal nombre_numcodigo As String, ByVal nombre_descripcion As String, ByVal EmpCodigo As String, ByVal Orden As Integer, Optional ByVal sentencia_where As String = "", Optional ByVal groupby As String = "", Optional ByVal having As String = "", Optional ByVal ordenby As String = "", Optional ByVal Campo1 As String = "", Optional ByVal Campo2 As String = "", Optional ByVal Campo3 As String = "", Optional ByVal Campo4 As String = "") As DataTable
        Try
            dt = New DataTable
            ser = New BD.ABD
            cnn = ser.Abrir
            sql = ""
            sql = "SELECT " & nombre_codigo & " AS CODIGO, " & nombre_numcodigo & " AS NUMCODIGO, " & " RTRIM(" & nombre_descripcion & ") AS DESCRIPCION"

            ' Each extra column gets a fixed alias, so Campo1 "SALDO" with Orden 2 produces ",
            ' SALDO AS CAMPO1" and "ORDER BY CAMPO1". Orden 2 to 5 therefore need the matching
            ' CampoN.
            If Campo1.Trim <> "" Then
                sql = sql & ", " & Campo1.Trim & " AS CAMPO1 "
            End If
            If Campo2.Trim <> "" Then
                sql = sql & ", " & Campo2.Trim & " AS CAMPO2 "
            End If
            If Campo3.Trim <> "" Then
                sql = sql & ", " & Campo3.Trim & " AS CAMPO3 "
            End If
            If Campo4.Trim <> "" Then
                sql = sql & ", " & Campo4.Trim & " AS CAMPO4 "
            End If

            sql = sql & " FROM " & nombre_tabla & " "
            ' A blank sentencia_where filters on CODEMPRESA. Otherwise EmpCodigo is appended
            ' straight after it, as in Buscar_Where.
            If sentencia_where.Trim = "" Then
                sql = sql & " WHERE CODEMPRESA =" & EmpCodigo & " "
            Else
                sql = sql & " WHERE " & sentencia_where & " " & EmpCodigo & " "
            End If

            If groupby.Trim <> "" Then
                sql = sql + " GROUP BY " + groupby
            End If
            If having.Trim <> "" Then
                sql = sql + " HAVING " + having
            End If

            ' Orden 0 and 1 sort by the NUMCODIGO and DESCRIPCION aliases; a value outside 0 to 5
            ' adds no ORDER BY.
            Select Case Orden
                Case 0
                    sql = sql & " ORDER BY NUMCODIGO "
                Case 1
                    sql = sql & " ORDER BY DESCRIPCION "
                Case 2
                    sql = sql + " ORDER BY CAMPO1 "
                Case 3
                    sql = sql + " ORDER BY CAMPO2 "
                Case 4
                    sql = sql + " ORDER BY CAMPO3 "
                Case 5
                    sql = sql + " ORDER BY CAMPO4 "
            End Select
            da = New SqlClient.SqlDataAdapter(sql, cnn)
            da.Fill(dt)
            Return dt
        Catch err As Exception
            MsgBox(err.ToString)
            ' After the message box, Exit Function returns Nothing, so callers must handle a
            ' missing table.
            Exit Function
        Finally
            cnn.Close()
        End Try
    End Function


#Region "VENTA"
    ''' <summary>
    ''' Same lookup as Descripcion_Tabla, run on the sales connection from SERVENTAS. It returns "0"
    ''' when no row matches or the read fails.
    ''' </summary>
    Function Descripcion_Tabla_VENTAS(ByVal nombre_campo As String, ByVal nombre_tabla As String, ByVal campo_buscado As String, ByVal variable_ingresada As String, ByVal codigo_empresa As Long) As String

        SERVENTAS = New BD_Ventas.ABD
        cnn = SERVENTAS.Abrir
        sql = ""
        sql = "SELECT rtrim(" & nombre_campo & ") AS descripcion FROM " & nombre_tabla & " where " & campo_buscado & " = @valor and codempresa = '" & codigo_empresa & "' "
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@valor", If(variable_ingresada, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return dr.Item("descripcion")
            Catch
                Return 0
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally

        End Try
    End Function

#End Region
End Class
