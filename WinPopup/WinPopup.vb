''' <summary>
''' A notice drawn inside the form: a title over a message. It stays hidden until
''' WinPopupAutoShow is set True. With WinPopupAutoHide it hides itself after a few seconds, and
''' with WinPopupGosth it first fades into the form's background, one step every
''' WinPopupGosthSpeed milliseconds.
''' </summary>
Public Class WinPopup
    Inherits Control

    ''' <summary>
    ''' How long a notice stays before it starts to hide, in milliseconds.
    ''' </summary>
    Private Const Permanencia As Integer = 4000
    ''' <summary>
    ''' Steps of the fade; at the last one the notice is hidden.
    ''' </summary>
    Private Const PasosDesvanecer As Integer = 10

    Private mTitulo As String = ""
    Private mMensaje As String = ""
    Private mAutoShow As Boolean
    Private mAutoHide As Boolean
    Private mGosth As Boolean
    Private mGosthSpeed As Integer = 25
    Private Paso As Integer
    Private WithEvents Espera As New Timer
    Private WithEvents Desvanecer As New Timer

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        ForeColor = SystemColors.ActiveCaptionText
        Espera.Interval = Permanencia
    End Sub

    Public Property WinPopupTitulo() As String
        Get
            Return mTitulo
        End Get
        Set(ByVal value As String)
            mTitulo = If(value, "")
            Invalidate()
        End Set
    End Property

    Public Property WinPopupMensaje() As String
        Get
            Return mMensaje
        End Get
        Set(ByVal value As String)
            mMensaje = If(value, "")
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Setting it True shows the notice (again, with its full colours) and, with WinPopupAutoHide,
    ''' starts the count to hide it.
    ''' </summary>
    Public Property WinPopupAutoShow() As Boolean
        Get
            Return mAutoShow
        End Get
        Set(ByVal value As Boolean)
            mAutoShow = value
            If value Then Mostrar()
        End Set
    End Property

    ''' <summary>
    ''' True hides the notice a few seconds after it is shown; False keeps it until it is hidden.
    ''' </summary>
    Public Property WinPopupAutoHide() As Boolean
        Get
            Return mAutoHide
        End Get
        Set(ByVal value As Boolean)
            mAutoHide = value
            Espera.Stop()
            If value AndAlso Visible Then Espera.Start()
        End Set
    End Property

    ''' <summary>
    ''' True fades the notice out before hiding it; False hides it at once.
    ''' </summary>
    Public Property WinPopupGosth() As Boolean
        Get
            Return mGosth
        End Get
        Set(ByVal value As Boolean)
            mGosth = value
        End Set
    End Property

    ''' <summary>
    ''' Milliseconds between two steps of the fade.
    ''' </summary>
    Public Property WinPopupGosthSpeed() As Integer
        Get
            Return mGosthSpeed
        End Get
        Set(ByVal value As Integer)
            mGosthSpeed = value
        End Set
    End Property

    Private Sub Mostrar()
        Desvanecer.Stop()
        Espera.Stop()
        Paso = 0
        Visible = True
        BringToFront()
        Invalidate()
        If mAutoHide Then Espera.Start()
    End Sub

    Private Sub Espera_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Espera.Tick
        Espera.Stop()
        If mGosth Then
            Paso = 0
            Desvanecer.Interval = Math.Max(1, mGosthSpeed)
            Desvanecer.Start()
        Else
            Visible = False
        End If
    End Sub

    Private Sub Desvanecer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Desvanecer.Tick
        Paso = Paso + 1
        If Paso >= PasosDesvanecer Then
            Desvanecer.Stop()
            Visible = False
            Paso = 0
        End If
        Invalidate()
    End Sub

    ''' <summary>
    ''' The colour c part of the way into the parent's background, by the current fade step.
    ''' </summary>
    Private Function Mezcla(ByVal c As Color) As Color
        If Paso = 0 OrElse Parent Is Nothing Then Return c
        Dim fondo As Color = Parent.BackColor
        Dim k As Double = Paso / PasosDesvanecer
        Return Color.FromArgb(CInt(c.R + (CInt(fondo.R) - c.R) * k), CInt(c.G + (CInt(fondo.G) - c.G) * k), CInt(c.B + (CInt(fondo.B) - c.B) * k))
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim alto As Integer = Font.Height + 6
        Using fondo As New SolidBrush(Mezcla(BackColor)), barra As New SolidBrush(Mezcla(ControlPaint.Dark(BackColor))), borde As New Pen(Mezcla(ControlPaint.DarkDark(BackColor)))
            e.Graphics.FillRectangle(fondo, ClientRectangle)
            e.Graphics.FillRectangle(barra, 0, 0, Width, alto)
            e.Graphics.DrawRectangle(borde, 0, 0, Width - 1, Height - 1)
        End Using
        Using negrita As New Font(Font, FontStyle.Bold)
            TextRenderer.DrawText(e.Graphics, mTitulo, negrita, New Rectangle(4, 0, Width - 8, alto), Mezcla(ForeColor), TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        End Using
        TextRenderer.DrawText(e.Graphics, mMensaje, Font, New Rectangle(6, alto + 4, Width - 12, Height - alto - 8), Mezcla(ForeColor), TextFormatFlags.WordBreak)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Espera.Dispose()
            Desvanecer.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
