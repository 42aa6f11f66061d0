''' <summary>
''' Lets a borderless window be moved, resized, maximized and closed through its own header and edge
''' controls. Pressing on the header image or an edge handle sets a shared pressed flag. Mouse moves
''' then either shift the form by the cursor's offset from the grab point or pass a new width and
''' height to tamano. Releasing the button or leaving a handle clears the flag.
''' </summary>
Public Class Madre
    ''' <summary>
    ''' True between a press on the header or a handle and the matching release or leave; every move
    ''' and resize handler checks it.
    ''' </summary>
    Dim bandera As Boolean
    Private banderaX As Boolean
    Private banderaY As Boolean
    ''' <summary>
    ''' Hold the grab offset during a drag, and the last requested width and height during a resize.
    ''' </summary>
    Dim valx As Integer
    Dim valy As Integer
    Dim alto, ancho As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub btnMinimizar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMinimizar.Click
        Me.WindowState = Windows.Forms.FormWindowState.Minimized
    End Sub

    Private Sub btnMaximizar1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMaximizar1.Click
        encabezado()
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

    Private Sub btnMaximizar2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMaximizar2.Click
        encabezado()
    End Sub

    ''' <summary>
    ''' Toggles between normal and maximized, showing whichever maximize button matches the new
    ''' state so the same kind of click reverses it.
    ''' </summary>
    Sub encabezado()
        If Me.WindowState() = Windows.Forms.FormWindowState.Normal Then
            Me.WindowState() = Windows.Forms.FormWindowState.Maximized
            btnMaximizar1.Visible = False
            btnMaximizar2.Visible = True
        Else
            Me.WindowState() = Windows.Forms.FormWindowState.Normal
            btnMaximizar1.Visible = True
            btnMaximizar2.Visible = False
        End If
    End Sub

    Private Sub ImagenEncabezado_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImagenEncabezado.DoubleClick
        encabezado()
    End Sub

    Private Sub ImagenEncabezado_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ImagenEncabezado.MouseMove
        If bandera Then
            ' Keeps the grab point under the cursor: with valx 40 and the cursor now at e.X 55,
            ' the form shifts right by 15 pixels and keeps its size.
            Me.SetBounds(Me.Location.X + e.X - valx, Me.Location.Y + e.Y - valy, Me.Width, Me.Height)
        End If
        ' While no button is held, records where the cursor sits so a later press drags from that
        ' point; the string plus integer sum is numeric, so the offset is an integer.
        If bandera = False Then
            valx = (e.X.ToString + ImagenEncabezado.Location.X)
            valy = (e.Y.ToString + ImagenEncabezado.Location.Y)
        End If
    End Sub

    ''' <summary>
    ''' Starts a drag only on the first press; further downs while pressed do not raise the window
    ''' again.
    ''' </summary>
    Private Sub ImagenEncabezado_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ImagenEncabezado.MouseDown
        If bandera = False Then
            bandera = True
            Me.BringToFront()
        End If
    End Sub

    Private Sub ImagenEncabezado_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ImagenEncabezado.MouseUp
        bandera = False
    End Sub

    Private Sub Madre_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        valx = (e.X.ToString + ImagenEncabezado.Location.X)
        valy = (e.Y.ToString + ImagenEncabezado.Location.Y)
    End Sub

    ''' <summary>
    ''' Right-edge handle: the new width is the cursor's x across the form, and the height is kept.
    ''' </summary>
    Private Sub Linea2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Linea2.MouseMove
        tamano(e.X.ToString + Linea2.Location.X, Me.Height)
    End Sub
    ''' <summary>
    ''' Leaving a handle ends the operation, so a move that outruns the handle stops the resize.
    ''' </summary>
    Private Sub Linea1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Linea1.MouseLeave
        bandera = False
    End Sub

    Private Sub Label1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblMov2.MouseMove
        tamano(e.X.ToString + lblMov2.Location.X, e.Y.ToString + lblMov2.Location.Y)
    End Sub

    Private Sub Label1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblMov2.MouseLeave
        bandera = False
    End Sub

    Private Sub Label2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblMov1.MouseMove
        tamano(e.X.ToString + lblMov1.Location.X, e.Y.ToString + lblMov1.Location.Y)
    End Sub

    ''' <summary>
    ''' Applies each requested dimension only while pressed and only when it reaches its minimum,
    ''' 250 wide or 100 high. For example lblMov1 at (300, 200) with the cursor at (10, 5) gives 310
    ''' by 205, while an x of 240 would leave the width unchanged and still change the height.
    ''' </summary>
    Sub tamano(ByVal ex As String, ByVal ey As String)
        If bandera Then
            valx = CInt(ex)
            valy = CInt(ey)
            If valx < 250 Then
                banderaX = False
            Else : banderaX = True
            End If
            If valy < 100 Then
                banderaY = False
            Else : banderaY = True
            End If
            If banderaX Then
                Me.SetBounds(Me.Location.X, Me.Location.Y, Me.valx, Me.Height)
            End If
            If banderaY Then
                Me.SetBounds(Me.Location.X, Me.Location.Y, Me.Width, Me.valy)
            End If
        End If
    End Sub

    Private Sub Label2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblMov1.MouseDown
        If bandera = False Then
            bandera = True
            Me.BringToFront()
        End If
    End Sub

    Private Sub Label2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblMov1.MouseLeave
        bandera = False
    End Sub
    Private Sub Linea3_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Linea3.MouseLeave
        bandera = False
    End Sub

    Private Sub Linea3_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Linea3.MouseDown
        If bandera = False Then
            bandera = True
            Me.BringToFront()
        End If
    End Sub
    
    Private Sub Linea2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Linea2.Click

    End Sub
    
    Private Sub Linea2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Linea2.MouseDown
        If bandera = False Then
            bandera = True
            Me.BringToFront()
        End If
    End Sub

    Private Sub Linea2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Linea2.MouseLeave
        bandera = False
    End Sub

    Private Sub Linea3_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Linea3.MouseMove
        ' Bottom-edge handle: passing the current width keeps it unchanged, so only the height
        ' follows the cursor.
        tamano(Me.Width, e.Y.ToString + Linea3.Location.Y)
    End Sub

    Private Sub Madre_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
