' Form that moves sales records from a dBase directory into the SQL Server table CONVENTAS in two
' steps, and draws its own borderless frame and gradient background. On load it fills labels,
' reads directories, window state and gradient colors from an XML file beside the assembly, then
' styles the child controls. Button1 exports rows for the branch in TextBox1 and the date range in
' TextBox2 and TextBox3 from STA0050 into a fresh EXP table, calling grabar once per row. Button2
' reads EXP back with the same filters, stages rows into a shared Detalle table, then inserts them
' with consecutive keys. Closing writes window state and colors back to the XML.
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Collections.Generic
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Xml
Imports System.Reflection

Public Class XMVentasNet

    ''' <summary>
    ''' Declared As Object, so every property set on these in Skin is late bound and needs Option
    ''' Strict off; a misspelled member fails only at run time.
    ''' </summary>
    Private ImagenEncabezado As Object = New System.Windows.Forms.PictureBox
    Private btnMaximizar1 As Object = New System.Windows.Forms.PictureBox
    Private btnCerrar As Object = New System.Windows.Forms.PictureBox
    Private btnMinimizar As Object = New System.Windows.Forms.PictureBox
    Private btnMaximizar2 As Object = New System.Windows.Forms.PictureBox
    Private PanBtn As Object = New System.Windows.Forms.Panel
    Private lblNombre As Object = New System.Windows.Forms.Label
    Private PictureBox6 As Object = New System.Windows.Forms.PictureBox
    Private Linea1 As Object = New System.Windows.Forms.Label
    Private Linea2 As Object = New System.Windows.Forms.Label
    Private Linea3 As Object = New System.Windows.Forms.Label
    ''' <summary>
    ''' Set only in ColorChanged; the Closing handler writes whatever these hold into the XML.
    ''' </summary>
    Private color1 As String    'guarda constante (colores de botones)
    Private color2 As String    'guarda constante (colores de botones)
    ''' <summary>
    ''' Two separate Funcion.Funcion instances; sentFuncion serves the lookups in the import and
    ''' currency methods, while AsignarEventos declares its own local max that hides this field.
    ''' </summary>
    Private max, sentFuncion As New Funcion.Funcion
    ''' <summary>
    ''' Assigned by the read loop in Button2, which declares no local of that name, and read by
    ''' MonedaCotizacion, so a rate lookup follows the date of the row being processed; Button1
    ''' declares a local that hides it.
    ''' </summary>
    Private fecmov As String
    ''' <summary>
    ''' Reset to 0 at the start of each import and set to 1 once any row is staged; it decides
    ''' whether the SQL inserts run at all.
    ''' </summary>
    Private hayVentasNuevas As Long
    ''' <summary>
    ''' Filled by Configuraciones: dirmovim holds STA0050, Dirtemporal receives EXP, and
    ''' Dirtemporal1 holds the EXP template, so Configuraciones must run before either button is
    ''' used.
    ''' </summary>
    Private dirmovim As String
    Private Dirtemporal As String
    Private Dirtemporal1 As String

    Private objFSO As Object
    Private FSO As Object
    ''' <summary>
    ''' Reassigned for each INSERT built in Button2; every instance is also kept in a list, so
    ''' reassigning the field loses none of them.
    ''' </summary>
    Private cmd As SqlCommand

    ''' <summary>
    ''' Skin runs right after InitializeComponent, so the positions it derives from Me.Size use the
    ''' designer size; the anchors set in Skin keep them aligned when the form is resized.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        Skin() 'Carga la apariencia del tema seleccionado

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Public Sub Skin()
        ' Images are read from the resource set of type Madre, not this form, so each name passed
        ' to GetObject below must exist there.
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Madre))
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
        ' Width is the form width at call time; the left and right anchors stretch the header
        ' afterwards.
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
        btnMaximizar1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        btnMaximizar1.TabIndex = 13
        btnMaximizar1.TabStop = False
        '
        'btnCerrar
        '
        btnCerrar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnCerrar.Cursor = System.Windows.Forms.Cursors.Default
        btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        ' The 20-pixel close box starts at width minus 20, e.g. at 480 on a 500-wide form, flush
        ' with the right edge.
        btnCerrar.Location = New System.Drawing.Point((Me.Size.Width - 20), 0)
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
        btnMaximizar2.Visible = False
        '
        'PanBtn
        '
        PanBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        PanBtn.Cursor = System.Windows.Forms.Cursors.Default
        PanBtn.Location = New System.Drawing.Point((Me.Size.Width - 19), 0)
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
        ' Caption of the custom title bar, drawn in white over the header image.
        lblNombre.Text = "OndaNet Exportación/Importación"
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
        ' The three 2-pixel labels form left, right and bottom border lines, each anchored to the
        ' edge it sits on so it follows resizing.
        Linea1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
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
        Linea2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Linea2.Cursor = System.Windows.Forms.Cursors.SizeWE
        Linea2.Location = New System.Drawing.Point((Me.Size.Width - 2), 0)
        Linea2.Name = "Linea2"
        Linea2.Size = New System.Drawing.Size(2, Me.Size.Height)
        Linea2.TabIndex = 273
        '
        'Linea3
        '
        Linea3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Linea3.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Linea3.Cursor = System.Windows.Forms.Cursors.SizeNS
        ' The bottom line sits 2 pixels above the form's lower edge, e.g. at y 298 on a 300-high
        ' form.
        Linea3.Location = New System.Drawing.Point(0, (Me.Size.Height - 2))
        Linea3.Name = "Linea3"
        Linea3.Size = New System.Drawing.Size(Me.Size.Width, 2)
        Linea3.TabIndex = 274
        '
        'TopLeftColor
        '
        Me.TopLeftColor.Color = System.Drawing.Color.SteelBlue
        Me.TopLeftColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TopLeftColor.ForeColor = System.Drawing.Color.Cyan
        Me.TopLeftColor.Location = New System.Drawing.Point(0, 19)
        Me.TopLeftColor.Name = "TopLeftColor"
        Me.TopLeftColor.Size = New System.Drawing.Size(12, 12)
        Me.TopLeftColor.TabIndex = 277
        Me.TopLeftColor.Text = "ColorPicker1"
        Me.TopLeftColor.TextDisplayed = False
        '
        'BottomRightColor
        '
        Me.BottomRightColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BottomRightColor.Color = System.Drawing.Color.PapayaWhip
        Me.BottomRightColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        ' Placed 13 pixels in from the bottom-right corner and anchored there so it stays in the
        ' corner on resize.
        Me.BottomRightColor.Location = New System.Drawing.Point((Me.Size.Width - 13), (Me.Size.Height - 13))
        Me.BottomRightColor.Name = "BottomRightColor"
        Me.BottomRightColor.Size = New System.Drawing.Size(12, 12)
        Me.BottomRightColor.TabIndex = 278
        Me.BottomRightColor.Text = "ColorPicker1"
        Me.BottomRightColor.TextDisplayed = False
        '
        'PanBtn
        '
        PanBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        'cmdCerrar
        '
        Me.cmdCerrar.BackColor = System.Drawing.Color.Transparent
        ' cmdCerrar takes the same top-right 20 by 19 spot as btnCerrar; its Click handler ends
        ' the whole application.
        Me.cmdCerrar.Location = New System.Drawing.Point((Me.Size.Width - 20), 0)
        Me.cmdCerrar.Size = New System.Drawing.Size(20, 19)
        Me.cmdCerrar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.cmdCerrar.TabStop = False
        '
        'XMVentasNet
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        ' The client size is taken from the outer size; with no border or caption, set just below,
        ' the two match.
        Me.ClientSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)
        Me.Controls.Add(Linea3)
        Me.Controls.Add(Linea2)
        Me.Controls.Add(Linea1)
        Me.Controls.Add(Me.TopLeftColor)
        Me.Controls.Add(Me.BottomRightColor)
        Me.Controls.Add(lblNombre)
        Me.Controls.Add(ImagenEncabezado)
        Me.Controls.Add(btnCerrar)
        ' No system frame or caption, so the labels and pictures configured above act as the
        ' window frame.
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Text = "Configuración"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Paints the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor
    ''' instead of the base background. LinearGradientBrush throws for a rectangle of zero width or
    ''' height, as when the client area collapses; the empty Catch lets that paint pass, and Finally
    ''' disposes the brush only when one was created.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim b As Brush
        Try
            b = New LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, Me.ClientRectangle)
        Catch
        Finally
            If Not b Is Nothing Then
                b.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Repaints so the gradient shows the new colors at once, then records both color names for the
    ''' Closing handler to save.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        color1 = TopLeftColor.Color.Name.ToString
        color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ' Lee las confguraciones hechas en el xml 
    Public Sub Configuraciones()
        ' The file is found in the directory of the executing assembly, not the current directory;
        ' Load throws when it is missing or malformed, and nothing here catches that, so form load
        ' fails.
        Dim asm As Assembly
        asm = Assembly.GetExecutingAssembly()

        'levanta las configuraciones
        Dim Config As System.IO.FileInfo
        Dim Arch As String = asm.Location
        Arch = System.IO.Path.GetDirectoryName(Arch)
        Config = New System.IO.FileInfo(Arch & "\OndaNet.xml")
        Dim Xdoc As New XmlDocument()
        Xdoc.Load(Config.FullName)

        Dim no As XmlNode
        ' Walks the direct children of configuration/Usuario and examines only add elements; each
        ' key test is separate, so if a key appears twice the later value wins.
        For Each no In Xdoc("configuration")("Usuario")

            'Comprueba si la configuracion es la correcta

            If no.Name = "add" Then
                If no.Attributes.GetNamedItem("key").Value = "XMVentas" Then
                    ' A value of "1" maximizes the form; any other value restores the normal
                    ' state.
                    If no.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If

                If no.Attributes.GetNamedItem("key").Value = "dirmovim" Then
                    dirmovim = no.Attributes.GetNamedItem("value").Value.ToString
                End If

                If no.Attributes.GetNamedItem("key").Value = "dirtemporal" Then
                    Dirtemporal = no.Attributes.GetNamedItem("value").Value.ToString
                End If

                If no.Attributes.GetNamedItem("key").Value = "dirtemporal1" Then
                    Dirtemporal1 = no.Attributes.GetNamedItem("value").Value.ToString
                End If

                If no.Attributes.GetNamedItem("key").Value = "XMVentasColor1" Then
                    ' Color.FromName turns the stored name back into a color; the value is
                    ' whatever ColorChanged recorded before an earlier close.
                    TopLeftColor.Color = Color.FromName(no.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If no.Attributes.GetNamedItem("key").Value = "XMVentasColor2" Then
                    BottomRightColor.Color = Color.FromName(no.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewrites the same XML on close: the XMVentas value becomes "1" when maximized and "0"
    ''' otherwise, and the two color keys receive color1 and color2. Only keys already present are
    ''' updated; none are added.
    ''' </summary>
    Private Sub XMVentas_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Dim asm As Assembly = Assembly.GetExecutingAssembly
        Dim Config As FileInfo
        Dim Arch As String = asm.Location
        Arch = System.IO.Path.GetDirectoryName(Arch)
        Config = New FileInfo(Arch & "\OndaNet.xml")
        Dim Xdoc As New XmlDocument()
        Xdoc.Load(Config.FullName)

        Dim no As XmlNode

        For Each no In Xdoc("configuration")("Usuario")

            'Comprueba si la configuracion es la correcta

            If no.Name = "add" Then
                If no.Attributes.GetNamedItem("key").Value = "XMVentas" Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        no.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        no.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If no.Attributes.GetNamedItem("key").Value = "XMVentasColor1" Then
                    no.Attributes.GetNamedItem("value").Value = color1
                End If
                If no.Attributes.GetNamedItem("key").Value = "XMVentasColor2" Then
                    no.Attributes.GetNamedItem("value").Value = color2
                End If
            End If

        Next
        ' Save overwrites the file in place, so the next Configuraciones reads these values.
        Xdoc.Save(Config.FullName)

    End Sub

    'controles que salen de la pantalla con ESC
    Private Sub AsignarEventos(ByVal elControl As Control)
        ' Visits only the direct children of elControl, not controls nested in panels or group
        ' boxes; each gets Salir on KeyPress and, matched by exact type name, a font and a color.
        Dim miControl As Control
        Dim max As New Funcion.Funcion

        Dim TAMANO1, TAMANO2, TAMANO3, TAMANO4 As Single
        ' Sizes are the shared settings plus a quarter point, e.g. a setting of 8 gives 8.25.
        ' TAMANO1 serves text inputs, combo boxes, radio buttons and check boxes, TAMANO2 labels
        ' and group boxes, TAMANO3 buttons.
        TAMANO1 = CDbl(Principal.TAMANO1) + 0.25
        TAMANO2 = CDbl(Principal.TAMANO2) + 0.25
        TAMANO3 = CDbl(Principal.TAMANO3) + 0.25
        TAMANO4 = CDbl(Principal.TAMANO4) + 0.25


        For Each miControl In elControl.Controls
            AddHandler miControl.KeyPress, AddressOf Salir

            'Si es un control TextBox configura su fuente
            If miControl.GetType.Name = "TextBox" Or miControl.GetType.Name = "RadioButton" Or miControl.GetType.Name = "TxtConta" Or miControl.GetType.Name = "ComboBox" Then
                ' Type names are compared exactly, so a subclass under another name keeps its own
                ' font; each stored color setting is split into red, green and blue by the helper
                ' methods.
                miControl.Font = New Font("Microsoft Sans Serif", TAMANO1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                miControl.ForeColor = Color.FromArgb(max.ColorRed(Principal.CONCOLOR1), max.ColorGreen(Principal.CONCOLOR1), max.ColorBlue(Principal.CONCOLOR1))
            End If
            'Si es un control Label configura su fuente
            If miControl.GetType.Name = "Label" Or miControl.GetType.Name = "GroupBox" Then
                miControl.Font = New Font("Microsoft Sans Serif", TAMANO2, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                miControl.ForeColor = Color.FromArgb(max.ColorRed(Principal.CONCOLOR2), max.ColorGreen(Principal.CONCOLOR2), max.ColorBlue(Principal.CONCOLOR2))
            End If
            'Si es un control CheckBox configura su fuente
            If miControl.GetType.Name = "CheckBox" Then
                miControl.Font = New Font("Microsoft Sans Serif", TAMANO1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                miControl.ForeColor = Color.FromArgb(max.ColorRed(Principal.CONCOLOR4), max.ColorGreen(Principal.CONCOLOR4), max.ColorBlue(Principal.CONCOLOR4))
            End If
            'Si es un control Botnes configura su fuente
            If miControl.GetType.Name = "Button" Then
                miControl.Font = New Font("Microsoft Sans Serif", TAMANO3, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                miControl.ForeColor = Color.FromArgb(max.ColorRed(Principal.CONCOLOR3), max.ColorGreen(Principal.CONCOLOR3), max.ColorBlue(Principal.CONCOLOR3))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Escape pressed in any control wired by AsignarEventos closes the form, which raises the
    ''' Closing handler that saves settings.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'Finalidad: Verifica si pulsa la tecla escape
        Dim teclaAscii As Short = Asc(e.KeyChar)
        If teclaAscii = Keys.Escape Then Me.Close()
    End Sub

    Private Sub Texto()
        Me.Label1.Text = "Sucursal"
        Me.Label2.Text = "Desde Fecha"
        Me.Label3.Text = "Hasta Fecha"
    End Sub

    ''' <summary>
    ''' Clears the branch code and both dates.
    ''' </summary>
    Public Sub Limpiar()
        Me.TextBox1.Text = ""
        Me.TextBox2.Text = ""
        Me.TextBox3.Text = ""
    End Sub


    ''' <summary>
    ''' End stops the application at once without running further code, so the Closing handler does
    ''' not run and window state and colors are not saved on this path.
    ''' </summary>
    Private Sub cmdCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCerrar.Click
        End
    End Sub

    ''' <summary>
    ''' Order matters: Configuraciones fills the directory fields the buttons depend on, and
    ''' AsignarEventos runs after the labels have text so it styles them all.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Texto()
        Limpiar()
        Configuraciones()


        'controles que salen de la pantalla con ESC
        AsignarEventos(Me)
        ' Replaces the caption set in Skin.
        Me.Text = "Proceso de Exportacion/Importacion"

        ' Forces a repaint so the gradient uses the colors just loaded.
        Me.Refresh()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Accepts only characters found in Principal.StringCadena; anything else is marked handled and
    ''' never reaches the box. Enter moves on to the start date only when StringCadena contains it.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim teclaAscii As Short = Asc(e.KeyChar)
        Dim Permitido
        Permitido = Principal.StringCadena
        If InStr(Permitido, Chr(teclaAscii)) = 0 Then
            teclaAscii = 0
        Else
            If teclaAscii = Keys.Enter Then
                TextBox2.Focus()
            End If
        End If
        If teclaAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Accepts digits, slash, Backspace and Enter. Character code 42 first fills today's short
    ''' date, then is itself rejected because it is not in the list, so the box holds just the date;
    ''' Enter moves to the end date.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress

        Dim teclaAscii As Short = Asc(e.KeyChar) ' Convierte cadena a digito ID Keys
        Dim permitido

        permitido = "0123456789/" & Chr(Keys.Back) & Chr(Keys.Enter)
        If teclaAscii = 42 Then
            TextBox2.Text = Now.ToShortDateString
        End If
        If InStr(permitido, Chr(teclaAscii)) = 0 Then
            teclaAscii = 0
        Else
            If teclaAscii = Keys.Enter Then
                TextBox3.Focus()
            End If
        End If
        If teclaAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Same filter and code-42 shortcut as the start date box, except that Enter keeps focus on
    ''' this box.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress

        Dim teclaAscii As Short = Asc(e.KeyChar) ' Convierte cadena a digito ID Keys
        Dim permitido

        permitido = "0123456789/" & Chr(Keys.Back) & Chr(Keys.Enter)
        If teclaAscii = 42 Then
            TextBox3.Text = Now.ToShortDateString
        End If
        If InStr(permitido, Chr(teclaAscii)) = 0 Then
            teclaAscii = 0
        Else
            If teclaAscii = Keys.Enter Then
                TextBox3.Focus()
            End If
        End If
        If teclaAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Down and Up arrows cycle focus through the three boxes and wrap: Down from TextBox3 returns
    ''' to TextBox1, Up from TextBox1 goes to TextBox3.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Down Then
            TextBox2.Focus()
        End If
        If e.KeyCode = Keys.Up Then
            TextBox3.Focus()
        End If
    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        If e.KeyCode = Keys.Down Then
            TextBox3.Focus()
        End If
        If e.KeyCode = Keys.Up Then
            TextBox1.Focus()
        End If
    End Sub

    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        If e.KeyCode = Keys.Down Then
            TextBox1.Focus()
        End If
        If e.KeyCode = Keys.Up Then
            TextBox2.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Export step: reads STA0050 for the branch in TextBox1 from the dirmovim directory, keeps
    ''' rows whose date falls in the typed range, and appends each to EXP in Dirtemporal through
    ''' grabar.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim tiva, factor As Decimal
        Dim suc, fecmov, tcomp, fechadesde, fechahasta As String

        Dim numcom As Integer
        Dim totexe As Decimal
        Dim totgra As Decimal
        Dim gravdes As Decimal
        Dim exendes As Decimal
        Dim tipvd As String

        fechadesde = Me.TextBox2.Text
        fechahasta = Me.TextBox3.Text
        'escribe en el archivo

        Dim sucdes As String
        sucdes = Me.TextBox1.Text
        Dim pldirmovim As String
        pldirmovim = dirmovim
        ' With the dBase ODBC driver DBQ names a directory and each .dbf file in it is a table, so
        ' STA0050 is the file of that name there.
        Dim strCnx As String = "Driver={Microsoft dBase Driver (*.dbf)};DBQ=" + pldirmovim
        Dim aConnection As OdbcConnection = New OdbcConnection(strCnx)
        ' The branch filter runs in SQL, with single quotes doubled so the literal stays intact;
        ' the date filter runs in code below because fecmov is read as text.
        Dim strSQL As String = "SELECT codsuc, fecmov, tipcom, tipven, numcom, totexe, totgra, gravdes, exendes, tiva, tipven, factor FROM STA0050 where codsuc = '" + Replace(sucdes, "'", "''") + "' "
        aConnection.Open()
        Try
            Dim aCommand As OdbcCommand = New OdbcCommand(strSQL, aConnection)
            Dim aReader As OdbcDataReader = aCommand.ExecuteReader()
            Try
                'esta parte verifica si ya existe el arcchivo
                objFSO = CreateObject("Scripting.FileSystemObject")
                FSO = CreateObject("Scripting.FileSystemObject")
                ' Every export starts from the template in Dirtemporal1, so EXP holds only this
                ' run's rows. File.Delete does nothing when the target is absent. Without the
                ' template EXP is left as it is.
                If FSO.FileExists(Dirtemporal1 & "\EXP.DBF") Then
                    File.Delete(Dirtemporal & "\EXP.DBF")
                    File.Copy(Dirtemporal1 & "\EXP.DBF", Dirtemporal & "\exp.dbf", True)
                End If
                Dim i As Integer = 0
                Do While aReader.Read() = True
                    suc = aReader.Item("codsuc")
                    fecmov = aReader.Item("fecmov")
                    ' CDate parses with the current culture and both ends are inclusive, e.g. a
                    ' range of 01/03 to 31/03 keeps a row dated 31/03.
                    If CDate(fecmov.Trim) >= fechadesde And CDate(fecmov.Trim) <= CDate(fechahasta.Trim) Then
                        numcom = aReader.Item("numcom")
                        totexe = aReader.Item("totexe")
                        totgra = aReader.Item("totgra")
                        exendes = aReader.Item("exendes")
                        gravdes = aReader.Item("gravdes")
                        tiva = aReader.Item("tiva")
                        suc = aReader.Item("codsuc")
                        fecmov = aReader.Item("fecmov")
                        tipvd = aReader.Item("tipven")
                        tcomp = aReader.Item("tipcom")
                        factor = aReader.Item("factor")

                        ' Each matching row costs one connection open and close inside grabar.
                        Call grabar(numcom, totexe, totgra, exendes, gravdes, tiva, suc, fecmov, tipvd, tcomp, factor)

                    End If
                Loop
            Finally
                ' Reader and connection are closed in Finally blocks, so a row with an unparsable
                ' date still releases the dBase files before the exception leaves the handler.
                aReader.Close()
            End Try
        Finally
            aConnection.Close()
        End Try
        Mensaje("Termino proceso de Exportar Datos")

    End Sub

    ''' <summary>
    ''' Parameters follow the INSERT column order. Numbers are joined into the SQL text through
    ''' ToString, so they only parse when the current culture's decimal separator is a period.
    ''' </summary>
    Public Sub grabar(ByVal numcom As Integer, ByVal totexe As Decimal, ByVal totgra As Decimal, ByVal exendes As Decimal, ByVal gravdes As Decimal, ByVal tiva As Decimal, ByVal codsuc As String, ByVal fecmov As String, ByVal tipven As String, ByVal tipcom As String, ByVal factor As Decimal)
        ' Writes into Dirtemporal, where Button1 has just placed a fresh copy of the template EXP;
        ' text values get their single quotes doubled, numbers go in bare.
        Dim pldirmovim As String
        pldirmovim = Dirtemporal
        Dim strCnx As String = "Driver={Microsoft dBase Driver (*.dbf)};DBQ=" + (pldirmovim)
        Dim aConnection As OdbcConnection = New OdbcConnection(strCnx)
        Dim aStrSQL As String = "INSERT INTO EXP (numcom, totexe, totgra, exendes, gravdes, tiva, codsuc, fecmov, tipven, tipcom, factor) values (" & numcom & " , " & totexe & " , " & totgra & " , " & exendes & " , " & gravdes & " , " & tiva & " , '" & Replace(codsuc, "'", "''") & "' , '" & Replace(fecmov, "'", "''") & "', '" & Replace(tipven, "'", "''") & "', '" & Replace(tipcom, "'", "''") & "', " & factor & ")"

        Dim aCommand As OdbcCommand = New OdbcCommand(aStrSQL, aConnection)
        ' One connection per call; Finally closes it even when the insert fails.
        aConnection.Open()
        Try
            aCommand.ExecuteNonQuery()
        Finally
            aConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Empties EXP in Dirtemporal. Exclusive=Yes asks the driver for sole access, so the open fails
    ''' while another connection holds the file, and with no Try here the exception goes straight to
    ''' the caller.
    ''' </summary>
    Public Sub borrardbf()
        Dim pldirmovim As String
        pldirmovim = Dirtemporal
        Dim strCnx As String = "Driver={Microsoft dBase Driver (*.dbf)};DBQ=" + (pldirmovim) + "; Deleted=Yes; Exclusive=Yes;"
        Dim aConnection As OdbcConnection = New OdbcConnection(strCnx)
        Dim aStrSQL As String = "DELETE FROM EXP"
        Dim aCommand As OdbcCommand = New OdbcCommand(aStrSQL, aConnection)
        aConnection.Open()
        aCommand.ExecuteNonQuery()
        aConnection.Close()
    End Sub

    ''' <summary>
    ''' Import step in two passes. First it reads EXP with the same branch and date filters as the
    ''' export and stages each new row into the Detalle table of a DataSet built from DsBalance.xsd.
    ''' Then, if anything was staged, it builds one parameterized INSERT into CONVENTAS per staged
    ''' row and runs them in order on one SQL Server connection.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Dim w As Funcion.Sistema = New Funcion.Sistema
        Dim Archivo As String
        Archivo = w.AppPath(False)
        Try
            ' AppPath can end in bin when run from a build folder; that trailing \bin is cut so
            ' the schema is taken from the folder above, e.g. C:\App\bin becomes C:\App. A path
            ' under three characters makes Substring throw, and the empty Finally lets that
            ' escape.
            Dim terminacion As String = Archivo.Substring(Archivo.Length - 3, 3)
            If terminacion = "bin" Then
                Archivo = Archivo.Substring(0, (Archivo.Length - 4))
            End If
        Finally
        End Try

        Archivo = Archivo + "\DsBalance.xsd"
        ' A new DataSet each click, so Detalle starts empty and rows from an earlier import are
        ' not inserted again; it is stored on Principal, shared beyond this form.
        Principal.dsImportar = New DataSet()
        Principal.dsImportar.ReadXml(Archivo)

        Dim Tsuc, fechadesde, fechahasta As String
        Dim f As New ConfirmaNetDevolucion
        ' Shown modally and its result is not read; the import continues whichever way it is
        ' closed.
        f.ShowDialog()

        Dim sentLibroVenta As SentLibroVentas.LibroVenta
        Dim i As Long
        Dim IdConVentas As Long
        Dim IdVenta As Long
        Dim Gravada As Long
        Dim strSQL As String
        Dim Factor As Decimal

        sentLibroVenta = New SentLibroVentas.LibroVenta
        hayVentasNuevas = 0

        ' Column list only; the VALUES part is appended per row below, where CODASIENTO, CUENTAI
        ' and IMPORTERETENCION get NULL, DESDETICKET, HASTATICKET, ANULADO and ACCION get 0, and
        ' FECGRA gets the server's getdate().
        strSQL = "INSERT INTO CONVENTAS(CODCONVENTAS, NUMVENTA, CODUSUARIO, CODEMPRESA, CODCOMPROBANTE, CODASIENTO, CODSUCURSAL, CODMONEDA, CODCLIENTE, CUENTAH, CUENTAD, CUENTAI, NUMCOMPROBANTE, FECCOMPROBANTE, TIPOIVA, IMPORTEEXENTA, IMPORTERETENCION, IMPORTEGRABADA, IMPORTEIVA, COTIZACION1, COTIZACION2, FECGRA, IMPORTEBASEIMPO, CODCENTRO, DESDETICKET, HASTATICKET, CODIVA, PORCENTAJEIVA, COHEFICIENTE, ANULADO, COMENTARIOD, COMENTARIOH, ACCION) VALUES("

        ' A result of 0 means no default currency could be read, and the import stops before EXP
        ' is opened.
        Dim pos As Long = MonedaPredeterminada() 'obtengo la moneda predeterminada

        ' Binds TxtMoneda1 to a rate lookup for the current fecmov before the loop; the loop
        ' repeats the lookup per row when Factor is 1.
        MonedaCotizacion()

        If pos = 0 Then
            Mensaje("No existe una moneda predeterminada, por favor ingrese una")
            Exit Sub
        End If

        'Rango Fec Inicio
        fechadesde = Me.TextBox2.Text
        'Rango Fec Fin
        fechahasta = Me.TextBox3.Text
        'Codigo de la sucursal
        Dim sucdes As String = Me.TextBox1.Text
        'directorio donde se encuentra el archivo temporal
        Dim pldirmovim As String = Dirtemporal
        'cadena de conexion
        Dim strCnx As String = "Driver={Microsoft dBase Driver (*.dbf)};DBQ=" + (pldirmovim)
        Dim aConnection As OdbcConnection = New OdbcConnection(strCnx)

        'Sentencia SQL para abrir el archivo temporal
        Dim aStrSQL As String = "SELECT codsuc, fecmov, tipcom, tipven, numcom, totexe, totgra, gravdes, exendes, tiva, tipven, factor FROM EXP where codsuc = '" + Replace(sucdes, "'", "''") + "' "
        'abre la conexcion
        aConnection.Open()
        Dim numcom As Integer
        Dim totexe As Decimal
        Dim totgra As Decimal
        Dim gravdes As Decimal
        Dim exendes As Decimal
        Dim tiva As Decimal
        Dim tipvd As String
        Dim tcomp As String

        Try
            Dim aCommand As OdbcCommand = New OdbcCommand(aStrSQL, aConnection)
            Dim aReader As OdbcDataReader = aCommand.ExecuteReader()
            Try
                Dim j As Integer = 0
                Do While aReader.Read() = True
                    Tsuc = aReader.Item("codsuc")
                    fecmov = aReader.Item("fecmov")
                    If CDate(fecmov.Trim) >= fechadesde And CDate(fecmov.Trim) <= CDate(fechahasta.Trim) Then
                        numcom = aReader.Item("numcom")
                        totexe = aReader.Item("totexe")
                        totgra = aReader.Item("totgra")
                        exendes = aReader.Item("exendes")
                        gravdes = aReader.Item("gravdes")
                        tiva = aReader.Item("tiva")
                        Tsuc = aReader.Item("codsuc")
                        fecmov = aReader.Item("fecmov")
                        tipvd = aReader.Item("tipven")
                        tcomp = aReader.Item("tipcom")
                        Factor = aReader.Item("factor")

                        'controla q no se repitan los numeros de comprobantes en las tablas q correspondan
                        If Not sentFuncion.Validar_Tabla_cod_string("NUMCOMPROBANTE", "CONVENTAS", "NUMCOMPROBANTE", numcom, Principal.EmpCodigo) Then

                            ' The row is staged only when the check returns False for this
                            ' NUMCOMPROBANTE and company; otherwise a popup reports it and the row
                            ' is skipped. Rows repeated inside EXP are each checked against the
                            ' database only, so both copies get staged.
                            hayVentasNuevas = 1

                            Dim varFilaNueva As DataRow

                            varFilaNueva = Principal.dsImportar.Tables("Detalle").NewRow()
                            varFilaNueva.Item("Campo1") = numcom '1
                            varFilaNueva.Item("Campo2") = totexe '2

                            ' Net amounts: Campo3 is the gravada total minus its discount and
                            ' Campo4 the exenta total minus its discount, e.g. totgra 1100 with
                            ' gravdes 100 gives 1000.
                            varFilaNueva.Item("Campo3") = totgra - gravdes '3
                            varFilaNueva.Item("Campo4") = totexe - exendes '4

                            varFilaNueva.Item("Campo5") = IdConVentas '5
                            varFilaNueva.Item("Campo6") = IdVenta '6

                            varFilaNueva.Item("Campo7") = Tsuc '7
                            varFilaNueva.Item("Campo8") = fecmov '8

                            varFilaNueva.Item("Campo9") = tipvd   '9
                            varFilaNueva.Item("Campo10") = tcomp '10
                            ' Campo11 later fills COTIZACION2, and Campo12, always 1, fills
                            ' COTIZACION1.
                            varFilaNueva.Item("Campo11") = Factor '11
                            varFilaNueva.Item("Campo12") = 1

                            ' Cost centre, client, IVA data, accounts and comments come from
                            ' shared settings on Principal and are the same for every staged row.
                            varFilaNueva.Item("Campo13") = Principal.CenCosto '13

                            varFilaNueva.Item("Campo14") = Principal.CodCliente '14
                            varFilaNueva.Item("Campo15") = Principal.TipoIva '15
                            varFilaNueva.Item("Campo16") = Principal.PorCenIva '16
                            varFilaNueva.Item("Campo17") = Principal.CoefIva '17
                            varFilaNueva.Item("Campo18") = Principal.CuentaH '18
                            varFilaNueva.Item("Campo19") = Principal.CuentaD '19
                            varFilaNueva.Item("Campo20") = Principal.ComentarioH '20
                            varFilaNueva.Item("Campo21") = Principal.ComentarioD '21


                            ' A factor of exactly 1 replaces Campo11 with the rate for this row's
                            ' date, since the loop has just set fecmov; when no rate is found
                            ' MonedaCotizacion shows a popup and passes 1 to TextoSQL.
                            If Factor = 1 Then
                                MonedaCotizacion()
                                varFilaNueva.Item("Campo11") = TxtMoneda1.Text
                            End If

                            ' A nonzero totgra is divided by CoefIva: Campo23 gets the quotient
                            ' rounded to a whole number and Campo24 the rest of totgra. E.g.
                            ' totgra 11000 with CoefIva 11 gives 1000 and 10000. Math.Round on a
                            ' Double rounds halves to even, so 2.5 becomes 2.
                            If Val(totgra) Then
                                Gravada = Math.Round(Val(totgra) / Val(Principal.CoefIva), 0) 'importe entero

                                varFilaNueva.Item("Campo23") = Gravada
                                varFilaNueva.Item("Campo24") = Val(totgra) - Gravada  'vuelto
                            Else
                                varFilaNueva.Item("Campo23") = 0
                                varFilaNueva.Item("Campo24") = 0
                            End If

                            ' tcomp must parse as a number: 1 picks TipoCompC, any other number
                            ' TipoCompR, and non-numeric text throws out of the loop.
                            If CDbl(tcomp) = 1 Then
                                varFilaNueva.Item("Campo22") = Principal.TipoCompC
                            Else
                                varFilaNueva.Item("Campo22") = Principal.TipoCompR
                            End If

                            Principal.dsImportar.Tables("Detalle").Rows.Add(varFilaNueva)

                        Else
                            Mensaje("ya existe")
                        End If

                    End If
                Loop
            Finally
                aReader.Close()
            End Try
        Finally
            aConnection.Close()
        End Try

        If hayVentasNuevas = 1 Then
            ' Keys are fetched once and then raised by one per row, e.g. a maximum of 41 gives
            ' CODCONVENTAS 42, 43 and 44 for three rows; NUMVENTA starts at the value NuevaVenta
            ' returns and rises the same way.
            IdConVentas = sentFuncion.Maximo("CODCONVENTAS", "CONVENTAS") + 1
            IdVenta = sentLibroVenta.NuevaVenta(Principal.EmpCodigo)

            Dim strNroFactura, strExenta, strGravada, strExenDesc, strSucursal, strFecVenta, strTipoVD, strTipoComp As String
            Dim strCotizacion2, strCotizacion1, strCenCosto, strCliente, strTipoIva, strPorcIva, strCoefIva As String
            Dim strCuentaH, strCuentaD, strComentarioH, strComentarioD, strComprobante, strBaseImpo, strIva As String
            Dim bdAccess As New BD.ABD
            Dim conBd As New SqlConnection
            ' The commands run on the connection Abrir returns, with no Open call here, so it must
            ' come back already open.
            conBd = bdAccess.Abrir
            aStrSQL = ""
            Dim comandos As New List(Of SqlCommand)
            ' Every command is built before any runs, copying Detalle columns into parameters in
            ' the INSERT's column order; numeric columns reach the string variables through
            ' implicit conversion.
            For i = 0 To Principal.dsImportar.Tables("Detalle").Rows.Count - 1

                strNroFactura = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo1")
                strExenta = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo2")
                strGravada = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo3")
                strExenDesc = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo4")
                strSucursal = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo7")
                strFecVenta = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo8")
                strTipoVD = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo9")
                strTipoComp = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo10")
                strCotizacion2 = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo11")
                strCotizacion1 = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo12")
                strCenCosto = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo13")
                strCliente = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo14")
                strTipoIva = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo15")
                strPorcIva = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo16")
                strCoefIva = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo17")
                strCuentaH = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo18")
                strCuentaD = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo19")
                strComentarioH = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo20")
                strComentarioD = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo21")
                strComprobante = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo22")
                strBaseImpo = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo23")
                strIva = Principal.dsImportar.Tables("Detalle").Rows(i).Item("Campo24")

                ' Values travel as parameters; AddWithValue on these strings sends text that SQL
                ' Server converts to each column's type.
                cmd = New SqlCommand(strSQL & "@CodConVentas, @NumVenta, @CodUsuario, @CodEmpresa, @CodComprobante, NULL, @CodSucursal" _
                    & ", @CodMoneda, @CodCliente, @CuentaH, @CuentaD, NULL, @NumComprobante" _
                    & ", @FecComprobante, @TipoIva, @ImporteExenta, NULL, @ImporteGrabada" _
                    & ", @ImporteIva, @Cotizacion1, @Cotizacion2, getdate(), @ImporteBaseImpo, @CodCentro" _
                    & ", 0, 0, @CodIva, @PorcentajeIva, @Coheficiente, 0, @ComentarioD, @ComentarioH, 0)", conBd)
                cmd.Parameters.AddWithValue("@CodConVentas", IdConVentas)
                cmd.Parameters.AddWithValue("@NumVenta", IdVenta)
                cmd.Parameters.AddWithValue("@CodUsuario", Principal.UsuCodigo)
                cmd.Parameters.AddWithValue("@CodEmpresa", Principal.EmpCodigo)
                cmd.Parameters.AddWithValue("@CodComprobante", strComprobante)
                cmd.Parameters.AddWithValue("@CodSucursal", strSucursal)
                cmd.Parameters.AddWithValue("@CodMoneda", pos)
                cmd.Parameters.AddWithValue("@CodCliente", strCliente)
                cmd.Parameters.AddWithValue("@CuentaH", strCuentaH)
                cmd.Parameters.AddWithValue("@CuentaD", strCuentaD)
                cmd.Parameters.AddWithValue("@NumComprobante", strNroFactura)
                cmd.Parameters.AddWithValue("@FecComprobante", strFecVenta)
                cmd.Parameters.AddWithValue("@TipoIva", strTipoIva)
                cmd.Parameters.AddWithValue("@ImporteExenta", strExenta)
                cmd.Parameters.AddWithValue("@ImporteGrabada", strGravada)
                cmd.Parameters.AddWithValue("@ImporteIva", strIva)
                cmd.Parameters.AddWithValue("@Cotizacion1", strCotizacion1)
                cmd.Parameters.AddWithValue("@Cotizacion2", strCotizacion2)
                cmd.Parameters.AddWithValue("@ImporteBaseImpo", strBaseImpo)
                cmd.Parameters.AddWithValue("@CodCentro", strCenCosto)
                cmd.Parameters.AddWithValue("@CodIva", Principal.TcodIva)
                cmd.Parameters.AddWithValue("@PorcentajeIva", strPorcIva)
                cmd.Parameters.AddWithValue("@Coheficiente", strCoefIva)
                cmd.Parameters.AddWithValue("@ComentarioD", strComentarioD)
                cmd.Parameters.AddWithValue("@ComentarioH", strComentarioH)
                comandos.Add(cmd)

                IdConVentas = IdConVentas + 1
                IdVenta = IdVenta + 1

            Next
            Try
                ' Commands run one at a time with no transaction, so an exception stops at that
                ' row, leaves earlier rows inserted and shows the full exception text; Finally
                ' closes the connection either way.
                For Each comando As SqlCommand In comandos
                    comando.ExecuteNonQuery()
                Next
                Mensaje("Proceso de Importacion Concluyo satisfactoriamente")
            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                conBd.Close()
            End Try
        Else

            ' Shown when nothing was staged, whether EXP had no matching rows or every receipt
            ' number was already present.
            Mensaje("no actualizo nada en la base de datos")
        End If

    End Sub

    ''' <summary>
    ''' Calls Predeterminado with the currency table, column names, company and the PRIORIDAD
    ''' column, and returns CODMONEDA from the first row of table Table; any exception, including an
    ''' empty result, yields 0.
    ''' </summary>
    Private Function MonedaPredeterminada() As Long

        Try
            Dim Moneda As New DataSet
            Dim pos As Long

            Moneda = sentFuncion.Predeterminado("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", Principal.EmpCodigo, "PRIORIDAD")
            pos = (Moneda.Tables("Table").Rows(0).Item("CODMONEDA"))

            Return pos
        Catch
            Return 0
        End Try

    End Function


    'mueve el campo
    Private Sub MonedaCotizacion()
        ' Binds TxtMoneda1.Text to Cotizacion1Venta from the lookup for the company, the value 2
        ' and fecmov; clearing the bindings first is needed because WinForms rejects a second
        ' binding on the same property. Errors are swallowed, and Finally turns an empty box into
        ' a popup naming the date plus a call to TextoSQL with 1.
        Try
            Dim Moneda As New DataSet
            Moneda = sentFuncion.Moneda_Cotizacion(Principal.EmpCodigo, 2, fecmov)
            TxtMoneda1.DataBindings.Clear()
            TxtMoneda1.DataBindings.Add(New Binding("Text", Moneda, "Table.Cotizacion1Venta"))
            TxtMoneda1.TextoSQL(TxtMoneda1.Text)
        Catch
        Finally
            If TxtMoneda1.Text.Length = 0 Then
                Mensaje("No existe una cotización cargada para la fecha " & fecmov & " , por favor ingrese una")
                Me.TxtMoneda1.TextoSQL(1)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Only sets properties on WinPopup1: title, text, auto show and auto hide; showing and hiding
    ''' the popup are left to that control through these flags.
    ''' </summary>
    Public Sub Mensaje(ByVal mensaje_desplegar As String)

        WinPopup1.WinPopupTitulo = "OndaNet"
        WinPopup1.WinPopupMensaje = mensaje_desplegar
        WinPopup1.WinPopupAutoHide = True
        WinPopup1.WinPopupGosthSpeed = 25
        WinPopup1.WinPopupAutoShow = True
        WinPopup1.WinPopupGosth = True

    End Sub


    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged

    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged

    End Sub

End Class
