Imports System.Data.SqlClient
Imports BD
Imports BD.ABD
Imports Funcion.Funcion

Partial Public Class ConfirmaNetDEVOLUCION
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies missing rows from SHOPPING.dbo into the local tables in a fixed order: users, voucher
    ''' types, collectors, salespeople, countries, departments, cities, zones, then customers.
    ''' Customers must come last because their zone, collector and salesperson codes are resolved
    ''' against the local tables filled by the earlier steps.
    ''' </summary>
    Private Sub cmdClientes_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim fmsg As New frmMensaje
        fmsg.lblMensaje.Text = "Desea actualizar los datos desde las ventas de las tiendas?"
        fmsg.ShowDialog()
        Dim Actualizado As Boolean = False

        If (fmsg.DialogResult = Windows.Forms.DialogResult.Yes) Then
            Dim conn As New SqlConnection
            Dim dr As SqlDataReader
            Dim sql As String
            Dim CODIGO As String
            Dim c As New BD.ABD
            Dim adp As New SqlDataAdapter
            Dim cmd As New SqlCommand
            ' All steps share this one connection. Each reader must be closed before the next
            ' ExecuteReader on it, or that call throws.
            conn = c.Abrir

            CODIGO = sentFuncion.Maximo("CODUSUARIO", "USUARIO")

            Dim SQU As String = ""
            ' A user is copied only when its trimmed description is not already local, so " ANA"
            ' and "ANA" count as the same user. DISTINCT drops only rows identical in every
            ' selected column. Two central rows with the same description but different CODEMPRESA
            ' both come back.
            SQU = "SELECT DISTINCT DESUSUARIO,CODEMPRESA, CODUSUARIO, PASSUSUARIO, NIVELCUENTA, USUGRA, FECGRA " & _
                        "FROM SHOPPING.dbo.USUARIO U " & _
                                vbCrLf & " WHERE LTRIM(RTRIM(U.DESUSUARIO)) NOT IN  " & _
                                vbCrLf & " (SELECT LTRIM(RTRIM(DESUSUARIO)) FROM USUARIO) " & _
                                vbCrLf


            Try

                cmd = New SqlCommand(SQU, conn)
                dr = cmd.ExecuteReader

                Dim o1 As sentUsuario.Usuario = New sentUsuario.Usuario
                Dim FECGRA As String

                While dr.Read

                    ' The insert result is not checked here, so a user row that fails to insert
                    ' does not stop the later steps.
                    o1.Insertar( _
                                    dr.Item("CODUSUARIO"), _
                                    dr.Item("DESUSUARIO"), _
                                    dr.Item("PASSUSUARIO"), _
                                    dr.Item("NIVELCUENTA"), _
                                    Principal.UsuCodigo)

                End While

                ' Closing here frees the shared connection for the next step's reader.
                dr.Close()

            Finally

            End Try


            CODIGO = sentFuncion.Maximo("codcomprobante", "tipocomprobante")

            SQU = ""
            ' The isnull defaults hand the insert '' or 0 instead of DBNull. A voucher type is
            ' copied only when both its trimmed number and its trimmed description are absent
            ' locally. A new number with an existing description is skipped.
            SQU = " select DISTINCT isnull(T.NUMTIPOCOMPRO, '') as numtipocompro, " & _
                                  vbNewLine & " Isnull(T.CODPLANCUENTA,0) as codplancuenta " & _
                                  vbNewLine & " , T.CODUSUARIO, " & _
                                  vbNewLine & " T.CODEMPRESA,  " & _
                                  vbNewLine & "   " & _
                                  vbNewLine & " isnull(T.DESCOMPROBANTE, '') as descomprobante,   " & _
                                  vbNewLine & " isnull(T.COMPRAS, 0) as compras,   " & _
                                  vbNewLine & " isnull(T.VENTAS,  0) as ventas,   " & _
                                  vbNewLine & " isnull(T.COBROS,  0) as cobros,   " & _
                                  vbNewLine & " isnull(T.PAGOS,  0) as pagos,    " & _
                                  vbNewLine & " isnull(T.INVENTARIO,  0) as inventario,    " & _
                                  vbNewLine & " isnull(T.CONVENTAS,  0) as conventas,   " & _
                                  vbNewLine & " isnull(T.CONCOMPRAS,  0) as concompras,   " & _
                                  vbNewLine & " isnull(T.NCREDITO,  0) as ncredito,   " & _
                                  vbNewLine & " isnull(T.NDEBITO,  0) as ndebito,    " & _
                                  vbNewLine & " isnull(T.OTROS, 0) as otros    " & _
                                  vbNewLine & " from SHOPPING.dbo.TIPOCOMPROBANTE T  " & _
                                  vbNewLine & " WHERE(LTrim(RTrim(T.NUMTIPOCOMPRO))) " & _
                                  vbNewLine & " NOT IN (SELECT LTRIM(RTRIM(NUMTIPOCOMPRO)) FROM TIPOCOMPROBANTE) " & _
                                  vbNewLine & " AND LTRIM(RTRIM(T.DESCOMPROBANTE)) NOT IN " & _
                                  vbNewLine & " (SELECT LTRIM(RTRIM(DESCOMPROBANTE)) FROM TIPOCOMPROBANTE) " & _
                                  vbNewLine

            Try

                cmd = New SqlCommand(SQU, conn)
                dr = cmd.ExecuteReader

                Dim O2 As SentComprobante.Comprobante = New SentComprobante.Comprobante

                Dim FECGRA As String

                While dr.Read

                    ' The row is stamped with the current user and company, not the CODUSUARIO and
                    ' CODEMPRESA read from the central row.
                    If (O2.Insertar( _
                                   Principal.UsuCodigo, _
                                   Principal.EmpCodigo, _
                                   dr.Item("NUMTIPOCOMPRO"), _
                                   dr.Item("DESCOMPROBANTE"), _
                                   dr.Item("COMPRAS"), _
                                   dr.Item("VENTAS"), _
                                   dr.Item("COBROS"), _
                                   dr.Item("PAGOS"), _
                                   dr.Item("INVENTARIO"), _
                                   dr.Item("CONVENTAS"), _
                                   dr.Item("CONCOMPRAS"), _
                                   dr.Item("ncredito"), _
                                   dr.Item("ndebito"), _
                                   dr.Item("otros"), _
                                   dr.Item("CODPLANCUENTA"))) > 0 Then

                    Else
                        ' Exit Sub ends the whole update at this row. Rows already inserted stay,
                        ' and every later table in the sequence is not attempted.
                        Mensaje("No se completo la actualización de tipo de comprobante, reintente")

                        Exit Sub
                    End If

                End While

                dr.Close()

            Finally

            End Try


            CODIGO = sentFuncion.Maximo("CODCOBRADOR", "COBRADOR")
            SQU = ""


            ' As with every NOT IN filter here, a NULL in the local column makes NOT IN match
            ' nothing. In that case this step copies no rows.
            SQU = " select DISTINCT C.NUMCOBRADOR AS NUMCOBRADOR, " & _
                                           vbNewLine & " C.CODUSUARIO AS CODUSUARIO, " & _
                                           vbNewLine & " C.CODEMPRESA AS CODEMPRESA, " & _
                                           vbNewLine & " C.CODCOBRADOR AS CODCOBRADOR, " & _
                                           vbNewLine & " C.USUARIO AS USUARIO, " & _
                                           vbNewLine & " C.DESCOBRADOR AS DESCOBRADOR, " & _
                                           vbNewLine & " C.FECGRA AS FECGRA   " & _
                                           vbNewLine & " from SHOPPING.dbo.COBRADOR C " & _
                                           vbNewLine & " WHERE LTRIM(RTRIM(C.NUMCOBRADOR)) NOT IN  " & _
                                           vbNewLine & " (SELECT LTRIM(RTRIM(NUMCOBRADOR)) FROM COBRADOR) " & _
                                           vbNewLine & " AND LTRIM(RTRIM(C.DESCOBRADOR)) NOT IN  " & _
                                           vbNewLine & " (SELECT LTRIM(RTRIM(DESCOBRADOR)) FROM COBRADOR) " & _
                                           vbNewLine
            Try

                cmd = New SqlCommand(SQU, conn)
                dr = cmd.ExecuteReader

                Dim o3 As SentCobrador.Cobrador = New SentCobrador.Cobrador
                Dim FECGRA As String

                While dr.Read

                    ' The central CODCOBRADOR is passed on to the insert, unlike the voucher
                    ' types, where no code is passed.
                    If (o3.Insertar( _
                                    dr.Item("CODCOBRADOR"), _
                                           Principal.UsuCodigo, _
                                           Principal.EmpCodigo, _
                                           dr.Item("NUMCOBRADOR"), _
                                           dr.Item("DESCOBRADOR"), _
                                           Principal.UsuCodigo)) > 0 Then

                    Else
                        ' Stops here before salespeople, countries and the rest are attempted.
                        Mensaje("No se completo la actualización de cobrador, reintente")

                        Exit Sub
                    End If

                End While

                dr.Close()

            Finally

            End Try

            CODIGO = sentFuncion.Maximo("CODVENDEDOR", "VENDEDOR")

            SQU = ""

            SQU = " " & _
                vbNewLine & "select DISTINCT V.NUMVENDEDOR AS NUMVENDEDOR, " & _
                vbNewLine & " V.CODUSUARIO AS CODUSUARIO, " & _
                vbNewLine & " V.CODEMPRESA AS CODEMPRESA,  " & _
                vbNewLine & " V.CODVENDEDOR AS CODVENDEDOR, " & _
                vbNewLine & " V.USUARIO AS USUARIO,  " & _
                vbNewLine & " V.DESVENDEDOR AS DESVENDEDOR, " & _
                vbNewLine & " V.FECGRA AS FECGRA  " & _
                vbNewLine & " from SHOPPING.dbo.VENDEDOR  V " & _
                vbNewLine & " WHERE LTRIM(RTRIM(V.NUMVENDEDOR))  NOT IN " & _
                vbNewLine & " (SELECT LTRIM(RTRIM(NUMVENDEDOR)) FROM VENDEDOR) " & _
                vbNewLine & " AND LTRIM(RTRIM(V.DESVENDEDOR)) NOT IN " & _
                vbNewLine & " (SELECT LTRIM(RTRIM(DESVENDEDOR)) FROM VENDEDOR) " & _
                vbNewLine

            Try

                cmd = New SqlCommand(SQU, conn)
                dr = cmd.ExecuteReader


                Dim o4 As SentVendedor.Vendedor = New SentVendedor.Vendedor
                Dim FECGRA As String

                While dr.Read

                    If (o4.Insertar( _
                                    dr.Item("CODVENDEDOR"), _
                                           Principal.UsuCodigo, _
                                           Principal.EmpCodigo, _
                                           dr.Item("NUMVENDEDOR"), _
                                           dr.Item("DESVENDEDOR"), _
                                           Principal.UsuCodigo)) > 0 Then
                    Else
                        Mensaje("No se completo la actualización de vendedor, reintente")

                        Exit Sub
                    End If
                End While

                dr.Close()

            Finally

            End Try


            CODIGO = sentFuncion.Maximo("CODPAIS", "PAIS")

            SQU = ""

            SQU = "select DISTINCT P.NUMPAIS AS NUMPAIS, P.CODPAIS AS CODPAIS, " & _
                                           vbNewLine & " P.CODUSUARIO AS CODUSUARIO, " & _
                                           vbNewLine & " P.CODEMPRESA AS CODEMPRESA,  " & _
                                           vbNewLine & "  " & _
                                           vbNewLine & " P.DESpais AS DESPAIS, " & _
                                           vbNewLine & " P.PRIORIDAD AS PRIORIDAD, " & _
                                           vbNewLine & " P.FECGRA AS FECGRA " & _
                                           vbNewLine & " from SHOPPING.dbo.PAIS P " & _
                                           vbNewLine & " WHERE LTRIM(RTRIM(P.NUMPAIS)) NOT IN  " & _
                                           vbNewLine & " (SELECT LTRIM(RTRIM(NUMPAIS)) FROM PAIS)  " & _
                                           vbNewLine & " AND LTRIM(RTRIM(P.DESPAIS)) NOT IN " & _
                                           vbNewLine & " (SELECT LTRIM(RTRIM(DESPAIS)) FROM PAIS) " & _
                                           vbNewLine

            Try

                cmd = New SqlCommand(SQU, conn)
                dr = cmd.ExecuteReader


                Dim O5 As SentPais.Pais = New SentPais.Pais
                Dim FECGRA As String
                'comenzamos a llenar los datos


                While dr.Read

                    If (O5.Insertar( _
                                   dr.Item("CODPAIS"), _
                                   Principal.UsuCodigo, _
                                   Principal.EmpCodigo, _
                                   dr.Item("NUMPAIS"), _
                                   dr.Item("DESPAIS"), _
                                   dr.Item("PRIORIDAD"))) > 0 Then

                    Else
                        Mensaje("No se completo la actualización de país, reintente")

                        Exit Sub
                    End If
                End While

                dr.Close()


            Finally

            End Try


            CODIGO = sentFuncion.Maximo("CODPAIS", "PAIS")

            SQU = ""

            ' Departments carry the central CODPAIS as it is. Unlike the customer step, the code
            ' is not looked up again in the local base.
            SQU = " select DISTINCT D.NUMDEPARTAMENTO AS NUMDEPARTAMENTO, D.CODDEPARTAMENTO AS CODDEPARTAMENTO, " & _
                                           vbNewLine & " D.CODUSUARIO AS CODUSUARIO, " & _
                                           vbNewLine & "  D.CODEMPRESA AS CODEMPRESA,  " & _
                                           vbNewLine & " D.CODPAIS AS CODPAIS,  " & _
                                           vbNewLine & "  " & _
                                           vbNewLine & " D.DESDEPARTAMENTO AS DESDEPARTAMENTO, " & _
                                           vbNewLine & " D.FECGRA AS FECGRA " & _
                                           vbNewLine & " From SHOPPING.dbo.DEPARTAMENTO D " & _
                                           vbNewLine & " WHERE LTRIM(RTRIM(D.NUMDEPARTAMENTO)) NOT IN " & _
                                           vbNewLine & " (SELECT LTRIM(RTRIM(NUMDEPARTAMENTO)) FROM DEPARTAMENTO) " & _
                                           vbNewLine & " AND LTRIM(RTRIM(D.DESDEPARTAMENTO)) NOT IN " & _
                                           vbNewLine & " (SELECT LTRIM(RTRIM(DESDEPARTAMENTO)) FROM DEPARTAMENTO)  " & _
                                           vbNewLine

            Try

                cmd = New SqlCommand(SQU, conn)
                dr = cmd.ExecuteReader


                Dim O6 As SentDepartamento.Departamento = New SentDepartamento.Departamento
                Dim FECGRA As String
                'comenzamos a llenar los datos


                While dr.Read

                    If (O6.Insertar( _
                                   dr.Item("CODDEPARTAMENTO"), _
                                   Principal.UsuCodigo, _
                                   Principal.EmpCodigo, _
                                   dr.Item("NUMDEPARTAMENTO"), _
                                   dr.Item("DESDEPARTAMENTO"), _
                                   dr.Item("CODPAIS"))) > 0 Then
                    Else
                        Mensaje("No se completo la actualización de departamento, reintente")

                        Exit Sub
                    End If
                End While

                dr.Close()


            Finally

            End Try


            CODIGO = sentFuncion.Maximo("CODCIUDAD", "CIUDAD")

            SQU = ""

            ' Cities keep the central CODDEPARTAMENTO without a local lookup.
            SQU = " select DISTINCT C.NUMCIUDAD AS NUMCIUDAD, C.CODCIUDAD AS CODCIUDAD ,  " & _
                vbNewLine & " C.CODUSUARIO AS CODUSUARIO, " & _
                vbNewLine & " C.CODEMPRESA AS CODEMPRESA, " & _
                vbNewLine & " C.CODDEPARTAMENTO AS CODDEPARTAMENTO, " & _
                vbNewLine & "  " & _
                vbNewLine & " C.DESCIUDAD AS DESCIUDAD, " & _
                vbNewLine & " C.FECGRA AS FECGRA " & _
                vbNewLine & " from SHOPPING.dbo.CIUDAD C " & _
                vbNewLine & " WHERE LTRIM(RTRIM((C.NUMCIUDAD))) NOT IN " & _
                vbNewLine & " (SELECT LTRIM(RTRIM(NUMCIUDAD)) FROM CIUDAD) " & _
                vbNewLine & " AND LTRIM(RTRIM(C.DESCIUDAD)) NOT IN " & _
                vbNewLine & " (SELECT LTRIM(RTRIM(DESCIUDAD)) FROM CIUDAD) " & _
                vbNewLine

            Try

                cmd = New SqlCommand(SQU, conn)
                dr = cmd.ExecuteReader

                'comenzamos a llenar los datos
                Dim O7 As SentCiudad.Ciudad = New SentCiudad.Ciudad
                Dim FECGRA As String


                While dr.Read

                    If (O7.Insertar( _
                                   dr.Item("CODCIUDAD"), _
                                   Principal.UsuCodigo, _
                                   Principal.EmpCodigo, _
                                   dr.Item("NUMCIUDAD"), _
                                   dr.Item("DESCIUDAD"), _
                                   dr.Item("CODDEPARTAMENTO"))) > 0 Then
                    Else
                        Mensaje("No se completo la actualización de ciudad, reintente")

                        Exit Sub


                    End If

                End While

                dr.Close()

            Finally

            End Try

            CODIGO = sentFuncion.Maximo("CODZONA", "ZONA")

            SQU = ""

            ' Zones keep the central CODCIUDAD without a local lookup.
            SQU = "  select DISTINCT Z.NUMZONA AS NUMZONA, Z.CODZONA AS CODZONA, " & _
                    vbNewLine & " Z.CODSUCURSAL AS CODSUCURSAL, " & _
                    vbNewLine & " Z.CODUSUARIO AS CODUSUARIO, " & _
                    vbNewLine & " Z.CODEMPRESA AS CODEMPRESA, " & _
                    vbNewLine & " Z.CODCIUDAD AS CODCIUDAD, " & _
                    vbNewLine & "  " & _
                    vbNewLine & " Z.DESZONA AS DESZONA, " & _
                    vbNewLine & " Z.FECGRA AS FECGRA " & _
                    vbNewLine & " from SHOPPING.dbo.ZONA  Z " & _
                    vbNewLine & " WHERE LTRIM(RTRIM(Z.NUMZONA)) NOT IN " & _
                    vbNewLine & " (SELECT LTRIM(RTRIM(NUMZONA)) FROM ZONA) " & _
                    vbNewLine & " AND LTRIM(RTRIM(Z.DESZONA)) NOT IN  " & _
                    vbNewLine & " (SELECT LTRIM(RTRIM(DESZONA)) FROM ZONA) " & _
                    vbNewLine

            Try

                cmd = New SqlCommand(SQU, conn)
                dr = cmd.ExecuteReader


                Dim O8 As SentZona.Zona = New SentZona.Zona
                Dim FECGRA As String
                'comenzamos a llenar los datos


                While dr.Read

                    If (O8.Insertar( _
                                   dr.Item("CODZONA"), _
                                   Principal.UsuCodigo, _
                                   Principal.EmpCodigo, _
                                   dr.Item("NUMZONA"), _
                                   dr.Item("DESZONA"), _
                                   dr.Item("CODCIUDAD"))) > 0 Then
                    Else
                        Mensaje("No se completo la actualización de zona, reintente")

                        Exit Sub
                    End If
                End While

                dr.Close()

            Finally

            End Try

            CODIGO = sentFuncion.Maximo("CODCLIENTE", "CLIENTES")

            SQU = ""

            ' Every copied customer gets client type 1, whatever the central type. A customer is
            ' copied only when both its trimmed NUMCEDULA and its trimmed NUMCLIENTE are absent
            ' locally. Spaces are stripped from RUC in the query.
            SQU = " select C.CODCLIENTE AS CODCLIENTE,  " & _
                vbNewLine & " C.NUMCLIENTE AS NUMCLIENTE, " & _
                vbNewLine & " C.NOMBRE AS NOMBRE, " & _
                vbNewLine & " C.APELLIDO AS APELLIDO,  " & _
                vbNewLine & " C.CODUSUARIO AS CODUSUARIO, " & _
                vbNewLine & " C.CODEMPRESA AS CODEMPRESA, " & _
                vbNewLine & " ISNULL(C.CODPLANCUENTA, 0) AS CODPLANCUENTA,   " & _
                vbNewLine & " C.CODZONA AS CODZONA, " & _
                vbNewLine & " C.CODCOBRADOR AS CODCOBRADOR , " & _
                vbNewLine & " C.CODVENDEDOR AS CODVENDEDOR ,   " & _
                vbNewLine & " 1 AS CODTIPOCLIENTE,   " & _
                vbNewLine & " C.NUMCEDULA AS NUMCEDULA, " & _
                vbNewLine & " REPLACE(C.RUC,' ','') AS RUC, " & _
                vbNewLine & " C.DIRECCION DIRECCION,  " & _
                vbNewLine & " C.TELEFONO AS TELEFONO, " & _
                vbNewLine & " C.CELULAR AS CELULAR, " & _
                vbNewLine & " C.FAX AS FAX, " & _
                vbNewLine & " C.EMAIL AS EMAIL, " & _
                vbNewLine & " C.WEB AS WEB, " & _
                vbNewLine & " C.LIMCREDITO AS LIMCREDITO, " & _
                vbNewLine & " C.FECHAINGRESO AS FECHAINGRESO, " & _
                vbNewLine & " C.FECGRA AS FECGRA, " & _
                vbNewLine & " C.PORCENTAJE AS PORCENTAJE, " & _
                vbNewLine & " C.OBSERVACION AS OBSERVACION " & _
                vbNewLine & " ,LTRIM(rTRIM(SUBSTRING(RTRIM(LTRIM(C.RUC)),LEN(RTRIM(LTRIM(C.RUC)))-1,1))) AS GUION " & _
                vbNewLine & " FROM SHOPPING.dbo.CLIENTES C " & _
                vbNewLine & " WHERE LTRIM(RTRIM(C.NUMCEDULA)) NOT IN " & _
                vbNewLine & " (SELECT LTRIM(RTRIM(NUMCEDULA)) FROM CLIENTES) " & _
                vbNewLine & " AND LTRIM(RTRIM(C.NUMCLIENTE)) NOT IN " & _
                vbNewLine & " (SELECT LTRIM(RTRIM(NUMCLIENTE)) FROM CLIENTES) " & _
                vbNewLine
            ' This is the only step with a Catch. An error here shows a message and falls through
            ' to the closing message, while errors in earlier steps leave the handler.
            Try

                cmd = New SqlCommand(SQU, conn)
                ' CommandTimeout is in seconds, so 300000 allows more than 83 hours.
                cmd.CommandTimeout = 300000
                dr = cmd.ExecuteReader

                Dim O9 As SentClientes.Clientes = New SentClientes.Clientes
                Dim FECGRA As String
                Dim LIMCREDITO As String
                Dim PORCENTAJE As String
                Dim CODZONA As String
                Dim CODCOBRADOR As String
                Dim CODVENDEDOR As String
                Dim NUMZONA As String
                Dim NUMCOBRADOR As String
                Dim NUMVENDEDOR As String
                Dim RUC As String


                'comenzamos a llenar los datos
                While dr.Read

                    ' Converting these values to String uses the current culture's decimal
                    ' separator. The Replace at the insert turns "1500,5" into "1500.5".
                    LIMCREDITO = dr("LIMCREDITO")
                    PORCENTAJE = dr("PORCENTAJE")

                    'obtenemos el valor de la zona en la base local
                    NUMZONA = sentFuncion.Descripcion_Tabla_VENTAS("NUMZONA", "ZONA", "CODZONA", dr.Item("CODZONA"), Principal.EmpCodigo)
                    ' Central zone codes are not copied into the local base. The central code is
                    ' first turned into its zone number, and the local code is then looked up by
                    ' that number. A result of "0" is treated as no match.
                    CODZONA = sentFuncion.Descripcion_Tabla("CODZONA", "ZONA", "NUMZONA", NUMZONA.Trim, Principal.EmpCodigo)
                    If CODZONA = "0" Then
                        'hay un error en de la numeracion de la zona en la base de datos por lo tanto nos remitimos a la descripcion
                        NUMZONA = sentFuncion.Descripcion_Tabla_VENTAS("DESZONA", "ZONA", "CODZONA", dr.Item("CODZONA"), Principal.EmpCodigo)
                        ' If the lookup by description also returns "0", the customer is still
                        ' inserted with zone "0".
                        CODZONA = sentFuncion.Descripcion_Tabla("CODZONA", "ZONA", "DESZONA", NUMZONA.Trim, Principal.EmpCodigo)
                    End If

                    'obtenemos el valor del cobrador en la base local
                    NUMCOBRADOR = sentFuncion.Descripcion_Tabla_VENTAS("NUMCOBRADOR", "COBRADOR", "CODCOBRADOR", dr.Item("CODCOBRADOR"), Principal.EmpCodigo)
                    ' Same number-then-description lookup as the zone, here for the collector. "0"
                    ' again means no match.
                    CODCOBRADOR = sentFuncion.Descripcion_Tabla("CODCOBRADOR", "COBRADOR", "NUMCOBRADOR", NUMCOBRADOR.Trim, Principal.EmpCodigo)
                    If CODCOBRADOR = "0" Then
                        'hay un error en la numeracion del cobrador en la base de datos por lo tanto nos remitimos a la descripcion
                        NUMCOBRADOR = sentFuncion.Descripcion_Tabla_VENTAS("DESCOBRADOR", "COBRADOR", "CODCOBRADOR", dr.Item("CODCOBRADOR"), Principal.EmpCodigo)
                        CODCOBRADOR = sentFuncion.Descripcion_Tabla("CODCOBRADOR", "COBRADOR", "DESCOBRADOR", NUMCOBRADOR.Trim, Principal.EmpCodigo)
                    End If
                    'obtenemos el valor del vendedor en la base local
                    NUMVENDEDOR = sentFuncion.Descripcion_Tabla_VENTAS("NUMVENDEDOR", "VENDEDOR", "CODVENDEDOR", dr.Item("CODVENDEDOR"), Principal.EmpCodigo)
                    ' Same lookup for the salesperson. This runs after the salesperson step above,
                    ' so salespeople copied in this run can be matched.
                    CODVENDEDOR = sentFuncion.Descripcion_Tabla("CODVENDEDOR", "VENDEDOR", "NUMVENDEDOR", NUMVENDEDOR.Trim, Principal.EmpCodigo)
                    If CODVENDEDOR = "0" Then
                        'hay un error en la numeracion del  vendedor en la base de datos por lo tanto nos remitimos a la descripcion
                        NUMVENDEDOR = sentFuncion.Descripcion_Tabla_VENTAS("DESVENDEDOR", "VENDEDOR", "CODVENDEDOR", dr.Item("CODVENDEDOR"), Principal.EmpCodigo)
                        CODVENDEDOR = sentFuncion.Descripcion_Tabla("CODVENDEDOR", "VENDEDOR", "DESVENDEDOR", NUMVENDEDOR.Trim, Principal.EmpCodigo)
                    End If

                    ' GUION is the second-to-last character of the trimmed RUC. A RUC keeps its
                    ' value only if it ends in a dash and one digit: "1234567-8" has length 9, and
                    ' position 8 is "-". Inner spaces break the test because GUION is taken before
                    ' the spaces are removed. For example, "1234567 - 8" gives a blank, so it gets
                    ' the fixed RUC below.
                    If dr.Item("GUION") <> "-" Then
                        ' Used whenever the RUC does not end in dash plus digit, including an
                        ' empty RUC.
                        RUC = "44444401-7"
                    Else
                        RUC = dr.Item("RUC")
                    End If


                    If O9.Insertar( _
                        dr.Item("NUMCLIENTE"), _
                        dr.Item("NOMBRE"), _
                        dr.Item("APELLIDO"), _
                        Principal.UsuCodigo, _
                        Principal.EmpCodigo, _
                        dr.Item("CODPLANCUENTA"), _
                        CODZONA, _
                        CODCOBRADOR, _
                        CODVENDEDOR, _
                        dr.Item("CODTIPOCLIENTE"), _
                        dr.Item("NUMCEDULA"), _
                        RUC, _
                        dr.Item("DIRECCION"), _
                        dr.Item("TELEFONO"), _
                        dr.Item("CELULAR"), _
                        dr.Item("FAX"), _
                        dr.Item("EMAIL"), _
                        dr.Item("WEB"), _
                        LIMCREDITO.Replace(",", "."), _
                        dr.Item("FECHAINGRESO"), _
                        PORCENTAJE.Replace(",", "."), _
                        dr.Item("OBSERVACION"), _
                        0, _
                        "") > 0 Then
                        ' Only a customer insert sets this flag.
                        Actualizado = True
                    Else
                        Mensaje("No se completo la actualización de clientes, reintente")

                        Exit Sub
                    End If
                End While

                dr.Close()

            Catch ex As Exception
                Mensaje("Ha ocurrido un error al tratar de actualizar los datos!!")
            Finally


            End Try

            SQU = ""

            SQU = "  select C.CODCLIENTE AS CODCLIENTE, " & _
                vbNewLine & " C.NUMCLIENTE AS NUMCLIENTE, " & _
                vbNewLine & " C.NOMBRE AS NOMBRE, " & _
                vbNewLine & " C.APELLIDO AS APELLIDO, " & _
                vbNewLine & " C.CODUSUARIO AS CODUSUARIO, " & _
                vbNewLine & " C.CODEMPRESA AS CODEMPRESA, " & _
                vbNewLine & " ISNULL(C.CODPLANCUENTA, 0) AS CODPLANCUENTA,   " & _
                vbNewLine & " Z.NUMZONA AS NUMZONA, " & _
                vbNewLine & " CO.NUMCOBRADOR AS NUMCOBRADOR, " & _
                vbNewLine & " V.NUMVENDEDOR AS NUMVENDEDOR,   " & _
                vbNewLine & " 1 AS CODTIPOCLIENTE,  " & _
                vbNewLine & " C.NUMCEDULA AS NUMCEDULA, " & _
                vbNewLine & " REPLACE(C.RUC,' ','') AS RUC, " & _
                vbNewLine & " C.DIRECCION DIRECCION,  " & _
                vbNewLine & " C.TELEFONO AS TELEFONO, " & _
                vbNewLine & " C.CELULAR AS CELULAR,  " & _
                vbNewLine & " C.FAX AS FAX, " & _
                vbNewLine & " C.EMAIL AS EMAIL,  " & _
                vbNewLine & " C.WEB AS WEB, " & _
                vbNewLine & " C.LIMCREDITO AS LIMCREDITO, " & _
                vbNewLine & " C.FECHAINGRESO AS FECHAINGRESO, " & _
                vbNewLine & " C.FECGRA AS FECGRA, " & _
                vbNewLine & " C.PORCENTAJE AS PORCENTAJE, " & _
                vbNewLine & " C.OBSERVACION AS OBSERVACION " & _
                vbNewLine & " ,LTRIM(rTRIM(SUBSTRING(RTRIM(LTRIM(C.RUC)),LEN(RTRIM(LTRIM(C.RUC)))-1,1))) AS GUION " & _
                vbNewLine & " FROM SHOPPING.dbo.CLIENTES C " & _
                vbNewLine & " INNER JOIN SHOPPING.dbo.VENDEDOR V ON C.CODVENDEDOR = V.CODVENDEDOR " & _
                vbNewLine & " INNER JOIN SHOPPING.dbo.ZONA Z ON C.CODZONA = Z.CODZONA             " & _
                vbNewLine & " INNER JOIN SHOPPING.dbo.COBRADOR CO ON C.CODCOBRADOR = CO.CODCOBRADOR " & _
                vbNewLine & " INNER JOIN SHOPPING.dbo.TIPOCLIENTE T ON C.CODTIPOCLIENTE = T.CODTIPOCLIENTE   " & _
                vbNewLine & " WHERE LTRIM(RTRIM(C.NUMCEDULA))    IN " & _
                vbNewLine & " (SELECT LTRIM(RTRIM(NUMCEDULA)) FROM CLIENTES)  " & _
                vbNewLine & " AND LTRIM(RTRIM(C.NUMCLIENTE))   IN " & _
                vbNewLine & " (SELECT LTRIM(RTRIM(NUMCLIENTE)) FROM CLIENTES) " & _
                vbNewLine

            ' The closing message reflects customers alone. A run that adds only users or zones
            ' still reports that there was nothing to update.
            If Actualizado = True Then
                Mensaje("Se actualizaron correctamente los datos")
            Else
                Mensaje("No existen registros para actualizar")
            End If
        Else


        End If

        ' Reached on both the Yes and No answers. An Exit Sub above skips it.
        fmsg.Dispose()

    End Sub

    Private Sub TxtConta1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtConta1.TextChanged

    End Sub

    Private Sub TextBox7_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox7.TextChanged

    End Sub

    Private Sub TextBox8_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox8.TextChanged

    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged

    End Sub

    ''' <summary>
    ''' The arrow keys move between fields: Down goes to TextBox3 and Up goes to the date control
    ''' TextBox8.
    ''' </summary>
    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        If e.KeyCode = Keys.Down Then
            TextBox3.Focus()
        End If

        If e.KeyCode = Keys.Up Then
            TextBox8.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Enter moves on, "*" opens the branch search, and the NUL character is swallowed.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress

        Select Case Asc(e.KeyChar)
            Case 13
                TextBox3.Focus()

            ' Character 42 is "*".
            Case Is = 42
                Dim ds As New DataSet

                buscar_tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL")
                ' The old binding must be removed first. Adding a second Text binding to the same
                ' control throws.
                Me.TextBox2.DataBindings.Clear()
                ds.Dispose()
                ds.Clear()

                ' Val returns 0 when campo_clave_tablas is empty or not numeric.
                ds = sentFuncion.DsRecorrerTabla("NUMSUCURSAL", "SUCURSAL", "CODSUCURSAL", Val(campo_clave_tablas), Principal.EmpCodigo)
                ' TextBox2 is bound to the NUMCODIGO column of the first table in the returned
                ' DataSet.
                Me.TextBox2.DataBindings.Add(New Binding("Text", ds, "Table.NUMCODIGO"))
                TextBox2.Text = TextBox2.Text.Trim
                ' Marking the key handled keeps the "*" itself out of the box.
                e.Handled = True
            Case Is = 0
                e.Handled = True
        End Select
    End Sub


    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub

    ''' <summary>
    ''' Checks the typed branch number against SUCURSAL for the current company. It then stores the
    ''' branch code in Tag and shows the description in Label14.
    ''' </summary>
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Dim codigo As Long
        Dim campo As String
        Dim valor As Long

        ' An empty box skips the lookup and leaves Tag and Label14 as they were.
        If TextBox2.Text.Length = 0 Then
        Else
            ' Uppercasing first means the lookup and the shown text use the same form of the
            ' number.
            TextBox2.Text = TextBox2.Text.ToUpper

            codigo = sentFuncion.Validar_Tabla("CODSUCURSAL", "SUCURSAL", "NUMSUCURSAL", TextBox2.Text, Principal.EmpCodigo)

            ' Tag gets 0 when the number is not found, and code reading Tag sees that 0.
            TextBox2.Tag = codigo
            If codigo = 0 Then
                Mensaje("Codigo no existe...Verifique!!!")
                ' Focus goes back to the box. Label14 keeps whatever description it showed before.
                TextBox2.Focus()
            Else
                Dim des As String
                des = sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "NUMSUCURSAL", TextBox2.Text, Principal.EmpCodigo)
                Label14.Text = des
            End If

        End If

    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged

    End Sub


End Class
