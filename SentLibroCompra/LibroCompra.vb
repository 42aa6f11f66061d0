Imports System.Data.SqlClient
Imports System.Globalization
Imports BD
Imports Funcion
Imports Funcion.Cadenas


''' <summary>
''' Records purchase-book entries (headers, detail lines and tax rows) in SQL Server, and removes
''' imported purchases again. Insertar takes a new code from MaximoMas1 and a period-scoped purchase
''' number from NuevaCompra. It then writes the header, two detail lines and an operation row in one
''' batch, and InsertarmagicIVA adds the tax row inside the same transaction. Commit happens only
''' when both writes succeed. The connection, command, reader, transaction and sql fields are shared
''' by every method, and each call overwrites them. Insertar depends on NuevaCompra having just
''' assigned cmd, which happens because Insertar calls it first.
''' </summary>
Public Class LibroCompra


#Region "Declarando las Variables Locales  de la Capa SentLibroCompra"

    ''' <summary>
    ''' ser opens the connection used by the transactional methods; ser2 is recreated by NuevaCompra
    ''' for its own separate connection.
    ''' </summary>
    Private ser As New BD.ABD
    Private ser2 As New BD.ABD
    Private sentFuncion As New Funcion.Funcion
    Private SentFuncion2 As New Funcion.Cadenas


    'Declarando las Variables del relativas a Base de Datos

    Private sql As String
    ''' <summary>
    ''' Shared by all methods. NuevaCompra creates it, and Insertar then reuses that same object
    ''' with a new connection and transaction.
    ''' </summary>
    Private cmd As SqlCommand
    Private ds As DataSet
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private cnn, cnn2 As SqlConnection
    Private myTrans As SqlTransaction
    '

    Private codCentroCosto As Long
    ''' <summary>
    ''' CodCompras and NumCompras hold the code and number computed by Insertar, which it returns as
    ''' strings on success.
    ''' </summary>
    Private CodVentas, NumVentas, CodCompras, NumCompras As Long
    Private strFecha As String
    Private formato As New CultureInfo("es-PY", True)
    Private fecha, b As DateTime
#End Region

#Region "Funciones Publicos de la Capa SentLibroCompra"



    ''' <summary>
    ''' Rounds importe to candecimales places, sending exact halves up instead of leaving them to
    ''' Math.Round's default to-even rule on Decimal. The result comes back boxed as Object.
    ''' </summary>
    Public Function Ajuste(ByVal importe As Decimal, ByVal candecimales As Integer) As Object

        ' Detects an exact half at the target precision. For 2.5 with 0 decimals: 2.5 - Int(2.5) =
        ' 0.5, so it becomes 2.51 and rounds to 3 rather than 2. For -2.5, Int gives -3, the
        ' difference is again 0.5, and -2.49 rounds to -2.
        If importe * CDec(10 ^ candecimales) - Int(importe * CDec(10 ^ candecimales)) = 0.5 Then
            importe = importe + 0.01 / 10 ^ candecimales
        End If
        importe = Math.Round(importe, candecimales)

        Return importe
    End Function


    ' compruba si existe un comprobante 
    Public Function Existe_ComprobanteCOPIA(ByVal CodComprobante As Long, ByVal NumComprobante As String, ByVal CodEmpresa As Long, ByVal fechadesde As String, ByVal fechahasta As String) As Long

        Dim Maximo As Long
        cnn = New SqlConnection()
        cnn = ser.Abrir()
        da = New SqlDataAdapter()
        Dim Indice As Integer = Nothing
        sql = ""
        ' Looks for an existing purchase with the same voucher type, number and company, dated
        ' within the given range (dates are passed as strings for SQL Server to convert). It
        ' returns that purchase's CODCONCOMPRA; when several match, only the first row read is
        ' used.
        sql = "SELECT CODCONCOMPRA as maximo" _
                & " FROM CONCOMPRAS" & _
                " WHERE  CODCOMPROBANTE = " & CodComprobante & " AND NUMCOMPROBANTE = @NUMCOMPROBANTE AND" & _
               " CODEMPRESA = " & CodEmpresa & " " & _
                " AND FECCOMPROBANTE BETWEEN @FECHADESDE " & _
                " AND  @FECHAHASTA"


        Try
            cmd = New SqlCommand(sql, cnn)
            ' Nothing is sent as an empty string, so the query runs but matches only rows whose
            ' stored value converts equal to that.
            cmd.Parameters.AddWithValue("@NUMCOMPROBANTE", If(NumComprobante, ""))
            cmd.Parameters.AddWithValue("@FECHADESDE", If(fechadesde, ""))
            cmd.Parameters.AddWithValue("@FECHAHASTA", If(fechahasta, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                ' When no row matches, reading the column throws, and the Catch turns that into 0.
                ' Any other read failure also yields 0, while errors from ExecuteReader itself
                ' propagate after the outer Finally.
                Maximo = dr("maximo")
                Return Maximo

            Catch
                Maximo = 0
                Return Maximo

            Finally
                dr.Close()
                cnn.Close()
            End Try
        Finally
            cnn.Close()
        End Try
    End Function


    ''' <summary>
    ''' Inserts one purchase and returns {code, number} as strings, or {"-1","-1"} on any failure.
    ''' Amount arguments arrive as text that may use a comma decimal separator.
    ''' </summary>
    Public Function Insertar(ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codComprobante As String, _
            ByVal codSucursal As String, ByVal codMoneda As String, ByVal codProveedor As String, _
            ByVal cuentaH As String, ByVal ComentarioH As String, ByVal cuentaD As String, ByVal ComentarioD As String, _
            ByVal cuentaI As String, ByVal numComprobante As String, ByVal fecComprobante As String, _
            ByVal tipoIva As String, ByVal importeExenta As String, ByVal importeRetencion As String, _
            ByVal importeGrabada As String, ByVal importeIva As String, _
            ByVal Cotizacion1 As String, ByVal Cotizacion2 As String, ByVal importeBaseImpo As String, _
            ByVal codCentro As Long, ByVal codIva As Long, ByVal porcentajeIva As String, _
            ByVal coheficienteIva As String, ByVal Accion As Integer, ByVal Codigo_de_Tipo_de_Gasto As Long, _
            ByVal NROTIMBRADO As String, ByVal LOCALES As Integer, ByVal cantCuotas As String, _
            ByVal NUMCOMPROBANTEASOC As String, ByVal NROTIMBRADOASOC As String, ByVal imputaiva As String, ByVal imputaire As String, ByVal imputairp_rsp As String, ByVal noimputa As String, _
            ByVal anulado As Byte) As String()

        ' Two-slot result array: index 0 is the CODCONCOMPRA, index 1 is the period number
        ' NUMCOMPRA.
        Dim vResultadoActual(1) As String 'Resultado

        'Abrimos el SqlConnection
        cnn = New SqlConnection()
        cnn = ser.Abrir()

        Try
            'Obteniendo el nuevo codigo ,numero
            CodCompras = sentFuncion.MaximoMas1("CODCONCOMPRA", "CONCOMPRAS", cnn)
            ' Runs on its own connection outside the transaction, and leaves the cmd field
            ' pointing at a new command that the next lines rebind to cnn.
            NumCompras = NuevaCompra(codEmpresa)

            'Iniciando la Transaccion 
            myTrans = cnn.BeginTransaction(Data.IsolationLevel.ReadCommitted, "LibroComprasInsertarMIVA")

            'Asignamos la conexion y la transaccion a los comandos
            cmd.Connection = cnn
            ' Rebinding the reused command keeps the batch and the later tax insert in the same
            ' transaction, so one rollback undoes all of them.
            cmd.Transaction = myTrans

            'Obteniendo la sentencia SQL para insertar cabecera

            sql = ""

            ' Header row. The account and comment columns are written as NULL here; the accounts
            ' and comments go only into the two detail lines below. IMPORTEEXENTA is fixed at 0 in
            ' the header, and the gravada amount is repeated into IMPORTEGRAVADATIPO.
            sql = "INSERT INTO CONCOMPRAS(CODCONCOMPRA, NUMCOMPRA, " & _
            " CODUSUARIO, CODEMPRESA, CODCOMPROBANTE, CODSUCURSAL, " & _
            "CODMONEDA, CODPROVEEDOR, CUENTAH, COMENTARIOH, CUENTAD, COMENTARIOD," & _
            " CUENTAI, NUMCOMPROBANTE, FECCOMPROBANTE, TIPOIVA, IMPORTEEXENTA, IMPORTERETENCION, " & _
            "IMPORTEGRABADA, IMPORTEIVA, COTIZACION1, COTIZACION2, FECGRA, " & _
            "IMPORTEBASEIMPO, CODCENTRO, CODIVA, PORCENTAJEIVA, COHEFICIENTE, ACCION, " & _
            "CODTIPOGASTODET,NROTIMBRADO,HECHAUKA,LOCALES,CANTCUOTAS, NUMCOMPROBANTEASOC, NROTIMBRADOASOC, IMPUTAIVA, IMPUTAIRE, IMPUTAIRP_RSP, NOIMPUTA, IMPORTEGRAVADATIPO, IMPORTEEXPORTACIONTIPO, IMPORTEAJUSTETIPO, IMPORTECREDITOTIPO, TIPODOCUMENTO, MODALIDADPAGO, TIPOOPERACION, IMPORTERETENCIONRENTA, ANULADO) VALUES(" & _
            CodCompras & _
            ", " & NumCompras & "," & _
            codUsuario & ", " & _
            codEmpresa & ", " & _
            "@CODCOMPROBANTE, " & _
            "@CODSUCURSAL, " & _
            "@CODMONEDA, " & _
            "@CODPROVEEDOR, NULL , NULL , NULL, NULL, NULL, " & _
            "@NUMCOMPROBANTE, " & _
            "@FECCOMPROBANTE, " & _
            "@TIPOIVA,0 , " & _
            "@IMPORTERETENCION,   " & _
            "@IMPORTEGRABADA , " & _
            "@IMPORTEIVA, " & _
            "@COTIZACION1, " & _
            "@COTIZACION2 , GETDATE()," & _
            "@IMPORTEBASEIMPO , " & _
            codCentro & ",  NULL ,  NULL , NULL , " & Accion & ", " & _
            Codigo_de_Tipo_de_Gasto & ", @NROTIMBRADO, 0," & CStr(LOCALES) & ", " & Val(cantCuotas) & ", @NUMCOMPROBANTEASOC,@NROTIMBRADOASOC,@IMPUTAIVA,@IMPUTAIRE,@IMPUTAIRP_RSP,@NOIMPUTA, @IMPORTEGRABADA, 0,0,0, 3, 1, 2, @IMPORTERETENCION," & _
            anulado & ")"

            'Obteniendo la sentencia SQL para insertar detalle- debito
            sql = sql & "INSERT INTO CONCOMPRASDETALLE(CODCONCOMPRA,CONLINEA,CODPLANCUENTA,IMPORTEEXENTO,IMPORTENETOGRAVADO,TIPOMOVIMIENTO,COMENTARIO)" & _
                " VALUES(" & CodCompras & ",1," & _
            "@CUENTAD, @IMPORTEEXENTA, " & _
            "@IMPORTEBASEIMPO,0, " & _
            "@COMENTARIOD)"

            'Obteniendo la sentencia SQL para insertar detalle-credito
            sql = sql & "INSERT INTO CONCOMPRASDETALLE(CODCONCOMPRA,CONLINEA,CODPLANCUENTA,IMPORTEEXENTO,IMPORTENETOGRAVADO,TIPOMOVIMIENTO,COMENTARIO)" & _
                        " VALUES(" & CodCompras & ",2," & _
            "@CUENTAH,@IMPORTEEXENTA," & _
            "@IMPORTEGRABADA,1," & _
            "@COMENTARIOH)"

            ' Operation row tied to the new purchase with CODIVA 1 and TIPOOPERACION '2', carrying
            ' the gravada amount and its tax.
            sql = sql & " INSERT INTO DETTIPOOPERACION(CODIVA,TIPOOPERACION,IMPORTE,CODCONCOMPRA,CODCONVENTAS,IMPUESTO) VALUES(1,'2'," & _
                        "@IMPORTEGRABADA," & CodCompras & ",NULL," & vbTab & _
                        "@IMPORTEIVA)"
            ' Clears whatever parameters the reused command still carried before the batch's own
            ' are added.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODCOMPROBANTE", If(codComprobante, ""))
            cmd.Parameters.AddWithValue("@CODSUCURSAL", If(codSucursal, ""))
            cmd.Parameters.AddWithValue("@CODMONEDA", If(codMoneda, ""))
            cmd.Parameters.AddWithValue("@CODPROVEEDOR", If(codProveedor, ""))
            cmd.Parameters.AddWithValue("@CUENTAD", If(cuentaD, ""))
            cmd.Parameters.AddWithValue("@CUENTAH", If(cuentaH, ""))
            ' Amounts pass through Reemplazar with "," and "." so that, for example, "1500,75" is
            ' sent as "1500.75" for SQL Server's numeric conversion.
            cmd.Parameters.AddWithValue("@IMPORTERETENCION", If(Reemplazar(importeRetencion, ",", "."), ""))
            cmd.Parameters.AddWithValue("@IMPORTEGRABADA", If(Reemplazar(importeGrabada, ",", "."), ""))
            cmd.Parameters.AddWithValue("@IMPORTEIVA", If(Reemplazar(importeIva, ",", "."), ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", If(Reemplazar(Cotizacion1, ",", "."), ""))
            cmd.Parameters.AddWithValue("@COTIZACION2", If(Reemplazar(Cotizacion2, ",", "."), ""))
            cmd.Parameters.AddWithValue("@IMPORTEBASEIMPO", If(Reemplazar(importeBaseImpo, ",", "."), ""))
            cmd.Parameters.AddWithValue("@IMPORTEEXENTA", If(Reemplazar(importeExenta, ",", "."), ""))
            cmd.Parameters.AddWithValue("@NUMCOMPROBANTE", If(numComprobante, ""))
            cmd.Parameters.AddWithValue("@FECCOMPROBANTE", If(fecComprobante, ""))
            cmd.Parameters.AddWithValue("@TIPOIVA", If(tipoIva, ""))
            cmd.Parameters.AddWithValue("@NROTIMBRADO", If(NROTIMBRADO, ""))
            cmd.Parameters.AddWithValue("@NUMCOMPROBANTEASOC", If(NUMCOMPROBANTEASOC, ""))
            cmd.Parameters.AddWithValue("@NROTIMBRADOASOC", If(NROTIMBRADOASOC, ""))
            cmd.Parameters.AddWithValue("@IMPUTAIVA", If(imputaiva, ""))
            cmd.Parameters.AddWithValue("@IMPUTAIRE", If(imputaire, ""))
            cmd.Parameters.AddWithValue("@IMPUTAIRP_RSP", If(imputairp_rsp, ""))
            cmd.Parameters.AddWithValue("@NOIMPUTA", If(noimputa, ""))
            cmd.Parameters.AddWithValue("@COMENTARIOD", If(ComentarioD, ""))
            cmd.Parameters.AddWithValue("@COMENTARIOH", If(ComentarioH, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The tax row must succeed too. If InsertarmagicIVA reports False, the whole batch is
            ' rolled back and the error result returned; the Finally still closes the connection.
            If InsertarmagicIVA(myTrans, cnn, cmd, CodCompras, importeGrabada, importeIva, 1) Then
                myTrans.Commit()
            Else
                myTrans.Rollback("LibroComprasInsertarMIVA")
                vResultadoActual(0) = -1 : vResultadoActual(1) = -1 : Return vResultadoActual
            End If

           
        Catch ex As Exception

            vResultadoActual(0) = -1
            vResultadoActual(1) = -1

            ' If Rollback itself throws while the transaction still has a connection, the method
            ' returns at once without the message box. Otherwise the original error is shown
            ' before returning the -1 result.
            Try
                myTrans.Rollback("LibroComprasInsertarMIVA")
            Catch err As Exception
                If myTrans Is Nothing OrElse myTrans.Connection Is Nothing Then
                Else
                    Return vResultadoActual
                End If
            End Try

            MsgBox(ex.Message)
            Return vResultadoActual
        Finally
            cnn.Close()
        End Try

        ' Reached only after a successful commit.
        vResultadoActual(0) = CStr(CodCompras)
        vResultadoActual(1) = CStr(NumCompras)

        Return vResultadoActual

    End Function

    ''' <summary>
    ''' Inserts the MAGICIVA row through the caller's command and transaction, so it commits or
    ''' rolls back with the purchase. It returns False instead of throwing on any error.
    ''' </summary>
    Private Function InsertarmagicIVA(ByVal myTrans As SqlTransaction, ByVal cnn As SqlConnection, ByVal cmd As SqlCommand, ByVal Codigo_ConCompras As String, _
                                      ByVal importe As String, ByVal impuesto As String, ByVal CODIVA As Long) As Boolean

        Try

            Dim importe_IVA As String = importe.Replace(",", ".")
            Dim impuesto_IVA As String = impuesto.Replace(",", ".")

            'MAGIC IVA
            'inicio magico del IVA **************************************************
            sql = ""
            ' With an empty code the command text stays empty, execution throws, and the method
            ' returns False, making Insertar roll back.
            If Codigo_ConCompras <> "" Then
                sql = "INSERT INTO MAGICIVA (codiva, importe, impuesto, codconcompra) VALUES (  " & CODIVA & ", " & _
                                                                       "@MIVA_IMPORTE, @MIVA_IMPUESTO, @MIVA_CODCONCOMPRA)"

            End If
            ' Added on top of the parameters Insertar left on the command; the MIVA_ prefix keeps
            ' these names from colliding with them.
            cmd.Parameters.AddWithValue("@MIVA_IMPORTE", importe_IVA)
            cmd.Parameters.AddWithValue("@MIVA_IMPUESTO", impuesto_IVA)
            cmd.Parameters.AddWithValue("@MIVA_CODCONCOMPRA", If(Codigo_ConCompras, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


        Catch Ex As Exception
            ' The exception is swallowed, and the caller learns of the failure only through this
            ' False.
            Return False
        Finally
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Returns the next purchase number within the company's period, whose bounds come from the
    ''' inicio and fin columns of conparametro.
    ''' </summary>
    Public Function NuevaCompra(ByVal codigo_empresa As Long) As Long
        Dim maximo As Long
        maximo = 1

        ser2 = New BD.ABD()
        cnn2 = ser2.Abrir()

        ' ISNULL makes the first purchase of a period number 1. When existing numbers peak at 41,
        ' the result is 42. With no conparametro row, both bounds are NULL, BETWEEN matches
        ' nothing, and the result is again 1.
        sql = " declare @Inicio char(30), @Fin char(20), @Emp numeric(9) " & _
                " set @emp    = " & codigo_empresa & " " & _
                " set @Inicio = (select pa.inicio from conparametro pa where codempresa = @emp) " & _
                " set @Fin    = (select pa.fin from conparametro pa where codempresa = @emp)   " & _
                " SELECT isnull(MAX(NUMCOMPRA), 0) AS maximo" & _
                " FROM CONCOMPRAS" & _
                " WHERE CODEMPRESA = @emp" & _
                " and FECCOMPROBANTE between @inicio and @fin"

        Try
            cmd = New SqlCommand(sql, cnn2)
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                ' Any read error is rethrown to the caller; the initial value of 1 is never
                ' returned on that path.
                maximo = dr("maximo") + 1
                Return maximo
            Catch
                Throw
            Finally
                ' Reader and connection are closed and handed to ser2.Cerrar whether or not the
                ' read succeeded.
                dr.Close()
                cnn2.Close()
                ser2.Cerrar(cnn2)
            End Try
        Finally
            cnn2.Close()
        End Try

    End Function

    ''' <summary>
    ''' Deletes, in one transaction, the purchases joined to SUCURSAL with LOCALES = 1 and voucher
    ''' type 4 or 82, together with their dependent rows. It returns False after rolling back on any
    ''' error.
    ''' </summary>
    Public Function REVERTIRIMPORT(ByVal CONDICION As String) As Boolean

        cnn = ser.Abrir
        sql = ""

        Try
            myTrans = cnn.BeginTransaction(Data.IsolationLevel.ReadCommitted, "LibroComprasREVERTIRIMPORT")
            ' CONDICION is pasted verbatim into all four statements after the fixed filter, so it
            ' must be empty (removing every matching purchase) or a fragment that continues the
            ' WHERE clause, such as one beginning with AND. The child tables are emptied first
            ' because their subqueries find purchases through CONCOMPRAS; deleting the headers
            ' first would leave those subqueries matching nothing.
            sql = " DELETE from MAGICIVA where CODCONCOMPRA in(SELECT CODCONCOMPRA" & _
              " FROM CONCOMPRAS C INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL WHERE LOCALES = 1 AND CODCOMPROBANTE IN (4,82) " & CONDICION & ")" & _
              "   DELETE from DETTIPOOPERACION where CODCONCOMPRA in(SELECT CODCONCOMPRA" & _
              " FROM CONCOMPRAS C INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL WHERE LOCALES = 1 AND CODCOMPROBANTE IN (4,82) " & CONDICION & ")" & _
              "  DELETE from CONCOMPRASDETALLE where CODCONCOMPRA in(SELECT CODCONCOMPRA" & _
              " FROM CONCOMPRAS C INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL WHERE LOCALES = 1 AND CODCOMPROBANTE IN (4,82) " & CONDICION & ")" & _
              "  DELETE CONCOMPRAS  FROM CONCOMPRAS C INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL WHERE LOCALES = 1 AND CODCOMPROBANTE IN (4,82) " & CONDICION & "  "

            cmd = New SqlCommand(sql, cnn, myTrans)
            cmd.ExecuteNonQuery()
            myTrans.Commit()

        Catch Ex As Exception
            ' Rolls back only when a transaction exists and is still attached to its connection.
            If Not myTrans Is Nothing AndAlso Not myTrans.Connection Is Nothing Then myTrans.Rollback("LibroComprasREVERTIRIMPORT")
            Return False
        Finally
            cnn.Close()
        End Try

        Return True

    End Function

#End Region


End Class
