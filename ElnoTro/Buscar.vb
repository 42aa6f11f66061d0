' Implements a borderless search dialog: a caller fills three parallel list boxes (description,
' number code, code) from a data reader through Cargar_Datos, the user types a prefix that selects
' the first matching description, and Enter or closing returns OK with the selected code in
' ResultadoBusqueda, or Cancel when the last search found nothing. A selection in the description
' list is mirrored into the other two lists by index, so all three must keep the same length and
' order. The constructor builds a hand-drawn title bar, border strips and two colour swatches
' after InitializeComponent. The background is a diagonal gradient between the two swatch colours.
' The window state and both colours are read from ElriVo.xml beside the assembly on load and
' written back to it on closing.
Imports System.IO
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Resources
Imports System.Reflection
Imports BD.BD
Imports System.Drawing.Printing

Friend Class Buscar
	''' <summary>
	''' These fields are declared As Object, so every property set on them in Skin is bound late at
	''' run time; a misspelled member compiles and fails only when Skin runs.
	''' </summary>
	Dim ImagenEncabezado As Object = New System.Windows.Forms.PictureBox
	Dim btnMaximizar1 As Object = New System.Windows.Forms.PictureBox
	Dim btnCerrar As Object = New System.Windows.Forms.PictureBox
	Dim btnMinimizar As Object = New System.Windows.Forms.PictureBox
	Dim btnMaximizar2 As Object = New System.Windows.Forms.PictureBox
	Dim PanBtn As Object = New System.Windows.Forms.Panel
	Dim lblNombre As Object = New System.Windows.Forms.Label
	Dim PictureBox6 As Object = New System.Windows.Forms.PictureBox
	Dim Linea1 As Object = New System.Windows.Forms.Label
	Dim Linea2 As Object = New System.Windows.Forms.Label
	Dim Linea3 As Object = New System.Windows.Forms.Label
	''' <summary>
	''' Names of the current gradient colours; ColorChanged updates them whenever either swatch
	''' changes, and the closing handler writes them to the BuscarColor1 and BuscarColor2 settings.
	''' </summary>
	Dim color1 As String
	Dim color2 As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Skin must follow InitializeComponent because it places the header, border strips and
        ' swatches from the form's Size at that moment and uses the swatch controls created there.
        Skin()
    End Sub

#Region "SKIN"
    Public Sub Skin()
        ' Images come from the resource set of the Madre type, so each key read below must exist
        ' there; GetObject returns Nothing for a missing key, which leaves that image empty.
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Madre))
        PanBtn.SuspendLayout()
        SuspendLayout()
        '
        'ImagenEncabezado
        '
        ImagenEncabezado.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        ImagenEncabezado.Cursor = System.Windows.Forms.Cursors.Default
        ImagenEncabezado.Image = CType(resources.GetObject("ImagenEncabezado.Image"), System.Drawing.Image)
        ImagenEncabezado.Location = New System.Drawing.Point(0, 0)
        ImagenEncabezado.Name = "ImagenEncabezado"
        ' The header spans the full width when it is created and is anchored left and right, so it
        ' stretches on later resizes.
        ImagenEncabezado.Size = New System.Drawing.Size(Size.Width, 19)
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
        ' The button is placed from the current width: on a form 400 pixels wide it starts at x =
        ' 380 and, being 20 wide, ends at the right edge.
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
        btnMaximizar2.Visible = False
        '
        'PanBtn
        '
        PanBtn.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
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
        lblNombre.Text = "ElriVo Buscar"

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

        ' Three 2-pixel dark strips form the left, right and bottom border of the window. Each is
        ' anchored to the edge it sits on and to both ends along its length, so it follows
        ' resizes; on a 400-pixel form, for example, Linea2 starts at x = 398.
        With Linea1
            .Anchor = CType(AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left, AnchorStyles)
            .BackColor = Color.FromArgb(64, 64, 64)
            .Cursor = System.Windows.Forms.Cursors.Default
            .Location = New System.Drawing.Point(0, 0)
            .Name = "Linea1"
            .Size = New System.Drawing.Size(2, Me.Size.Height)
            .TabIndex = 272
        End With
        With Linea2
            .Anchor = CType(AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right, AnchorStyles)
            .BackColor = Color.FromArgb(64, 64, 64)
            .Cursor = System.Windows.Forms.Cursors.SizeWE
            .Location = New System.Drawing.Point(Me.Size.Width - 2, 0)
            .Name = "Linea2"
            .Size = New System.Drawing.Size(2, Me.Size.Height)
            .TabIndex = 273
        End With
        With Linea3
            .Anchor = CType(AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right, AnchorStyles)
            .BackColor = Color.FromArgb(64, 64, 64)
            .Cursor = System.Windows.Forms.Cursors.SizeNS
            .Location = New System.Drawing.Point(0, Me.Size.Height - 2)
            .Name = "Linea3"
            .Size = New System.Drawing.Size(Me.Size.Width, 2)
            .TabIndex = 274
        End With

        ' The two swatches are the gradient endpoints that OnPaintBackground reads. The top-left
        ' one sits just under the 19-pixel header, and the bottom-right one is anchored to stay 13
        ' pixels in from that corner.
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
        Me.BottomRightColor.Location = New System.Drawing.Point(Size.Width - 13, Size.Height - 13)
        Me.BottomRightColor.Name = "BottomRightColor"
        Me.BottomRightColor.Size = New System.Drawing.Size(12, 12)
        Me.BottomRightColor.TabIndex = 278
        Me.BottomRightColor.Text = "ColorPicker1"
        Me.BottomRightColor.TextDisplayed = False

        AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        ClientSize = New System.Drawing.Size(Size.Width, Size.Height)
        ' Only the controls added here join the form. An earlier addition sits higher in the
        ' z-order, so the border strips draw above everything and the name label draws above the
        ' header image.
        Controls.Add(Linea3)
        Controls.Add(Linea2)
        Controls.Add(Linea1)
        Controls.Add(TopLeftColor)
        Controls.Add(BottomRightColor)
        Controls.Add(lblNombre)
        Controls.Add(ImagenEncabezado)
        Controls.Add(btnCerrar)
        ' With no border, the system title bar and frame are gone, which is why the header, close
        ' button and edge strips are built by hand above.
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Text = "Buscar Cuentas"
        ResumeLayout(False)
    End Sub
