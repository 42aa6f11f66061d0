''' <summary>
''' Entry of an account number of the chart of accounts, shown in the company's account format.
''' In Mask every "#" is one digit of the account and every other character splits two levels;
''' "&amp;" is shown as a point and any other character as itself. The digits typed are laid out by
''' the mask: with "##&amp;##&amp;##&amp;##&amp;###", 30205 shows as 30.20.5. A separator appears only when
''' digits follow it, and digits beyond the mask's "#" are dropped. Cuenta holds the bare number.
''' </summary>
Public Class TxtConta
    Inherits TextBox

    Private mMask As String = ""
    Private mCuenta As String = "0"
    Private mNivelCuenta As Integer = 1
    Private mReset As Boolean
    Private Formateando As Boolean

    ''' <summary>
    ''' The account format. Setting it lays the current number out again, so Mask = Mask redraws
    ''' the box in its own format.
    ''' </summary>
    Public Property Mask() As String
        Get
            Return mMask
        End Get
        Set(ByVal value As String)
            mMask = If(value, "")
            Disponer(Digitos(Text))
        End Set
    End Property

    ''' <summary>
    ''' The account number without separators, "0" when the box is empty. Typing and SetText keep
    ''' it up to date; setting it directly changes only this value, not the text shown.
    ''' </summary>
    Public Property Cuenta() As String
        Get
            Return mCuenta
        End Get
        Set(ByVal value As String)
            mCuenta = value
        End Set
    End Property

    ''' <summary>
    ''' The level of the account shown: how many groups of the mask its digits reach.
    ''' </summary>
    Public Property NivelCuenta() As Integer
        Get
            Return mNivelCuenta
        End Get
        Set(ByVal value As Integer)
            mNivelCuenta = value
        End Set
    End Property

    ''' <summary>
    ''' True empties the box each time it gets the focus, so every entry starts a new account.
    ''' </summary>
    Public Property Reset() As Boolean
        Get
            Return mReset
        End Get
        Set(ByVal value As Boolean)
            mReset = value
        End Set
    End Property

    ''' <summary>
    ''' Shows the account number numero in the mask's format, e.g. "1010101" or "1.01.01.01", and
    ''' makes it the Cuenta.
    ''' </summary>
    Public Sub SetText(ByVal numero As String)
        Disponer(Digitos(numero))
    End Sub

    ''' <summary>
    ''' Whatever reaches the text (typing, pasting, Text = …) is laid out again by the mask.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        ' When the layout rewrites the text, that rewrite raises TextChanged; otherwise it is
        ' raised here, so each change is announced once.
        If Formateando OrElse Not Disponer(Digitos(Text)) Then
            MyBase.OnTextChanged(e)
        End If
    End Sub

    ''' <summary>
    ''' After the form's own KeyPress handlers: digits and control keys pass, any other character is
    ''' dropped. Backspace takes away the last digit together with the separator before it.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If e.Handled Then Return
        If e.KeyChar = ControlChars.Back Then
            Dim numero As String = Digitos(Text)
            If SelectionLength = 0 AndAlso SelectionStart = TextLength AndAlso numero.Length > 0 Then
                Disponer(numero.Substring(0, numero.Length - 1))
                e.Handled = True
            End If
        ElseIf Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        If mReset Then Disponer("")
        MyBase.OnEnter(e)
    End Sub

    Private Shared Function Digitos(ByVal texto As String) As String
        Dim resultado As New System.Text.StringBuilder
        For Each c As Char In If(texto, "")
            If Char.IsDigit(c) Then resultado.Append(c)
        Next
        Return resultado.ToString
    End Function

    ''' <summary>
    ''' Writes numero into the box laid out by the mask, and sets Cuenta and NivelCuenta from it.
    ''' True when the text had to be rewritten.
    ''' </summary>
    Private Function Disponer(ByVal numero As String) As Boolean
        Dim texto As New System.Text.StringBuilder
        Dim usados As Integer = 0
        Dim nivel As Integer = 1
        Dim separador As String = ""
        If mMask.IndexOf("#"c) < 0 Then
            texto.Append(numero)
            usados = numero.Length
        Else
            For Each c As Char In mMask
                If usados = numero.Length Then Exit For
                If c = "#"c Then
                    texto.Append(separador)
                    If separador.Length > 0 AndAlso usados > 0 Then nivel = nivel + 1
                    separador = ""
                    texto.Append(numero.Chars(usados))
                    usados = usados + 1
                Else
                    separador = separador & If(c = "&"c, "."c, c)
                End If
            Next
        End If
        mCuenta = If(usados = 0, "0", numero.Substring(0, usados))
        mNivelCuenta = nivel
        If texto.ToString = Text Then Return False
        Formateando = True
        Try
            Text = texto.ToString
            SelectionStart = TextLength
        Finally
            Formateando = False
        End Try
        Return True
    End Function
End Class
