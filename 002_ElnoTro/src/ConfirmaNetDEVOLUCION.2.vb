Option Strict Off
Option Explicit On
Imports System.Xml
Imports System.IO
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Partial Public Class ConfirmaNetDEVOLUCION
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Reads the window state and picker colors from OndaNet.xml beside the executing assembly. A
	''' missing file or a missing configuration/Usuario element throws before anything is applied.
	''' </summary>
	Public Sub Configuraciones()
		Dim L_Xdocument As System.Xml.XmlDocument
		Dim L_XNodo As System.Xml.XmlNode
		Dim Fichero As System.IO.FileInfo
		Dim RutaNombreFic As String
		Dim NombreDirectorio As String

		Dim configuracion As System.Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
		RutaNombreFic = configuracion.Location
		NombreDirectorio = RutaNombreFic
		NombreDirectorio = System.IO.Path.GetDirectoryName(RutaNombreFic)
		Fichero = New System.IO.FileInfo(NombreDirectorio & "\OndaNet.xml")
		L_Xdocument = New System.Xml.XmlDocument
		L_Xdocument.Load(Fichero.FullName)
		For	Each L_XNodo In L_Xdocument("configuration")("Usuario")

			' The Name check skips comment and text nodes, which have no attributes. Every "add"
			' element must carry a key attribute, or GetNamedItem returns Nothing and the read
			' throws.
			If L_XNodo.Name = "add" Then
				If L_XNodo.Attributes.GetNamedItem("key").Value =  "Confirma" Then
					If L_XNodo.Attributes.GetNamedItem("value").Value  =  "1" Then
            ' "1" means maximized (2); any other value, including an empty one, gives a normal
            ' window (0).
            Me.WindowState = 2
					Else
            Me.WindowState = 0
					End If
				End If


        If L_XNodo.Attributes.GetNamedItem("key").Value = "ConfirmaColor1" Then
            ' Color.FromName does not throw on an unknown name; it returns a color whose
            ' components are all zero.
            TopLeftColor.Color = System.Drawing.Color.FromName(L_XNodo.Attributes.GetNamedItem("value").Value.ToString)
        End If
        If L_XNodo.Attributes.GetNamedItem("key").Value = "ConfirmaColor2" Then
            BottomRightColor.Color = System.Drawing.Color.FromName(L_XNodo.Attributes.GetNamedItem("value").Value.ToString)
        End If
      End If

		Next
	End Sub
	''' <summary>
	''' Rewrites only the keys already in the file; nothing is added, so a missing key stays
	''' missing. WindowState 2 is Maximized, so a minimized window is stored as "0" like a normal
	''' one.
	''' </summary>
	Private Sub Confirma_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		Dim L_Xdocument As System.Xml.XmlDocument
		Dim L_XNodo As System.Xml.XmlNode
		Dim Fichero As System.IO.FileInfo
		Dim RutaNombreFic As String
		Dim NombreDirectorio As String

		Dim configuracion As System.Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
		RutaNombreFic = configuracion.Location
		NombreDirectorio = RutaNombreFic
		NombreDirectorio = System.IO.Path.GetDirectoryName(RutaNombreFic)
		Fichero = New System.IO.FileInfo(NombreDirectorio & "\OndaNet.xml")
		L_Xdocument = New System.Xml.XmlDocument
		L_Xdocument.Load(Fichero.FullName)
		For	Each L_XNodo In L_Xdocument("configuration")("Usuario")
      If L_XNodo.Name = "add" Then
        If L_XNodo.Attributes.GetNamedItem("key").Value = "Confirma" Then
          If Me.WindowState = 2 Then
            L_XNodo.Attributes.GetNamedItem("value").Value = "1"
          Else
            L_XNodo.Attributes.GetNamedItem("value").Value = "0"
          End If
        End If
        If L_XNodo.Attributes.GetNamedItem("key").Value = "ConfirmaColor1" Then
          ' Writes whatever color1 and color2 hold at closing time; the pickers' current colors
          ' are not read here.
          L_XNodo.Attributes.GetNamedItem("value").Value = color1
        End If
        If L_XNodo.Attributes.GetNamedItem("key").Value = "ConfirmaColor2" Then
          L_XNodo.Attributes.GetNamedItem("value").Value = color2
        End If
      End If

		Next
		' Overwrites OndaNet.xml next to the executing assembly, so the folder must be writable or
		' closing throws.
		L_Xdocument.Save(Fichero.FullName)
	End Sub
  ''' <summary>
  ''' The popup shows itself and hides on its own, so the message needs no acknowledgement and does
  ''' not block input.
  ''' </summary>
  Public Sub Mensaje(ByVal mensaje_a_desplegar As String)
    WinPopup1.WinPopupAutoShow = True
    WinPopup1.WinPopupTitulo = "OndaNet"
    WinPopup1.WinPopupMensaje = mensaje_a_desplegar
    WinPopup1.WinPopupGosthSpeed = 25
    WinPopup1.WinPopupGosth = True
    WinPopup1.WinPopupAutoHide = True
  End Sub

  Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim hora1 As String
    hora1 = Now
  End Sub

  ''' <summary>
  ''' Down arrow (40) and Up arrow (38) move focus through the fields in a fixed order, independent
  ''' of the tab order.
  ''' </summary>
  Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
    If e.KeyCode = 40 Then
      TxtConta1.Focus()
    End If
    If e.KeyCode = 38 Then
      TextBox8.Focus()
    End If
  End Sub
  Private Sub TextBox7_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox7.KeyDown
    If e.KeyCode = 40 Then
      TextBox8.Focus()
    End If
    If e.KeyCode = 38 Then
      TextBox5.Focus()
    End If
  End Sub
  Private Sub TextBox8_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox8.KeyDown
    If e.KeyCode = 40 Then
      TextBox2.Focus()
    End If
    If e.KeyCode = 38 Then
      TextBox7.Focus()
    End If
  End Sub
  Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
    Dim KeyAscii As Short = Asc(e.KeyChar)
    ' Enter (13) moves to the next field; asterisk (42) opens the cost center search.
    If KeyAscii = 13 Then
      TxtConta1.Focus()
    End If
    If KeyAscii = 42 Then
      Dim dsFACTURA As New DataSet
      buscar_tabla("CENTROCOSTO", "DESCENTRO", "CODCENTRO", "NUMCENTRO")
      ' Existing bindings are cleared first because binding Text a second time throws.
      TextBox1.DataBindings.Clear()
      dsFACTURA.Dispose()
      dsFACTURA.Clear()
      ' If the search was cancelled, campo_clave_tablas keeps its last value; Val of an empty or
      ' unset value gives 0.
      dsFACTURA = sentFuncion.DsRecorrerTabla("NUMCENTRO", "CENTROCOSTO", "CODCENTRO", Val(campo_clave_tablas), EmpCodigo)
      TextBox1.DataBindings.Add(New System.Windows.Forms.Binding("Text", dsFACTURA, "Table.NUMCODIGO"))
      TextBox1.Text = TextBox1.Text.Trim
      e.Handled = True
    End If
    If KeyAscii = 0 Then
      e.Handled = True
    End If
  End Sub
  ''' <summary>
  ''' An empty code leaves CenCosto and the label untouched.
  ''' </summary>
  Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
    Dim temp_CodRegimen As Long, temp_desregimen As String
    If TextBox1.Text.Length = 0 Then Exit Sub
    ' The code is uppercased before the lookup so it matches regardless of how it was typed.
    TextBox1.Text = TextBox1.Text.ToUpper
    temp_CodRegimen = sentFuncion.Validar_Tabla("CODCENTRO", "CENTROCOSTO", "NUMCENTRO", TextBox1.Text, EmpCodigo)
    TextBox1.Tag = temp_CodRegimen
    ' CenCosto is assigned before the zero check, so an unknown code resets it to 0.
    CenCosto = (temp_CodRegimen)
    If temp_CodRegimen = 0 Then
      Mensaje("Codigo no existe...Verifique!!!")
      TextBox1.Focus()
      Exit Sub
    End If
    temp_desregimen = sentFuncion.Descripcion_Tabla("DESCENTRO", "CENTROCOSTO", "NUMCENTRO", TextBox1.Text, EmpCodigo)
    Label8.Text = temp_desregimen
  End Sub
  ''' <summary>
  ''' Limpiar must run before the default accounts below are filled in, or it would blank them.
  ''' Configuraciones runs after styling, so the saved window state is applied last.
  ''' </summary>
  Private Sub Confirma_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Texto()
    Limpiar()
    AsignarEventos(Me)
    Configuraciones()
    RadioButton1.Checked = True
    CheckBox1.Checked = True

    Me.Text = "Proceso de Exportacion/Importacion Notas de Creditos "
    TxtConta1.Text = sentFuncion.Descripcion_Tabla("MAX(NUMPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "30205", EmpCodigo)
    TxtConta1.Tag = sentFuncion.Descripcion_Tabla("MAX(CODPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "30205", EmpCodigo)
    Label9.Text = sentFuncion.Descripcion_Tabla("MAX(DESPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "30205", EmpCodigo)
    ' The fifth argument is spliced into the lookup condition, so Cuenta is set only when the
    ' account is postable (asentable = 1), while the text, code and description are set
    ' regardless.
    TxtConta1.Cuenta = sentFuncion.Validar_Tabla("(NUMPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "30205", EmpCodigo & "  and asentable = 1")
    TxtConta1.SetText(TxtConta1.Text)
    TxtConta2.Text = sentFuncion.Descripcion_Tabla("MAX(NUMPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "1010101", EmpCodigo)
    TxtConta2.Tag = sentFuncion.Descripcion_Tabla("MAX(CODPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "1010101", EmpCodigo)
    Label10.Text = sentFuncion.Descripcion_Tabla("MAX(DESPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "1010101", EmpCodigo)
    TxtConta2.Cuenta = sentFuncion.Validar_Tabla("(NUMPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "1010101", EmpCodigo & "  and asentable = 1")
    TxtConta2.SetText(TxtConta2.Text)

  End Sub

    Private Sub Texto()
        Label1.Text = "Centro de Costo"
        Label3.Text = "Tipo de Iva"
        Label4.Text = "Cuenta Debe"
        Label5.Text = "Comentario D"
        Label6.Text = "Cuenta Haber"
        Label7.Text = "Comentario H"
        CheckBox1.Text = "No Generar"
    End Sub
	Sub Limpiar()
        TextBox1.Text = ""
        TextBox7.Text = ""
        TextBox8.Text = ""
        TextBox4.Text = ""
        TextBox5.Text = ""
        TxtConta1.Text = ""
        TxtConta2.Text = ""
        Label8.Text = ""
        Label9.Text = ""
        Label10.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        Label14.Text = ""
        Label13.Text = ""
        CheckBox1.Checked = True
    End Sub
	''' <summary>
	''' Walks only the form's direct children, so controls inside a container get neither the Esc
	''' handler nor the styling. Types are matched by exact class name, so subclasses are not
	''' styled.
	''' </summary>
	Private Sub AsignarEventos(ByVal elControl As System.Windows.Forms.Control)
		Dim objNewControl As System.Windows.Forms.Control
		Dim Fuente As Single
		Dim Fuente1 As Single
		Dim Fuente2 As Single
		Dim Fuente3 As Single
		Dim objFunciones As New Funcion.Funcion
		' Each size is its setting plus 0.25, e.g. TAMANO1 = 8 gives 8.25 points.
		Fuente = TAMANO1 + 0.25
		Fuente1 = TAMANO2 + 0.25
		Fuente2 = TAMANO3 + 0.25
		Fuente3 = TAMANO4 + 0.25
		For Each objNewControl In elControl.Controls
			AddHandler objNewControl.KeyPress, AddressOf Salir

			If (objNewControl.GetType.Name = "TextBox" Or objNewControl.GetType.Name = "RadioButton") Or objNewControl.GetType.Name = "TxtConta" Or objNewControl.GetType.Name = "ComboBox" Then
				objNewControl.Font = New System.Drawing.Font("Microsoft Sans Serif", Fuente, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
				objNewControl.ForeColor = System.Drawing.Color.FromArgb(objFunciones.ColorRed(CONCOLOR1), objFunciones.ColorGreen(CONCOLOR1), objFunciones.ColorBlue(CONCOLOR1))
			End If

			If objNewControl.GetType.Name = "Label" Or objNewControl.GetType.Name = "GroupBox" Then
				objNewControl.Font = New System.Drawing.Font("Microsoft Sans Serif", Fuente1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
				objNewControl.ForeColor = System.Drawing.Color.FromArgb(objFunciones.ColorRed(CONCOLOR2), objFunciones.ColorGreen(CONCOLOR2), objFunciones.ColorBlue(CONCOLOR2))
			End If

			If objNewControl.GetType.Name = "CheckBox" Then
				objNewControl.Font = New System.Drawing.Font("Microsoft Sans Serif", Fuente, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
				objNewControl.ForeColor = System.Drawing.Color.FromArgb(objFunciones.ColorRed(CONCOLOR4), objFunciones.ColorGreen(CONCOLOR4), objFunciones.ColorBlue(CONCOLOR4))
			End If

			If objNewControl.GetType.Name = "Button" Then
				objNewControl.Font = New System.Drawing.Font("Microsoft Sans Serif", Fuente2, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
				objNewControl.ForeColor = System.Drawing.Color.FromArgb(objFunciones.ColorRed(CONCOLOR3), objFunciones.ColorGreen(CONCOLOR3), objFunciones.ColorBlue(CONCOLOR3))
			End If

			' TxtConta also matched the first block, so it gets the text font and color and then
			' the account mask.
			If objNewControl.GetType.Name = "TxtConta" Then
				CType(objNewControl, TxtConta.TxtConta).Mask = FORMATOCUENTA
				objNewControl.Refresh()
			End If
		Next
	End Sub
	''' <summary>
	''' Esc on any direct child ends the process with End, which skips the Closing handler, so the
	''' window state is not saved on that path.
	''' </summary>
	Private Sub Salir(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		Dim KeyAscii As Short = Asc(e.KeyChar)
		If KeyAscii = 27 Then
			End
		End If
	End Sub
  ''' <summary>
  ''' On Cancel, campo_clave_tablas and campo_descripcion_tabla keep their previous values.
  ''' </summary>
  Public Sub buscar_tabla(ByVal nombre_tabla As String, ByVal campo_para_busqueda As String, ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String)
    Dim frmbuscar As New Buscar
    Dim objFuncion As New Funcion.Funcion
    Dim condi As String
    Dim dr As System.Data.SqlClient.SqlDataReader
    Dim ResultadoBusqueda As Parametros
    condi = campo_para_busqueda
    frmbuscar.Text = nombre_tabla
    dr = objFuncion.Buscar(nombre_campo_codigo, nombre_campo_numcodigo, condi, nombre_tabla, EmpCodigo, 1, "")
    frmbuscar.Cargar_Datos(dr)
    frmbuscar.ShowDialog()
    If frmbuscar.DialogResult = Windows.Forms.DialogResult.OK Then
      ResultadoBusqueda = frmbuscar.ResultadoBusqueda
      campo_clave_tablas = ResultadoBusqueda.CodBuscar
      campo_descripcion_tabla = ResultadoBusqueda.DescripcionBuscar
    End If
    frmbuscar.Dispose()
  End Sub
	Public Sub Buscar()
		Dim BuscarCuenta As New BuscarCuenta
		Dim objFuncion As New Funcion.Funcion
		Dim dr As System.Data.SqlClient.SqlDataReader
		Dim ResultadoBusqueda2 As Parametros
		BuscarCuenta.Text = "Buscar cuenta contable"
		dr = objFuncion.BuscarCuenta(EmpCodigo, 1, "CODPLANCUENTA", "NUMPLANCUENTA", "DESPLANCUENTA", "SUBCUENTA", "PLANCUENTAS", "CODEMPRESA")
		BuscarCuenta.Cargar_Datos(dr)
		BuscarCuenta.ShowDialog()
		If BuscarCuenta.DialogResult = Windows.Forms.DialogResult.OK Then
			ResultadoBusqueda2 = BuscarCuenta.ResultadoBusqueda
			' Val followed by the implicit string conversion drops leading zeros, e.g. "0012" is
			' stored as "12".
			temp_cuentaContable = Val(ResultadoBusqueda2.CodBuscarCuenta)
			codigo_Contable = ResultadoBusqueda2.NumBuscarCuenta
		End If
		BuscarCuenta.Dispose()
	End Sub

  Private Sub TxtConta2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtConta2.Validated
    ' Cuenta "0" marks an empty or already rejected account; resetting it to "0" below makes the
    ' next validation skip the lookup.
    If TxtConta2.Cuenta = "0" Then Exit Sub
    Label10.Text = ""
    ' The lookup returns 0 both for an unknown account and for a non-postable one, since the
    ' condition adds asentable = 1.
    TxtConta2.Tag = sentFuncion.Validar_Tabla("CODPLANCUENTA", "PLANCUENTAS", "NUMPLANCUENTA", TxtConta2.Cuenta, EmpCodigo & "  and asentable = 1")
    If TxtConta2.Tag = 0 Then
      Mensaje("La cuenta contable no existe, Verifique!!!")
      TxtConta2.Cuenta = "0"
      TxtConta2.Text = ""
      TxtConta2.Mask = TxtConta2.Mask
      TxtConta2.Focus()
      Exit Sub
    End If
    temp_cuentaContable = TxtConta2.Cuenta
    Label10.Text = sentFuncion.Descripcion_Tabla("DESPLANCUENTA", "PLANCUENTAS", "NUMPLANCUENTA", TxtConta2.Cuenta, EmpCodigo)
    ' CuentaH changes only after a successful lookup; a rejected account leaves its previous
    ' value.
    CuentaH = CLng(TxtConta2.Tag)
  End Sub
  Private Sub TxtConta2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtConta2.KeyPress
    Dim KeyAscii As Short = Asc(e.KeyChar)
    If KeyAscii = 13 Then
      TextBox5.Focus()
    End If
    ' Asterisk opens the account search restricted to postable accounts. SetText only fills the
    ' control; the account is checked when TxtConta2 is validated.
    If KeyAscii = 42 Then
      Dim BuscarCuenta As New BuscarCuenta
      Dim objFuncion As New Funcion.Funcion
      Dim dr As System.Data.SqlClient.SqlDataReader
      Dim ResultadoBusqueda2 As Parametros
      Dim mensaje_de_retorno As String
      BuscarCuenta.Text = "Buscar cuenta contable"
      BuscarCuenta.CargarConoSinAsentables("  and asentable = 1")

      dr = objFuncion.BuscarCuenta(EmpCodigo, 1, "CODPLANCUENTA", "NUMPLANCUENTA", "DESPLANCUENTA", "SUBCUENTA", "PLANCUENTAS", "CODEMPRESA")
      BuscarCuenta.Cargar_Datos(dr)
      BuscarCuenta.ShowDialog()
      If BuscarCuenta.DialogResult = Windows.Forms.DialogResult.OK Then
        ResultadoBusqueda2 = BuscarCuenta.ResultadoBusqueda
        ' The code is read but only the account number is placed in the control.
        mensaje_de_retorno = Val(ResultadoBusqueda2.CodBuscarCuenta)
        codigo_Contable = ResultadoBusqueda2.NumBuscarCuenta
        TxtConta2.SetText(ResultadoBusqueda2.NumBuscarCuenta)
      End If
      BuscarCuenta.Dispose()
      ' Handled keeps the asterisk out of the control's text.
      e.Handled = True
    End If
    ' A NUL character (code 0) is swallowed so it never reaches the control.
    If KeyAscii = 0 Then
      e.Handled = True
    End If
  End Sub

  Private Sub TxtConta1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtConta1.KeyPress
    Dim KeyAscii As Short = Asc(e.KeyChar)
    If KeyAscii = 13 Then
      TextBox4.Focus()
    End If
    If KeyAscii = 42 Then
      Dim BuscarCuenta As New BuscarCuenta
      Dim objFuncion As New Funcion.Funcion
      Dim dr As System.Data.SqlClient.SqlDataReader
      Dim ResultadoBusqueda2 As Parametros
      Dim mensaje_de_retorno As String
      BuscarCuenta.Text = "Buscar cuenta contable"
      BuscarCuenta.CargarConoSinAsentables("  and asentable = 1")

      dr = objFuncion.BuscarCuenta(EmpCodigo, 1, "CODPLANCUENTA", "NUMPLANCUENTA", "DESPLANCUENTA", "SUBCUENTA", "PLANCUENTAS", "CODEMPRESA")
      BuscarCuenta.Cargar_Datos(dr)
      BuscarCuenta.ShowDialog()
      If BuscarCuenta.DialogResult = Windows.Forms.DialogResult.OK Then
        ResultadoBusqueda2 = BuscarCuenta.ResultadoBusqueda
        mensaje_de_retorno = Val(ResultadoBusqueda2.CodBuscarCuenta)
        codigo_Contable = ResultadoBusqueda2.NumBuscarCuenta
        TxtConta1.SetText(ResultadoBusqueda2.NumBuscarCuenta)
      End If
      BuscarCuenta.Dispose()
      e.Handled = True
    End If
    If KeyAscii = 0 Then
      e.Handled = True
    End If
  End Sub

  Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown
    If e.KeyCode = 40 Then
      TxtConta2.Focus()
    End If
    If e.KeyCode = 38 Then
      TxtConta1.Focus()
    End If
  End Sub
  Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
    Dim KeyAscii As Short = Asc(e.KeyChar)
    If KeyAscii = 13 Then
      TxtConta2.Focus()
    End If
  End Sub
  Private Sub TextBox5_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox5.KeyDown
    If e.KeyCode = 40 Then
      TextBox7.Focus()
    End If
    If e.KeyCode = 38 Then
      TxtConta2.Focus()
    End If
  End Sub
  Private Sub TextBox5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
    Dim KeyAscii As Short = Asc(e.KeyChar)
    If KeyAscii = 13 Then
      cmdImportar.Focus()
    End If
  End Sub
  Private Sub RadioButton1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RadioButton1.KeyDown
    If e.KeyCode = 40 Then
      TxtConta1.Focus()
    End If
    If e.KeyCode = 38 Then
      TextBox1.Focus()
    End If
  End Sub
  ''' <summary>
  ''' CheckedChanged fires on both checking and unchecking, so TipoIva is set to 1 in either case.
  ''' </summary>
  Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
    TipoIva = 1
  End Sub
  ''' <summary>
  ''' Both arrows lead to TxtConta1 here.
  ''' </summary>
  Private Sub RadioButton2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RadioButton2.KeyDown
    If e.KeyCode = 40 Then
      TxtConta1.Focus()
    End If
    If e.KeyCode = 38 Then
      TxtConta1.Focus()
    End If
  End Sub
  Private Sub RadioButton1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RadioButton1.KeyPress
    Dim KeyAscii As Short = Asc(e.KeyChar)
    If KeyAscii = 13 Then
      TxtConta1.Focus()
    End If
  End Sub
End Class