#End Region

    Private Direccion As Object, Tira As String
    Private items As Integer = 0
    ''' <summary>
    ''' This flag is True only while the last non-empty text typed or clicked matched a description.
    ''' Enter and closing use it to choose between OK and Cancel, and the arrow-key moves do not
    ''' change it.
    ''' </summary>
    Private encontrado As Boolean
#Region "Colores"
    ''' <summary>
    ''' Paints a diagonal gradient from the top-left swatch colour to the bottom-right one over the
    ''' whole client area, replacing the plain back colour. When the client area has zero width or
    ''' height, as when the form is minimized, the brush constructor throws; the empty Catch then
    ''' leaves the background unpainted for that pass.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Dim gradient As Brush

        Try
            gradient = New Drawing2D.LinearGradientBrush(ClientRectangle, _
                                Me.TopLeftColor.Color, Me.BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(gradient, ClientRectangle)
        Catch

        Finally
            ' The brush is Nothing when its constructor threw, so it is checked before Dispose.
            If Not gradient Is Nothing Then gradient.Dispose()
        End Try
    End Sub

    Private Sub Buscar_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.BackColorChanged
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The gradient is stretched across the whole client rectangle, so any size change needs a full
    ''' repaint, not only the newly exposed strip.
    ''' </summary>
    Private Sub Buscar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Repaints with the new endpoint and keeps both colour names for the closing handler.
    ''' Color.Name gives a known colour's name, which Configuraciones turns back into a colour with
    ''' Color.FromName.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        color1 = Me.TopLeftColor.Color.Name.ToString
        color2 = Me.BottomRightColor.Color.Name.ToString
    End Sub
#End Region

    ''' <summary>
    ''' Selects the first description that starts with searchString, ignoring case, and records
    ''' whether one was found. An empty string returns at once and leaves both encontrado and the
    ''' selection unchanged. For example, with Caja at index 0 and Bancos at index 1, typing ba
    ''' selects index 1 and sets encontrado True; typing bx finds nothing, sets it False and keeps
    ''' Bancos selected.
    ''' </summary>
    Private Sub FindMyString(ByVal searchString As String)
        Dim searchIndex As Integer
        If searchString = String.Empty Then Return
        searchIndex = lstDetalle1.FindString(searchString)
        If searchIndex <> ListBox.NoMatches Then
            ' Selecting raises lstDetalle1_SelectedIndexChanged, which moves the other two lists
            ' to the same row and fills txtResultado.
            lstDetalle1.SetSelected(searchIndex, True)
            encontrado = True
        Else
            encontrado = False
        End If
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBuscar.TextChanged
        FindMyString(txtBuscar.Text)
    End Sub

    ''' <summary>
    ''' Lets the arrow keys move the list selection while focus stays in the search box. Up stops at
    ''' the first row and Down stops at the last; with nothing selected (index -1), Down picks row 0
    ''' of a non-empty list.
    ''' </summary>
    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtBuscar.KeyUp
        If e.KeyCode = Keys.Up Then
            ' Move up one item
            If lstDetalle1.SelectedIndex > 0 Then
                lstDetalle1.SetSelected(lstDetalle1.SelectedIndex - 1, True)
            End If
        End If

        If e.KeyCode = Keys.Down Then
            ' Move down to the next item
            If lstDetalle1.Items.Count - 1 > lstDetalle1.SelectedIndex Then
                lstDetalle1.SetSelected(lstDetalle1.SelectedIndex + 1, True)
            End If
        End If

        ' Enter ends the search. With a match, the selected code is copied into txtResultado once
        ' more before the dialog closes; without one the dialog just closes, and Buscar_Closing
        ' then sets Cancel. Form.ActiveForm is whichever form has focus, normally this dialog
        ' while it receives the key.
        If e.KeyCode = Keys.Enter Then
            If encontrado Then
                txtResultado.Text = lstDetalle3.SelectedItem()
                Form.ActiveForm.Close()
            Else
                Form.ActiveForm.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives the description list the same Enter handling as the search box, for when focus is in
    ''' that list.
    ''' </summary>
    Private Sub List2_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles lstDetalle1.KeyUp
        If e.KeyCode = Keys.Enter Then
            If encontrado Then
                txtResultado.Text = lstDetalle3.SelectedItem()
                Form.ActiveForm.Close()
            Else
                Form.ActiveForm.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends one trimmed row per record to each of the three lists in the same order, so index i
    ''' in every list belongs to the same record. The lists are not cleared first, so a second call
    ''' adds to what is already there. A NULL in any of the three columns fails the conversion to
    ''' String, and the Finally still closes the reader. encontrado is reset so that an Enter before
    ''' any search closes with Cancel.
    ''' </summary>
    Sub Cargar_Datos(ByRef dr As SqlClient.SqlDataReader)
        Dim Str1, Str2, Str3 As String
        Try
            items = 0

            While dr.Read
                Str1 = dr("Descripcion")
                Str2 = dr("NumCodigo")
                Str3 = dr("Codigo")
                lstDetalle1.Items.Add(Str1.Trim)
                lstDetalle2.Items.Add(Str2.Trim)
                lstDetalle3.Items.Add(Str3.Trim)
                items = items + 1
            End While
        Finally
            dr.Close()
        End Try
        encontrado = False
    End Sub

    ''' <summary>
    ''' The dialog result is set from encontrado here, so a caller using ShowDialog gets OK only
    ''' after a successful search, whether the dialog was closed by Enter, Escape or the window.
    ''' </summary>
    Private Sub Buscar_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If encontrado Then
            DialogResult = DialogResult.OK
        Else
            DialogResult = DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Wraps the code currently in txtResultado and is meant to be read after the dialog returns
    ''' OK; each read builds a new Parametros.
    ''' </summary>
    Public ReadOnly Property ResultadoBusqueda() As Parametros
        Get
            Dim p As New Parametros
            p.CodBuscar = txtResultado.Text
            Return p
        End Get
    End Property

    ''' <summary>
    ''' Escape (character 27) closes the form, and a NUL character is marked handled so the text box
    ''' ignores it.
    ''' </summary>
    Private Sub txtBuscar_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBuscar.KeyPress
        Dim Key As Short = Asc(e.KeyChar)

        If Key = 27 Then
            Me.Close()
        End If
        If Key = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Gives every listed control, the colour swatches included, the same Escape and NUL handling,
    ''' so Escape closes the dialog wherever focus is.
    ''' </summary>
    Private Sub Salir(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBuscar.KeyPress, txtBuscar.KeyPress, txtResultado.KeyPress, lstDetalle3.KeyPress, TopLeftColor.KeyPress, BottomRightColor.KeyPress, TextDir.KeyPress, lstDetalle1.KeyPress, lstDetalle2.KeyPress
        Dim Key As Short = Asc(e.KeyChar)

        If Key = 27 Then
            Me.Close()
        End If
        If Key = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps the three lists on one row. Setting lstDetalle2 raises its own handler, which sets
    ''' lstDetalle3 and txtResultado, so the next line usually finds lstDetalle3 already on that
    ''' row. A cleared selection (index -1) is passed on the same way.
    ''' </summary>
    Private Sub lstDetalle1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDetalle1.SelectedIndexChanged
        lstDetalle2.SelectedIndex = lstDetalle1.SelectedIndex
        lstDetalle3.SelectedIndex = lstDetalle1.SelectedIndex
    End Sub

    ''' <summary>
    ''' Selecting directly in the number list also moves the code list and shows the code, but it
    ''' leaves the description list where it was.
    ''' </summary>
    Private Sub lstDetalle2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDetalle2.SelectedIndexChanged
        lstDetalle3.SelectedIndex = lstDetalle2.SelectedIndex
        txtResultado.Text = lstDetalle3.SelectedItem()
    End Sub

    ''' <summary>
    ''' Copying the clicked description into the search box reruns FindMyString through TextChanged.
    ''' That reselects the first description starting with the text and sets encontrado True, so
    ''' Enter then returns that row. With two identical descriptions, clicking the second one
    ''' reselects the first.
    ''' </summary>
    Private Sub lstDetalle1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDetalle1.Click
        txtBuscar.Text = CType(lstDetalle1.SelectedItem(), String)
        txtBuscar.Focus()
    End Sub

    Private Sub lstDetalle3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDetalle3.SelectedIndexChanged
        txtResultado.Text = CType(lstDetalle3.SelectedItem, String)
    End Sub

    ''' <summary>
    ''' Applies the user's font sizes and colours to the direct children of elControl, matched by
    ''' their exact runtime type name. Controls nested inside group boxes or panels are not visited,
    ''' and controls of other types keep their designer look. Text boxes, radio buttons, TxtConta
    ''' and combo boxes get size 1 and colour 1; labels and group boxes get size 2 and colour 2;
    ''' check boxes get size 1 and colour 4; buttons get size 3 and colour 3.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As Control)
        Dim objetos As Control
        Dim fun As New Funcion.Funcion
        Dim letraC As Single
        Dim letraM As Single
        Dim letraN As Single
        Dim letraG As Single
        ' Each stored size gets 0.25 added, so a stored 8 gives an 8.25-point font.
        letraN = CDbl(Principal.TAMANO1) + 0.25
        letraM = CDbl(Principal.TAMANO2) + 0.25
        letraC = CDbl(Principal.TAMANO3) + 0.25
        letraG = CDbl(Principal.TAMANO4) + 0.25

        For Each objetos In elControl.Controls
            If (objetos.GetType().Name = "TextBox") Or (objetos.GetType().Name = "RadioButton") Or (objetos.GetType().Name = "TxtConta") Or (objetos.GetType().Name = "ComboBox") Then
                objetos.Font = New Font("Microsoft Sans Serif", letraN, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                ' Each colour channel from fun is narrowed with CByte, so a value outside 0 to 255
                ' throws OverflowException.
                objetos.ForeColor = Color.FromArgb(CByte(fun.ColorRed(Principal.CONCOLOR1)), CByte(fun.ColorGreen(Principal.CONCOLOR1)), CByte(fun.ColorBlue(Principal.CONCOLOR1)))
            End If
            If (objetos.GetType().Name = "Label") Or (objetos.GetType().Name = "GroupBox") Then
                objetos.Font = New Font("Microsoft Sans Serif", letraM, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                objetos.ForeColor = Color.FromArgb(CByte(fun.ColorRed(Principal.CONCOLOR2)), CByte(fun.ColorGreen(Principal.CONCOLOR2)), CByte(fun.ColorBlue(Principal.CONCOLOR2)))
            End If

            If (objetos.GetType().Name = "CheckBox") Then
                objetos.Font = New Font("Microsoft Sans Serif", letraN, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                objetos.ForeColor = Color.FromArgb(CByte(fun.ColorRed(Principal.CONCOLOR4)), CByte(fun.ColorGreen(Principal.CONCOLOR4)), CByte(fun.ColorBlue(Principal.CONCOLOR4)))
            End If
            If (objetos.GetType().Name = "Button") Then
                objetos.Font = New Font("Microsoft Sans Serif", letraC, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                objetos.ForeColor = Color.FromArgb(CByte(fun.ColorRed(Principal.CONCOLOR3)), CByte(fun.ColorGreen(Principal.CONCOLOR3)), CByte(fun.ColorBlue(Principal.CONCOLOR3)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clearing txtBuscar raises TextChanged, which FindMyString ignores for empty text, so
    ''' encontrado keeps the False that Cargar_Datos set. Styling runs before the saved settings are
    ''' applied, and the final Refresh paints the gradient with the loaded colours.
    ''' </summary>
    Private Sub Buscar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtResultado.Text = ""
        txtBuscar.Text = ""
        AsignarEventos(Me)
        Configuraciones()
        Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from the folder of the executing assembly and applies the saved window
    ''' state and gradient colours from the add elements under configuration/Usuario. A missing
    ''' file, a missing configuration or Usuario element, or a matching add element without key or
    ''' value ends in an exception that is not caught here.
    ''' </summary>
    Sub Configuraciones()

        'Cargando configuracion general
        Dim assem As Assembly = Assembly.GetExecutingAssembly()
        Dim exeLoc As String = assem.Location
        Dim sPath As String = System.IO.Path.GetDirectoryName(exeLoc)
        Dim f As New FileInfo(sPath & "\ElriVo.xml")
        Dim doc As New XmlDocument()
        ' Because no resolver is set, external DTDs or entities named in the file are not fetched
        ' during loading.
        doc.XmlResolver = Nothing
        doc.Load(f.FullName)
        Dim nodos As XmlNode

        For Each nodos In doc("configuration")("Usuario").ChildNodes
            ' The child nodes can also include comments, and the name test skips them.
            If nodos.Name = "add" Then

                If nodos.Attributes.GetNamedItem("key").Value = "Buscar" Then
                    ' Any value other than 1 gives a normal window.
                    If nodos.Attributes.GetNamedItem("value").Value = "1" Then WindowState = FormWindowState.Maximized Else WindowState = FormWindowState.Normal
                End If

                ' Color.FromName takes the name stored on closing, such as SteelBlue; an
                ' unrecognised name does not throw but yields a colour whose components are all
                ' zero.
                If nodos.Attributes.GetNamedItem("key").Value = "BuscarColor1" Then TopLeftColor.Color = Color.FromName(nodos.Attributes.GetNamedItem("value").Value.ToString)
                If nodos.Attributes.GetNamedItem("key").Value = "BuscarColor2" Then BottomRightColor.Color = Color.FromName(nodos.Attributes.GetNamedItem("value").Value.ToString)

            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the current window state and both colour names back into the matching add elements
    ''' and saves the whole file, so the next Configuraciones restores them. Only keys already in
    ''' the file are updated; no new ones are added. Saving needs write access to the assembly's
    ''' folder.
    ''' </summary>
    Private Sub frmMensaje_Closing(ByVal sender As Object, _
    ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles MyBase.Closing

        Dim assem As Assembly = Assembly.GetExecutingAssembly()
        Dim exeLoc As String = assem.Location
        Dim sPath As String = System.IO.Path.GetDirectoryName(exeLoc)
        Dim f As New FileInfo(sPath & "\ElriVo.xml")
        Dim doc As New XmlDocument()
        doc.XmlResolver = Nothing
        doc.Load(f.FullName)
        Dim nodos As XmlNode

        For Each nodos In doc("configuration")("Usuario").ChildNodes
            If nodos.Name = "add" Then

                If nodos.Attributes.GetNamedItem("key").Value = "Buscar" Then
                    If Me.WindowState = FormWindowState.Maximized Then nodos.Attributes.GetNamedItem("value").Value = "1" Else nodos.Attributes.GetNamedItem("value").Value = "0"
                End If

                ' color1 and color2 are filled only by ColorChanged, so they hold whatever the
                ' swatches last reported.
                If nodos.Attributes.GetNamedItem("key").Value = "BuscarColor1" Then nodos.Attributes.GetNamedItem("value").Value = color1
                If nodos.Attributes.GetNamedItem("key").Value = "BuscarColor2" Then nodos.Attributes.GetNamedItem("value").Value = color2

            End If
        Next

        doc.Save(f.FullName)

    End Sub

    ''' <summary>
    ''' This Layout handler and the ones after it have empty bodies, so layout on these controls
    ''' runs with default behaviour only.
    ''' </summary>
    Private Sub lstDetalle1_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles lstDetalle1.Layout
    End Sub

    Private Sub lstDetalle2_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles lstDetalle2.Layout
    End Sub

    Private Sub Frame2_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Frame2.Layout
    End Sub

    Private Sub txtBuscar_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles txtBuscar.Layout
    End Sub

    Private Sub Frame1_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Frame1.Layout

    End Sub
End Class
