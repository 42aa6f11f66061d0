' Stands in for the third-party LaMarvin.Windows.Forms.ColorPicker, which cannot be had here. It is
' written from its callers (the forms' gradient pickers) and has only what they use: Color,
' TextDisplayed and the ColorChanged event.

''' <summary>
''' A colour swatch. Clicking it opens a colour dialog; every change of Color, from the user or from
''' code, raises ColorChanged.
''' </summary>
Public Class ColorPicker
    Inherits Control

    Private mColor As Color = Color.Black
    Private mTextDisplayed As Boolean = True

    Public Event ColorChanged As EventHandler

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        Cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' The colour shown. Setting a different colour repaints the swatch and raises ColorChanged.
    ''' </summary>
    Public Property Color() As Color
        Get
            Return mColor
        End Get
        Set(ByVal value As Color)
            If value <> mColor Then
                mColor = value
                Invalidate()
                OnColorChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' True writes the colour's name beside the swatch; False shows the swatch alone.
    ''' </summary>
    Public Property TextDisplayed() As Boolean
        Get
            Return mTextDisplayed
        End Get
        Set(ByVal value As Boolean)
            mTextDisplayed = value
            Invalidate()
        End Set
    End Property

    Protected Overridable Sub OnColorChanged(ByVal e As EventArgs)
        RaiseEvent ColorChanged(Me, e)
    End Sub

    ''' <summary>
    ''' The user picks the new colour in the standard colour dialog; Cancel keeps the old one.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        Using dialogo As New ColorDialog
            dialogo.Color = mColor
            dialogo.FullOpen = True
            If dialogo.ShowDialog(FindForm()) = DialogResult.OK Then
                Color = dialogo.Color
            End If
        End Using
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim muestra As Rectangle = ClientRectangle
        If mTextDisplayed Then muestra.Width = Math.Min(muestra.Height, muestra.Width)
        If muestra.Width <= 0 OrElse muestra.Height <= 0 Then Return
        Using brocha As New SolidBrush(mColor)
            e.Graphics.FillRectangle(brocha, muestra)
        End Using
        e.Graphics.DrawRectangle(SystemPens.ControlDark, muestra.X, muestra.Y, muestra.Width - 1, muestra.Height - 1)
        If mTextDisplayed Then
            Dim texto As New Rectangle(muestra.Right + 2, 0, Width - muestra.Right - 2, Height)
            TextRenderer.DrawText(e.Graphics, mColor.Name, Font, texto, ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
        End If
    End Sub
End Class
