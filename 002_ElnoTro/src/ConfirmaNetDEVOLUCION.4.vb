Imports System.Data.SqlClient
Imports BD
Imports SentProveedor

Partial Public Class ConfirmaNetDEVOLUCION
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Arrow keys move between the branch fields: Down goes to TextBox1 and Up goes back to
    ''' TextBox2.
    ''' </summary>
    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TextBox3.KeyDown
        If e.KeyCode = Keys.Down Then
            TextBox1.Focus()
        End If
        If e.KeyCode = Keys.Up Then
            TextBox2.Focus()
        End If
    End Sub

    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim c As Short
        c = Asc(e.KeyChar)
        ' Enter (13) moves on to TextBox1 without running the lookup.
        If c = 13 Then
            TextBox1.Focus()
        End If

        ' The asterisk (42) opens the branch lookup and does not type a "*" into the box.
        If c = 42 Then
            Dim m_ds As Data.DataSet
            m_ds = New Data.DataSet
            buscar_tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL")
            ' Any earlier binding is cleared first, because adding a second binding to the same
            ' "Text" property throws an error.
            TextBox3.DataBindings.Clear()
            m_ds.Dispose()
            m_ds.Clear()
            ' The record is read by the key in campo_clave_tablas, so buscar_tabla must run first.
            m_ds = sentFuncion.DsRecorrerTabla("NUMSUCURSAL", "SUCURSAL", "CODSUCURSAL", Val(campo_clave_tablas), Principal.EmpCodigo)
            TextBox3.DataBindings.Add(New System.Windows.Forms.Binding("Text", m_ds, "Table.NUMCODIGO"))
            TextBox3.Text = TextBox3.Text.Trim()
            e.Handled = True
        End If

        ' A null character is swallowed so it never reaches the text.
        If c = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        If TextBox3.Text.Length = 0 Then
            Exit Sub
        End If
        ' The code is upper-cased before the lookup, so the value checked is the same one left in
        ' the box.
        TextBox3.Text = TextBox3.Text.ToUpper()

        Dim lint_rc As Long


        lint_rc = sentFuncion.Validar_Tabla("CODSUCURSAL", "SUCURSAL", "NUMSUCURSAL", TextBox3.Text, Principal.EmpCodigo)
        ' Tag keeps the CODSUCURSAL that was found, or 0 when the branch code does not exist.
        TextBox3.Tag = lint_rc

        If lint_rc = 0 Then
            Mensaje("Codigo no existe...Verifique!!!")
            TextBox3.Focus()
        Else
            Dim cad_des As String
            cad_des = sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "NUMSUCURSAL", TextBox3.Text, Principal.EmpCodigo)
            Label13.Text = cad_des
        End If

    End Sub

    Private Sub TextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox4.TextChanged

    End Sub

    Private Sub TxtConta2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtConta2.TextChanged

    End Sub

    Private Sub TextBox5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox5.TextChanged

    End Sub



    Private Sub cmdClientes_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClientes.Click
        Dim myCommand As SqlCommand
        Dim con As SqlConnection
        Dim dA As SqlDataAdapter
        Dim objABD As ABD
        Dim query As String
        Dim votro As Boolean
        Dim m_dr As SqlDataReader
        Dim SentProveedor As Proveedor
        Dim numciudad, codzona As String
        Dim RUC As String

        Dim msgmensaje As New frmMensaje
        msgmensaje.lblMensaje.Text = "Desea actualizar la lista de Proveedores?"
        msgmensaje.ShowDialog()
        votro = False
        If msgmensaje.DialogResult = DialogResult.Yes Then

            ' Crear e inicia el objeto Connection.
            con = New SqlConnection()

            'Conexion a la BD
            objABD = New ABD
            dA = New SqlDataAdapter
            myCommand = New SqlCommand
            con = objABD.Abrir()

            Me.Cursor = Cursors.WaitCursor

            ' All three branches give the same message and differ only in which empty date gets
            ' the focus.
            If TextBox7.FechaCadena = "" And TextBox8.FechaCadena = "" Then
                Me.Cursor = Cursors.Default
                MsgBox("Debe ingresar el rango de fecha que desea realizar la operacion, favor ingresar, gracias", MsgBoxStyle.Exclamation, Nothing)
                TextBox7.Focus()
                Exit Sub

            ElseIf TextBox7.FechaCadena = "" Then
                Me.Cursor = Cursors.Default
                MsgBox("Debe ingresar el rango de fecha que desea realizar la operacion, favor ingresar, gracias", MsgBoxStyle.Exclamation, Nothing)
                TextBox7.Focus()
                Exit Sub

            ElseIf TextBox8.FechaCadena = "" Then
                Me.Cursor = Cursors.Default
                MsgBox("Debe ingresar el rango de fecha que desea realizar la operacion, favor ingresar, gracias", MsgBoxStyle.Exclamation, Nothing)
                TextBox8.Focus()
                Exit Sub
            End If

            query = ""
            ' Customers are grouped by NUMCEDULA, so each cedula gives one supplier. Cedulas
            ' already in PROVEEDOR are left out, which lets the button run again without adding
            ' duplicates.
            query = "select MAX(d.CODUSUARIO) as CODUSUARIO , " & ControlChars.NewLine & _
                "  MAx(D.CODEMPRESA) AS CODEMPRESA,  " & ControlChars.NewLine & _
                "  max(C.CODZONA) AS CODZONA, " & ControlChars.NewLine & _
                "  max(4) AS CODPLANCUENTA,  " & ControlChars.NewLine & _
                "  max(RTRIM(LTRIM(C.NUMCLIENTE))) + ' '+ 'NC' AS  NUMPROVEEDOR, " & ControlChars.NewLine & _
                "  max(RTRIM(LTRIM(C.NOMBRE))) AS NOMBRE, " & ControlChars.NewLine & _
                " max(RTRIM(LTRIM(C.APELLIDO))) AS APELLIDO, " & ControlChars.NewLine & _
                " max(RTRIM(LTRIM(C.NUMCEDULA))) AS NUMCEDULA, " & ControlChars.NewLine & _
                " REPLACE(ltrim(rtrim(max(C.RUC))),' ','') AS RUC, " & ControlChars.NewLine & _
                " max(RTRIM(LTRIM(C.DIRECCION))) AS DIRECCION, " & ControlChars.NewLine & _
                " max(RTRIM(LTRIM(C.TELEFONO))) AS TELEFONO, " & ControlChars.NewLine & _
                " max(RTRIM(LTRIM(C.CELULAR))) AS CELULAR, " & ControlChars.NewLine & _
                " max(RTRIM(LTRIM(C.FAX))) AS FAX , " & ControlChars.NewLine & _
                " max(RTRIM(LTRIM(C.EMAIL))) AS EMAIL, " & ControlChars.NewLine & _
                " max(RTRIM(LTRIM(C.WEB))) AS WEB, " & ControlChars.NewLine & _
                " max(RTRIM(LTRIM(C.OBSERVACION))) AS OBSERVACION, " & ControlChars.NewLine & _
                " max(0) AS EXENTO, " & ControlChars.NewLine & _
                " max(0) AS DIASVENCIMIENTO, " & ControlChars.NewLine & _
                " max(D.CODSUCURSAL) AS CODSUCURSAL " & ControlChars.NewLine & _
                " ,LTRIM(rTRIM(SUBSTRING(RTRIM(LTRIM(max(C.RUC))),LEN(RTRIM(LTRIM(max(C.RUC))))-1,1))) AS GUION " & ControlChars.NewLine & _
                " from shopping.dbo.DEVOLUCION d " & ControlChars.NewLine & _
                " inner join SHOPPING.DBO.CLIENTES   C ON D.CODCLIENTE = C.CODCLIENTE " & ControlChars.NewLine & _
                " WHERE D.CODEMPRESA = " & Principal.EmpCodigo & "  AND  D.FECHADEVOLUCION BETWEEN cast(@FECHAINI as datetime) AND  cast(@FECHAFIN as  datetime) " & ControlChars.NewLine & _
                " AND RTRIM(LTRIM(C.NUMCEDULA)) NOT IN (SELECT RTRIM(LTRIM(NUMCEDULA)) FROM PROVEEDOR) " & ControlChars.NewLine & _
                "  group by NUMCEDULA " & ControlChars.NewLine

            Try


                myCommand = New SqlCommand(query, con)
                ' The dates go in as text and SQL Server casts them to datetime, so how they are
                ' read depends on the server's date format settings.
                myCommand.Parameters.AddWithValue("@FECHAINI", TextBox7.Text)
                myCommand.Parameters.AddWithValue("@FECHAFIN", TextBox8.Text)
                myCommand.CommandTimeout = 300000
                m_dr = myCommand.ExecuteReader()


                SentProveedor = New Proveedor

                Do While m_dr.Read

                    ' The sales zone code is turned into its NUMZONA and matched to the local
                    ' CODZONA. If no zone matches ("0"), the match is tried again by DESZONA.
                    numciudad = sentFuncion.Descripcion_Tabla_VENTAS("NUMZONA", "ZONA", "CODZONA", m_dr("CODZONA"), Principal.EmpCodigo)
                    codzona = sentFuncion.Descripcion_Tabla("CODZONA", "ZONA", "NUMZONA", numciudad.Trim(), Principal.EmpCodigo)

                    If codzona = "0" Then
                        numciudad = sentFuncion.Descripcion_Tabla_VENTAS("DESZONA", "ZONA", "CODZONA", m_dr("CODZONA"), Principal.EmpCodigo)
                        codzona = sentFuncion.Descripcion_Tabla("CODZONA", "ZONA", "DESZONA", numciudad.Trim(), Principal.EmpCodigo)
                    End If

                    ' The RUC is kept only when it ends in a dash and one check digit; otherwise
                    ' it is saved empty.
                    If Not m_dr("GUION") = "-" Then
                        RUC = ""
                    Else
                        RUC = m_dr("RUC")
                    End If



                    ' The loop stops at the first failed insert, and suppliers already inserted in
                    ' this run are not undone here.
                    If SentProveedor.Insertar(0, Principal.UsuCodigo, Principal.EmpCodigo, m_dr("NUMPROVEEDOR"), m_dr("APELLIDO"), m_dr("NOMBRE"), _
                                                m_dr("NUMCEDULA"), RUC, m_dr("DIRECCION"), m_dr("TELEFONO"), m_dr("CELULAR"), _
                                                m_dr("FAX"), m_dr("EMAIL"), m_dr("WEB"), m_dr("OBSERVACION"), _
                                                codzona, m_dr("CODPLANCUENTA")) > 0 Then
                        votro = True

                    Else

                        Me.Cursor = Cursors.Default
                        Mensaje("No se completo la actualización de proveedores, reintente")
                        Exit Sub


                    End If


                Loop

                m_dr.Close()

                Me.Cursor = Cursors.Default

                ' votro stays False when the query returned no customers, which means everyone is
                ' already a supplier.
                If votro = False Then
                    Mensaje("Los datos ya han sido actualizados")
                Else
                    Mensaje("Se actualizaron correctamente los datos")
                End If


            Catch ex As Exception
                Mensaje("Ha ocurrido un error al tratar de actualizar los datos!!")
            Finally

            End Try


        End If

        msgmensaje.Dispose()

    End Sub

    Private Sub cmdRevertir_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdRevertir.Click
        Dim obj_comprobanteventa As SentLibroCompra.LibroCompra = New SentLibroCompra.LibroCompra
        Dim lint_rc As Long
        Dim NUMCLIENTE As String = ""

        Dim msgmensaje As New frmMensaje
        msgmensaje.lblMensaje.Text = "Desea revertir las devoluciones de las tiendas?"
        msgmensaje.ShowDialog()
        If msgmensaje.DialogResult = DialogResult.Yes Then

            Me.Cursor = Cursors.WaitCursor


            Try

                lint_rc = sentFuncion.Validar_Tabla("CODSUCURSAL", "SUCURSAL", "NUMSUCURSAL", TextBox3.Text, Principal.EmpCodigo)

                ' With both dates the range runs between them. With only one date the filter
                ' covers that single day.
                If Not TextBox7.Text.Length = 0 And Not TextBox8.Text.Length = 0 Then

                    ' Each fragment starts with AND, and quotes are doubled before the text is
                    ' joined in.
                    NUMCLIENTE = NUMCLIENTE & "AND C.FECCOMPROBANTE BETWEEN '" & TextBox7.Text.Replace("'", "''") & "' AND  '" & TextBox8.Text.Replace("'", "''") & "' "

                End If
                If Not TextBox7.Text.Length = 0 And TextBox8.Text.Length = 0 Then

                    NUMCLIENTE = NUMCLIENTE & "AND C.FECCOMPROBANTE BETWEEN '" & TextBox7.Text.Replace("'", "''") & "' AND  '" & TextBox7.Text.Replace("'", "''") & "' "

                End If
                If TextBox7.Text.Length = 0 And Not TextBox8.Text.Length = 0 Then

                    NUMCLIENTE = NUMCLIENTE & "AND C.FECCOMPROBANTE BETWEEN '" & TextBox8.Text.Replace("'", "''") & "' AND  '" & TextBox8.Text.Replace("'", "''") & "' "

                End If

                ' Branch numbers are compared as text, so "10" sorts before "9". With only one box
                ' filled the range is open on the other side.
                If Not TextBox2.Text.Length = 0 And Not TextBox3.Text.Length = 0 Then

                    NUMCLIENTE = NUMCLIENTE & "AND S.NUMSUCURSAL >= '" & TextBox2.Text.Replace("'", "''") & "' AND S.NUMSUCURSAL <= '" & TextBox3.Text.Replace("'", "''") & "' "

                End If
                If Not TextBox2.Text.Length = 0 And TextBox3.Text.Length = 0 Then

                    NUMCLIENTE = NUMCLIENTE & "AND S.NUMSUCURSAL >= '" & TextBox2.Text.Replace("'", "''") & "'"

                End If
                If TextBox2.Text.Length = 0 And Not TextBox3.Text.Length = 0 Then

                    NUMCLIENTE = NUMCLIENTE & "AND S.NUMSUCURSAL <= '" & TextBox3.Text.Replace("'", "''") & "' "

                End If

                ' When all four boxes are empty, the filter string passed here stays empty.
                obj_comprobanteventa.REVERTIRIMPORT(NUMCLIENTE)

                Me.Cursor = Cursors.Default

                MsgBox("Registros eliminados correctamente", 0 + 48, Nothing)


            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OKOnly, Nothing)


            End Try
        Else


        End If
    End Sub
End Class
