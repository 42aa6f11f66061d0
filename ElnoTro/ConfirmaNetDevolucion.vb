' Copies returned-goods credit notes from another database into the purchase ledger through
' SentLibroCompra.LibroCompra, reverts such copies by date and branch, and creates the suppliers
' those notes need. On load the form sets captions, clears and styles its controls, applies window
' state and gradient colors from an XML settings file beside the assembly, and presets the Debe
' and Haber accounts; a normal close writes the state and colors back to the same file. Each
' lookup box resolves its number to an internal code in its Tag when focus leaves it, and
' cmdImportar_Click refuses to run while any of those Tags is 0, then passes them to every
' Insertar. The import stops at the first note whose customer ID matches no supplier RUC, which
' the supplier update behind cmdClientes creates from the same date range. Arrow and Enter keys
' move focus through a fixed ring of fields, '*' opens a search dialog, and Esc in a top-level
' control ends the program.
Imports System.Drawing.Drawing2D
Imports System.IO 'Libreria para maniputar los archivos
Imports System.Xml
Imports System.Configuration.ConfigurationSettings
Imports SentProveedor.Proveedor
Imports SentLibroVentas
Imports BD_Ventas.ABD
Imports ElnoTro.Buscar
Imports System.Data.SqlClient
Imports System.Reflection
Imports Funcion
Imports BD.ABD
Imports SentComprobante.Comprobante
Imports SentCobrador.Cobrador
Imports SentVendedor.Vendedor
Imports SentPais.Pais
Imports SentDepartamento.Departamento
Imports SentCiudad.Ciudad
Imports SentZona.Zona
Imports SentClientes.Clientes
Imports sentUsuario.Usuario
Imports SentProveedor
Imports SentLibroCompra

