Imports System.Data.SqlClient

''' <summary>
''' Reads and writes sales-book entries. Each voucher is one CONVENTAS row, which can have
''' CONVENTASDETALLE debit and credit lines and MagicIVA tax rows. Insertar and Modificar keep a
''' single rate on the header through CODIVA. The *MIVA methods leave CODIVA out and store one
''' MagicIVA row per rate inside a transaction. Every method shares the fields below (sql, cmd, dr,
''' da, ds, cnn, myTrans) and overwrites them, so one call's values do not outlive the next. Some
''' steps rely on what an earlier step left in them.
''' </summary>
Public Class LibroVenta

    ''' <summary>
    ''' Opens, through ser.Abrir, the connection most methods use. NuevoComprobante replaces it with
    ''' a new BD.ABD before using it.
    ''' </summary>
    Private ser As New BD.ABD
    ''' <summary>
    ''' ser2 and cnn2 serve only NuevaVenta, which Insertar and InsertarMIVA call while cnn is
    ''' already open. A second connection lets NuevaVenta close its own without closing the one the
    ''' caller still needs.
    ''' </summary>
    Private ser2 As New BD.ABD
    Private sentFuncion As New Funcion.Funcion
    ''' <summary>
    ''' Every amount, rate and percentage goes through SentFuncion2.Reemplazar with "," and "."
    ''' before its text is placed into the SQL.
    ''' </summary>
    Private SentFuncion2 As New Funcion.Cadenas

    ''' <summary>
    ''' Holds the statement being built. Insertar appends more INSERT statements to it so they reach
    ''' the server as one batch.
    ''' </summary>
    Dim sql As String
    ''' <summary>
    ''' Shared across calls. NuevaVenta creates this command, and InsertarMIVA then points that same
    ''' object at cnn and its transaction.
    ''' </summary>
    Dim cmd As SqlClient.SqlCommand
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim cnn, cnn2 As SqlConnection
    ''' <summary>
    ''' Holds the transaction of EliminarMIVA, InsertarMIVA or ModificarMIVA while that method runs.
    ''' </summary>
    Dim myTrans As SqlTransaction
    ''' <summary>
    ''' NumVentas keeps the sale number NuevaVenta returned, for the result array. Inside Insertar
    ''' and InsertarMIVA the parameter CodVentas hides the field of the same name, so the code from
    ''' MaximoMas1 lands in the parameter.
    ''' </summary>
    Dim codCentroCosto, CodVentas, NumVentas As Long
    Dim strFecha As String
    Dim formato As New System.Globalization.CultureInfo("es-PY", True)
    Dim fecha, b As DateTime
    ''' <summary>
    ''' Rounds importe to candecimales places and sends exact midpoints upward. Math.Round on a
    ''' Decimal rounds midpoints to even by default, so 2.5 would give 2. Here 2.5 has a fractional
    ''' part of 0.5, so 0.01 is added and 2.51 rounds to 3. With 2 places, 1.245 scales to 124.5,
    ''' gets 0.0001 added and rounds to 1.25. Int floors, so -2.5 also has a fraction of 0.5; it
    ''' becomes -2.49 and rounds to -2. The function has no As clause, so it returns an Object
    ''' holding the Decimal.
    ''' </summary>
    Public Function Ajuste(ByVal importe As Decimal, ByVal candecimales As Integer)

        ' The check is made on the scaled value, so the same rule works for any number of places;
        ' the added amount is a tenth of one unit in the last kept place.
        If importe * CDec(10 ^ candecimales) - Int(importe * CDec(10 ^ candecimales)) = 0.5 Then importe = importe + 0.01 / 10 ^ candecimales
        importe = Math.Round(importe, candecimales)
        Return importe
    End Function
    ''' <summary>
    ''' Writes a new sale and returns {CODCONVENTAS, NUMVENTA} as strings, or {"-1","-1"} when
    ''' building or running the SQL fails. The CodVentas argument is replaced by the next free code,
    ''' and NUMVENTA comes from NuevaVenta. Every row written here carries LOCALES = 1, which is the
    ''' mark REVERTIRIMPORT deletes by. cuentaI is stored in the header of a live sale. cuentaD and
    ''' cuentaH never are; they become detail lines instead.
    ''' </summary>
    Public Function Insertar(ByVal CodVentas As Long, _
                             ByVal codUsuario As Long, _
                             ByVal codEmpresa As Long, _
                             ByVal codComprobante As String, _
                             ByVal codSucursal As String, _
                             ByVal codMoneda As String, _
                             ByVal codCliente As String, _
                             ByVal cuentaH As String, _
                             ByVal cuentaD As String, _
                             ByVal cuentaI As String, _
                             ByVal numComprobante As String, _
                             ByVal fecComprobante As String, _
                             ByVal tipoIva As String, _
                             ByVal importeExenta As String, _
                             ByVal importeRetencion As String, _
                             ByVal importeGrabada As String, _
                             ByVal importeIva As String, _
                             ByVal Cotizacion1 As String, _
                             ByVal Cotizacion2 As String, _
                             ByVal importeBaseImpo As String, _
                             ByVal codCentro As Long, _
                             ByVal DesdeTicket As String, _
                             ByVal HastaTicket As String, _
                             ByVal codIva As Long, _
                             ByVal porcentajeIva As String, _
                             ByVal coheficienteIva As String, _
                             ByVal Anulado As Integer, _
                             ByVal Comentario_Debe As String, _
                             ByVal Comentario_Haber As String, _
                             ByVal Generar As Integer, _
                             ByVal cantCuotas As String, _
                             ByVal nroTimbrado As String) As String()

        ' Two elements: index 0 gets the sale code and index 1 the sale number.
        Dim vResultadoActual(1) As String
        '--
        cnn = New SqlConnection
        ' cnn is opened before MaximoMas1 because that call takes the open connection. The same
        ' connection then runs the insert batch.
        cnn = ser.Abrir
        CodVentas = sentFuncion.MaximoMas1("CODCONVENTAS", "CONVENTAS", cnn)
        ' As in the other Insertar methods, a 0 from MaximoMas1 becomes 1, so the returned code is
        ' never 0.
        If CodVentas = 0 Then CodVentas = 1

        ' NuevaVenta runs before the Try below, so an error it does not catch itself reaches the
        ' caller instead of producing the -1 result. It also overwrites sql and cmd, which does no
        ' harm here because sql is rebuilt from empty below.
        NumVentas = NuevaVenta(codEmpresa)

        ' Any exception from building or sending the batch ends in the -1 result, including CDbl
        ' failing on a non-numeric account.
        Try
            ' There are three header shapes: a live sale with a voucher number, a live sale
            ' without one, and an annulled sale (Anulado other than 0).
            If Anulado = 0 Then
                ' Len of Nothing is also 0, so a Nothing number takes the Else branch and
                ' NUMCOMPROBANTE is saved as NULL.
                If Len(numComprobante) > 0 Then

                    sql = ""
                    ' Header of a live, numbered sale. CUENTAH, CUENTAD, COMENTARIOD and
                    ' COMENTARIOH are NULL, and the number goes in as @NumComprobante. Amounts,
                    ' rates and percentages are quoted text for the server to convert. ACCION gets
                    ' Generar unquoted. CANTCUOTAS gets Val(cantCuotas), so "3" gives 3 and empty
                    ' or non-numeric text gives 0.
                    sql = "INSERT INTO CONVENTAS(CODCONVENTAS, " & _
                        "NUMVENTA, " & _
                        "CODUSUARIO, " & _
                        "CODEMPRESA, " & _
                        "CODCOMPROBANTE, " & _
                        "CODSUCURSAL, " & _
                        "CODMONEDA, " & _
                        "CODCLIENTE, " & _
                        "CUENTAH, " & _
                        "CUENTAD, " & _
                        "CUENTAI, " & _
                        "NUMCOMPROBANTE, " & _
                        "FECCOMPROBANTE, " & _
                        "TIPOIVA, " & _
                        "IMPORTEEXENTA, " & _
                        "IMPORTERETENCION, " & _
                        "IMPORTEGRABADA, " & _
                        "IMPORTEIVA, " & _
                        "COTIZACION1, " & _
                        "COTIZACION2, " & _
                        "FECGRA, " & _
                        "IMPORTEBASEIMPO, " & _
                        "CODCENTRO, " & _
                        "DESDETICKET, " & _
                        "HASTATICKET, " & _
                        "CODIVA, " & _
                        "PORCENTAJEIVA, " & _
                        "COHEFICIENTE, " & _
                        "ANULADO, " & _
                        "COMENTARIOD, " & _
                        "COMENTARIOH, " & _
                        "ACCION,LOCALES, " & _
                        "CANTCUOTAS, " & _
                        "NROTIMBRADO) " & _
                        "VALUES('" & CodVentas & "', " & _
                        "'" & NumVentas & "', " & _
                        "'" & codUsuario & "', " & _
                        "'" & codEmpresa & "', " & _
                        "'" & codComprobante & "', " & _
                        "'" & codSucursal & "', " & _
                        "'" & codMoneda & "', " & _
                        "'" & codCliente & "', " & _
                        "NULL , " & _
                        "NULL, " & _
                        "'" & cuentaI & "', " & _
                        "@NumComprobante, " & _
                        "'" & fecComprobante & "', " & _
                        "'" & tipoIva & "', " & _
                        "'" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(importeRetencion, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(importeIva, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(Cotizacion1, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(Cotizacion2, ",", ".") & "', " & _
                        "GETDATE(), " & _
                        "'" & SentFuncion2.Reemplazar(importeBaseImpo, ",", ".") & "', " & _
                        "'" & codCentro & "', " & _
                        "'" & DesdeTicket & "', " & _
                        "'" & HastaTicket & "', " & _
                        "'" & codIva & "', " & _
                        "'" & SentFuncion2.Reemplazar(porcentajeIva, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(coheficienteIva, ",", ".") & "', " & _
                        "'" & Anulado & "'," & _
                        "NULL, " & _
                        "NULL, " & _
                        "" & Generar & ", " & _
                        " 1," & _
                        "" & Val(cantCuotas) & ",'" & nroTimbrado & "' )"

                    If CDbl(cuentaD) <> 0 Then
                        ' Me.sql and sql are the same field, so this appends a second INSERT to
                        ' the batch and does not replace the header.
                        Me.sql = sql & "INSERT INTO CONVENTASDETALLE(CODCONVENTAS,CONLINEA,CODPLANCUENTA,IMPORTEEXENTO,IMPORTENETOGRAVADO,TIPOMOVIMIENTO,COMENTARIO) " & _
                        "VALUES('" & CodVentas & "', 1,'" & cuentaD & "', '" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "','" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "',0, @ComentarioDebe  )"
                    End If
                    If CDbl(cuentaH) <> 0 Then
                        Me.sql = sql & "INSERT INTO CONVENTASDETALLE(CODCONVENTAS,CONLINEA,CODPLANCUENTA,IMPORTEEXENTO,IMPORTENETOGRAVADO,TIPOMOVIMIENTO,COMENTARIO) " & _
                        "VALUES('" & CodVentas & "', 2 ,'" & cuentaH & "', '" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "','" & SentFuncion2.Reemplazar(importeBaseImpo, ",", ".") & "',1, @ComentarioHaber )"
                    End If

                Else
                    sql = ""
                    ' Live sale without a voucher number: NUMCOMPROBANTE is NULL and the two
                    ' comment columns are left out of the column list.
                    Me.sql = "INSERT INTO CONVENTAS(CODCONVENTAS, " & _
                "NUMVENTA, " & _
                "CODUSUARIO, " & _
                "CODEMPRESA, " & _
                "CODCOMPROBANTE, " & _
                "CODSUCURSAL, " & _
                "CODMONEDA, " & _
                "CODCLIENTE, " & _
                "CUENTAH, " & _
                "CUENTAD, " & _
                "CUENTAI, " & _
                "NUMCOMPROBANTE, " & _
                "FECCOMPROBANTE, " & _
                "TIPOIVA, " & _
                "IMPORTEEXENTA, " & _
                "IMPORTERETENCION, " & _
                "IMPORTEGRABADA, " & _
                "IMPORTEIVA, " & _
                "COTIZACION1, " & _
                "COTIZACION2, " & _
                "FECGRA, " & _
                "IMPORTEBASEIMPO, " & _
                "CODCENTRO, " & _
                "DESDETICKET, " & _
                "HASTATICKET, " & _
                "CODIVA, " & _
                "PORCENTAJEIVA, " & _
                "COHEFICIENTE, " & _
                "ANULADO, " & _
                "ACCION,LOCALES,CANTCUOTAS,NROTIMBRADO) " & _
                "VALUES('" & CodVentas & "', " & _
                "'" & NumVentas & "', " & _
                "'" & codUsuario & "', " & _
                "'" & codEmpresa & "', " & _
                "'" & codComprobante & "', " & _
                "'" & codSucursal & "', " & _
                "'" & codMoneda & "', " & _
                "'" & codCliente & "', " & _
                "NULL, " & _
                "NULL , " & _
                "'" & cuentaI & "', " & _
                "null, " & _
                "'" & fecComprobante & "', " & _
                "'" & tipoIva & "', " & _
                "'" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "', " & _
                "'" & SentFuncion2.Reemplazar(importeRetencion, ",", ".") & "', " & _
                "'" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "', " & _
                "'" & SentFuncion2.Reemplazar(importeIva, ",", ".") & "', " & _
                "'" & SentFuncion2.Reemplazar(Cotizacion1, ",", ".") & "', " & _
                "'" & SentFuncion2.Reemplazar(Cotizacion2, ",", ".") & "', " & _
                "GETDATE(), " & _
                "'" & SentFuncion2.Reemplazar(importeBaseImpo, ",", ".") & "', " & _
                "'" & codCentro & "', " & _
                "'" & DesdeTicket & "', " & _
                "'" & HastaTicket & "', " & _
                "'" & codIva & "', " & _
                "'" & SentFuncion2.Reemplazar(porcentajeIva, ",", ".") & "', " & _
                "'" & SentFuncion2.Reemplazar(coheficienteIva, ",", ".") & "', " & _
                "'" & Anulado & "',  " & _
                "" & Generar & ",1," & _
                "" & Val(cantCuotas) & ",'" & nroTimbrado & "' )"

                    ' These are the same debit and credit lines as for a numbered sale.
                    ' @ComentarioDebe and @ComentarioHaber still get values because all three
                    ' parameters are added whatever the branch.
                    If CDbl(cuentaD) <> 0 Then
                        Me.sql = sql & "INSERT INTO CONVENTASDETALLE(CODCONVENTAS,CONLINEA,CODPLANCUENTA,IMPORTEEXENTO,IMPORTENETOGRAVADO,TIPOMOVIMIENTO,COMENTARIO) " & _
                                      "VALUES('" & CodVentas & "', 1,'" & cuentaD & "', '" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "','" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "',0, @ComentarioDebe  )"
                    End If
                    If CDbl(cuentaH) <> 0 Then
                        Me.sql = sql & "INSERT INTO CONVENTASDETALLE(CODCONVENTAS,CONLINEA,CODPLANCUENTA,IMPORTEEXENTO,IMPORTENETOGRAVADO,TIPOMOVIMIENTO,COMENTARIO) " & _
                                      "VALUES('" & CodVentas & "', 2 ,'" & cuentaH & "', '" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "','" & SentFuncion2.Reemplazar(importeBaseImpo, ",", ".") & "',1, @ComentarioHaber )"

                    End If

                End If

            Else
                sql = ""
                ' Annulled sale: CUENTAH, CUENTAD and CUENTAI are all NULL and no detail lines are
                ' added. codMoneda, codCliente and tipoIva go in unquoted here, so each must
                ' already be valid SQL text such as a number or NULL.
                Me.sql = "INSERT INTO CONVENTAS(CODCONVENTAS, " & _
            "NUMVENTA, " & _
            "CODUSUARIO, " & _
            "CODEMPRESA, " & _
            "CODCOMPROBANTE, " & _
            "CODSUCURSAL, " & _
            "CODMONEDA, " & _
            "CODCLIENTE, " & _
            "CUENTAH, " & _
            "CUENTAD, " & _
            "CUENTAI, " & _
            "NUMCOMPROBANTE, " & _
            "FECCOMPROBANTE, " & _
            "TIPOIVA, " & _
            "IMPORTEEXENTA, " & _
            "IMPORTERETENCION, " & _
            "IMPORTEGRABADA, " & _
            "IMPORTEIVA, " & _
            "COTIZACION1, " & _
            "COTIZACION2, " & _
            "FECGRA, " & _
            "IMPORTEBASEIMPO, " & _
            "CODCENTRO, " & _
            "DESDETICKET, " & _
            "HASTATICKET, " & _
            "CODIVA, " & _
            "PORCENTAJEIVA, " & _
            "COHEFICIENTE, " & _
            "ANULADO, " & _
            "ACCION,LOCALES,CANTCUOTAS,NROTIMBRADO) " & _
            "VALUES('" & CodVentas & "', " & _
            "'" & NumVentas & "', " & _
            "'" & codUsuario & "', " & _
            "'" & codEmpresa & "', " & _
            "'" & codComprobante & "', " & _
            "'" & codSucursal & "', " & _
            "" & codMoneda & ", " & _
            "" & codCliente & ", " & _
            "NULL, " & _
            "NULL, " & _
            "NULL, " & _
            "@NumComprobante, " & _
            "'" & fecComprobante & "', " & _
            "" & tipoIva & ", " & _
            "'" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "', " & _
            "'" & SentFuncion2.Reemplazar(importeRetencion, ",", ".") & "', " & _
            "'" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "', " & _
            "'" & SentFuncion2.Reemplazar(importeIva, ",", ".") & "'," & _
            "'" & SentFuncion2.Reemplazar(Cotizacion1, ",", ".") & "', " & _
            "'" & SentFuncion2.Reemplazar(Cotizacion2, ",", ".") & "', " & _
            "GETDATE(), " & _
            "'" & SentFuncion2.Reemplazar(importeBaseImpo, ",", ".") & "', " & _
            "'" & codCentro & "', " & _
            "'" & DesdeTicket & "', " & _
            "'" & HastaTicket & "', " & _
            "'" & codIva & "', " & _
            "'" & SentFuncion2.Reemplazar(porcentajeIva, ",", ".") & "', " & _
            "'" & SentFuncion2.Reemplazar(coheficienteIva, ",", ".") & "', " & _
            "'" & Anulado & "',  " & _
            "" & Generar & ",1," & _
            "" & Val(cantCuotas) & ",'" & nroTimbrado & "' )"

            End If

            ' Every branch ends with one MagicIVA row for the sale. It has CODIVA 1, the taxed
            ' amount as IMPORTE and importeIva as IMPUESTO, with NULL in the purchase and
            ' credit-note columns.
            Me.sql = sql & "INSERT INTO MagicIVA(CODIVA,IMPORTE,CODCONCOMPRA,codconventas,IMPUESTO,CODCOMPRA,CODNCREDITO) " & _
            "VALUES(1, '" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "',NULL,'" & CodVentas & "','" & SentFuncion2.Reemplazar(importeIva, ",", ".") & "',NULL,NULL)"


            ' The whole batch goes as one command over cnn: the header, up to two detail lines and
            ' the MagicIVA row. No transaction is opened around it.
            cmd = New SqlClient.SqlCommand(sql, cnn)
            ' If(x, "") gives an empty string for Nothing, so each parameter always carries a
            ' value. All three are added whatever the branch, and the server accepts a parameter
            ' the batch text does not use.
            cmd.Parameters.AddWithValue("@NumComprobante", If(numComprobante, ""))
            cmd.Parameters.AddWithValue("@ComentarioDebe", If(Comentario_Debe, ""))
            cmd.Parameters.AddWithValue("@ComentarioHaber", If(Comentario_Haber, ""))
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            ' An Integer -1 assigned to a String element is stored as "-1", the failure mark
            ' callers see in both slots.
            vResultadoActual(0) = -1
            vResultadoActual(1) = -1
            Return vResultadoActual
        Finally
            ' The Finally also runs on the Return in the Catch, so the connection is released on
            ' both success and failure.
            cnn.Close()
            cnn.Dispose()
            ser.Cerrar(cnn)
        End Try
        '--
        vResultadoActual(0) = CodVentas
        ' NumVentas is the number NuevaVenta computed before the insert; the row was written with
        ' that same value.
        vResultadoActual(1) = NumVentas
        Return vResultadoActual
    End Function

    ''' <summary>
    ''' Gives the next sale number for the company within the current period. The period bounds come
    ''' from conparametro (inicio, fin) for that company, and MAX(NUMVENTA) is taken over CONVENTAS
    ''' rows whose FECCOMPROBANTE falls between them. If the highest number in the period is 57, the
    ''' result is 58. With no sale in the period, ISNULL gives 0 and the result is 1. Without a
    ''' conparametro row both bounds are NULL, BETWEEN matches nothing, and the result is also 1.
    ''' </summary>
    Public Function NuevaVenta(ByVal codigo_empresa As Long) As Long

        ' Starting value, returned when the read fails, so a failed lookup numbers the sale as the
        ' first of the period.
        Dim a As Long = 1
        ser2 = New BD.ABD
        cnn2 = ser2.Abrir

        ' The bounds are read inside the same batch, so one round trip both finds the period and
        ' takes the maximum.
        sql = " declare @Inicio char(30), @Fin char(20), @Emp numeric(9) " & _
              " set @emp    = " & codigo_empresa & " " & _
              " set @Inicio = (select pa.inicio from conparametro pa where codempresa = @emp) " & _
              " set @Fin    = (select pa.fin from conparametro pa where codempresa = @emp)  " & _
              "  SELECT isnull(MAX(NUMVENTA), 0) AS maximo FROM CONVENTAS WHERE CODEMPRESA = @emp and FECCOMPROBANTE between @inicio and @fin"
        Try
            ' crea el comando sql
            cmd = New SqlClient.SqlCommand(sql, cnn2)

            ' ejecuta el comando y devuelve un SqlDataReader
            dr = cmd.ExecuteReader
            ' If Read or the conversion of the column fails, the Catch returns the starting value
            ' 1.
            Try
                ' Read() lee la primera fila de la tabla. Devuelve false cuando 
                ' no queda ninguna fila por leer. 
                dr.Read()
                ' The ISNULL in the query means maximo is never DBNull, so adding 1 always works
                ' once Read has found the single aggregate row.
                a = dr("maximo") + 1
                Return a  ' devuelve el valor a la función llamante.
            Catch
                Return a
            Finally
                ' The inner Finally closes the reader and cnn2 on both returns. The outer Finally
                ' closes cnn2 again, which does nothing on a closed connection. An error in
                ' ExecuteReader has no Catch here and reaches the caller.
                dr.Close()
                cnn2.Close()
                ser2.Cerrar(cnn2)
            End Try
        Finally
            cnn2.Close()
        End Try

    End Function

    ''' <summary>
    ''' Uses the same period lookup as NuevaVenta but returns one more than the highest
    ''' NUMCOMPROBANTE read as a number; a stored "0001234" gives 1235. It uses and replaces the ser
    ''' and cnn fields rather than ser2 and cnn2. Calling it while another method of this instance
    ''' has cnn open would therefore replace that connection in the field.
    ''' </summary>
    Public Function NuevoComprobante(ByVal codigo_empresa As Long) As Long

        Dim a As Long = 1
        ser = New BD.ABD
        cnn = ser.Abrir

        sql = " declare @Inicio char(30), @Fin char(20), @Emp numeric(9) " & _
              " set @emp    = " & codigo_empresa & " " & _
              " set @Inicio = (select pa.inicio from conparametro pa where codempresa = @emp) " & _
              " set @Fin    = (select pa.fin from conparametro pa where codempresa = @emp)  " & _
              "  SELECT isnull(MAX(CAST(NUMCOMPROBANTE AS NUMERIC(10))), 0) AS maximo FROM CONVENTAS WHERE CODEMPRESA = @emp and FECCOMPROBANTE between @inicio and @fin"
        Try
            ' crea el comando sql
            cmd = New SqlClient.SqlCommand(sql, cnn)

            ' ejecuta el comando y devuelve un SqlDataReader
            dr = cmd.ExecuteReader
            Try
                ' Read() lee la primera fila de la tabla. Devuelve false cuando 
                ' no queda ninguna fila por leer. 
                dr.Read()
                a = dr("maximo") + 1
                Return a  ' devuelve el valor a la función llamante.
            Catch
                ' A failed read returns 1, the same as an empty period.
                Return a
            Finally
                dr.Close()
            End Try
        Finally
            cnn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the header of sale CodVentas in place. It returns True when the UPDATE ran without
    ''' error, even if no row has that code, and False on any error. It does not touch
    ''' CONVENTASDETALLE or MagicIVA, and NUMVENTA and LOCALES keep their saved values.
    ''' </summary>
    Public Function Modificar(ByVal CodVentas As Long, _
                             ByVal codUsuario As Long, _
                             ByVal codEmpresa As Long, _
                             ByVal codComprobante As String, _
                             ByVal codSucursal As String, _
                             ByVal codMoneda As String, _
                             ByVal codCliente As String, _
                             ByVal cuentaH As String, _
                             ByVal cuentaD As String, _
                             ByVal cuentaI As String, _
                             ByVal numComprobante As String, _
                             ByVal fecComprobante As String, _
                             ByVal tipoIva As String, _
                             ByVal importeExenta As String, _
                             ByVal importeRetencion As String, _
                             ByVal importeGrabada As String, _
                             ByVal importeIva As String, _
                             ByVal Cotizacion1 As String, _
                             ByVal Cotizacion2 As String, _
                             ByVal importeBaseImpo As String, _
                             ByVal codCentro As Long, _
                             ByVal DesdeTicket As String, _
                             ByVal HastaTicket As String, _
                             ByVal codIva As Long, _
                             ByVal porcentajeIva As String, _
                             ByVal coheficienteIva As String, _
                             ByVal Anulado As Integer, _
                             ByVal Comentario_Debe As String, _
                             ByVal Comentario_Haber As String, _
                             ByVal Generar As Integer) As Boolean


        cnn = New SqlConnection
        cnn = ser.Abrir

        b = DateTime.Parse(Now.ToString(formato), formato)
        strFecha = CStr(b)

        Try
            ' A live sale takes its account codes from the arguments. An annulled one (Anulado not
            ' 0) gets NULL in CUENTAH, CUENTAD and CUENTAI; apart from that the two statements are
            ' the same.
            If Anulado = 0 Then
                sql = ""
                ' The codes for currency, branch, client, voucher type, centre, accounts and
                ' tipoIva go in unquoted, so each must be a number or the text NULL. An empty code
                ' leaves "= ," in the statement, which fails and returns False. Only the voucher
                ' number and the two comments travel as parameters.
                sql = "UPDATE CONVENTAS SET CODMONEDA = " & codMoneda & ", CODSUCURSAL = " & codSucursal & "" & _
                      ",  CODIVA = " & codIva & _
                      ", CODUSUARIO = " & codUsuario & _
                      ", CODCLIENTE = " & codCliente & "" & _
                      ",  CODCOMPROBANTE = " & codComprobante & "" & _
                      ", CODCENTRO = " & codCentro & "" & _
                      ", CUENTAH = " & cuentaH & ", CUENTAD = " & cuentaD & ", CUENTAI = " & cuentaI & "" & _
                      ", NUMCOMPROBANTE = @NumComprobante" & _
                      ", DESDETICKET = '" & DesdeTicket & "'" & _
                      ", HASTATICKET = '" & HastaTicket & "'" & _
                      ", FECCOMPROBANTE = '" & fecComprobante & "', TIPOIVA = " & tipoIva & "" & _
                      ", IMPORTEEXENTA = '" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "'" & _
                      ", IMPORTERETENCION = '" & SentFuncion2.Reemplazar(importeRetencion, ",", ".") & "'" & _
                      ", IMPORTEGRABADA = '" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "'" & _
                      ", IMPORTEIVA = '" & SentFuncion2.Reemplazar(importeIva, ",", ".") & "'" & _
                      ", COTIZACION1 = '" & SentFuncion2.Reemplazar(Cotizacion1, ",", ".") & "'" & _
                      ", COTIZACION2 = '" & SentFuncion2.Reemplazar(Cotizacion2, ",", ".") & "'" & _
                      ", FECGRA = GETDATE(), " & _
                      " IMPORTEBASEIMPO = '" & SentFuncion2.Reemplazar(importeBaseImpo, ",", ".") & "'" & _
                      ", PORCENTAJEIVA = '" & SentFuncion2.Reemplazar(porcentajeIva, ",", ".") & "'" & _
                      ", COHEFICIENTE = '" & SentFuncion2.Reemplazar(coheficienteIva, ",", ".") & "'" & _
                      ", ANULADO = '" & Anulado & "'" & _
                      ", COMENTARIOD = @ComentarioDebe" & _
                      ", COMENTARIOH = @ComentarioHaber" & _
                      ", ACCION = " & Generar & "" & _
                      " WHERE CODCONVENTAS = " & CodVentas & ""
            Else
                sql = ""
                sql = "UPDATE CONVENTAS SET CODMONEDA = " & codMoneda & ", CODSUCURSAL = " & codSucursal & "" & _
                      ",  CODIVA = " & codIva & _
                      ", CODUSUARIO = " & codUsuario & _
                      ", CODCLIENTE = " & codCliente & "" & _
                      ",  CODCOMPROBANTE = " & codComprobante & "" & _
                      ", CODCENTRO = " & codCentro & "" & _
                      ", CUENTAH = NULL, CUENTAD = NULL, CUENTAI = NULL" & _
                      ", NUMCOMPROBANTE = @NumComprobante" & _
                      ", DESDETICKET = '" & DesdeTicket & "'" & _
                      ", HASTATICKET = '" & HastaTicket & "'" & _
                      ", FECCOMPROBANTE = '" & fecComprobante & "', TIPOIVA = " & tipoIva & "" & _
                      ", IMPORTEEXENTA = '" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "'" & _
                      ", IMPORTERETENCION = '" & SentFuncion2.Reemplazar(importeRetencion, ",", ".") & "'" & _
                      ", IMPORTEGRABADA = '" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "'" & _
                      ", IMPORTEIVA = '" & SentFuncion2.Reemplazar(importeIva, ",", ".") & "'" & _
                      ", COTIZACION1 = '" & SentFuncion2.Reemplazar(Cotizacion1, ",", ".") & "'" & _
                      ", COTIZACION2 = '" & SentFuncion2.Reemplazar(Cotizacion2, ",", ".") & "'" & _
                      ", FECGRA = GETDATE(), " & _
                      " IMPORTEBASEIMPO = '" & SentFuncion2.Reemplazar(importeBaseImpo, ",", ".") & "'" & _
                      ", PORCENTAJEIVA = '" & SentFuncion2.Reemplazar(porcentajeIva, ",", ".") & "'" & _
                      ", COHEFICIENTE = '" & SentFuncion2.Reemplazar(coheficienteIva, ",", ".") & "'" & _
                      ", ANULADO = '" & Anulado & "'" & _
                      ", COMENTARIOD = @ComentarioDebe" & _
                      ", COMENTARIOH = @ComentarioHaber" & _
                      ", ACCION = " & Generar & "" & _
                      " WHERE CODCONVENTAS = " & CodVentas & ""
            End If
            ' A new command is created here, so no parameters from earlier calls remain on it.
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@NumComprobante", If(numComprobante, ""))
            cmd.Parameters.AddWithValue("@ComentarioDebe", If(Comentario_Debe, ""))
            cmd.Parameters.AddWithValue("@ComentarioHaber", If(Comentario_Haber, ""))

            ' Ejecuta el comando 
            cmd.ExecuteNonQuery()

        Catch
            Return False
            ' Si hay algún error no modifica los datos

        Finally
            cnn.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Deletes only the CONVENTAS row with that code; EliminarMIVA deletes the MagicIVA rows before
    ''' the header. True only means the DELETE ran without error; a code that matches nothing also
    ''' returns True. The key is trimmed and placed unquoted, so it must be numeric text.
    ''' </summary>
    Public Function Eliminar(ByVal valor_de_la_clave_primaria As String) As Boolean


        cnn = ser.Abrir() ' crea una nueva conexión y la abre
        sql = ""
        Try
            ' si hay alguna relación se genera una excepción
            '
            ' crea el comando

            sql = "DELETE FROM CONVENTAS WHERE CODCONVENTAS = " & valor_de_la_clave_primaria.Trim() & ""
            cmd = New SqlClient.SqlCommand(sql, cnn)
            ' ejecuta el comando
            cmd.ExecuteNonQuery()
            '
        Catch
            Return False
        Finally
            ' cierra la conexión, se ejecute o no un catch
            cnn.Close()
        End Try
        ' retorna true si el borrado fue exitoso
        Return True
    End Function

    ''' <summary>
    ''' Lists the CODCONVENTAS of the company's sales between Periodo_Inicio and Periodo_Fin whose
    ''' CODIVA is set, which is what Insertar writes. DsRecorrerCodigoMIVA lists the ones with
    ''' CODIVA NULL. The quoted dates are converted by the server, so they must be in a format it
    ''' reads.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long, ByVal Periodo_Inicio As String, ByVal Periodo_Fin As String) As DataSet

        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT CODCONVENTAS FROM CONVENTAS WHERE CODIVA IS NOT NULL AND CODEMPRESA = " & codigo_empresa & " AND FECCOMPROBANTE BETWEEN '" & Periodo_Inicio & "' AND '" & Periodo_Fin & "'  "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet()
        ' Fill leaves an already open connection open, so the Close below is what releases cnn.
        da.Fill(ds)
        cnn.Close()
        Return ds

    End Function

    ''' <summary>
    ''' Returns one sale with its descriptions for display. A first query reads only ANULADO and the
    ''' total to set txtAnulado; then the DataSet query joins the lookup tables.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal codigo_empresa As Long) As DataSet
        '
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        sql = ""
        Me.sql = "SELECT ISNULL(ANULADO,0) as anulado, ISNULL((IMPORTEEXENTA+IMPORTEBASEIMPO+IMPORTEIVA),0) AS total  FROM CONVENTAS " & _
                 "WHERE  CODCONVENTAS = " & codigo_de_busqueda & " AND CODEMPRESA = " & codigo_empresa & ""
        ' This first query uses a reader on cnn; the same connection later serves da.Fill.
        cmd = New SqlClient.SqlCommand(sql, cnn)
        dr = cmd.ExecuteReader
        Dim txtAnulado As Integer = 0
        Try
            ' When no row matches, Read returns False and the column access throws; the empty
            ' Catch leaves txtAnulado at 0.
            dr.Read()
            ' txtAnulado is 0 for a live sale or an annulled sale whose total is above 0, and 1
            ' for an annulled sale with a total of 0 or less; ANULADO 1 with amounts 0 + 0 + 0
            ' gives 1. The ISNULL around the sum turns a NULL amount into a total of 0.
            If dr("anulado") = 0 Or (dr("anulado") = 1 And dr("total") > 0) Then
                txtAnulado = 0
            Else
                txtAnulado = 1
            End If
        Catch

        Finally

        End Try

        If txtAnulado = 0 Or txtAnulado = 1 Then
            ' The reader is closed before Fill runs its own command on cnn. An open reader blocks
            ' other commands on its connection unless multiple active result sets are enabled.
            dr.Close()
            sql = ""
            ' The comma joins act as inner joins, so the sale comes back only if its MONEDA,
            ' CLIENTES, TIPOCOMPROBANTE, CENTROCOSTO and IVA rows all exist; a sale with CODIVA
            ' NULL returns no row here. CODCTAH/D/I are the stored account codes, 0 when NULL.
            ' CUENTAH/D/I are their PLANCUENTAS numbers, 0 when not found, and DESCUENTAH/D/I are
            ' their descriptions, '' when not found. TOTALCOMPROBANTE is exempt + base + IVA, for
            ' example 100000 + 90909 + 9091 = 200000.
            Me.sql = "SELECT C.CODCONVENTAS, C.CODSUCURSAL, C.FECCOMPROBANTE, C.TIPOIVA, " & _
                    "C.DESDETICKET, C.HASTATICKET, C.CODCENTRO, C.CODCLIENTE, " & _
                    "C.NUMVENTA, RTRIM(C.COMENTARIOH) AS COMENTARIOH, RTRIM(C.COMENTARIOD) AS COMENTARIOD, " & vbCrLf & _
                    "C.IMPORTEEXENTA, C.IMPORTERETENCION, C.IMPORTEGRABADA, C.IMPORTEIVA, C.IMPORTEBASEIMPO, C.CODMONEDA, " & _
                    "ISNULL(C.CUENTAH, 0) AS CODCTAH, ISNULL(C.CUENTAD, 0) AS CODCTAD, ISNULL(C.CUENTAI, 0) AS CODCTAI, C.ANULADO, " & vbCrLf & _
                    "C.COTIZACION1, C.COTIZACION2, C.ACCION, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
                    "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(C.NUMCOMPROBANTE) AS NUMCOMPROBANTE, C.CODCOMPROBANTE, " & _
                    "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & vbCrLf & _
                    "RTRIM(P.NUMCLIENTE)AS NUMCLIENTE, RTRIM(P.RUC) AS RUC,(RTRIM(P.APELLIDO)+', '+ RTRIM(P.NOMBRE)) AS NOMBRE, " & _
                    "(C.IMPORTEEXENTA+C.IMPORTEBASEIMPO+C.IMPORTEIVA) AS TOTALCOMPROBANTE, " & vbCrLf & _
                    "RTRIM(CC.NUMCENTRO) AS NUMCENTRO, RTRIM(CC.DESCENTRO) AS DESCENTRO, C.CODIVA, " & _
                    "RTRIM(I.NUMIVA) AS NUMIVA, RTRIM(I.DESIVA) AS DESIVA, C.PORCENTAJEIVA, C.COHEFICIENTE, " & vbCrLf & _
                    "ISNULL((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA1 FROM PLANCUENTAS PLA WHERE C.CUENTAH = PLA.CODPLANCUENTA),0) AS CUENTAH, " & vbCrLf & _
                    "ISNULL((SELECT RTRIM(PLA.NUMPLANCUENTA) AS Cuenta2 FROM PLANCUENTAS PLA WHERE C.CUENTAD = PLA.CODPLANCUENTA),0) AS CUENTAD, " & vbCrLf & _
                    "ISNULL((SELECT RTRIM(PLA.NUMPLANCUENTA) AS Cuenta3 FROM PLANCUENTAS PLA WHERE C.CUENTAI = PLA.CODPLANCUENTA),0) AS CUENTAI, " & vbCrLf & _
                    "ISNULL((SELECT RTRIM(PLA.DESPLANCUENTA) AS COD1 FROM PLANCUENTAS PLA WHERE C.CUENTAH = PLA.CODPLANCUENTA),'') AS DESCUENTAH, " & vbCrLf & _
                    "ISNULL((SELECT RTRIM(PLA.DESPLANCUENTA) AS COD2 FROM PLANCUENTAS PLA WHERE C.CUENTAD = PLA.CODPLANCUENTA),'') AS DESCUENTAD, " & vbCrLf & _
                    "ISNULL((SELECT RTRIM(PLA.DESPLANCUENTA) AS COD3 FROM PLANCUENTAS PLA WHERE C.CUENTAI = PLA.CODPLANCUENTA),'') AS DESCUENTAI " & vbCrLf & _
                    "FROM CONVENTAS C, MONEDA M, CLIENTES P, TIPOCOMPROBANTE TC, CENTROCOSTO CC, IVA I " & _
                    "WHERE C.CODCONVENTAS = " & codigo_de_busqueda & " AND C.CODEMPRESA = " & codigo_empresa & _
                    " AND C.CODMONEDA = M.CODMONEDA AND C.CODCLIENTE = P.CODCLIENTE AND C.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                    "AND C.CODCENTRO = CC.CODCENTRO AND C.CODIVA = I.CODIVA"
        Else
            dr.Close()
            sql = ""
            Me.sql = "SELECT C.CODCONVENTAS, C.CODSUCURSAL, C.FECCOMPROBANTE, C.TIPOIVA, " & _
                    "C.DESDETICKET, C.HASTATICKET, C.CODCENTRO, C.CODCLIENTE, " & _
                    "C.NUMVENTA, RTRIM(C.COMENTARIOH) AS COMENTARIOH, RTRIM(C.COMENTARIOD) AS COMENTARIOD, " & vbCrLf & _
                    "C.IMPORTEEXENTA, C.IMPORTERETENCION, C.IMPORTEGRABADA, C.IMPORTEIVA, C.IMPORTEBASEIMPO, C.CODMONEDA, " & _
                    "ISNULL(C.CUENTAH,0) AS CODCTAH, ISNULL(C.CUENTAD, 0) AS CODCTAD, C.CUENTAI AS CODCTAI, C.ANULADO, " & vbCrLf & _
                    "C.COTIZACION1, C.COTIZACION2, C.ACCION, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
                    "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(C.NUMCOMPROBANTE) AS NUMCOMPROBANTE, C.CODCOMPROBANTE, " & _
                    "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & vbCrLf & _
                    "RTRIM(P.NUMCLIENTE)AS NUMCLIENTE, RTRIM(P.RUC) AS RUC,(RTRIM(P.APELLIDO)+', '+ RTRIM(P.NOMBRE)) AS NOMBRE, " & _
                    "(C.IMPORTEEXENTA+C.IMPORTEBASEIMPO+C.IMPORTEIVA) AS TOTALCOMPROBANTE, " & vbCrLf & _
                    "RTRIM(CC.NUMCENTRO) AS NUMCENTRO, RTRIM(CC.DESCENTRO) AS DESCENTRO, C.CODIVA, " & _
                    "RTRIM(I.NUMIVA) AS NUMIVA, RTRIM(I.DESIVA) AS DESIVA, C.PORCENTAJEIVA, C.COHEFICIENTE, C.ACCION " & vbCrLf & _
                    "FROM CONVENTAS C, MONEDA M, CLIENTES P, TIPOCOMPROBANTE TC, CENTROCOSTO CC, IVA I " & _
                    "WHERE C.CODCONVENTAS = " & codigo_de_busqueda & " AND C.CODEMPRESA = " & codigo_empresa & _
                    " AND C.CODMONEDA = M.CODMONEDA AND " & _
                    " C.CODCLIENTE = P.CODCLIENTE AND C.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                    "AND C.CODCENTRO = CC.CODCENTRO AND C.CODIVA = I.CODIVA"

        End If
        ' Fill runs the query on the still-open cnn, and the Close below releases it.
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet()
        da.Fill(ds)
        cnn.Close()
        Return ds

    End Function
    ''---------------------- BUSCA SI EL NUMERO DE COMPROBANTE EXISTE -----------------------

    Public Function Existe_Comprobante(ByVal CodComprobante As Long, ByVal NUMTIPOCOMPRO As String, ByVal NumComprobante As String, ByVal CodEmpresa As Long, ByVal FECHADESDE As String, ByVal FECHAHASTA As String) As Long
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        sql = ""
        ' Finds the CODCONVENTAS of a company sale with the given voucher-type number and voucher
        ' number, dated between FECHADESDE and FECHAHASTA. The type is matched by NUMTIPOCOMPRO
        ' through TIPOCOMPROBANTE, so every type sharing that number counts. Both texts travel as
        ' parameters; the dates and company are placed in the text.
        sql = "SELECT CV.CODCONVENTAS as maximo FROM CONVENTAS CV " & vbCrLf & _
              "INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = CV.CODCOMPROBANTE  " & vbCrLf & _
              "WHERE  NUMTIPOCOMPRO = @NumTipoCompro AND NUMCOMPROBANTE = @NumComprobante" & _
              " AND CV.CODEMPRESA = " & CodEmpresa & _
              " AND FECCOMPROBANTE BETWEEN '" & FECHADESDE & "' " & _
              " AND  '" & FECHAHASTA & "'"
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@NumTipoCompro", If(NUMTIPOCOMPRO, ""))
            cmd.Parameters.AddWithValue("@NumComprobante", If(NumComprobante, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                ' Returns the CODCONVENTAS of the first row read, converted to Long; when there
                ' are several matches the others are ignored.
                Return (dr("maximo")) 'retorna el valor del campo 'maximo'
            Catch
                ' When no row matches, Read returns False and reading the column throws, which
                ' lands here and returns 0. That makes 0 the "not found" answer.
                Return 0
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Works like Existe_Comprobante but matches the internal CODCOMPROBANTE directly instead of
    ''' the type number, so only that one voucher type counts. It returns 0 when nothing matches.
    ''' </summary>
    Public Function Existe_ComprobanteVIEJO(ByVal CodComprobante As Long, ByVal NumComprobante As String, ByVal CodEmpresa As Long,
                                           ByVal fechaDesde As String, ByVal fechaHasta As String) As Long
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        sql = ""
        sql = "SELECT CODCONVENTAS as maximo FROM CONVENTAS WHERE  CODCOMPROBANTE = " & CodComprobante & "" & _
              " AND NUMCOMPROBANTE = @NumComprobante" & _
              " AND FECCOMPROBANTE BETWEEN '" & fechaDesde & "'" & _
              " AND '" & fechaHasta & "'" & _
              " AND CODEMPRESA = " & CodEmpresa & ""
        Try
            cmd = New SqlClient.SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@NumComprobante", If(NumComprobante, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                Return (dr("maximo")) 'retorna el valor del campo 'maximo'
            Catch
                Return 0
            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally
        End Try
    End Function
    '------------ FIN BUSCA SI EL NUMERO DE COMPROBANTE EXISTE ----------

    '-------------------------- IMPLEMENTACION MAGICIVA

    Public Function DsRecorrerCodigoMIVA(ByVal codigo_empresa As Long, ByVal Periodo_Inicio As String, ByVal Periodo_Fin As String) As DataSet

        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter
        sql = ""
        ' Same list as DsRecorrerCodigo, but for CODIVA NULL, the sales whose rates are kept in
        ' MagicIVA; InsertarMIVA leaves CODIVA out of its column list. Here the bounds are cast to
        ' DATETIME explicitly.
        sql = "SELECT CODCONVENTAS FROM CONVENTAS WHERE CODIVA IS NULL AND CODEMPRESA = " & codigo_empresa & " AND FECCOMPROBANTE BETWEEN CAST('" & Periodo_Inicio & "' AS DATETIME) AND CAST('" & Periodo_Fin & "' AS DATETIME)"
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet()
        da.Fill(ds)
        cnn.Close()
        Return ds

    End Function

    ''' <summary>
    ''' Does the same two-step read as DsRecorrerDescripcion but without the IVA join or the CODIVA,
    ''' NUMIVA and DESIVA columns, so sales with CODIVA NULL do come back. Their rates come from
    ''' DsRecorrerDescripcionMIVA.
    ''' </summary>
    Public Function DsRecorrerDescripcionCMIVA(ByVal codigo_de_busqueda As Long, ByVal codigo_empresa As Long) As DataSet
        '
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        sql = ""
        Me.sql = "SELECT ISNULL(ANULADO,0) as anulado, ISNULL((IMPORTEEXENTA+IMPORTEBASEIMPO+IMPORTEIVA),0) AS Total  FROM CONVENTAS " & _
                 "WHERE  CODCONVENTAS = " & codigo_de_busqueda & " AND CODEMPRESA = " & codigo_empresa & ""
        cmd = New SqlClient.SqlCommand(sql, cnn)
        dr = cmd.ExecuteReader
        Dim txtAnulado As Integer = 0
        Try
            dr.Read()
            ' Same rule as DsRecorrerDescripcion: live, or annulled with a total above 0, gives 0;
            ' annulled with a total of 0 or less gives 1.
            If dr("anulado") = 0 Or (dr("anulado") = 1 And dr("total") > 0) Then
                txtAnulado = 0
            Else
                txtAnulado = 1
            End If
        Catch

        Finally
        End Try

        If txtAnulado = 0 Or txtAnulado = 1 Then
            ' The reader is closed first so Fill can run its query on the same connection.
            dr.Close()
            sql = ""
            ' The joins still require the currency, client, voucher type and cost centre to exist;
            ' a missing one returns no row.
            Me.sql = "SELECT C.CODCONVENTAS, C.CODSUCURSAL, C.FECCOMPROBANTE, C.TIPOIVA, " & _
                    "C.DESDETICKET, C.HASTATICKET, C.CODCENTRO, C.CODCLIENTE, " & _
                    "C.NUMVENTA, RTRIM(C.COMENTARIOH) AS COMENTARIOH, RTRIM(C.COMENTARIOD) AS COMENTARIOD, C.IMPORTEEXENTA, C.IMPORTERETENCION, C.IMPORTEGRABADA, C.IMPORTEIVA, C.IMPORTEBASEIMPO, C.CODMONEDA, " &
                    "ISNULL(C.CUENTAH, 0) AS CODCTAH, ISNULL(C.CUENTAD, 0) AS CODCTAD, ISNULL(C.CUENTAI, 0) AS CODCTAI, C.ANULADO, " & _
                    "C.COTIZACION1, C.COTIZACION2, C.ACCION, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
                    "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(C.NUMCOMPROBANTE) AS NUMCOMPROBANTE, C.CODCOMPROBANTE, " & _
                    "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
                    "RTRIM(P.NUMCLIENTE)AS NUMCLIENTE, RTRIM(P.RUC) AS RUC,(RTRIM(P.APELLIDO)+', '+ RTRIM(P.NOMBRE)) AS NOMBRE, " & _
                    "(C.IMPORTEEXENTA+C.IMPORTEBASEIMPO+C.IMPORTEIVA) AS TOTALCOMPROBANTE, RTRIM(CC.NUMCENTRO) AS NUMCENTRO, RTRIM(CC.DESCENTRO) AS DESCENTRO, " & _
                    "C.PORCENTAJEIVA, C.COHEFICIENTE, " & _
                    "ISNULL((SELECT RTRIM(PLA.NUMPLANCUENTA) AS CUENTA1 FROM PLANCUENTAS PLA WHERE C.CUENTAH = PLA.CODPLANCUENTA),0) AS CUENTAH, " & _
                    "ISNULL((SELECT RTRIM(PLA.NUMPLANCUENTA) AS Cuenta2 FROM PLANCUENTAS PLA WHERE C.CUENTAD = PLA.CODPLANCUENTA),0) AS CUENTAD, " & _
                    "ISNULL((SELECT RTRIM(PLA.NUMPLANCUENTA) AS Cuenta3 FROM PLANCUENTAS PLA WHERE C.CUENTAI = PLA.CODPLANCUENTA),0) AS CUENTAI, " & _
                    "ISNULL((SELECT RTRIM(PLA.DESPLANCUENTA) AS COD1 FROM PLANCUENTAS PLA WHERE C.CUENTAH = PLA.CODPLANCUENTA),'') AS DESCUENTAH, " & _
                    "ISNULL((SELECT RTRIM(PLA.DESPLANCUENTA) AS COD2 FROM PLANCUENTAS PLA WHERE C.CUENTAD = PLA.CODPLANCUENTA),'') AS DESCUENTAD, " & _
                    "ISNULL((SELECT RTRIM(PLA.DESPLANCUENTA) AS COD3 FROM PLANCUENTAS PLA WHERE C.CUENTAI = PLA.CODPLANCUENTA),'') AS DESCUENTAI " & _
                    "FROM CONVENTAS C, MONEDA M, CLIENTES P, TIPOCOMPROBANTE TC, CENTROCOSTO CC " & _
                    "WHERE C.CODCONVENTAS = " & codigo_de_busqueda & " AND C.CODEMPRESA = " & codigo_empresa & _
                    " AND C.CODMONEDA = M.CODMONEDA AND C.CODCLIENTE = P.CODCLIENTE AND C.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                    "AND C.CODCENTRO = CC.CODCENTRO"
        Else
            dr.Close()
            sql = ""
            Me.sql = "SELECT C.CODCONVENTAS, C.CODSUCURSAL, C.FECCOMPROBANTE, C.TIPOIVA, " & _
                    "C.DESDETICKET, C.HASTATICKET, C.CODCENTRO, C.CODCLIENTE, " & _
                    "C.NUMVENTA, RTRIM(C.COMENTARIOH) AS COMENTARIOH, RTRIM(C.COMENTARIOD) AS COMENTARIOD, C.IMPORTEEXENTA, C.IMPORTERETENCION, C.IMPORTEGRABADA, C.IMPORTEIVA, C.IMPORTEBASEIMPO, C.CODMONEDA, " & _
                    "ISNULL(C.CUENTAH,0) AS CODCTAH, ISNULL(C.CUENTAD, 0) AS CODCTAD, C.CUENTAI AS CODCTAI, C.ANULADO, " & _
                    "C.COTIZACION1, C.COTIZACION2, C.ACCION, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
                    "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(C.NUMCOMPROBANTE) AS NUMCOMPROBANTE, C.CODCOMPROBANTE, " & _
                    "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
                    "RTRIM(P.NUMCLIENTE)AS NUMCLIENTE, RTRIM(P.RUC) AS RUC,(RTRIM(P.APELLIDO)+', '+ RTRIM(P.NOMBRE)) AS NOMBRE, " & _
                    "(C.IMPORTEEXENTA+C.IMPORTEBASEIMPO+C.IMPORTEIVA) AS TOTALCOMPROBANTE, RTRIM(CC.NUMCENTRO) AS NUMCENTRO, RTRIM(CC.DESCENTRO) AS DESCENTRO, C.PORCENTAJEIVA, C.COHEFICIENTE, C.ACCION " & _
                    "FROM CONVENTAS C, MONEDA M, CLIENTES P, TIPOCOMPROBANTE TC, CENTROCOSTO CC " & _
                    "WHERE C.CODCONVENTAS = " & codigo_de_busqueda & " AND C.CODEMPRESA = " & codigo_empresa & _
                    " AND C.CODMONEDA = M.CODMONEDA AND " & _
                    " C.CODCLIENTE = P.CODCLIENTE AND C.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
                    "AND C.CODCENTRO = CC.CODCENTRO"
        End If
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet()
        da.Fill(ds)
        cnn.Close()
        Return ds

    End Function

    ''' <summary>
    ''' Inserts one MAGICIVA row per row of detalleMIVA, reading its Codigo, Importe and Impuesto
    ''' columns, and ties every row to Codigo_ConVentas. It runs on the cmd it is given, which the
    ''' caller has already bound to cnn and the open transaction, so these rows commit or roll back
    ''' with the header. It returns False at the first failing row and leaves the earlier ones to
    ''' the caller's rollback.
    ''' </summary>
    Private Function InsertarDetalleMIVA(ByVal detalleMIVA As DataTable, ByVal myTrans As SqlClient.SqlTransaction, _
                                       ByVal cnn As SqlClient.SqlConnection, ByVal cmd As SqlClient.SqlCommand, _
                                       Optional ByVal Codigo_ConVentas As String = "") As Boolean

        Dim i As Integer
        Dim Codigo_ConMagicIVA As Long

        Dim Importe, Impuesto As String

        Try
            ' The loop runs from 0 to Rows.Count - 1, so an empty table inserts nothing and
            ' returns True.
            For i = 0 To detalleMIVA.Rows.Count - 1
                ' CStr of a Decimal follows the current culture, so an amount may arrive as
                ' "1500,75"; the Replace turns it into 1500.75 for SQL.
                Importe = CStr(detalleMIVA.Rows(i).Item("Importe"))
                Impuesto = CStr(detalleMIVA.Rows(i).Item("Impuesto"))

                Importe = Importe.Replace(",", ".")
                Impuesto = Impuesto.Replace(",", ".")

                sql = ""
                ' Values go in unquoted, so Codigo and both amounts must be numeric. cmd still
                ' carries the caller's parameters, which this text does not use.
                sql = "INSERT INTO MAGICIVA ( codiva, importe, impuesto, codconventas) VALUES (  " & detalleMIVA.Rows(i).Item("Codigo") & ", " & Importe & ", " & Impuesto & ", " & Codigo_ConVentas & ")"
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
        Catch ex As Exception

            Return False

            ' Si hay algún error no modifica los datos

        Finally
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Replaces the whole MagicIVA set of a sale. It first deletes every MAGICIVA row of
    ''' Codigo_Ventas, then inserts one per row of detalleMIVA, all on the caller's
    ''' transaction-bound cmd. An empty table leaves the sale with no MagicIVA rows. It returns
    ''' False at the first error.
    ''' </summary>
    Private Function ModificarDetalleMIVA(ByVal detalleMIVA As DataTable, ByVal Codigo_Ventas As Long, _
                                        ByVal myTrans As SqlClient.SqlTransaction, _
                                        ByVal cnn As SqlClient.SqlConnection, ByVal cmd As SqlClient.SqlCommand) As Boolean


        Dim i As Integer
        Dim Codigo_ConMagicIVA As Long

        Dim Importe, Impuesto As String

        Try
            ' The delete runs first so the new rows replace the old ones and are not added to
            ' them.
            sql = "DELETE FROM MAGICIVA  WHERE CODCONVENTAS = " & Codigo_Ventas & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            For i = 0 To detalleMIVA.Rows.Count - 1
                Importe = CStr(detalleMIVA.Rows(i).Item("Importe"))
                Impuesto = CStr(detalleMIVA.Rows(i).Item("Impuesto"))

                Importe = Importe.Replace(",", ".")
                Impuesto = Impuesto.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO MAGICIVA (codiva, importe, impuesto, codconventas) VALUES (  " & detalleMIVA.Rows(i).Item("Codigo") & ", " & Importe & ", " & Impuesto & ", " & Codigo_Ventas & ")"
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
        Catch ex As Exception

            Return False
            ' Si hay algún error no modifica los datos

        Finally
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Deletes a sale and its MagicIVA rows in one named ReadCommitted transaction: MagicIVA first,
    ''' then the CONVENTAS header, then Commit. It returns True only after the commit.
    ''' </summary>
    Public Function EliminarMIVA(ByVal valor_de_la_clave_primaria As String) As Boolean

        cnn = New SqlConnection

        Dim cmd2 As SqlClient.SqlCommand

        ' This local ser hides the field, so the method opens its connection through its own
        ' BD.ABD.
        Dim ser As New BD.ABD
        cnn = ser.Abrir() ' abre la conexión
        ' cmd2 is local, so the shared cmd field is left as it was.
        cmd2 = cnn.CreateCommand()
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "LibroVentaMIVAEliminar")

        cmd2.Connection = cnn
        cmd2.Transaction = myTrans
        ' hay partes de código en este espacio que pueden
        ' convertirse en excepciones 
        Try
            ' Child rows are deleted first so no MagicIVA row is left pointing at a deleted sale.
            sql = "DELETE FROM MAGICIVA  WHERE codconventas = " & valor_de_la_clave_primaria.Trim() & ""
            cmd2.CommandText = sql
            cmd2.ExecuteNonQuery()

            sql = "DELETE FROM CONVENTAS WHERE codconventas = " & valor_de_la_clave_primaria.Trim() & ""
            cmd2.CommandText = sql
            cmd2.ExecuteNonQuery()

            ' Nothing is permanent until this Commit; an error in either DELETE skips it.
            myTrans.Commit()

            Return True
        Catch ex As Exception
            Try
                ' Rolling back to the name given in BeginTransaction undoes the whole transaction.
                ' If the rollback itself fails with a SqlException, both paths still return False.
                myTrans.Rollback("LibroVentaMIVAEliminar")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then

                    Return False

                End If
            End Try

            Return False
            ' si hay alguna relación se genera una excepción

        Finally
            ' cierra la conexión, se ejecute o no un catch
            cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Lists the MagicIVA rows of sale Codigo_ConVentas, each joined to its IVA rate. The rate's
    ''' debit (CUENTADEBE) and credit (CUENTAHABER) accounts are looked up in PLANCUENTAS through
    ''' scalar subqueries, so a missing account gives NULL columns and the row stays. A MagicIVA row
    ''' whose codiva has no IVA row is dropped by the join.
    ''' </summary>
    Public Function DsRecorrerDescripcionMIVA(Optional ByVal Codigo_ConCompras As String = "", Optional ByVal Codigo_ConVentas As String = "") As DataSet
        '
        cnn = New SqlConnection
        cnn = ser.Abrir
        da = New SqlDataAdapter

        sql = ""
        sql = " SELECT MagicIVA.codmagiciva, MagicIVA.codiva, RTRIM(IVA.NUMIVA) AS NUMIVA, RTRIM(IVA.DESIVA) AS DESIVA, " & _
              "IVA.PORCENTAJEIVA, IVA.COHEFICIENTE,   " & _
              "IVA.CUENTADEBE,   " & _
              "(SELECT PLANCUENTAS.CODPLANCUENTA FROM PLANCUENTAS WHERE PLANCUENTAS.CODPLANCUENTA = IVA.CUENTADEBE) AS CODPLANCUENTAD,  " & _
              "(SELECT PLANCUENTAS.NUMPLANCUENTA FROM PLANCUENTAS WHERE PLANCUENTAS.CODPLANCUENTA = IVA.CUENTADEBE) AS NUMPLANCUENTAD,  " & _
              "(SELECT PLANCUENTAS.DESPLANCUENTA FROM PLANCUENTAS WHERE PLANCUENTAS.CODPLANCUENTA = IVA.CUENTADEBE) AS DESPLANCUENTAD,  " & _
              "(SELECT PLANCUENTAS.SUBCUENTA     FROM PLANCUENTAS WHERE PLANCUENTAS.CODPLANCUENTA = IVA.CUENTADEBE) AS SUBCUENTAD,  " & _
              "(SELECT PLANCUENTAS.DESSUBCUENTA  FROM PLANCUENTAS WHERE PLANCUENTAS.CODPLANCUENTA = IVA.CUENTADEBE) AS DESSUBCUENTAD,  " & _
              "IVA.CUENTAHABER,   " & _
              "(SELECT PLANCUENTAS.CODPLANCUENTA FROM PLANCUENTAS WHERE PLANCUENTAS.CODPLANCUENTA = IVA.CUENTAHABER) AS CODPLANCUENTAH,  " & _
              "(SELECT PLANCUENTAS.NUMPLANCUENTA FROM PLANCUENTAS WHERE PLANCUENTAS.CODPLANCUENTA = IVA.CUENTAHABER) AS NUMPLANCUENTAH,  " & _
              "(SELECT PLANCUENTAS.DESPLANCUENTA FROM PLANCUENTAS WHERE PLANCUENTAS.CODPLANCUENTA = IVA.CUENTAHABER) AS DESPLANCUENTAH,  " & _
              "(SELECT PLANCUENTAS.SUBCUENTA     FROM PLANCUENTAS WHERE PLANCUENTAS.CODPLANCUENTA = IVA.CUENTAHABER) AS SUBCUENTAH,  " & _
              "(SELECT PLANCUENTAS.DESSUBCUENTA  FROM PLANCUENTAS WHERE PLANCUENTAS.CODPLANCUENTA = IVA.CUENTAHABER) AS DESSUBCUENTAH,  " & _
              "MagicIVA.importe,   " & _
              "MagicIVA.codconcompra, MagicIVA.codconventas, MagicIVA.IMPUESTO  " & _
              "FROM MagicIVA, IVA  " & _
              "WHERE MagicIVA.codiva = IVA.CODIVA AND  " & _
              "MagicIVA.CODCONVENTAS = " & Codigo_ConVentas & " "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet()
        ' Fill leaves the already open cnn open; the Close below releases it.
        da.Fill(ds)
        cnn.Close()
        Return ds

    End Function

    ''' <summary>
    ''' Writes a sale whose rates are kept as MagicIVA rows and returns {CODCONVENTAS, NUMVENTA}, or
    ''' {"-1","-1"} on failure. In one named transaction it writes the header, without CODIVA,
    ''' CUENTAI, the percentages or LOCALES, and one MAGICIVA row per row of detalle_tabla_iva. The
    ''' code and number come from MaximoMas1 and NuevaVenta, as in Insertar.
    ''' </summary>
    Public Function InsertarMIVA(ByVal CodVentas As Long, _
                             ByVal codUsuario As Long, _
                             ByVal codEmpresa As Long, _
                             ByVal codComprobante As String, _
                             ByVal codSucursal As String, _
                             ByVal codMoneda As String, _
                             ByVal codCliente As String, _
                             ByVal cuentaH As String, _
                             ByVal cuentaD As String, _
                             ByVal numComprobante As String, _
                             ByVal fecComprobante As String, _
                             ByVal tipoIva As String, _
                             ByVal importeExenta As String, _
                             ByVal importeRetencion As String, _
                             ByVal importeGrabada As String, _
                             ByVal importeIva As String, _
                             ByVal Cotizacion1 As String, _
                             ByVal Cotizacion2 As String, _
                             ByVal importeBaseImpo As String, _
                             ByVal codCentro As Long, _
                             ByVal DesdeTicket As String, _
                             ByVal HastaTicket As String, _
                             ByVal Anulado As Integer, _
                             ByVal Comentario_Debe As String, _
                             ByVal Comentario_Haber As String, _
                             ByVal Generar As Integer, _
                             ByVal detalle_tabla_iva As DataTable _
                             ) As String()

        Dim vResultadoActual(1) As String
        '--
        cnn = New SqlConnection
        cnn = ser.Abrir
        CodVentas = sentFuncion.MaximoMas1("CODCONVENTAS", "CONVENTAS", cnn)
        If CodVentas = 0 Then CodVentas = 1

        ' NuevaVenta must run before the Try. Besides the number, it leaves a command object in
        ' the cmd field, and that object is reused below.
        NumVentas = NuevaVenta(codEmpresa)

        Try
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "LibroVentasInsertarMIVA")

            ' cmd is the object NuevaVenta created against cnn2. Here it is moved to cnn and given
            ' myTrans, which every command on a connection with an open local transaction needs.
            cmd.Connection = cnn
            cmd.Transaction = myTrans

            ' Same three header shapes as Insertar. Here a live sale stores cuentaH and cuentaD
            ' quoted in the header and adds no CONVENTASDETALLE lines.
            If Anulado = 0 Then
                If Len(numComprobante) > 0 Then

                    sql = ""
                    ' Live, numbered sale: the voucher number and both comments go in as
                    ' parameters.
                    Me.sql = "INSERT INTO CONVENTAS(CODCONVENTAS, " & _
                        "NUMVENTA, " & _
                        "CODUSUARIO, " & _
                        "CODEMPRESA, " & _
                        "CODCOMPROBANTE, " & _
                        "CODSUCURSAL, " & _
                        "CODMONEDA, " & _
                        "CODCLIENTE, " & _
                        "CUENTAH, " & _
                        "CUENTAD, " & _
                        "NUMCOMPROBANTE, " & _
                        "FECCOMPROBANTE, " & _
                        "TIPOIVA, " & _
                        "IMPORTEEXENTA, " & _
                        "IMPORTERETENCION, " & _
                        "IMPORTEGRABADA, " & _
                        "IMPORTEIVA, " & _
                        "COTIZACION1, " & _
                        "COTIZACION2, " & _
                        "FECGRA, " & _
                        "IMPORTEBASEIMPO, " & _
                        "CODCENTRO, " & _
                        "DESDETICKET, " & _
                        "HASTATICKET, " & _
                        "ANULADO, " & _
                        "COMENTARIOD, " & _
                        "COMENTARIOH, " & _
                        "ACCION) " & _
                        "VALUES('" & CodVentas & "', " & _
                        "'" & NumVentas & "', " & _
                        "'" & codUsuario & "', " & _
                        "'" & codEmpresa & "', " & _
                        "'" & codComprobante & "', " & _
                        "'" & codSucursal & "', " & _
                        "'" & codMoneda & "', " & _
                        "'" & codCliente & "', " & _
                        "'" & cuentaH & "', " & _
                        "'" & cuentaD & "', " & _
                        "@NumComprobante, " & _
                        "'" & fecComprobante & "', " & _
                        "'" & tipoIva & "', " & _
                        "'" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(importeRetencion, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(importeIva, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(Cotizacion1, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(Cotizacion2, ",", ".") & "', " & _
                        "GETDATE(), " & _
                        "'" & SentFuncion2.Reemplazar(importeBaseImpo, ",", ".") & "', " & _
                        "'" & codCentro & "', " & _
                        "'" & DesdeTicket & "', " & _
                        "'" & HastaTicket & "', " & _
                        "'" & Anulado & "', " & _
                        "@ComentarioDebe, " & _
                        "@ComentarioHaber, " & _
                        "" & Generar & ")"
                Else
                    sql = ""
                    ' Live sale without a voucher number: NUMCOMPROBANTE is NULL and the comment
                    ' columns are left out.
                    Me.sql = "INSERT INTO CONVENTAS(CODCONVENTAS, " & _
                "NUMVENTA, " & _
                "CODUSUARIO, " & _
                "CODEMPRESA, " & _
                "CODCOMPROBANTE, " & _
                "CODSUCURSAL, " & _
                "CODMONEDA, " & _
                "CODCLIENTE, " & _
                "CUENTAH, " & _
                "CUENTAD, " & _
                "NUMCOMPROBANTE, " & _
                "FECCOMPROBANTE, " & _
                "TIPOIVA, " & _
                "IMPORTEEXENTA, " & _
                "IMPORTERETENCION, " & _
                "IMPORTEGRABADA, " & _
                "IMPORTEIVA, " & _
                "COTIZACION1, " & _
                "COTIZACION2, " & _
                "FECGRA, " & _
                "IMPORTEBASEIMPO, " & _
                "CODCENTRO, " & _
                "DESDETICKET, " & _
                "HASTATICKET, " & _
                "ANULADO, " & _
                "ACCION) " & _
                "VALUES('" & CodVentas & "', " & _
                "'" & NumVentas & "', " & _
                "'" & codUsuario & "', " & _
                "'" & codEmpresa & "', " & _
                "'" & codComprobante & "', " & _
                "'" & codSucursal & "', " & _
                "'" & codMoneda & "', " & _
                "'" & codCliente & "', " & _
                "'" & cuentaH & "', " & _
                "'" & cuentaD & "', " & _
                "null, " & _
                "'" & fecComprobante & "', " & _
                "'" & tipoIva & "', " & _
                "'" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "', " & _
                "'" & SentFuncion2.Reemplazar(importeRetencion, ",", ".") & "', " & _
                "'" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "', " & _
                "'" & SentFuncion2.Reemplazar(importeIva, ",", ".") & "', " & _
                "'" & SentFuncion2.Reemplazar(Cotizacion1, ",", ".") & "', " & _
                "'" & SentFuncion2.Reemplazar(Cotizacion2, ",", ".") & "', " & _
                "GETDATE(), " & _
                "'" & SentFuncion2.Reemplazar(importeBaseImpo, ",", ".") & "', " & _
                "'" & codCentro & "', " & _
                "'" & DesdeTicket & "', " & _
                "'" & HastaTicket & "', " & _
                "'" & Anulado & "',  " & _
                "" & Generar & ")"

                End If

            Else
                sql = ""
                ' Annulled sale: CUENTAH and CUENTAD are NULL, and codMoneda, codCliente and
                ' tipoIva go in unquoted, so each must already be valid SQL text.
                Me.sql = " INSERT INTO CONVENTAS(CODCONVENTAS, " & _
                        "NUMVENTA, " & _
                        "CODUSUARIO, " & _
                        "CODEMPRESA, " & _
                        "CODCOMPROBANTE, " & _
                        "CODSUCURSAL, " & _
                        "CODMONEDA, " & _
                        "CODCLIENTE, " & _
                        " CUENTAH, " & _
                        "CUENTAD, " & _
                        "NUMCOMPROBANTE, " & _
                        "FECCOMPROBANTE, " & _
                        "TIPOIVA, " & _
                        "IMPORTEEXENTA, " & _
                        "IMPORTERETENCION, " & _
                        "IMPORTEGRABADA, " & _
                        " IMPORTEIVA, " & _
                        "COTIZACION1, " & _
                        "COTIZACION2, " & _
                        "FECGRA, " & _
                        "IMPORTEBASEIMPO, " & _
                        "CODCENTRO, " & _
                        "DESDETICKET, " & _
                        "HASTATICKET, " & _
                        "ANULADO, " & _
                        "ACCION) " & _
                        " VALUES('" & CodVentas & "', " & _
                        "'" & NumVentas & "', " & _
                        "'" & codUsuario & "', " & _
                        "'" & codEmpresa & "', " & _
                        "'" & codComprobante & "', " & _
                        "'" & codSucursal & "', " & _
                        " " & codMoneda & ", " & _
                        "" & codCliente & ", " & _
                        "NULL, " & _
                        "NULL, " & _
                        "@NumComprobante, " & _
                        " '" & fecComprobante & "', " & _
                        "" & tipoIva & ", " & _
                        "'" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(importeRetencion, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "', " & _
                        " '" & SentFuncion2.Reemplazar(importeIva, ",", ".") & "','" & SentFuncion2.Reemplazar(Cotizacion1, ",", ".") & "', " & _
                        "'" & SentFuncion2.Reemplazar(Cotizacion2, ",", ".") & "', " & _
                        "GETDATE(), " & _
                        "'" & SentFuncion2.Reemplazar(importeBaseImpo, ",", ".") & "', " & _
                        "'" & codCentro & "', " & _
                        "'" & DesdeTicket & "', " & _
                        "'" & HastaTicket & "', " & _
                        " '" & Anulado & "',  " & _
                        "" & Generar & ")"

            End If

            ' The parameters are added to the reused cmd, which had none from NuevaVenta. If(x,
            ' "") keeps Nothing from leaving a parameter without a value.
            cmd.Parameters.AddWithValue("@NumComprobante", If(numComprobante, ""))
            cmd.Parameters.AddWithValue("@ComentarioDebe", If(Comentario_Debe, ""))
            cmd.Parameters.AddWithValue("@ComentarioHaber", If(Comentario_Haber, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The detail rows run on the same cmd and transaction, so the header and its tax rows
            ' are committed together or not at all.
            If InsertarDetalleMIVA(detalle_tabla_iva, myTrans, cnn, cmd, CStr(CodVentas)) = True Then
                myTrans.Commit()
            Else
                ' When the detail insert fails, the header is rolled back too and -1 is returned;
                ' the Finally still closes cnn.
                myTrans.Rollback("LibroVentasInsertarMIVA")
                vResultadoActual(0) = -1 : vResultadoActual(1) = -1 : Return vResultadoActual
            End If

        Catch ex As Exception
            vResultadoActual(0) = -1
            vResultadoActual(1) = -1

            ' An exception from the header insert or the detail call lands here, and the rollback
            ' undoes whatever part was already written.
            Try
                myTrans.Rollback("LibroVentasInsertarMIVA")

            Catch ex2 As SqlException
                ' If the rollback fails with a SqlException while myTrans still has a connection,
                ' the method returns without a message. Otherwise the error text is shown with
                ' MsgBox before -1 is returned.
                If myTrans.Connection IsNot Nothing Then

                    Return vResultadoActual

                End If
            End Try

            MsgBox(ex.Message)
            Return vResultadoActual

        Finally
            ' cierra la conexión, se ejecute o no un catch
            cnn.Close()
        End Try
        vResultadoActual(0) = CodVentas
        vResultadoActual(1) = NumVentas

        Return vResultadoActual

    End Function

    ''' <summary>
    ''' Updates the header of sale Codigo_de_Ventas and replaces its MagicIVA rows from
    ''' detalle_tabla_iva inside one named transaction. It returns True after the commit and False
    ''' otherwise. Unlike Modificar, it leaves CODIVA, CUENTAI, PORCENTAJEIVA and COHEFICIENTE as
    ''' they were.
    ''' </summary>
    Public Function ModificarMIVA(ByVal Codigo_de_Ventas As Long, _
                             ByVal codUsuario As Long, _
                             ByVal codEmpresa As Long, _
                             ByVal codComprobante As String, _
                             ByVal codSucursal As String, _
                             ByVal codMoneda As String, _
                             ByVal codCliente As String, _
                             ByVal cuentaH As String, _
                             ByVal cuentaD As String, _
                             ByVal numComprobante As String, _
                             ByVal fecComprobante As String, _
                             ByVal tipoIva As String, _
                             ByVal importeExenta As String, _
                             ByVal importeRetencion As String, _
                             ByVal importeGrabada As String, _
                             ByVal importeIva As String, _
                             ByVal Cotizacion1 As String, _
                             ByVal Cotizacion2 As String, _
                             ByVal importeBaseImpo As String, _
                             ByVal codCentro As Long, _
                             ByVal DesdeTicket As String, _
                             ByVal HastaTicket As String, _
                             ByVal Anulado As Integer, _
                             ByVal Comentario_Debe As String, _
                             ByVal Comentario_Haber As String, _
                             ByVal Generar As Integer, _
                            ByVal detalle_tabla_iva As DataTable _
                             ) As Boolean

        Dim vResultadoActual(1) As String
        '--
        cnn = New SqlConnection
        cnn = ser.Abrir

        Try

            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "LibroVentasModificarMIVA")

            ' A fresh command from cnn, bound to myTrans, so this method does not depend on an
            ' earlier call having left cmd set.
            cmd = cnn.CreateCommand()
            cmd.Connection = cnn
            cmd.Transaction = myTrans

            ' A live sale takes cuentaH and cuentaD from the arguments; an annulled one sets both
            ' to NULL. The codes go in unquoted, as in Modificar.
            If Anulado = 0 Then
                sql = ""
                sql = "UPDATE CONVENTAS SET CODMONEDA = " & codMoneda & ", CODSUCURSAL = " & codSucursal & "" & _
                      ", CODUSUARIO = " & codUsuario & _
                      ", CODCLIENTE = " & codCliente & "" & _
                      ",  CODCOMPROBANTE = " & codComprobante & "" & _
                      ", CODCENTRO = " & codCentro & "" & _
                      ", CUENTAH = " & cuentaH & ", CUENTAD = " & cuentaD & "" & _
                      ", NUMCOMPROBANTE = @NumComprobante" & _
                      ", DESDETICKET = '" & DesdeTicket & "'" & _
                      ", HASTATICKET = '" & HastaTicket & "'" & _
                      ", FECCOMPROBANTE = '" & fecComprobante & "', TIPOIVA = " & tipoIva & "" & _
                      ", IMPORTEEXENTA = '" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "'" & _
                      ", IMPORTERETENCION = '" & SentFuncion2.Reemplazar(importeRetencion, ",", ".") & "'" & _
                      ", IMPORTEGRABADA = '" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "'" & _
                      ", IMPORTEIVA = '" & SentFuncion2.Reemplazar(importeIva, ",", ".") & "'" & _
                      ", COTIZACION1 = '" & SentFuncion2.Reemplazar(Cotizacion1, ",", ".") & "'" & _
                      ", COTIZACION2 = '" & SentFuncion2.Reemplazar(Cotizacion2, ",", ".") & "'" & _
                      ", FECGRA = GETDATE(), " & _
                      " IMPORTEBASEIMPO = '" & SentFuncion2.Reemplazar(importeBaseImpo, ",", ".") & "'" & _
                      ", ANULADO = '" & Anulado & "'" & _
                      ", COMENTARIOD = @ComentarioDebe" & _
                      ", COMENTARIOH = @ComentarioHaber" & _
                      ", ACCION = " & Generar & "" & _
                      " WHERE CODCONVENTAS = " & Codigo_de_Ventas & ""
            Else
                sql = ""
                sql = "UPDATE CONVENTAS SET CODMONEDA = " & codMoneda & ", CODSUCURSAL = " & codSucursal & "" & _
                      ", CODUSUARIO = " & codUsuario & _
                      ", CODCLIENTE = " & codCliente & "" & _
                      ",  CODCOMPROBANTE = " & codComprobante & "" & _
                      ", CODCENTRO = " & codCentro & "" & _
                      ", CUENTAH = NULL, CUENTAD = NULL" & _
                      ", NUMCOMPROBANTE = @NumComprobante" & _
                      ", DESDETICKET = '" & DesdeTicket & "'" & _
                      ", HASTATICKET = '" & HastaTicket & "'" & _
                      ", FECCOMPROBANTE = '" & fecComprobante & "', TIPOIVA = " & tipoIva & "" & _
                      ", IMPORTEEXENTA = '" & SentFuncion2.Reemplazar(importeExenta, ",", ".") & "'" & _
                      ", IMPORTERETENCION = '" & SentFuncion2.Reemplazar(importeRetencion, ",", ".") & "'" & _
                      ", IMPORTEGRABADA = '" & SentFuncion2.Reemplazar(importeGrabada, ",", ".") & "'" & _
                      ", IMPORTEIVA = '" & SentFuncion2.Reemplazar(importeIva, ",", ".") & "'" & _
                      ", COTIZACION1 = '" & SentFuncion2.Reemplazar(Cotizacion1, ",", ".") & "'" & _
                      ", COTIZACION2 = '" & SentFuncion2.Reemplazar(Cotizacion2, ",", ".") & "'" & _
                      ", FECGRA = GETDATE(), " & _
                      " IMPORTEBASEIMPO = '" & SentFuncion2.Reemplazar(importeBaseImpo, ",", ".") & "'" & _
                      ", ANULADO = '" & Anulado & "'" & _
                      ", COMENTARIOD = @ComentarioDebe" & _
                      ", COMENTARIOH = @ComentarioHaber" & _
                      ", ACCION = " & Generar & "" & _
                      " WHERE CODCONVENTAS = " & Codigo_de_Ventas & ""
            End If
            cmd.Parameters.AddWithValue("@NumComprobante", If(numComprobante, ""))
            cmd.Parameters.AddWithValue("@ComentarioDebe", If(Comentario_Debe, ""))
            cmd.Parameters.AddWithValue("@ComentarioHaber", If(Comentario_Haber, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The detail replacement uses the same cmd, so its delete and inserts share the
            ' header's transaction.
            If ModificarDetalleMIVA(detalle_tabla_iva, Codigo_de_Ventas, myTrans, cnn, cmd) = True Then
                myTrans.Commit()
            Else
                myTrans.Rollback("LibroVentasModificarMIVA")
                Return False
            End If

        Catch ex As Exception

            ' There is no explicit rollback here; closing cnn in the Finally rolls back a
            ' transaction still pending on it.
            Return False

        Finally
            cnn.Close()
        End Try
        Return True
    End Function
    '-- revierte el importador
    Public Function REVERTIRIMPORT(ByVal FECHADESDE As String, ByVal FECHAHASTA As String, ByVal CODSUCURSAL As Long) As Boolean

        ' Removes the sales marked LOCALES = 1, the mark Insertar writes, whose FECCOMPROBANTE is
        ' in the range and whose CODSUCURSAL equals the one given. Their MagicIVA rows and
        ' CONVENTASDETALLE lines go with them. The paired >= and <= on the same value match that
        ' single branch. No statement filters by CODEMPRESA.
        cnn = ser.Abrir()
        sql = ""
        Try
            ' Both child deletes find their sales through a subquery on CONVENTAS, so the
            ' CONVENTAS delete has to come last; run first, the subqueries would find nothing and
            ' the child rows would stay. The three statements run as one batch with no transaction
            ' around them. The first two use >= and <= while the last uses BETWEEN, which covers
            ' the same range.
            Me.sql = " DELETE from MagicIVA where CODCONVENTAS in(select CODCONVENTAS from CONVENTAS " & _
                     "   where FECCOMPROBANTE >='" & FECHADESDE & "' and FECCOMPROBANTE<='" & FECHAHASTA & "' AND CODSUCURSAL >= " & CODSUCURSAL & " AND CODSUCURSAL <= " & CODSUCURSAL & _
                     "  AND LOCALES = 1)" & _
                     "    DELETE from CONVENTASDETALLE where CODCONVENTAS in" & _
                     "(select CODCONVENTAS from CONVENTAS where FECCOMPROBANTE >='" & FECHADESDE & "' and FECCOMPROBANTE<='" & FECHAHASTA & "' AND CODSUCURSAL >= " & CODSUCURSAL & " AND CODSUCURSAL <= " & CODSUCURSAL & _
                     "  AND LOCALES = 1" & _
                     " )" & _
                     "   DELETE FROM CONVENTAS WHERE FECCOMPROBANTE BETWEEN '" & FECHADESDE & "' AND '" & FECHAHASTA & "' AND CODSUCURSAL >= " & CODSUCURSAL & " AND CODSUCURSAL <= " & CODSUCURSAL & _
                     "  AND LOCALES = 1 "
            cmd = New SqlClient.SqlCommand(sql, cnn)

            ' Ejecuta el comando 
            cmd.ExecuteNonQuery()

        Catch
            ' False means the batch raised an error; statements that had already completed are not
            ' undone here.
            Return False
            ' Si hay algún error no modifica los datos

        Finally
            cnn.Close()
        End Try
        Return True

    End Function

End Class