Partial Public Class ConfirmaNetDevolucion
    Inherits System.Windows.Forms.Form

    '### Objetos para la clase herencia (Madre) ###
    Dim max As New Funcion.Funcion
    Dim conectar As New Funcion.Funcion
    ''' <summary>
    ''' sentFuncion serves the table lookups of the form: Validar_Tabla gives an internal code, with
    ''' 0 meaning no match, and Descripcion_Tabla gives a column value, with "0" treated as no match
    ''' in the supplier and zone checks.
    ''' </summary>
    Dim sentFuncion As New Funcion.Funcion

    ''' <summary>
    ''' Code picked in the last accepted buscar_tabla dialog; the '*' handlers of TextBox1, TextBox2
    ''' and TextBox3 read it with Val right after the dialog closes, and a cancelled dialog leaves
    ''' the previous pick in place.
    ''' </summary>
    Dim campo_clave_tablas As String
    Dim temp_cuentaContable As String
    Dim codigo_Contable As String

    ''' <summary>
    ''' color1 and color2 are filled by ColorChanged and written under the ConfirmaColor1 and
    ''' ConfirmaColor2 keys by Confirma_Closing.
    ''' </summary>
    Dim color1 As String    '### Para guardar el color 1 en el archivo de configuración
    Dim color2 As String    '### Para guardar el color 2 en el archivo de configuración

    '### Variables donde se van a cargar los Mainu de Botones (SUPERIOR DERECHO) ###
    Dim ImagenEncabezado As Object = New System.Windows.Forms.PictureBox
    ''' <summary>
    ''' The header controls are typed As Object, so every property set on them in Skin is late-bound
    ''' and resolved at run time; a misspelled property name fails only when Skin runs, not at
    ''' compile time.
    ''' </summary>
    Private btnMaximizar1 As Object = New System.Windows.Forms.PictureBox
    Private btnCerrar As Object = New System.Windows.Forms.PictureBox
    Private btnMinimizar As Object = New System.Windows.Forms.PictureBox
    Private btnMaximizar2 As Object = New System.Windows.Forms.PictureBox
    Private PanBtn As Object = New System.Windows.Forms.Panel

    '### Parar Label "lblNombre" superior izquierdo ###
    Private lblNombre As Object = New System.Windows.Forms.Label
    Private PictureBox6 As Object = New System.Windows.Forms.PictureBox

    '### Linea fina del formulario (Linea1:Derecha, Linea2:Izquierda, Linea3:Abajo) ###
    Private Linea1 As Object = New System.Windows.Forms.Label
    Private Linea2 As Object = New System.Windows.Forms.Label
    Private Linea3 As Object = New System.Windows.Forms.Label

    Dim fecmov As String

    Dim hayVentasNuevas As Long

    Dim condicion As String
    ''' <summary>
    ''' 1 when the No Generar box is checked at import time, else 0; the same value goes to every
    ''' LibroCompra.Insertar call of that import run.
    ''' </summary>
    Dim nogenerar As Integer
    ''' <summary>
    ''' codPROVEEDOR and CODSUCURSAL hold the supplier and branch codes for the credit note being
    ''' inserted; they are reassigned for every row and blanked when a supplier is missing.
    ''' </summary>
    Dim codPROVEEDOR As String
    Dim CODSUCURSAL As String
    Dim NUMCOMPROBANTE As String
    Dim LibroCompras As SentLibroCompra.LibroCompra
    Private campo_descripcion_tabla As String
    Private CODCOMPROBANTE As Long

    ''' <summary>
    ''' Skin must follow InitializeComponent: it positions controls from Me.Size and sets properties
    ''' on TopLeftColor, BottomRightColor and cmdCerrar, which must already exist and have their
    ''' final sizes.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Skin()
    End Sub

    ''' <summary>
    ''' Builds the borderless header and edge strips in code and places them from the form's size at
    ''' the moment Skin runs; those given an Anchor then follow their edges when the form is
    ''' resized. For a 600 by 400 form, btnCerrar lands at x 580, Linea2 at x 598, Linea3 at y 398
    ''' and BottomRightColor at (587, 387). Images are read from the resources of Madre, not from
    ''' this form's own resources.
    ''' </summary>
    Public Sub Skin()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Madre))
        ' Layout is suspended so the many size and location changes below do not each trigger a
        ' layout pass; Me.ResumeLayout(False) at the end resumes it without forcing an immediate
        ' pass.
        PanBtn.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImagenEncabezado
        '
        ImagenEncabezado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ImagenEncabezado.Cursor = System.Windows.Forms.Cursors.Default
        ImagenEncabezado.Image = CType(resources.GetObject("ImagenEncabezado.Image"), System.Drawing.Image)
        ImagenEncabezado.Location = New System.Drawing.Point(0, 0)
        ImagenEncabezado.Name = "ImagenEncabezado"
        ' The header strip spans the full form width and is 19 pixels high, the same height as the
        ' 19-pixel buttons and icon placed over it.
        ImagenEncabezado.Size = New System.Drawing.Size(Me.Size.Width, 19)
        ImagenEncabezado.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        ImagenEncabezado.TabIndex = 5
        ImagenEncabezado.TabStop = False
        '
        'btnMaximizar1
        '
        btnMaximizar1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnMaximizar1.Cursor = System.Windows.Forms.Cursors.Default
        btnMaximizar1.Image = CType(resources.GetObject("btnMaximizar1.Image"), System.Drawing.Image)
        btnMaximizar1.Location = New System.Drawing.Point(18, 0)
        btnMaximizar1.Name = "btnMaximizar1"
        btnMaximizar1.Size = New System.Drawing.Size(19, 19)
        ' With AutoSize the picture box takes the size of its image, so the 19 by 19 set next is
        ' replaced whenever the image has another size.
        btnMaximizar1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        btnMaximizar1.TabIndex = 13
        btnMaximizar1.TabStop = False
        '
        'btnCerrar
        '
        btnCerrar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnCerrar.Cursor = System.Windows.Forms.Cursors.Default
        btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        btnCerrar.Location = New System.Drawing.Point(Me.Size.Width - 20, 0)
        btnCerrar.Name = "btnCerrar"
        btnCerrar.Size = New System.Drawing.Size(20, 19)
        btnCerrar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        btnCerrar.TabIndex = 12
        btnCerrar.TabStop = False
        '
        'btnMinimizar
        '
        btnMinimizar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnMinimizar.Cursor = System.Windows.Forms.Cursors.Arrow
        btnMinimizar.Image = CType(resources.GetObject("btnMinimizar.Image"), System.Drawing.Image)
        btnMinimizar.Location = New System.Drawing.Point(0, 0)
        btnMinimizar.Name = "btnMinimizar"
        btnMinimizar.Size = New System.Drawing.Size(19, 19)
        btnMinimizar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        btnMinimizar.TabIndex = 10
        btnMinimizar.TabStop = False
        '
        'btnMaximizar2
        '
        btnMaximizar2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnMaximizar2.Cursor = System.Windows.Forms.Cursors.Default
        btnMaximizar2.Image = CType(resources.GetObject("btnMaximizar2.Image"), System.Drawing.Image)
        btnMaximizar2.Location = New System.Drawing.Point(18, 0)
        btnMaximizar2.Name = "btnMaximizar2"
        btnMaximizar2.Size = New System.Drawing.Size(19, 19)
        btnMaximizar2.TabIndex = 9
        btnMaximizar2.TabStop = False
        ' btnMaximizar2 takes the same spot as btnMaximizar1 and starts hidden.
        btnMaximizar2.Visible = False
        '
        'PanBtn
        '
        PanBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        PanBtn.Cursor = System.Windows.Forms.Cursors.Default
        PanBtn.Location = New System.Drawing.Point(Me.Size.Width - 19, 0)
        PanBtn.Name = "PanBtn"
        PanBtn.Size = New System.Drawing.Size(19, 19)
        PanBtn.TabIndex = 14
        '
        'lblNombre
        '
        lblNombre.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblNombre.ForeColor = System.Drawing.Color.White
        lblNombre.Image = CType(resources.GetObject("lblNombre.Image"), System.Drawing.Image)
        lblNombre.Location = New System.Drawing.Point(20, 1)
        lblNombre.Name = "lblNombre"
        lblNombre.Size = New System.Drawing.Size(180, 16)
        lblNombre.TabIndex = 16
        lblNombre.Text = "Exportación/Importación"
        '
        'PictureBox6
        '
        PictureBox6.BackColor = System.Drawing.Color.Transparent
        PictureBox6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        PictureBox6.Cursor = System.Windows.Forms.Cursors.Default
        PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        PictureBox6.Location = New System.Drawing.Point(0, 0)
        PictureBox6.Name = "PictureBox6"
        PictureBox6.Size = New System.Drawing.Size(19, 19)
        PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        PictureBox6.TabIndex = 15
        PictureBox6.TabStop = False
        '
        'Linea1
        '
        Linea1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        ' Linea1, Linea2 and Linea3 are 2-pixel dark gray labels along the left, right and bottom
        ' edges, drawn because FormBorderStyle is set to None below and the window has no system
        ' frame; Linea2 and Linea3 show the horizontal and vertical resize cursors.
        Linea1.BackColor = System.Drawing.Color.FromArgb(64, 64, 64)
        Linea1.Cursor = System.Windows.Forms.Cursors.Default
        Linea1.Location = New System.Drawing.Point(0, 0)
        Linea1.Name = "Linea1"
        Linea1.Size = New System.Drawing.Size(2, Me.Size.Height)
        Linea1.TabIndex = 272
        '
        'Linea2
        '
        Linea2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Linea2.BackColor = System.Drawing.Color.FromArgb(64, 64, 64)
        Linea2.Cursor = System.Windows.Forms.Cursors.SizeWE
        Linea2.Location = New System.Drawing.Point(Me.Size.Width - 2, 0)
        Linea2.Name = "Linea2"
        Linea2.Size = New System.Drawing.Size(2, Me.Size.Height)
        Linea2.TabIndex = 273
        '
        'Linea3
        '
        Linea3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Linea3.BackColor = System.Drawing.Color.FromArgb(64, 64, 64)
        Linea3.Cursor = System.Windows.Forms.Cursors.SizeNS
        Linea3.Location = New System.Drawing.Point(0, Me.Size.Height - 2)
        Linea3.Name = "Linea3"
        Linea3.Size = New System.Drawing.Size(Me.Size.Width, 2)
        Linea3.TabIndex = 274
        '
        'TopLeftColor
        '
        TopLeftColor.Color = System.Drawing.Color.SteelBlue
        TopLeftColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        TopLeftColor.ForeColor = System.Drawing.Color.Cyan
        TopLeftColor.Location = New System.Drawing.Point(0, 19)
        TopLeftColor.Name = "TopLeftColor"
        TopLeftColor.Size = New System.Drawing.Size(12, 12)
        TopLeftColor.TabIndex = 277
        TopLeftColor.Text = "ColorPicker1"
        TopLeftColor.TextDisplayed = False
        '
        'BottomRightColor
        '
        BottomRightColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        BottomRightColor.Color = System.Drawing.Color.PapayaWhip
        BottomRightColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        BottomRightColor.Location = New System.Drawing.Point(Me.Size.Width - 13, Me.Size.Height - 13)
        BottomRightColor.Name = "BottomRightColor"
        BottomRightColor.Size = New System.Drawing.Size(12, 12)
        BottomRightColor.TabIndex = 278
        BottomRightColor.Text = "ColorPicker1"
        BottomRightColor.TextDisplayed = False

        PanBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        'cmdCerrar
        '
        cmdCerrar.BackColor = System.Drawing.Color.Transparent
        ' cmdCerrar gets the same spot and size as btnCerrar, 20 pixels from the right edge and as
        ' high as the header; its Click handler closes the form, which runs Confirma_Closing and
        ' saves the settings.
        cmdCerrar.Location = New System.Drawing.Point(Me.Size.Width - 20, 0)
        cmdCerrar.Size = New System.Drawing.Size(20, 19)
        cmdCerrar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        cmdCerrar.TabStop = False
        '
        'Formulario
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        ' Child controls that do not set their own BackColor inherit this gray, while the form
        ' itself shows the gradient painted by OnPaintBackground.
        Me.BackColor = System.Drawing.Color.FromArgb(230, 230, 230)
        Me.ClientSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)
        ' The first control added is frontmost among these, so lblNombre, added before
        ' ImagenEncabezado, draws over the header image.
        Me.Controls.Add(Linea3)
        Me.Controls.Add(Linea2)
        Me.Controls.Add(Linea1)
        Me.Controls.Add(TopLeftColor)
        Me.Controls.Add(BottomRightColor)
        Me.Controls.Add(lblNombre)
        Me.Controls.Add(ImagenEncabezado)
        Me.Controls.Add(btnCerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        ' Confirma_Load later replaces this caption with the process title.
        Me.Text = "Configuración"
        Me.ResumeLayout(False)
    End Sub

    '### Pintar el fondo con degradado ###
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brocha As System.Drawing.Brush = Nothing
        Try
            brocha = New LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brocha, Me.ClientRectangle)
        Catch ex As Exception

        Finally
            If Not brocha Is Nothing Then
                brocha.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handles both color controls: Refresh repaints the form at once with the new gradient, and
    ''' the names are kept for Confirma_Closing. A named color such as SteelBlue is stored as
    ''' "SteelBlue", which Color.FromName in Configuraciones turns back into the same color on the
    ''' next load.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        color1 = TopLeftColor.Color.Name.ToString()
        color2 = BottomRightColor.Color.Name.ToString()
    End Sub

    ''' <summary>
    ''' Reads the XML settings file in the folder of the executing assembly and applies the add
    ''' entries under configuration/Usuario: key Confirma with value "1" maximizes the form and any
    ''' other value gives the normal state, and keys ConfirmaColor1 and ConfirmaColor2 set the
    ''' gradient colors by name. Other keys are ignored. There is no Catch, so a missing file, a
    ''' missing configuration or Usuario element, or an add node without a key attribute throws into
    ''' Confirma_Load.
    ''' </summary>
    Public Sub Configuraciones()
        '### Variable como tipo Assembly ###
        Dim asm As Assembly
        '### Cargar los datos del Assembly en la varible declarada ###
        asm = asm.GetExecutingAssembly()
        Dim fic As FileInfo
        Dim xmlNode As XmlNode

        Dim ruta As String = asm.Location
        Dim ruta_config As String = Path.GetDirectoryName(ruta)
        ' The path is the assembly's folder plus a fixed file name, so the settings follow the
        ' executable rather than the current working directory.
        fic = New FileInfo(ruta_config & "\OndaNet.xml")
        Dim xmlDoc As New XmlDocument
        ' With XmlResolver set to Nothing, Load resolves no external DTD or entity that the file
        ' might reference.
        xmlDoc.XmlResolver = Nothing

        '### Cargar archivo de configuración ###
        xmlDoc.Load(fic.FullName)

        '### Buscar la sección de configuración ###
        For Each xmlNode In xmlDoc("configuration")("Usuario")
            ' Only add elements count; comments or other nodes under Usuario fail this name test
            ' and are skipped.
            If xmlNode.Name = "add" Then
                If xmlNode.Attributes.GetNamedItem("key").Value = "Confirma" Then
                    If xmlNode.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If xmlNode.Attributes.GetNamedItem("key").Value = "ConfirmaColor1" Then
                    TopLeftColor.Color = Color.FromName(xmlNode.Attributes.GetNamedItem("value").Value.ToString())
                End If
                If xmlNode.Attributes.GetNamedItem("key").Value = "ConfirmaColor2" Then
                    BottomRightColor.Color = Color.FromName(xmlNode.Attributes.GetNamedItem("value").Value.ToString())
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the current window state and gradient colors into the same add entries
    ''' Configuraciones reads, then saves the file. Only entries already present are changed; a key
    ''' missing from the file is not created. It runs on a normal close, such as cmdCerrar's
    ''' Me.Close, but not when Salir or the Cancel button end the program with End, which stops the
    ''' process without raising Closing.
    ''' </summary>
    Private Sub Confirma_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        '### Variable como tipo Assembly ###
        Dim asm As Assembly
        '### Cargar los datos del Assembly en la varible declarada ###
        asm = asm.GetExecutingAssembly()
        Dim fic As FileInfo
        Dim xmlNode As XmlNode

        Dim ruta As String = asm.Location
        Dim ruta_config As String = Path.GetDirectoryName(ruta)
        fic = New FileInfo(ruta_config & "\OndaNet.xml")
        Dim xmlDoc As New XmlDocument
        xmlDoc.XmlResolver = Nothing

        '### Cargar archivo de configuración ###
        xmlDoc.Load(fic.FullName)

        '### Buscar la sección de configuración ###
        '### Marcar el valor y los colores ###
        For Each xmlNode In xmlDoc("configuration")("Usuario")
            If xmlNode.Name = "add" Then
                If xmlNode.Attributes.GetNamedItem("key").Value = "Confirma" Then
                    ' A minimized form is saved as "0", like a normal one, so it reopens in the
                    ' normal state.
                    If Me.WindowState = FormWindowState.Maximized Then
                        xmlNode.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        xmlNode.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If xmlNode.Attributes.GetNamedItem("key").Value = "ConfirmaColor1" Then
                    xmlNode.Attributes.GetNamedItem("value").Value = color1
                End If
                If xmlNode.Attributes.GetNamedItem("key").Value = "ConfirmaColor2" Then
                    xmlNode.Attributes.GetNamedItem("value").Value = color2
                End If
            End If

        Next
        ' Save writes the whole modified document back over the file it was loaded from.
        xmlDoc.Save(fic.FullName)
    End Sub

    '### Alerta para ser mostrada cuando se requiera ###
    Public Sub Mensaje(ByVal mensaje_a_desplegar As String)
        WinPopup1.WinPopupAutoShow() = True
        WinPopup1.WinPopupTitulo = "OndaNet"
        WinPopup1.WinPopupMensaje = mensaje_a_desplegar
        WinPopup1.WinPopupGosthSpeed = 25
        WinPopup1.WinPopupGosth() = True
        WinPopup1.WinPopupAutoHide() = True
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mtempCadena As String = Now
        Dim numero As Integer
    End Sub

    ''' <summary>
    ''' The Down and Up arrows move the focus between fields.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        ' From the cost center box Down goes to the Debe account and Up to the Hasta date; the
        ' Down ring is TextBox1, TxtConta1, TextBox4, TxtConta2, TextBox5, TextBox7, TextBox8,
        ' TextBox2, TextBox3 and back to TextBox1.
        If (e.KeyCode = Keys.Down) Then
            TxtConta1.Focus()
        End If
        If (e.KeyCode = Keys.Up) Then
            TextBox8.Focus()
        End If
    End Sub
    ''' <summary>
    ''' TextBox7 is the Desde date: Down goes to the Hasta date and Up back to the Haber comment.
    ''' </summary>
    Private Sub TextBox7_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox7.KeyDown
        If (e.KeyCode = Keys.Down) Then
            TextBox8.Focus()
        End If
        If (e.KeyCode = Keys.Up) Then
            TextBox5.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Down continues to the lower branch box TextBox2, Up returns to the Desde date.
    ''' </summary>
    Private Sub TextBox8_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox8.KeyDown
        If (e.KeyCode = Keys.Down) Then
            TextBox2.Focus()
        End If
        If (e.KeyCode = Keys.Up) Then
            TextBox7.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Enter moves to the Debe account and '*' (character 42) opens the cost center search. After
    ''' the dialog, TextBox1.Text is bound to the NUMCODIGO column that DsRecorrerTabla returns for
    ''' the picked code, which writes that number into the box; the old binding is cleared first
    ''' because Text can carry only one binding. Handled keeps the '*' itself from being typed.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            TxtConta1.Focus()
        End If

        '### Buscar desde Esucria (*) ###
        If KeyAscii = 42 Then
            Dim DS As New DataSet

            Me.buscar_tabla("CENTROCOSTO", "DESCENTRO", "CODCENTRO", "NUMCENTRO")
            Me.TextBox1.DataBindings.Clear()
            DS.Dispose()
            DS.Clear()

            'Trae la tabla donde presenta el mnumero
            DS = sentFuncion.DsRecorrerTabla("NUMCENTRO", "CENTROCOSTO", "CODCENTRO", Val(campo_clave_tablas), EmpCodigo)
            Me.TextBox1.DataBindings.Add(New System.Windows.Forms.Binding("Text", DS, "Table.NUMCODIGO"))

            Me.TextBox1.Text = Me.TextBox1.Text.Trim
            e.Handled = True
        End If
        ' A NUL character, code 0, is swallowed instead of being inserted.
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Resolves the typed cost center number to its internal code, stored both in Tag and in
    ''' CenCosto, and shows the description in Label8. An empty box is left alone, so Tag keeps
    ''' whatever the last validation put there. A code of 0 means no match: the message appears and
    ''' focus returns, and cmdImportar_Click refuses to run while Tag is 0.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        If Me.TextBox1.Text.Length = 0 Then
        Else
            '### Pasar a Mayyusculas ###
            Me.TextBox1.Text = Me.TextBox1.Text.ToUpper


            '### Validar la tabla ###
            Dim variable_aux As Long
            variable_aux = sentFuncion.Validar_Tabla("CODCENTRO", "CENTROCOSTO", "NUMCENTRO", Me.TextBox1.Text, EmpCodigo)
            '### Traer el codigo ###
            Me.TextBox1.Tag = variable_aux
            CenCosto = variable_aux

            '### Tomar mensaje de la validación ###
            If variable_aux = 0 Then 'Si el código deuelve con 0)
                Mensaje("Codigo no existe...Verifique!!!")
                Me.TextBox1.Focus()
            Else                    'Si el Codigo exite 
                '### Nombre de la varible donde voy a extraer la descripcion ###
                Dim temp_label As String

                '### Nombre de la descripcion requerida ###
                temp_label = sentFuncion.Descripcion_Tabla("DESCENTRO", "CENTROCOSTO", "NUMCENTRO", TextBox1.Text, EmpCodigo)
                '### Pasar la Desc al Labe ###
                Label8.Text = temp_label
            End If
        End If
    End Sub
    ''' <summary>
    ''' Limpiar removes the designer placeholder texts before AsignarEventos styles the controls.
    ''' Checking RadioButton2 raises CheckedChanged, which sets TipoIva to 1. The default Debe (30205)
    ''' and Haber (1010101) accounts are filled in last, so Limpiar does not blank them.
    ''' </summary>
    Private Sub Confirma_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '### Poner colores a las letras ###
        Texto()
        Limpiar()
        AsignarEventos(Me)
        ' Configuraciones runs after AsignarEventos, so the saved window state and gradient colors
        ' are applied after the styling; if the settings file cannot be read, the exception skips
        ' the remaining steps of this handler, including the default accounts.
        Configuraciones()
        Me.RadioButton2.Checked = True
        CheckBox1.Checked = True
        Me.Text = "Proceso de Exportacion/Importacion"
        ' The Debe account defaults to plan number 30205: Text gets the number, Tag the internal
        ' CODPLANCUENTA that cmdImportar_Click checks and passes to Insertar, and Label9 the
        ' description. The lookups compare the trimmed NUMPLANCUENTA, and MAX yields a single
        ' value when several rows share that number.
        TxtConta1.Text = sentFuncion.Descripcion_Tabla("MAX(NUMPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "30205", EmpCodigo)
        TxtConta1.Tag = sentFuncion.Descripcion_Tabla("MAX(CODPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "30205", EmpCodigo)
        Label9.Text = sentFuncion.Descripcion_Tabla("MAX(DESPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "30205", EmpCodigo)
        ' Cuenta is filled through Validar_Tabla with "  and asentable = 1" appended to the
        ' company argument, so an account that is not postable gives 0; TxtConta1_Validated skips
        ' its check while Cuenta is "0".
        TxtConta1.Cuenta = sentFuncion.Validar_Tabla("(NUMPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "30205", EmpCodigo & "  and asentable = 1")
        TxtConta1.SetText(TxtConta1.Text)
        ' The Haber account is preset the same way from plan number 1010101 into TxtConta2, its
        ' Tag, its Cuenta and Label10.
        TxtConta2.Text = sentFuncion.Descripcion_Tabla("MAX(NUMPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "1010101", EmpCodigo)
        TxtConta2.Tag = sentFuncion.Descripcion_Tabla("MAX(CODPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "1010101", EmpCodigo)
        Label10.Text = sentFuncion.Descripcion_Tabla("MAX(DESPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "1010101", EmpCodigo)
        TxtConta2.Cuenta = sentFuncion.Validar_Tabla("(NUMPLANCUENTA)", "PLANCUENTAS", "ltrim(rtrim(NUMPLANCUENTA))", "1010101", EmpCodigo & "  and asentable = 1")
        TxtConta2.SetText(TxtConta2.Text)
    End Sub
    ''' <summary>
    ''' Sets the captions at run time; Label1 to Label7 name the cost center, customer, VAT type,
    ''' Debe account, Debe comment, Haber account and Haber comment fields, and CheckBox1 is the No
    ''' Generar switch whose state becomes nogenerar on import.
    ''' </summary>
    Private Sub Texto()
        Label1.Text = "Centro de Costo"
        Label2.Text = "Clientes"
        Label3.Text = "Tipo de Iva"
        Label4.Text = "Cuenta Debe"
        Label5.Text = "Comentario D"
        Label6.Text = "Cuenta Haber"
        Label7.Text = "Comentario H"
        Label11.Text = "Desde Número"
        Label12.Text = "Hasta Número"
        CheckBox1.Text = "No Generar"
    End Sub
    ''' <summary>
    ''' Texts are cleared and No Generar is checked; the Tag codes from earlier validations stay.
    ''' </summary>
    Public Sub Limpiar()

        ' Label8, Label9, Label10, Label14 and Label13 are the description labels that TextBox1,
        ' TxtConta1, TxtConta2, TextBox2 and TextBox3 fill when validated.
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
    ''' Styles the direct children of elControl by type name and attaches Salir to each one's
    ''' KeyPress, so Esc in any of them ends the program. The loop does not recurse: controls inside
    ''' a GroupBox or Panel keep their own font and get no Salir handler, though a GroupBox itself
    ''' is styled. Matching uses GetType.Name, so only those exact class names qualify.
    ''' Confirma_Load calls it once; a second call would attach Salir a second time.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As Control)

        ''Control para el FOCO
        Dim otroControl As Control
        Dim tam1, tam2, tam3, tam4 As Single

        '' obtener los valores del registro predeterminado
        Dim sentfunc As New Funcion.Funcion
        ' Font sizes are the shared TAMANO settings plus a quarter point: with TAMANO1 at 8,
        ' inputs, radio buttons and check boxes use 8.25 pt; TAMANO2 sizes labels and group boxes,
        ' TAMANO3 buttons.
        tam1 = Principal.TAMANO1 + 0.25
        tam2 = Principal.TAMANO2 + 0.25
        tam3 = Principal.TAMANO3 + 0.25
        tam4 = Principal.TAMANO4 + 0.25

        For Each otroControl In elControl.Controls

            '' Actualiza los controles.
            AddHandler otroControl.KeyPress, AddressOf Salir

            '' Actualiza los objetos Textbox. para el cambio de color del fo
            If (otroControl.GetType.Name = "TextBox") Or (otroControl.GetType.Name = "RadioButton") _
                Or (otroControl.GetType.Name = "TxtConta") Or (otroControl.GetType.Name = "ComboBox") Then ' agregamos la pregunta

                otroControl.Font = New Drawing.Font("Microsoft Sans Serif", tam1, FontStyle.Regular, GraphicsUnit.Point, 0)
                ' Colors come from the shared CONCOLOR settings split into red, green and blue by
                ' ColorRed, ColorGreen and ColorBlue: CONCOLOR1 for inputs, CONCOLOR2 for labels
                ' and group boxes, CONCOLOR4 for check boxes and CONCOLOR3 for buttons.
                otroControl.ForeColor = Drawing.Color.FromArgb(sentfunc.ColorRed(Principal.CONCOLOR1), sentfunc.ColorGreen(Principal.CONCOLOR1), sentfunc.ColorBlue(Principal.CONCOLOR1))
            End If

            If (otroControl.GetType.Name = "Label") Or (otroControl.GetType.Name = "GroupBox") Then
                '' Cambiar el tipo de letra de las etiquetas.
                otroControl.Font = New Drawing.Font("Microsoft Sans Serif", tam2, FontStyle.Regular, GraphicsUnit.Point, 0)
                otroControl.ForeColor = Drawing.Color.FromArgb(sentfunc.ColorRed(Principal.CONCOLOR2), sentfunc.ColorGreen(Principal.CONCOLOR2), sentfunc.ColorBlue(Principal.CONCOLOR2))
            End If

            If (otroControl.GetType.Name = "CheckBox") Then
                '' Cambiar el tipo de letra de las etiquetas.
                otroControl.Font = New Drawing.Font("Microsoft Sans Serif", tam1, FontStyle.Regular, GraphicsUnit.Point, 0)
                otroControl.ForeColor = Drawing.Color.FromArgb(sentfunc.ColorRed(Principal.CONCOLOR4), sentfunc.ColorGreen(Principal.CONCOLOR4), sentfunc.ColorBlue(Principal.CONCOLOR4))
            End If

            If (otroControl.GetType.Name = "Button") Then
                otroControl.Font = New Drawing.Font("Microsoft Sans Serif", tam3, FontStyle.Regular, GraphicsUnit.Point, 0)
                otroControl.ForeColor = Drawing.Color.FromArgb(sentfunc.ColorRed(Principal.CONCOLOR3), sentfunc.ColorGreen(Principal.CONCOLOR3), sentfunc.ColorBlue(Principal.CONCOLOR3))
            End If


            '' Agregado para la Mascara de Txtcomtapara el tipo de Empresa.
            If (otroControl.GetType.Name = "TxtConta") Then
                ' Every TxtConta takes the shared FORMATOCUENTA as its Mask here, before
                ' Confirma_Load fills in the default accounts.
                DirectCast(otroControl, TxtConta.TxtConta).Mask = Principal.FORMATOCUENTA
                otroControl.Refresh()

            End If
        Next

    End Sub
    ''' <summary>
    ''' Attached by AsignarEventos to every direct child: Esc (code 27) runs End, which stops the
    ''' process at once, so Confirma_Closing does not run and the window state and colors are not
    ''' saved.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then
            End
        End If
    End Sub
    ''' <summary>
    ''' Opens the generic Buscar dialog titled with the table name and filled from Funcion.Buscar
    ''' with the code field, number field, search field, table and current company. Only on OK is
    ''' the chosen code copied into campo_clave_tablas, which the caller reads right after; the
    ''' dialog is disposed once ShowDialog returns, whatever the answer.
    ''' </summary>
    Public Sub buscar_tabla(ByVal nombre_tabla As String, ByVal campo_para_busqueda As String, ByVal nombre_campo_codigo As String, ByVal nombre_campo_numcodigo As String)
        Dim Busca As String = campo_para_busqueda 'El campo que deseo buscar
        Dim buscar1 As New Buscar
        Dim buscar2 As New Funcion.Funcion
        buscar1.Text = nombre_tabla
        buscar1.Cargar_Datos(buscar2.Buscar(nombre_campo_codigo, nombre_campo_numcodigo, Busca, nombre_tabla, EmpCodigo, 1, ""))
        buscar1.ShowDialog()
        If buscar1.DialogResult = DialogResult.OK Then
            Dim Devolver As Parametros = buscar1.ResultadoBusqueda
            campo_clave_tablas = Devolver.CodBuscar


        End If
        buscar1.Dispose()

    End Sub
    Public Sub Buscar()
        Dim buscar1 As New BuscarCuenta
        Dim buscar2 As New Funcion.Funcion

        buscar1.Text = "Buscar cuenta contable"
        buscar1.Cargar_Datos(buscar2.BuscarCuenta(EmpCodigo, 1, "CODPLANCUENTA", "NUMPLANCUENTA", "DESPLANCUENTA", "SUBCUENTA", "PLANCUENTAS", "CODEMPRESA"))
        buscar1.ShowDialog()
        If buscar1.DialogResult = DialogResult.OK Then
            Dim Devolver As Parametros = buscar1.ResultadoBusqueda
            temp_cuentaContable = Val(Devolver.CodBuscarCuenta) ' CUIDADO CON ESTA SENTENCIA
            codigo_Contable = Devolver.NumBuscarCuenta
        End If
        buscar1.Dispose()
    End Sub
    ''' <summary>
    ''' Runs when focus leaves the Haber account box; a Cuenta of "0" marks an empty or rejected box
    ''' and is skipped. The number must match a postable account (asentable = 1); its CODPLANCUENTA
    ''' goes into Tag, which cmdImportar_Click checks for 0 and passes to Insertar. On no match the
    ''' box is emptied, Cuenta reset to "0" and focus returned, so Tag stays 0 and the import is
    ''' blocked. A match fills Label10 and the shared CuentaH.
    ''' </summary>
    Private Sub TxtConta2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtConta2.Validated
        If Me.TxtConta2.Cuenta <> "0" Then

            '### Buscar si la cuenta Contable Existe ###
            Me.Label10.Text = ""

            '### Verificación si la cuenta contable esta cargada en la tabla ###
            Dim variable_aux As Long
            variable_aux = sentFuncion.Validar_Tabla("CODPLANCUENTA", "PLANCUENTAS", "NUMPLANCUENTA", Me.TxtConta2.Cuenta, EmpCodigo & "  and asentable = 1")
            '### Traer el codigo ###
            Me.TxtConta2.Tag = variable_aux

            '### Tomar mensaje de la validación ###
            If Me.TxtConta2.Tag = 0 Then 'Si el código deuelve con 0)
                Mensaje("La cuenta contable no existe, Verifique!!!")
                Me.TxtConta2.Cuenta = "0"
                Me.TxtConta2.Text = ""
                Me.TxtConta2.Mask = TxtConta2.Mask
                Me.TxtConta2.Focus()
            Else                    'Si el Codigo exite 
                '### Nombre de la varible donde voy a extraer la descripcion ###
                Dim temp_label1 As String
                temp_cuentaContable = TxtConta2.Cuenta

                '### Nombre de la descripcion requerida ###
                temp_label1 = sentFuncion.Descripcion_Tabla("DESPLANCUENTA", "PLANCUENTAS", "NUMPLANCUENTA", TxtConta2.Cuenta, EmpCodigo)
                '### Pasar la Desc al Labe ###
                Me.Label10.Text = temp_label1
                CuentaH = TxtConta2.Tag
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter jumps to the Haber comment; '*' opens the account search and, on OK, writes the chosen
    ''' NUMPLANCUENTA into the box with SetText. The pick itself does not set Tag:
    ''' TxtConta2_Validated resolves it when focus leaves the box.
    ''' </summary>
    Private Sub TxtConta2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtConta2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            TextBox5.Focus()
        End If

        '### Buscar desde Esucria (*) ###
        If KeyAscii = 42 Then
            Dim buscar1 As New BuscarCuenta
            Dim buscar2 As New Funcion.Funcion

            buscar1.Text = "Buscar cuenta contable"
            ' This is the same asentable filter TxtConta2_Validated applies, so an account picked
            ' from the list also passes validation.
            buscar1.CargarConoSinAsentables("  and asentable = 1")
            buscar1.Cargar_Datos(buscar2.BuscarCuenta(EmpCodigo, 1, "CODPLANCUENTA", "NUMPLANCUENTA", "DESPLANCUENTA", "SUBCUENTA", "PLANCUENTAS", "CODEMPRESA"))
            buscar1.ShowDialog()
            If buscar1.DialogResult = DialogResult.OK Then
                Dim Devolver As Parametros = buscar1.ResultadoBusqueda
                Dim strcodigo As String = Val(Devolver.CodBuscarCuenta)
                codigo_Contable = Devolver.NumBuscarCuenta
                Me.TxtConta2.SetText(Devolver.NumBuscarCuenta)
            End If
            buscar1.Dispose()

            e.Handled = True
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub
    ''' <summary>
    ''' Same search as the Haber box, for the Debe account: Enter jumps to the Debe comment
    ''' TextBox4, and TxtConta1_Validated turns the picked number into the Tag code.
    ''' </summary>
    Private Sub TxtConta1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtConta1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            TextBox4.Focus()
        End If

        '### Buscar desde Esucria (*) ###
        If KeyAscii = 42 Then
            Dim buscar1 As New BuscarCuenta
            Dim buscar2 As New Funcion.Funcion

            buscar1.Text = "Buscar cuenta contable"
            buscar1.CargarConoSinAsentables("  and asentable = 1")
            buscar1.Cargar_Datos(buscar2.BuscarCuenta(EmpCodigo, 1, "CODPLANCUENTA", "NUMPLANCUENTA", "DESPLANCUENTA", "SUBCUENTA", "PLANCUENTAS", "CODEMPRESA"))
            buscar1.ShowDialog()
            If buscar1.DialogResult = DialogResult.OK Then
                Dim Devolver As Parametros = buscar1.ResultadoBusqueda
                Dim strcodigo As String = Val(Devolver.CodBuscarCuenta)
                codigo_Contable = Devolver.NumBuscarCuenta
                Me.TxtConta1.SetText(Devolver.NumBuscarCuenta)
            End If
            buscar1.Dispose()

            e.Handled = True
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' From the Debe comment, Down leads to the Haber account and Up back to the Debe account.
    ''' </summary>
    Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown
        If (e.KeyCode = Keys.Down) Then
            TxtConta2.Focus()
        End If
        If (e.KeyCode = Keys.Up) Then
            TxtConta1.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Enter moves on to the Haber account, the same target as the Down arrow.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            TxtConta2.Focus()
        End If
    End Sub

    ''' <summary>
    ''' From the Haber comment, Down goes to the Desde date and Up to the Haber account.
    ''' </summary>
    Private Sub TextBox5_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox5.KeyDown
        If (e.KeyCode = Keys.Down) Then
            TextBox7.Focus()
        End If
        If (e.KeyCode = Keys.Up) Then
            TxtConta2.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Enter from the Haber comment goes to cmdImportar, while the Down arrow continues to the date
    ''' and branch boxes.
    ''' </summary>
    Private Sub TextBox5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            cmdImportar.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Both radio buttons send Down to the Debe account; RadioButton1 sends Up to the cost center,
    ''' RadioButton2 sends it to the Debe account as well.
    ''' </summary>
    Private Sub RadioButton1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RadioButton1.KeyDown
        If (e.KeyCode = Keys.Down) Then
            TxtConta1.Focus()
        End If
        If (e.KeyCode = Keys.Up) Then
            TextBox1.Focus()
        End If
    End Sub
    ''' <summary>
    ''' RadioButton2 sets TipoIva to 1 and RadioButton1 sets it to 0; the Validated handlers further
    ''' down write the same values again when focus leaves a radio button.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        TipoIva = 1
    End Sub
    Private Sub RadioButton2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RadioButton2.KeyDown
        If (e.KeyCode = Keys.Down) Then
            TxtConta1.Focus()
        End If
        If (e.KeyCode = Keys.Up) Then
            TxtConta1.Focus()
        End If
    End Sub

    Private Sub RadioButton1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RadioButton1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            TxtConta1.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Checks inputs in a fixed order and focuses the first failing field: Desde date, Hasta date,
    ''' Debe comment, Haber comment, cost center Tag, Debe account Tag, Haber account Tag. A Tag
    ''' still Nothing compares equal to 0 here, so a field never validated also stops the import.
    ''' After confirmation it reads the credit notes of the chosen dates and branches and inserts
    ''' each one not yet copied into the ledger, then reports the count.
    ''' </summary>
    Private Sub cmdImportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportar.Click
        ' IsDate accepts any text the current culture reads as a date; the server converts the
        ' same text again with CAST in the query.
        If Not IsDate(TextBox7.Text) = True Then
            Mensaje("La fecha desde introducida no es válida")
            TextBox7.Focus()
        Else
            If Not IsDate(TextBox8.Text) = True Then
                Mensaje("La fecha hasta introducida no es válida")
                TextBox8.Focus()
            Else
                If TextBox4.Text.Trim() = "" Then
                    Mensaje("Debe completar un comentario para el debe")
                    TextBox4.Focus()
                Else
                    If TextBox5.Text.Trim() = "" Then
                        Mensaje("Debe completar un comentario para el haber")
                        TextBox5.Focus()
                    Else
                        If TextBox1.Tag = 0 Then
                            Mensaje("Tiene que cargar un centro de costos")
                            TextBox1.Focus()
                        Else
                            If TxtConta1.Tag = 0 Then
                                Mensaje("Debe cargar una cuenta contable para el Debe")
                                TxtConta1.Focus()
                            Else
                                If TxtConta2.Tag = 0 Then
                                    Mensaje("Debe cargar una cuenta contable para el Haber")
                                    TxtConta2.Focus()
                                Else
                                    ' This must run before sql is built, because condicion is
                                    ' concatenated into the query text.
                                    ArmarCondicion()
                                    If Me.CheckBox1.Checked = True Then
                                        nogenerar = 1
                                    Else
                                        nogenerar = 0
                                    End If


                                    ' Nothing is read or written unless the user answers Yes; any
                                    ' other answer falls through to Dialogo.Dispose.
                                    Dim Dialogo As New frmMensaje
                                    Dialogo.lblMensaje.Text = "Desea importar las notas de creditos de mayorista?"
                                    Dialogo.ShowDialog()
                                    If Dialogo.DialogResult = DialogResult.Yes Then

                                        '### Desconecta todos los procesos ###
                                        Dim conx As New System.Data.SqlClient.SqlConnection
                                        Dim bd1 As BD_Ventas.ABD = New BD_Ventas.ABD
                                        Dim adaptador As New SqlDataAdapter
                                        Dim comando As New System.Data.SqlClient.SqlCommand


                                        ' The connection comes from BD_Ventas.ABD and stays open
                                        ' for the whole copy; the nested Finally blocks close it
                                        ' whether the loop ends, stops at a missing supplier or
                                        ' throws.
                                        conx = bd1.Abrir()
                                        Dim rs As SqlDataReader
                                        Dim sql As String = ""
                                        ' contador starts at 0, since Nothing for a Long is 0, and
                                        ' counts only rows actually inserted; notes already in the
                                        ' ledger are skipped without counting.
                                        Dim contador As Long = Nothing


                                        '### Selecc para saber si hay comprobante cargado ###
                                        sql = " " & vbCrLf & _
                                                    " SELECT TC.NUMTIPOCOMPRO AS NUMTIPOCOMPRO," & vbCrLf & _
                                                    " D.CODSUCURSAL AS CODSUCURSAL, " & vbCrLf & _
                                                    " S.NUMSUCURSAL AS NUMSUCURSAL, " & vbCrLf & _
                                                    " 1 AS CODMONEDA, " & vbCrLf & _
                                                    " 1 AS CODUSUARIO, " & vbCrLf & _
                                                    " 1 AS CODEMPRESA, " & vbCrLf & _
                                                    " D.CODCLIENTE AS CODCLIENTE, " & vbCrLf & _
                                                    " ISNULL(D.CODventa,0) AS codventa, " & vbCrLf & _
                                                    " IIF (ISNULL(C.RUC, '') = '',C.NUMCEDULA,C.RUC) AS NUMCEDULA, " & vbCrLf & _
                                                    " D.NUMDEVOLUCION AS NUMCOMPROBANTE, " & vbCrLf & _
                                                    " D.FECHADEVOLUCION AS FECCOMPROBANTE, " & vbCrLf & _
                                                    " 0 AS TIPOIVA, " & vbCrLf & _
                                                    " D.TOTALEXENTA AS IMPORTEEXENTA, " & vbCrLf & _
                                                    " 0 AS IMPORTERETENCION, " & vbCrLf & _
                                                    " D.TOTALDEVOLUCION AS IMPORTEGRABADA, " & vbCrLf & _
                                                    " D.TOTALIVA AS IMPORTEIVA, " & vbCrLf & _
                                                    " (D.TOTALGRAVADA - TOTALDESCUENTO) AS IMPORTEBASEIMPO, " & vbCrLf & _
                                                    " D.COTIZACION1 AS COTIZACION1, " & vbCrLf & _
                                                    " D.COTIZACION2 AS COTIZACION2, " & vbCrLf & _
                                                    " 1 AS ACCION, " & vbCrLf & _
                                                    " 0 AS HECHAUKA, " & vbCrLf & _
                                                    " 6 AS CODTIPOGASTODET, " & vbCrLf & _
                                                    " 1 AS LOCALES, " & vbCrLf & _
                                                    " ISNULL(d.TIMBRADO,0) as NROTIMBRADO, 1 AS LOCALES, " & vbCrLf & _
                                                    " 1 AS CANTCUOTAS," & vbCrLf & _
                                                    " ISNULL((SELECT ISNULL(NUMVENTA,'') FROM TELVEZA.dbo.VENTAS WHERE CODVENTA = D.CODVENTA),'') AS NUMCOMPROBANTEASOC," & vbCrLf & _
                                                    " ISNULL((SELECT ISNULL(NROTIMBRADO,'') FROM TELVEZA.dbo.VENTAS WHERE CODVENTA = D.CODVENTA),'') AS NROTIMBRADOASOC," & vbCrLf & _
                                                    " 1 AS IMPUTAIVA," & vbCrLf & _
                                                    " 0 AS IMPUTAIRE," & vbCrLf & _
                                                    " 0 AS IMPUTAIRP_RSP," & vbCrLf & _
                                                    " 0 AS NOIMPUTA," & vbCrLf & _
                                                    " ISNULL(D.ESTADO,0) AS ESTADO" & vbCrLf & _
                                                    " FROM TELVEZA.dbo.DEVOLUCION D " & vbCrLf & _
                                                    " INNER JOIN TELVEZA.dbo.SUCURSAL S ON D.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf & _
                                                    " INNER JOIN TELVEZA.dbo.TIPOCOMPROBANTE TC ON D.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf & _
                                                    " INNER JOIN TELVEZA.dbo.CLIENTES C ON D.CODCLIENTE=C.CODCLIENTE  " & vbCrLf & _
                                                    " WHERE D.CODEMPRESA = " & Principal.EmpCodigo & _
                                                    "  AND D.CODCOMPROBANTE IN (30,16) AND  D.FECHADEVOLUCION BETWEEN cast(@FECHADESDE as datetime) AND  cast(@FECHAHASTA" & _
                                                    " as  datetime) " & vbCrLf & _
                                                    " /* AND D.CODSUCURSAL NOT IN(9,11,1)*/  " & vbCrLf & _
                                                    " /*AND D.CODSUCURSAL NOT IN(11,1) */ " & vbCrLf & " " & condicion & " " & vbCrLf


                                        ' The query takes DEVOLUCION rows with CODCOMPROBANTE 30
                                        ' or 16 for the current company inside the dates, plus
                                        ' ArmarCondicion's branch clause. NUMCEDULA carries the
                                        ' customer's RUC, or the cedula when the RUC is empty, and
                                        ' is the key used below to find the supplier.
                                        ' IMPORTEBASEIMPO is TOTALGRAVADA minus TOTALDESCUENTO;
                                        ' NUMCOMPROBANTEASOC and NROTIMBRADOASOC come from the
                                        ' sale in CODVENTA, '' when none matches. CODMONEDA,
                                        ' TIPOIVA, CODTIPOGASTODET and several other columns are
                                        ' constants in the query.
                                        Try
                                            comando = New SqlCommand(sql, conx)
                                            ' The dates travel as text and the server's CAST turns
                                            ' them into datetime, so the server's date settings
                                            ' decide how they are read; BETWEEN includes both
                                            ' ends. Both branch parameters are always added, and
                                            ' SQL Server accepts parameters the text does not use,
                                            ' so one parameter set serves every ArmarCondicion
                                            ' case.
                                            comando.Parameters.AddWithValue("@FECHADESDE", Me.TextBox7.Text)
                                            comando.Parameters.AddWithValue("@FECHAHASTA", Me.TextBox8.Text)
                                            comando.Parameters.AddWithValue("@SUCDESDE", Me.TextBox2.Text.Trim)
                                            comando.Parameters.AddWithValue("@SUCHASTA", Me.TextBox3.Text.Trim)
                                            rs = comando.ExecuteReader()
                                            Dim codCTACONTA As String
                                            Dim LibroCompras As SentLibroCompra.LibroCompra
                                            Dim numcuentaiva As Long
                                            Try
                                                LibroCompras = New SentLibroCompra.LibroCompra
                                                ' numcuentaiva is the company's CUENTAIVAHABER from
                                                ' CONPARAMETRO, read once and passed to every
                                                ' Insertar of this run.
                                                numcuentaiva = sentFuncion.Descripcion_Tabla("CUENTAIVAHABER", "CONPARAMETRO", "CODEMPRESA", EmpCodigo, EmpCodigo)
                                                Do While rs.Read
                                                    ' Maps the source voucher type to the local one: the
                                                    ' local TIPOCOMPROBANTE row with the same
                                                    ' NUMTIPOCOMPRO gives CODCOMPROBANTE, looked up with
                                                    ' company 1.
                                                    codCTACONTA = sentFuncion.Descripcion_Tabla("CODCOMPROBANTE", "TIPOCOMPROBANTE", "NUMTIPOCOMPRO", rs("NUMTIPOCOMPRO"), 1)

                                                    ' A note whose local type and number already exist
                                                    ' in the ledger for the company and date range is
                                                    ' skipped, so running the import again over the same
                                                    ' period copies only the missing ones.
                                                    If LibroCompras.Existe_ComprobanteCOPIA(codCTACONTA, rs("NUMCOMPROBANTE"), EmpCodigo, TextBox7.Text, TextBox8.Text) > 0 Then

                                                        Continue Do

                                                    Else
                                                        ' The supplier is the PROVEEDOR whose RUC equals the
                                                        ' NUMCEDULA column; "0" means none. The first note
                                                        ' without a supplier shows the message and leaves
                                                        ' the sub: Exit Sub still runs both Finally blocks,
                                                        ' notes inserted earlier in this run are not undone
                                                        ' here, and the next run skips them through the
                                                        ' existence check above.
                                                        If sentFuncion.Descripcion_Tabla("CODPROVEEDOR", "PROVEEDOR", "RUC", rs("NUMCEDULA"), EmpCodigo) <> "0" Then
                                                            codPROVEEDOR = sentFuncion.Descripcion_Tabla("CODPROVEEDOR", "PROVEEDOR", "RUC", rs("NUMCEDULA"), EmpCodigo)
                                                            ' The note is booked under the current branch
                                                            ' SucCodigo, not under the source CODSUCURSAL.
                                                            CODSUCURSAL = SucCodigo


                                                        Else
                                                            Mensaje("Existen proveedores de TELVEZA que no se transfirieron a CONTABILIDAD. Favor actualizar.")
                                                            codPROVEEDOR = ""
                                                            CODSUCURSAL = ""
                                                            Exit Sub
                                                        End If
                                                        ' ESTADO 0 and any other value call Insertar with
                                                        ' the same arguments except the last one, 0 or 1.
                                                        ' Each call carries the Haber account and comment,
                                                        ' the Debe account and comment, numcuentaiva, the
                                                        ' source amounts and exchange rates, the cost center
                                                        ' code from TextBox1.Tag and nogenerar.
                                                        If rs("ESTADO") = 0 Then


                                                            LibroCompras.Insertar(UsuCodigo, EmpCodigo, codCTACONTA, CODSUCURSAL, rs("codmoneda"), codPROVEEDOR, TxtConta2.Tag, TextBox5.Text.Trim, TxtConta1.Tag, TextBox4.Text.Trim, numcuentaiva, rs("NUMCOMPROBANTE"), rs("FECCOMPROBANTE"), rs("TIPOIVA"), rs("IMPORTEEXENTA"), 0, rs("IMPORTEGRABADA"), rs("IMPORTEIVA"), rs("COTIZACION1"), rs("COTIZACION2"), rs("IMPORTEBASEIMPO"), TextBox1.Tag, 0, 0, 1, nogenerar, rs("CODTIPOGASTODET"), rs("NROTIMBRADO"), rs("LOCALES"), rs("CANTCUOTAS"), rs("NUMCOMPROBANTEASOC"), rs("NROTIMBRADOASOC"), rs("IMPUTAIVA"), rs("IMPUTAIRE"), rs("IMPUTAIRP_RSP"), rs("NOIMPUTA"), 0)
                                                        Else
                                                            LibroCompras.Insertar(UsuCodigo, EmpCodigo, codCTACONTA, CODSUCURSAL, rs("codmoneda"), codPROVEEDOR, TxtConta2.Tag, TextBox5.Text.Trim, TxtConta1.Tag, TextBox4.Text.Trim, numcuentaiva, rs("NUMCOMPROBANTE"), rs("FECCOMPROBANTE"), rs("TIPOIVA"), rs("IMPORTEEXENTA"), 0, rs("IMPORTEGRABADA"), rs("IMPORTEIVA"), rs("COTIZACION1"), rs("COTIZACION2"), rs("IMPORTEBASEIMPO"), TextBox1.Tag, 0, 0, 1, nogenerar, rs("CODTIPOGASTODET"), rs("NROTIMBRADO"), rs("LOCALES"), rs("CANTCUOTAS"), rs("NUMCOMPROBANTEASOC"), rs("NROTIMBRADOASOC"), rs("IMPUTAIVA"), rs("IMPUTAIRE"), rs("IMPUTAIRP_RSP"), rs("NOIMPUTA"), 1)


                                                        End If
                                                        contador = contador + 1

                                                    End If
                                                Loop
                                                'sabremos cuantas transfirio.

                                                If contador = 0 Then

                                                    ' A count of 0 still shows "Se copiaron 0 ...",
                                                    ' while 12 copied notes give the "correctamente"
                                                    ' text with 12.
                                                    Mensaje("Se copiaron " + CStr(contador) + " notas de creditos de las tiendas")
                                                Else
                                                    Mensaje("Se copiaron correctamente  " + CStr(contador) + " notas de creditos de las tiendas")
                                                End If

                                            Finally
                                                ' Runs on the normal end, on the Exit Sub for a
                                                ' missing supplier and on an exception; with no
                                                ' Catch anywhere here, an exception leaves the click
                                                ' handler after both Finally blocks.
                                                rs.Close()

                                                ''# Cerrar la conexioon con la Base de Datos ###
                                                conx.Close()
                                                '#############################################
                                            End Try
                                        Finally
                                            ' Covers failures before the inner Try exists, such as
                                            ' ExecuteReader throwing; calling Close on an
                                            ' SqlConnection that is already closed does nothing.
                                            conx.Close()
                                        End Try
                                    Else

                                    End If
                                    Dialogo.Dispose()

                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub
    Sub ArmarCondicion()
        '-------------------------------
        condicion = ""

        If TextBox3.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length <> 0 Then
            condicion = condicion & " AND S.NUMSUCURSAL >= @SUCDESDE AND S.NUMSUCURSAL <= @SUCHASTA "
        End If

        If TextBox2.Text.Trim.Length <> 0 And TextBox3.Text.Trim.Length = 0 Then

            condicion = condicion & " AND S.NUMSUCURSAL >= @SUCDESDE "
        End If


        If TextBox2.Text.Trim.Length = 0 And TextBox3.Text.Trim.Length <> 0 Then

            condicion = condicion & " AND S.NUMSUCURSAL <= @SUCHASTA "
        End If
    End Sub
    Private Sub CentroCostoPredeterminado()
        Try
            Dim ds As New DataSet
            ds = sentFuncion.Predeterminado("CODCENTRO", "NUMCENTRO", "DESCENTRO", "CENTROCOSTO", Principal.EmpCodigo, "PRIORIDAD")
        Catch ex As Exception

        Finally

        End Try
    End Sub

    Private Sub MonedaCotizacion()
        Try
            Dim ds As New DataSet

            ds = sentFuncion.Moneda_Cotizacion(Principal.EmpCodigo, 2, Me.TextBox1.Text)

        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Focus entering either radio button is passed on at once to the Debe account box.
    ''' </summary>
    Private Sub RadioButton1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.Enter
        TxtConta1.Focus()
    End Sub

    Private Sub RadioButton2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.Enter
        TxtConta1.Focus()
    End Sub

    ''' <summary>
    ''' Asks before leaving; Yes runs End, which ends the whole process immediately, so
    ''' Confirma_Closing does not save the window state or colors. Any other answer only disposes
    ''' the dialog.
    ''' </summary>
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancelar.Click

        '### Desplegar mensaje en salir del programa ###
        Dim dialogo As New frmMensaje
        dialogo.lblMensaje.Text = "Desea salir del programa de importación?"
        dialogo.ShowDialog()
        If dialogo.DialogResult = DialogResult.Yes Then
            End
        End If
        dialogo.Dispose()
    End Sub

    ''' <summary>
    ''' ComentarioD and ComentarioH mirror the comment boxes when focus leaves them, while
    ''' cmdImportar_Click reads TextBox4 and TextBox5 directly.
    ''' </summary>
    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        ComentarioD = TextBox4.Text
    End Sub

    Private Sub TextBox5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox5.Validated
        ComentarioH = TextBox5.Text
    End Sub

    ''' <summary>
    ''' Typed text that is no date gets the same message as in the import, and the focus goes
    ''' back to the box. An empty box is left for the import to check.
    ''' </summary>
    Private Sub TextBox7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox7.Validated
        If TextBox7.Text.Length <> 0 AndAlso Not IsDate(TextBox7.Text) Then
            Mensaje("La fecha desde introducida no es válida")
            TextBox7.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Same rule for the Hasta date: non-empty text that IsDate rejects gets the message and keeps
    ''' focus, and an empty box is left for the import to reject.
    ''' </summary>
    Private Sub TextBox8_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox8.Validated
        If TextBox8.Text.Length <> 0 AndAlso Not IsDate(TextBox8.Text) Then
            Mensaje("La fecha hasta introducida no es válida")
            TextBox8.Focus()
        End If
    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        TipoIva = 0
    End Sub

    Private Sub RadioButton1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.Validated
        TipoIva = 0
    End Sub

    Private Sub RadioButton2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.Validated
        TipoIva = 1
    End Sub

    ''' <summary>
    ''' Mirror of TxtConta2_Validated for the Debe account: a postable match gives Tag and CuentaD
    ''' the CODPLANCUENTA and Label9 the description; no match empties the box, resets Cuenta to "0"
    ''' and leaves Tag at 0, which blocks the import.
    ''' </summary>
    Private Sub TxtConta1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtConta1.Validated
        '### Buscar si la cuenta Contable Existe ###

        If Me.TxtConta1.Cuenta <> "0" Then
            Me.Label9.Text = ""

            '### Verificación si la cuenta contable esta cargada en la tabla ###
            Dim variable_aux As Long
            variable_aux = sentFuncion.Validar_Tabla("CODPLANCUENTA", "PLANCUENTAS", "NUMPLANCUENTA", Me.TxtConta1.Cuenta, EmpCodigo & "  and asentable = 1")
            '### Traer el codigo ###
            Me.TxtConta1.Tag = variable_aux

            '### Tomar mensaje de la validación ###
            If Me.TxtConta1.Tag = 0 Then 'Si el código deuelve con 0)
                Mensaje("La cuenta contable no existe, Verifique!!!")
                Me.TxtConta1.Cuenta = "0"
                Me.TxtConta1.Text = ""
                Me.TxtConta1.Mask = TxtConta1.Mask
                Me.TxtConta1.Focus()
            Else                    'Si el Codigo exite 
                '### Nombre de la varible donde voy a extraer la descripcion ###
                Dim temp_label As String
                temp_cuentaContable = TxtConta1.Cuenta

                '### Nombre de la descripcion requerida ###

                temp_label = sentFuncion.Descripcion_Tabla("DESPLANCUENTA", "PLANCUENTAS", "NUMPLANCUENTA", TxtConta1.Cuenta, EmpCodigo)
                '### Pasar la Desc al Labe ###
                Me.Label9.Text = temp_label
                CuentaD = TxtConta1.Tag
            End If
        End If
    End Sub

    ''' <summary>
    ''' Me.Close raises Closing, so leaving through this button saves the window state and colors
    ''' via Confirma_Closing.
    ''' </summary>
    Private Sub cmdCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCerrar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only digits, '/', Backspace (8), Enter (13) and '*' (42) get through; any other key becomes
    ''' 0 and is marked Handled, so it never reaches the box. Text such as "1/2/" still passes this
    ''' filter, which is why TextBox7_Validated and cmdImportar_Click run IsDate. Enter moves to the
    ''' Hasta date, and '*' fills today's date from funFecha.
    ''' </summary>
    Private Sub TextBox7_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox7.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim ss As Object
        ss = "0123456789/" & Chr(8) & Chr(13) & Chr(42)
        If InStr(ss, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                TextBox8.Focus()
            End If
            If KeyAscii = 42 Then
                Me.TextBox7.Text = funFecha()
                Mensaje("Fecha de hoy cargada como fecha del comprobante")
                e.Handled = True
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Same filter for the Hasta date; Enter moves on to the lower branch box TextBox2.
    ''' </summary>
    Private Sub TextBox8_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox8.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim ss As Object
        ss = "0123456789/" & Chr(8) & Chr(13) & Chr(42)
        If InStr(ss, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                TextBox2.Focus()
            End If
            If KeyAscii = 42 Then
                Me.TextBox8.Text = funFecha()
                Mensaje("Fecha de hoy cargada como fecha del comprobante")
                e.Handled = True
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Builds today's date as two-digit day, two-digit month and four-digit year joined by '/', so
    ''' day 5 of month 3 begins "05/03/".
    ''' </summary>
    Private Function funFecha() As String
        funFecha = Format(Now, "dd")
        funFecha = funFecha & "/" & Format(Now, "MM")
        funFecha = funFecha & "/" & Format(Now, "yyyy")
    End Function
    ''' <summary>
    ''' From the Haber account, Down goes to the Haber comment and Up to the Debe comment.
    ''' </summary>
    Private Sub TxtConta2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtConta2.KeyDown
        If (e.KeyCode = Keys.Down) Then
            TextBox5.Focus()
        End If
        If (e.KeyCode = Keys.Up) Then
            TextBox4.Focus()
        End If
    End Sub

    ''' <summary>
    ''' From the Debe account, Down goes to the Debe comment and Up to the cost center.
    ''' </summary>
    Private Sub TxtConta1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtConta1.KeyDown
        If (e.KeyCode = Keys.Down) Then
            TextBox4.Focus()
        End If
        If (e.KeyCode = Keys.Up) Then
            TextBox1.Focus()
        End If
    End Sub
    ''' <summary>
    ''' After confirmation, copies master data read through the BD_Ventas.ABD connection into the
    ''' local tables through the Sent classes, one table after another: users, voucher types,
    ''' collectors, sellers, countries, departments, cities, zones and customers. For most of these
    ''' tables only source rows with a code above the local Maximo are read. The first Insertar that
    ''' returns 0 or less shows a message and stops the update, so the tables after it are not
    ''' touched.
    ''' </summary>
    Private Sub cmdClientes_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim Dialogo As New frmMensaje
        Dialogo.lblMensaje.Text = "Desea actualizar los datos desde ventas mayoristas?"
        Dialogo.ShowDialog()

        If Dialogo.DialogResult = DialogResult.Yes Then
            Dim conx As New System.Data.SqlClient.SqlConnection
            Dim bd1 As BD_Ventas.ABD = New BD_Ventas.ABD
            Dim adaptador As New SqlDataAdapter
            Dim comando As New System.Data.SqlClient.SqlCommand

            Dim cadena1 As String
            Dim cadena3 As Boolean
            conx = bd1.Abrir()
            Dim rs As SqlDataReader

            ''USUARIOS
            cadena1 = sentFuncion.Maximo("CODUSUARIO", "USUARIO")
            Dim sqlUsuario As String = ""
            sqlUsuario = "SELECT DISTINCT DESUSUARIO,CODEMPRESA, CODUSUARIO, PASSUSUARIO, NIVELCUENTA, USUGRA, FECGRA FROM TELVEZA.dbo.USUARIO U " & vbCrLf & _
                      " WHERE LTRIM(RTRIM(U.DESUSUARIO)) NOT IN  " & vbCrLf & _
                      " (SELECT LTRIM(RTRIM(DESUSUARIO)) FROM USUARIO) " & vbCrLf
            Try
                comando = New SqlCommand(sqlUsuario, conx)
                rs = comando.ExecuteReader()
                Dim Usuario As sentUsuario.Usuario
                Usuario = New sentUsuario.Usuario
                Do While rs.Read
                    Usuario.Insertar(rs("CODUSUARIO"), rs("DESUSUARIO"), rs("PASSUSUARIO"), rs("NIVELCUENTA"), UsuCodigo)


                Loop
                rs.Close()
            Finally

            End Try


            ' cadena1 is the highest local code; concatenated into the WHERE, it limits the read
            ' to source rows with a larger code, so a local maximum of 40 reads only codes 41 and
            ' up.
            cadena1 = sentFuncion.Maximo("codcomprobante", "tipocomprobante")
            Dim sqlTipoComprobante As String = ""
            sqlTipoComprobante = " /*tipocomprobante*/ " & _
                        " select codcomprobante, isnull(codplancuenta,0) as codplancuenta," & _
                        " codusuario, codempresa, " & _
                        " isnull(numtipocompro, '') as numtipocompro,  " & _
                        " isnull(descomprobante, '') as descomprobante,  " & _
                        " isnull(compras, 0) as compras,  " & _
                        " isnull(ventas,  0) as ventas,  " & _
                        " isnull(cobros,  0) as cobros,  " & _
                        " isnull(pagos,  0) as pagos,  " & _
                        " isnull(inventario,  0) as inventario,  " & _
                        " isnull(conventas,  0) as conventas,  " & _
                        " isnull(concompras,  0) as concompras,  " & _
                        " isnull(ncredito,  0) as ncredito,  " & _
                        " isnull(ndebito,  0) as ndebito,  " & _
                        " isnull(otros, 0) as otros  " & _
                        " from tipocomprobante " & _
                        " WHERE tipocomprobante.codcomprobante > " & cadena1 & ""

            Try
                comando = New SqlCommand(sqlTipoComprobante, conx)
                rs = comando.ExecuteReader()

                Dim tipocomprobante As SentComprobante.Comprobante
                tipocomprobante = New SentComprobante.Comprobante

                ' Each voucher type is inserted under the current user and company, not the source
                ' ones.
                Do While rs.Read
                    If (tipocomprobante.Insertar(UsuCodigo, EmpCodigo, rs("NUMTIPOCOMPRO"), rs("DESCOMPROBANTE"), rs("COMPRAS"), rs("VENTAS"), rs("COBROS"), rs("PAGOS"), rs("INVENTARIO"), rs("CONVENTAS"), rs("CONCOMPRAS"), rs("ncredito"), rs("ndebito"), rs("otros"), rs("CODPLANCUENTA"))) > 0 Then

                    Else
                        Mensaje("No se completo la actualización de tipo de comprobante, reintente")
                        Exit Sub
                    End If

                Loop
                rs.Close()

            Finally

            End Try

            ' Same high-code pattern for collectors, passing the source CODCOBRADOR as the first
            ' Insertar argument; sellers, countries, cities and zones below follow the same shape.
            cadena1 = sentFuncion.Maximo("CODCOBRADOR", "COBRADOR")


            Dim sqlCobrador As String = ""
            sqlCobrador = " /*Cobrador*/ " & _
                    " select CODCOBRADOR, CODUSUARIO, CODEMPRESA, NUMCOBRADOR, USUARIO, DESCOBRADOR, FECGRA  " & _
                    " from COBRADOR  " & _
                    " WHERE COBRADOR.CODCOBRADOR > " & cadena1 & ""


            Try
                comando = New SqlCommand(sqlCobrador, conx)
                rs = comando.ExecuteReader()

                Dim COBRADOR As SentCobrador.Cobrador
                COBRADOR = New SentCobrador.Cobrador
                Do While rs.Read
                    If (COBRADOR.Insertar(rs("CODCOBRADOR"), UsuCodigo, EmpCodigo, rs("NUMCOBRADOR"), rs("DESCOBRADOR"), Principal.UsuCodigo)) > 0 Then

                    Else
                        Mensaje("No se completo la actualización de cobrador, reintente")
                        Exit Sub
                    End If

                Loop
                rs.Close()
            Finally

            End Try


            '' VENDEDOR'
            cadena1 = sentFuncion.Maximo("CODVENDEDOR", "VENDEDOR")


            Dim sqlVendedor As String = ""

            sqlVendedor = " /*Vendedor*/ " & _
                    " select CODVENDEDOR, CODUSUARIO, CODEMPRESA, NUMVENDEDOR, USUARIO, DESVENDEDOR, FECGRA " & _
                    " from VENDEDOR " & _
                    " WHERE VENDEDOR.CODVENDEDOR  > " & cadena1 & ""

            Try
                comando = New SqlCommand(sqlVendedor, conx)
                rs = comando.ExecuteReader()

                Dim VENDEDOR As SentVendedor.Vendedor
                VENDEDOR = New SentVendedor.Vendedor
                Do While rs.Read
                    If (VENDEDOR.Insertar(rs("CODVENDEDOR"), UsuCodigo, EmpCodigo, rs("NUMVENDEDOR"), rs("DESVENDEDOR"), Principal.UsuCodigo)) > 0 Then

                    Else
                        Mensaje("No se completo la actualización de vendedor, reintente")
                        Exit Sub
                    End If

                Loop
                rs.Close()
            Finally

            End Try

            cadena1 = sentFuncion.Maximo("CODPAIS", "PAIS")

            Dim sqlPais As String = ""
            sqlPais = " /*PAIS*/ " & _
                     " select CODpais, CODUSUARIO, CODEMPRESA, NUMpais, DESpais, PRIORIDAD, FECGRA " & _
                     " from PAIS " & _
                     " WHERE CODPAIS > " & cadena1 & ""
            Try
                comando = New SqlCommand(sqlPais, conx)
                rs = comando.ExecuteReader()

                Dim PAIS As SentPais.Pais
                PAIS = New SentPais.Pais
                Do While rs.Read
                    If (PAIS.Insertar(rs("CODPAIS"), UsuCodigo, EmpCodigo, rs("NUMPAIS"), rs("DESPAIS"), rs("PRIORIDAD"))) > 0 Then

                    Else
                        Mensaje("No se completo la actualización de país, reintente")
                        Exit Sub
                    End If

                Loop
                rs.Close()
            Finally

            End Try


            cadena1 = sentFuncion.Maximo("CODPAIS", "PAIS")
            Dim sqlDepartamento As String = ""
            sqlDepartamento = " /*DEPARTAMENTO*/ " & _
                  " select CODDEPARTAMENTO, CODUSUARIO, CODEMPRESA, CODPAIS, NUMDEPARTAMENTO, DESDEPARTAMENTO, FECGRA " & _
                  " from DEPARTAMENTO " & _
                  " WHERE DEPARTAMENTO.CODDEPARTAMENTO > " & cadena1 & ""
            Try
                comando = New SqlCommand(sqlDepartamento, conx)
                rs = comando.ExecuteReader()

                Dim DEPARTAMENTO As SentDepartamento.Departamento
                DEPARTAMENTO = New SentDepartamento.Departamento
                Do While rs.Read
                    If (DEPARTAMENTO.Insertar(rs("CODDEPARTAMENTO"), UsuCodigo, EmpCodigo, rs("NUMDEPARTAMENTO"), rs("DESDEPARTAMENTO"), rs("CODPAIS"))) > 0 Then

                    Else
                        Mensaje("No se completo la actualización de departamento, reintente")
                        Exit Sub
                    End If

                Loop
                rs.Close()
            Finally

            End Try




            '' CIUDAD'
            cadena1 = sentFuncion.Maximo("CODCIUDAD", "CIUDAD")


            Dim sqlCiudad As String = ""
            sqlCiudad = " /*CIUDAD*/ " & _
                  " select CODCIUDAD, CODUSUARIO, CODEMPRESA, CODDEPARTAMENTO, NUMCIUDAD, DESCIUDAD, FECGRA " & _
                  " from CIUDAD " & _
                  " WHERE CIUDAD.CODCIUDAD  > " & cadena1 & ""
            Try
                comando = New SqlCommand(sqlCiudad, conx)
                rs = comando.ExecuteReader()

                Dim CIUDAD As SentCiudad.Ciudad
                CIUDAD = New SentCiudad.Ciudad
                Do While rs.Read
                    If (CIUDAD.Insertar(rs("CODCIUDAD"), UsuCodigo, EmpCodigo, rs("NUMCIUDAD"), rs("DESCIUDAD"), rs("CODDEPARTAMENTO"))) > 0 Then

                    Else
                        Mensaje("No se completo la actualización de ciudad, reintente")
                        Exit Sub
                    End If

                Loop
                rs.Close()
            Finally

            End Try


            '' ZONA'
            cadena1 = sentFuncion.Maximo("CODZONA", "ZONA")


            Dim sqlZona As String = ""
            sqlZona = " /*ZONA*/ " & _
                " select CODZONA, CODSUCURSAL, CODUSUARIO, CODEMPRESA, CODCIUDAD, NUMZONA, DESZONA, FECGRA " & _
                " from ZONA " & _
                " WHERE ZONA.CODZONA > " & cadena1 & ""


            Try
                comando = New SqlCommand(sqlZona, conx)
                rs = comando.ExecuteReader()

                Dim ZONA As SentZona.Zona
                ZONA = New SentZona.Zona
                Do While rs.Read
                    If (ZONA.Insertar(rs("CODZONA"), UsuCodigo, EmpCodigo, rs("NUMZONA"), rs("DESZONA"), rs("CODCIUDAD"))) > 0 Then

                    Else
                        Mensaje("No se completo la actualización de zona, reintente")
                        Exit Sub
                    End If

                Loop
                rs.Close()
            Finally

            End Try


            '' CLIENTES'
            cadena1 = sentFuncion.Maximo("CODCLIENTE", "CLIENTES")


            Dim sqlClientes As String = ""

            ' Customers come from sales between the TextBox7 and TextBox8 dates, grouped by
            ' NUMCLIENTE so each customer number yields one row, leaving out numbers already
            ' present in the CLIENTES table the subquery names; every other column takes its MAX.
            ' GUION is the second-to-last character of the RUC.
            sqlClientes = sqlClientes & " select MAX(LTRIM(RTRIM(C.CODCLIENTE))) AS CODCLIENTE,  " & vbCrLf & _
                     "  MAX(LTRIM(RTRIM(NUMCLIENTE))) AS NUMCLIENTE,  " & vbCrLf & _
                     " MAX(LTRIM(RTRIM(NOMBRE))) AS NOMBRE, " & vbCrLf & _
                     " MAX(RTRIM(LTRIM(APELLIDO))) AS APELLIDO, " & vbCrLf & _
                     " MAX(RTRIM(LTRIM(C.CODUSUARIO))) AS CODUSUARIO, " & vbCrLf & _
                     " MAX(RTRIM(LTRIM(C.CODEMPRESA))) AS CODEMPRESA, " & vbCrLf & _
                     " ISNULL(MAX(CODPLANCUENTA), 0) AS CODPLANCUENTA, " & vbCrLf & _
                     " MAX(CODZONA) AS CODZONA, " & vbCrLf & _
                     " MAX(CODCOBRADOR) AS CODCOBRADOR," & vbCrLf & _
                     " MAX(C.CODVENDEDOR) AS CODVENDEDOR, " & vbCrLf & _
                     " MAX(CODTIPOCLIENTE) AS CODTIPOCLIENTE, " & vbCrLf & _
                     " MAX(LTRIM(RTRIM(NUMCEDULA))) AS NUMCEDULA,  " & vbCrLf & _
                     " MAX(LTRIM(RTRIM(RUC))) AS RUC, " & vbCrLf & _
                     " MAX(LTRIM(RTRIM(DIRECCION))) AS DIRECCION, " & vbCrLf & _
                     " MAX(LTRIM(RTRIM(TELEFONO))) AS TELEFONO, " & vbCrLf & _
                     " MAX(RTRIM(LTRIM(CELULAR))) AS CELULAR, " & vbCrLf & _
                     " MAX(RTRIM(LTRIM(FAX))) AS FAX," & vbCrLf & _
                     " MAX(RTRIM(LTRIM(EMAIL))) AS EMAIL, " & vbCrLf & _
                     " MAX(LTRIM(RTRIM(WEB))) AS WEB, " & vbCrLf & _
                     " MAX(LTRIM(RTRIM(LIMCREDITO))) AS LIMCREDITO,  " & vbCrLf & _
                     " MAX(LTRIM(RTRIM(FECHAINGRESO))) AS FECHAINGRESO, " & vbCrLf & _
                     " MAX(RTRIM(LTRIM(C.FECGRA))) AS FECGRA, " & vbCrLf & _
                     " MAX(PORCENTAJE) AS PORCENTAJE, " & vbCrLf & _
                     "   MAX(RTRIM(LTRIM(OBSERVACION))) AS OBSERVACION , " & vbCrLf & _
                     "  " & vbCrLf & _
                     " LTRIM(rTRIM(SUBSTRING(RTRIM(LTRIM(max(C.RUC))),LEN(RTRIM(LTRIM(max(C.RUC))))-1,1))) AS GUION " & vbCrLf & _
                     " " & vbCrLf & _
                     "  " & vbCrLf & _
                     " FROM VENTAS V " & vbCrLf & _
                     " INNER JOIN CLIENTES  C ON V.CODCLIENTE  = C.CODCLIENTE " & vbCrLf & _
                     " WHERE V.CODEMPRESA = " & EmpCodigo & " AND V.FECHAVENTA BETWEEN CAST(@FECHADESDE AS DATETIME) AND CAST(@FECHAHASTA AS DATETIME) " & vbCrLf & _
                     " AND LTRIM(RTRIM(C.NUMCLIENTE)) NOT IN " & vbCrLf & _
                     " (SELECT CC.NUMCLIENTE FROM  CONTA49.DBO.CLIENTES CC) " & vbCrLf & _
                     " group by NUMCLIENTE " & vbCrLf

            ' cadena3 records whether at least one customer was inserted and chooses between the
            ' two closing messages.
            cadena3 = False
            Try
                comando = New SqlCommand(sqlClientes, conx)
                comando.Parameters.AddWithValue("@FECHADESDE", TextBox7.Text.Trim())
                comando.Parameters.AddWithValue("@FECHAHASTA", TextBox8.Text.Trim())
                rs = comando.ExecuteReader()

                Dim CLIENTES As SentClientes.Clientes
                Dim LimCredito As String
                Dim PorcentajeS As String

                CLIENTES = New SentClientes.Clientes

                Do While rs.Read
                    ' LIMCREDITO and PORCENTAJE are read as text and their decimal commas replaced
                    ' with points before Insertar, so "1500,50" is passed as "1500.50".
                    LimCredito = rs("LIMCREDITO")
                    PorcentajeS = rs("PORCENTAJE")


                    If CLIENTES.Insertar(rs("NUMCLIENTE"), rs("NOMBRE"), rs("APELLIDO"), UsuCodigo, EmpCodigo, rs("CODPLANCUENTA"), rs("CODZONA"), rs("CODCOBRADOR"), rs("CODVENDEDOR"), rs("CODTIPOCLIENTE"), rs("NUMCEDULA"), rs("RUC"), rs("DIRECCION"), rs("TELEFONO"), rs("CELULAR"), rs("FAX"), rs("EMAIL"), rs("WEB"), LimCredito.Replace(",", "."), rs("FECHAINGRESO"), PorcentajeS.Replace(",", "."), rs("OBSERVACION"), 0, "") > 0 Then
                        cadena3 = True
                    Else
                        Mensaje("No se completo la actualización de clientes, reintente")
                        Exit Sub
                    End If

                Loop
                rs.Close()

                If cadena3 = False Then
                    Mensaje("No existen registros para actualizar")

                Else
                    Mensaje("Se actualizaron correctamente los datos")
                End If
            Catch ex As Exception
                ' Only the customer step has a Catch; any exception in it ends with the generic
                ' error message.
                Mensaje("Ha ocurrido un error al tratar de actualizar los datos!!")
            Finally

            End Try

        Else

        End If
        Dialogo.Dispose()
    End Sub
    ''' <summary>
    ''' After confirmation and with both dates filled, creates a supplier for each customer ID that
    ''' had a credit note in the date range and is not yet among the suppliers. Rows are read into a
    ''' DataTable first, so no reader stays open while the Insertar calls run. Each supplier gets
    ''' the local zone that matches the source zone's number or, failing that, its description. The
    ''' wait cursor is shown during the work and restored on each exit path that reaches a
    ''' Cursors.Default line.
    ''' </summary>
    Private Sub cmdClientes_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClientes.Click


        Dim Dialogo As New frmMensaje
        Dialogo.lblMensaje.Text = "Desea actualizar la lista de Proveedores?"
        Dialogo.ShowDialog()
        Dim bandera As Boolean
        bandera = False
        If Dialogo.DialogResult = DialogResult.Yes Then
            Dim conx As New System.Data.SqlClient.SqlConnection
            Dim bd1 As BD_Ventas.ABD = New BD_Ventas.ABD
            Dim adaptador As New SqlDataAdapter
            Dim comando As New System.Data.SqlClient.SqlCommand
            Dim CantFilas As Integer
            '' PROVEEDOR'

            Me.Cursor = Cursors.WaitCursor

            ' The first test catches both dates empty and the next two each single empty date; all
            ' show the same MsgBox, with focus on TextBox7 unless only TextBox8 is empty.
            If TextBox7.Text = "" And TextBox8.Text = "" Then
                MsgBox("Debe ingresar el rango de fecha que desea realizar la operacion, favor ingresar, gracias", MsgBoxStyle.Exclamation)
                Me.Cursor = Cursors.Default
                TextBox7.Focus()
                Exit Sub
            End If
            If TextBox7.Text = "" Then
                MsgBox("Debe ingresar el rango de fecha que desea realizar la operacion, favor ingresar, gracias", MsgBoxStyle.Exclamation)
                Me.Cursor = Cursors.Default
                TextBox7.Focus()
                Exit Sub
            End If
            If TextBox8.Text = "" Then
                MsgBox("Debe ingresar el rango de fecha que desea realizar la operacion, favor ingresar, gracias", MsgBoxStyle.Exclamation)
                Me.Cursor = Cursors.Default
                TextBox8.Focus()
                Exit Sub
            End If

            Dim sql As String = ""

            ' NUMPROVEEDOR is the customer number plus " NC", so "120" becomes "120 NC". NUMCEDULA
            ' is the cedula when it is not blank; otherwise it is the part of the RUC before '-'.
            ' SUBSTRING from 0 with length CHARINDEX returns CHARINDEX - 1 characters, so
            ' "80012345-6" gives "80012345", and a RUC without '-' gives ''. Rows are grouped by
            ' the cedula and that part of the RUC, so each ID gives one supplier, customers with
            ' only a RUC included, and the other columns take their MAX. GUION
            ' is the second-to-last character of the RUC, for example "-" in "80012345-6".
            sql = "select MAX(d.CODUSUARIO) as CODUSUARIO , " & vbCrLf & _
                     "  MAx(D.CODEMPRESA) AS CODEMPRESA,  " & vbCrLf & _
                     "  max(C.CODZONA) AS CODZONA, " & vbCrLf & _
                     "  max(4) AS CODPLANCUENTA,  " & vbCrLf & _
                     "  max(RTRIM(LTRIM(C.NUMCLIENTE))) + ' '+ 'NC' AS  NUMPROVEEDOR, " & vbCrLf & _
                     "  max(RTRIM(LTRIM(C.NOMBRE))) AS NOMBRE, " & vbCrLf & _
                     " max(RTRIM(LTRIM(C.APELLIDO))) AS APELLIDO, " & vbCrLf & _
                     " CASE " & vbCrLf & _
                     " WHEN LEN(RTRIM(LTRIM(C.NUMCEDULA))) > 0 THEN " & vbCrLf & _
                     " RTrim(LTrim(C.NUMCEDULA)) " & vbCrLf & _
                     " Else " & vbCrLf & _
                     " SUBSTRING(MAX(RTRIM(LTRIM(C.RUC))),0,CHARINDEX('-', MAX(RTRIM(LTRIM(C.RUC))))) " & vbCrLf & _
                     " END AS NUMCEDULA, " & vbCrLf & _
                     " REPLACE(ltrim(rtrim(max(C.RUC))),' ','') AS RUC, " & vbCrLf & _
                     " max(RTRIM(LTRIM(C.DIRECCION))) AS DIRECCION, " & vbCrLf & _
                     " max(RTRIM(LTRIM(C.TELEFONO))) AS TELEFONO, " & vbCrLf & _
                     " max(RTRIM(LTRIM(C.CELULAR))) AS CELULAR, " & vbCrLf & _
                     " max(RTRIM(LTRIM(C.FAX))) AS FAX , " & vbCrLf & _
                     " max(RTRIM(LTRIM(C.EMAIL))) AS EMAIL, " & vbCrLf & _
                     " max(RTRIM(LTRIM(C.WEB))) AS WEB, " & vbCrLf & _
                     " max(RTRIM(LTRIM(C.OBSERVACION))) AS OBSERVACION, " & vbCrLf & _
                     " max(0) AS EXENTO, " & vbCrLf & _
                     " max(0) AS DIASVENCIMIENTO, " & vbCrLf & _
                     " max(D.CODSUCURSAL) AS CODSUCURSAL " & vbCrLf & _
                     " ,LTRIM(rTRIM(SUBSTRING(RTRIM(LTRIM(max(C.RUC))),LEN(RTRIM(LTRIM(max(C.RUC))))-1,1))) AS GUION " & vbCrLf & _
                     " from TELVEZA.dbo.DEVOLUCION D " & vbCrLf & _
                     " inner join TELVEZA.DBO.CLIENTES   C ON D.CODCLIENTE = C.CODCLIENTE " & vbCrLf & _
                     " WHERE D.CODEMPRESA = " & EmpCodigo & _
                     "  AND  D.FECHADEVOLUCION BETWEEN cast(@FECHADESDE as datetime) AND  cast(@FECHAHASTA" & _
                     " as  datetime) " & vbCrLf & _
                     " AND IIF(LEN(RTRIM(LTRIM(C.NUMCEDULA))) > 0, " & vbCrLf & _
                     " RTRIM(LTRIM(C.NUMCEDULA)), " & vbCrLf & _
                     " SUBSTRING(RTRIM(LTRIM(C.RUC)),0,CHARINDEX('-', RTRIM(LTRIM(C.RUC))))) NOT IN" & vbCrLf & _
                     " (SELECT CASE " & vbCrLf & _
                     " WHEN LEN(RTRIM(LTRIM(NUMCEDULA))) > 0 THEN " & vbCrLf & _
                     " RTrim(LTrim(NUMCEDULA)) " & vbCrLf & _
                     " Else " & vbCrLf & _
                     " SUBSTRING(RTRIM(LTRIM(RUC)),0,CHARINDEX('-', RTRIM(LTRIM(RUC)))) " & vbCrLf & _
                     " END NUMCEDULA FROM PROVEEDOR) " & vbCrLf & _
                     "  group by NUMCEDULA, SUBSTRING(RTRIM(LTRIM(C.RUC)),0,CHARINDEX('-', RTRIM(LTRIM(C.RUC)))) " & vbCrLf


            conx = bd1.Abrir()
            Try
                comando.Connection = conx
                comando.CommandText = sql
                ' CommandTimeout is in seconds, so 300000 allows over 83 hours before the command
                ' is cancelled.
                comando.CommandTimeout = 300000
                comando.Parameters.AddWithValue("@FECHADESDE", Me.TextBox7.Text)
                comando.Parameters.AddWithValue("@FECHAHASTA", Me.TextBox8.Text)
                Dim Proveedor As SentProveedor.Proveedor
                Dim CODZONA, CODZONA2, GUION As String
                Proveedor = New SentProveedor.Proveedor
                ' Fill leaves the connection open because it was already open, and the Finally
                ' below closes it.
                adaptador = New SqlDataAdapter(comando)
                Dim tabla As New DataTable

                adaptador.Fill(tabla)
                CantFilas = tabla.Rows.Count
                For Each Fila As DataRow In tabla.Rows

                    ' Zones are matched by meaning, not by code: the source zone's NUMZONA is read
                    ' through Descripcion_Tabla_VENTAS and the local CODZONA looked up by that
                    ' number. If no local zone has that number ("0"), the source DESZONA is
                    ' matched against local descriptions instead, and the result of that second
                    ' lookup is used as it stands.
                    CODZONA = sentFuncion.Descripcion_Tabla_VENTAS("NUMZONA", "ZONA", "CODZONA", Fila("CODZONA"), Principal.EmpCodigo)
                    CODZONA2 = sentFuncion.Descripcion_Tabla("CODZONA", "ZONA", "NUMZONA", CODZONA.Trim(), Principal.EmpCodigo)
                    If CODZONA2 = "0" Then
                        CODZONA = sentFuncion.Descripcion_Tabla_VENTAS("DESZONA", "ZONA", "CODZONA", Fila("CODZONA"), Principal.EmpCodigo)
                        CODZONA2 = sentFuncion.Descripcion_Tabla("CODZONA", "ZONA", "DESZONA", CODZONA.Trim(), Principal.EmpCodigo)
                    End If
                    ' The import finds the supplier by the customer's RUC, or by the cedula when the
                    ' customer has no RUC, so that key is what goes into RUC.
                    If Not Fila("GUION") & "" = "-" Then
                        ' Traced: RUC "80012345-6" has GUION "-" and is used as is; RUC "80012345"
                        ' has GUION "4" and, being non-blank, is also used; an empty or null RUC
                        ' gives an empty GUION and the NUMCEDULA column goes in. Concatenating ""
                        ' turns a DBNull GUION into an empty string before the comparison.
                        GUION = IIf(Trim(Fila("RUC") & "") = "", Fila("NUMCEDULA"), Fila("RUC"))
                    Else
                        GUION = Fila("RUC")
                    End If

                    ' Proveedor.Insertar gets 0 first, the customer number plus " NC" as supplier
                    ' number, the ID from the query as NUMCEDULA, the key chosen above as RUC, the
                    ' matched local zone and the CODPLANCUENTA of 4 from the query. A result of 0
                    ' or less stops the update with a message; suppliers added before it are not
                    ' undone here, and a later run leaves them out because their ID is then found
                    ' among the suppliers.
                    If Proveedor.Insertar(0, Principal.UsuCodigo, Principal.EmpCodigo, Fila("NUMPROVEEDOR"), Fila("APELLIDO"), Fila("NOMBRE"), Fila("NUMCEDULA"), GUION, Fila("DIRECCION"), Fila("TELEFONO"), Fila("CELULAR"), Fila("FAX"), Fila("EMAIL"), Fila("WEB"), Fila("OBSERVACION"), CODZONA2, Fila("CODPLANCUENTA")) > 0 Then
                        bandera = True
                    Else
                        Me.Cursor = Cursors.Default
                        Mensaje("No se completo la actualización de proveedores, reintente")

                        Exit Sub
                    End If
                Next


                Me.Cursor = Cursors.Default
                ' bandera becomes True once any supplier is inserted; False means the query found
                ' no missing customer, and the "already updated" message appears.
                If bandera = False Then
                    Mensaje("Los datos ya han sido actualizados")

                Else
                    Mensaje("Se actualizaron correctamente los datos")
                End If



            Catch ex As Exception
                Me.Cursor = Cursors.Default
                Mensaje("Ha ocurrido un error al tratar de actualizar los datos!!")
            Finally
                conx.Close()
            End Try

        End If
        Dialogo.Dispose()
    End Sub

    Private Sub TxtConta1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtConta1.TextChanged

    End Sub

    Private Sub TextBox5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox5.TextChanged

    End Sub

    Private Sub TextBox11_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            cmdImportar.Focus()
        End If
    End Sub

    Private Sub TextBox11_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub TextBox11_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If (e.KeyCode = Keys.Down) Then
            TextBox7.Focus()
        End If
        If (e.KeyCode = Keys.Up) Then
            TextBox5.Focus()
        End If
    End Sub

    Private Sub TextBox8_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox8.TextChanged

    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        If (e.KeyCode = Keys.Down) Then
            TextBox3.Focus()
        End If
        If (e.KeyCode = Keys.Up) Then
            TextBox8.Focus()
        End If
    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged

    End Sub

    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TextBox3.KeyDown
        If e.KeyCode = Keys.Down Then
            TextBox1.Focus()
        End If
        If e.KeyCode = Keys.Up Then
            TextBox2.Focus()
        End If
    End Sub

    Private Sub TextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox4.TextChanged

    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged

    End Sub

    ''' <summary>
    ''' Enter moves to TextBox3; '*' opens the branch search and binds the box to the picked
    ''' branch's NUMSUCURSAL, the same way TextBox1 does for cost centers. The number left here is
    ''' what ArmarCondicion compares with S.NUMSUCURSAL.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress

        Select Case Asc(e.KeyChar)
            Case 13
                TextBox3.Focus()

            Case Is = 42
                Dim ds As New DataSet

                buscar_tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL")
                Me.TextBox2.DataBindings.Clear()
                ds.Dispose()
                ds.Clear()

                ds = sentFuncion.DsRecorrerTabla("NUMSUCURSAL", "SUCURSAL", "CODSUCURSAL", Val(campo_clave_tablas), Principal.EmpCodigo)
                Me.TextBox2.DataBindings.Add(New Binding("Text", ds, "Table.NUMCODIGO"))
                TextBox2.Text = TextBox2.Text.Trim
                e.Handled = True
            Case Is = 0
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Same as TextBox2 for the upper branch bound; Enter wraps round to the cost center box
    ''' TextBox1.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim c As Short
        c = Asc(e.KeyChar)
        If c = 13 Then
            TextBox1.Focus()
        End If

        If c = 42 Then
            Dim m_ds As Data.DataSet
            m_ds = New Data.DataSet
            buscar_tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL")
            TextBox3.DataBindings.Clear()
            m_ds.Dispose()
            m_ds.Clear()
            m_ds = sentFuncion.DsRecorrerTabla("NUMSUCURSAL", "SUCURSAL", "CODSUCURSAL", Val(campo_clave_tablas), Principal.EmpCodigo)
            TextBox3.DataBindings.Add(New System.Windows.Forms.Binding("Text", m_ds, "Table.NUMCODIGO"))
            TextBox3.Text = TextBox3.Text.Trim()
            e.Handled = True
        End If

        If c = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TxtConta2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtConta2.TextChanged

    End Sub

    Private Sub TextBox7_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox7.TextChanged

    End Sub

    ''' <summary>
    ''' Reverts imported credit notes for the current branch through SentLibroCompra.LibroCompra,
    ''' the class the import writes through. Each piece of filtro starts with AND, so it is added
    ''' after a condition REVERTIRIMPORT already has.
    ''' </summary>
    Private Sub Button1_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click, cmdRevertir.Click
        Dim filtro, SUBQUERY As String
        Dim LibroCompras As SentLibroCompra.LibroCompra
        LibroCompras = New SentLibroCompra.LibroCompra
        Dim rs As SqlDataReader
        filtro = ""
        Dim Dialogo As New frmMensaje
        Dialogo.lblMensaje.Text = "Desea revertir las devoluciones de las tiendas?"
        Dialogo.ShowDialog()
        If Dialogo.DialogResult = DialogResult.Yes Then
            ' Dates are checked only when typed, so an empty date is allowed here, unlike in the
            ' import.
            If TextBox7.Text.Length <> 0 AndAlso Not IsDate(TextBox7.Text) Then
                Mensaje("La fecha desde introducida no es válida")
                TextBox7.Focus()
                Exit Sub
            End If
            If TextBox8.Text.Length <> 0 AndAlso Not IsDate(TextBox8.Text) Then
                Mensaje("La fecha hasta introducida no es válida")
                TextBox8.Focus()
                Exit Sub
            End If
            Me.Cursor = Cursors.WaitCursor

            Try

                ' Reads the current branch SucCodigo from SUCURSAL, with the extra AND carried in
                ' the company argument; the loop keeps the Numcodigo of the last row read. If no
                ' row matches, SUBQUERY stays Nothing and the branch filter compares with ''.
                rs = sentFuncion.Buscar("CODSUCURSAL", "NUMSUCURSAL", "DESSUCURSAL", "SUCURSAL", "1 AND CODSUCURSAL = " & SucCodigo, 0, "")

                ' Date filter: both dates give the range between them, a single date gives just
                ' that one day, and neither gives no date filter, so every import of the branch is
                ' reverted. Single quotes are doubled, so a'b is sent as 'a''b' inside the
                ' literal.
                If Not TextBox7.Text.Length = 0 And Not TextBox8.Text.Length = 0 Then
                    filtro = filtro + "AND C.FECCOMPROBANTE BETWEEN '" & TextBox7.Text.Replace("'", "''") & "' AND  '" & TextBox8.Text.Replace("'", "''") & "' "
                End If

                If Not TextBox7.Text.Length = 0 And TextBox8.Text.Length = 0 Then
                    filtro = filtro + "AND C.FECCOMPROBANTE BETWEEN '" & TextBox7.Text.Replace("'", "''") & "' AND  '" & TextBox7.Text.Replace("'", "''") & "' "
                End If
                If TextBox7.Text.Length = 0 And Not TextBox8.Text.Length = 0 Then
                    filtro = filtro + "AND C.FECCOMPROBANTE BETWEEN '" & TextBox8.Text.Replace("'", "''") & "' AND  '" & TextBox8.Text.Replace("'", "''") & "' "
                End If
                Do While rs.Read
                    SUBQUERY = rs("Numcodigo")
                Loop
                rs.Close()

                filtro = filtro + "AND S.NUMSUCURSAL = '" & SUBQUERY & "'"

                ' REVERTIRIMPORT receives a filter shaped like "AND C.FECCOMPROBANTE BETWEEN 'x'
                ' AND 'y' AND S.NUMSUCURSAL = '2'"; the success box follows the call, and an
                ' exception shows its message instead.
                LibroCompras.REVERTIRIMPORT(filtro)
                Me.Cursor = Cursors.Default
                MsgBox("Registros eliminados correctamente", MsgBoxStyle.Exclamation)

            Catch ex As Exception
                Me.Cursor = Cursors.Default
                MsgBox(ex.Message)
            End Try

        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Opens another instance of this same form modally; it runs its own Load, reading the settings
    ''' file and presetting the accounts again, while this instance waits until it closes.
    ''' </summary>
    Private Sub btnNotaCredito_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNotaCredito.Click
        Dim form As New ConfirmaNetDevolucion
        form.ShowDialog()
    End Sub

    ''' <summary>
    ''' After confirmation, copies master data read through the BD.ABD connection table by table:
    ''' users whose trimmed name is new, then voucher types, collectors, sellers, countries,
    ''' departments, cities and zones whose trimmed number and description are both new, then
    ''' customers whose cedula and number are both new. The first Insertar that returns 0 or less
    ''' shows a message and stops the update.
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
            conn = c.Abrir

            CODIGO = sentFuncion.Maximo("CODUSUARIO", "USUARIO")

            Dim SQU As String = ""
            SQU = "SELECT DISTINCT DESUSUARIO,CODEMPRESA, CODUSUARIO, PASSUSUARIO, NIVELCUENTA, USUGRA, FECGRA " & _
                        "FROM SHOPPING.dbo.USUARIO U " & _
                                vbCrLf & " WHERE LTRIM(RTRIM(U.DESUSUARIO)) NOT IN  " & _
                                vbCrLf & " (SELECT LTRIM(RTRIM(DESUSUARIO)) FROM USUARIO) " & _
                                vbCrLf


            Try

                cmd = New SqlCommand(SQU, conn)
                dr = cmd.ExecuteReader

                Dim oUsuario As sentUsuario.Usuario = New sentUsuario.Usuario
                Dim FECGRA As String

                While dr.Read

                    oUsuario.Insertar( _
                                    dr.Item("CODUSUARIO"), _
                                    dr.Item("DESUSUARIO"), _
                                    dr.Item("PASSUSUARIO"), _
                                    dr.Item("NIVELCUENTA"), _
                                    Principal.UsuCodigo)

                End While

                dr.Close()

            Finally

            End Try


            CODIGO = sentFuncion.Maximo("codcomprobante", "tipocomprobante")

            SQU = ""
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
                        Mensaje("No se completo la actualización de tipo de comprobante, reintente")

                        Exit Sub
                    End If

                End While

                dr.Close()

            Finally

            End Try


            CODIGO = sentFuncion.Maximo("CODCOBRADOR", "COBRADOR")
            SQU = ""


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

                Dim oCobrador As SentCobrador.Cobrador = New SentCobrador.Cobrador
                Dim FECGRA As String

                While dr.Read

                    If (oCobrador.Insertar( _
                                    dr.Item("CODCOBRADOR"), _
                                           Principal.UsuCodigo, _
                                           Principal.EmpCodigo, _
                                           dr.Item("NUMCOBRADOR"), _
                                           dr.Item("DESCOBRADOR"), _
                                           Principal.UsuCodigo)) > 0 Then

                    Else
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


                Dim oVendedor As SentVendedor.Vendedor = New SentVendedor.Vendedor
                Dim FECGRA As String

                While dr.Read

                    If (oVendedor.Insertar( _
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
            Try

                cmd = New SqlCommand(SQU, conn)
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

                    ' LIMCREDITO and PORCENTAJE are passed with commas turned into points, as in
                    ' the other customer copy.
                    LIMCREDITO = dr("LIMCREDITO")
                    PORCENTAJE = dr("PORCENTAJE")

                    'obtenemos el valor de la zona en la base local
                    NUMZONA = sentFuncion.Descripcion_Tabla_VENTAS("NUMZONA", "ZONA", "CODZONA", dr.Item("CODZONA"), Principal.EmpCodigo)
                    CODZONA = sentFuncion.Descripcion_Tabla("CODZONA", "ZONA", "NUMZONA", NUMZONA.Trim, Principal.EmpCodigo)
                    If CODZONA = "0" Then
                        'hay un error en de la numeracion de la zona en la base de datos por lo tanto nos remitimos a la descripcion
                        NUMZONA = sentFuncion.Descripcion_Tabla_VENTAS("DESZONA", "ZONA", "CODZONA", dr.Item("CODZONA"), Principal.EmpCodigo)
                        CODZONA = sentFuncion.Descripcion_Tabla("CODZONA", "ZONA", "DESZONA", NUMZONA.Trim, Principal.EmpCodigo)
                    End If

                    'obtenemos el valor del cobrador en la base local
                    NUMCOBRADOR = sentFuncion.Descripcion_Tabla_VENTAS("NUMCOBRADOR", "COBRADOR", "CODCOBRADOR", dr.Item("CODCOBRADOR"), Principal.EmpCodigo)
                    CODCOBRADOR = sentFuncion.Descripcion_Tabla("CODCOBRADOR", "COBRADOR", "NUMCOBRADOR", NUMCOBRADOR.Trim, Principal.EmpCodigo)
                    If CODCOBRADOR = "0" Then
                        'hay un error en la numeracion del cobrador en la base de datos por lo tanto nos remitimos a la descripcion
                        NUMCOBRADOR = sentFuncion.Descripcion_Tabla_VENTAS("DESCOBRADOR", "COBRADOR", "CODCOBRADOR", dr.Item("CODCOBRADOR"), Principal.EmpCodigo)
                        CODCOBRADOR = sentFuncion.Descripcion_Tabla("CODCOBRADOR", "COBRADOR", "DESCOBRADOR", NUMCOBRADOR.Trim, Principal.EmpCodigo)
                    End If
                    'obtenemos el valor del vendedor en la base local
                    NUMVENDEDOR = sentFuncion.Descripcion_Tabla_VENTAS("NUMVENDEDOR", "VENDEDOR", "CODVENDEDOR", dr.Item("CODVENDEDOR"), Principal.EmpCodigo)
                    CODVENDEDOR = sentFuncion.Descripcion_Tabla("CODVENDEDOR", "VENDEDOR", "NUMVENDEDOR", NUMVENDEDOR.Trim, Principal.EmpCodigo)
                    If CODVENDEDOR = "0" Then
                        'hay un error en la numeracion del  vendedor en la base de datos por lo tanto nos remitimos a la descripcion
                        NUMVENDEDOR = sentFuncion.Descripcion_Tabla_VENTAS("DESVENDEDOR", "VENDEDOR", "CODVENDEDOR", dr.Item("CODVENDEDOR"), Principal.EmpCodigo)
                        CODVENDEDOR = sentFuncion.Descripcion_Tabla("CODVENDEDOR", "VENDEDOR", "DESVENDEDOR", NUMVENDEDOR.Trim, Principal.EmpCodigo)
                    End If

                    ' A RUC whose second-to-last character is not '-' is replaced by the fixed
                    ' literal below; one with the dash there is kept as read.
                    If dr.Item("GUION") <> "-" Then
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
                        ' Actualizado is set once any customer is inserted and chooses the final
                        ' message after all steps have run.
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

            If Actualizado = True Then
                Mensaje("Se actualizaron correctamente los datos")
            Else
                Mensaje("No existen registros para actualizar")
            End If
        Else


        End If

        fmsg.Dispose()

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub

    ''' <summary>
    ''' Upper-cases the typed branch number, resolves it to CODSUCURSAL in Tag and shows DESSUCURSAL
    ''' in Label14; an unknown number gets the message and keeps focus. Empty text is allowed and
    ''' means no lower bound in ArmarCondicion, which uses the text, not this Tag.
    ''' </summary>
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Dim codigo As Long
        Dim campo As String
        Dim valor As Long

        If TextBox2.Text.Length = 0 Then
        Else
            TextBox2.Text = TextBox2.Text.ToUpper

            codigo = sentFuncion.Validar_Tabla("CODSUCURSAL", "SUCURSAL", "NUMSUCURSAL", TextBox2.Text, Principal.EmpCodigo)

            TextBox2.Tag = codigo
            If codigo = 0 Then
                Mensaje("Codigo no existe...Verifique!!!")
                TextBox2.Focus()
            Else
                Dim des As String
                des = sentFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "NUMSUCURSAL", TextBox2.Text, Principal.EmpCodigo)
                Label14.Text = des
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same check for the upper branch number, with the description in Label13; an empty box means
    ''' no upper bound.
    ''' </summary>
    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        If TextBox3.Text.Length = 0 Then
            Exit Sub
        End If
        TextBox3.Text = TextBox3.Text.ToUpper()

        Dim lint_rc As Long


        lint_rc = sentFuncion.Validar_Tabla("CODSUCURSAL", "SUCURSAL", "NUMSUCURSAL", TextBox3.Text, Principal.EmpCodigo)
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

    ''' <summary>
    ''' Asks, then reverts imports through LibroCompra.REVERTIRIMPORT with a filter built from the
    ''' date boxes, as in Button1_Click_2, and from the two branch boxes as a from-to range instead
    ''' of the current branch. Quotes are doubled before the text goes into literals; with all four
    ''' boxes empty the filter is "" and REVERTIRIMPORT gets no extra condition.
    ''' </summary>
    Private Sub cmdRevertir_Click(ByVal sender As System.Object, ByVal e As EventArgs)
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

                If Not TextBox7.Text.Length = 0 And Not TextBox8.Text.Length = 0 Then

                    NUMCLIENTE = NUMCLIENTE & "AND C.FECCOMPROBANTE BETWEEN '" & TextBox7.Text.Replace("'", "''") & "' AND  '" & TextBox8.Text.Replace("'", "''") & "' "

                End If
                If Not TextBox7.Text.Length = 0 And TextBox8.Text.Length = 0 Then

                    NUMCLIENTE = NUMCLIENTE & "AND C.FECCOMPROBANTE BETWEEN '" & TextBox7.Text.Replace("'", "''") & "' AND  '" & TextBox7.Text.Replace("'", "''") & "' "

                End If
                If TextBox7.Text.Length = 0 And Not TextBox8.Text.Length = 0 Then

                    NUMCLIENTE = NUMCLIENTE & "AND C.FECCOMPROBANTE BETWEEN '" & TextBox8.Text.Replace("'", "''") & "' AND  '" & TextBox8.Text.Replace("'", "''") & "' "

                End If

                ' Branch range: both boxes give S.NUMSUCURSAL from TextBox2 to TextBox3 inclusive
                ' and one box gives a one-sided bound, the same cases as ArmarCondicion, but with
                ' the numbers written into the SQL text.
                If Not TextBox2.Text.Length = 0 And Not TextBox3.Text.Length = 0 Then

                    NUMCLIENTE = NUMCLIENTE & "AND S.NUMSUCURSAL >= '" & TextBox2.Text.Replace("'", "''") & "' AND S.NUMSUCURSAL <= '" & TextBox3.Text.Replace("'", "''") & "' "

                End If
                If Not TextBox2.Text.Length = 0 And TextBox3.Text.Length = 0 Then

                    NUMCLIENTE = NUMCLIENTE & "AND S.NUMSUCURSAL >= '" & TextBox2.Text.Replace("'", "''") & "'"

                End If
                If TextBox2.Text.Length = 0 And Not TextBox3.Text.Length = 0 Then

                    NUMCLIENTE = NUMCLIENTE & "AND S.NUMSUCURSAL <= '" & TextBox3.Text.Replace("'", "''") & "' "

                End If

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
