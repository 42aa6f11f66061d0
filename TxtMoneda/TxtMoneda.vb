Imports System.Globalization

''' <summary>
''' Entry of an amount of money; TextoSQL writes an amount that comes from the database into it.
''' </summary>
Public Class TxtMoneda
    Inherits TextBox

    Private mBase As String = "0"
    Private mDecimales As String

    ''' <summary>
    ''' The designer hands over its container, which then disposes the box with the form.
    ''' </summary>
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyBase.New()
        If Not container Is Nothing Then container.Add(Me)
    End Sub

    ''' <summary>
    ''' The amount the box falls back to when it is left holding text that is no amount.
    ''' </summary>
    Public Property TxtMonedaBase() As String
        Get
            Return mBase
        End Get
        Set(ByVal value As String)
            mBase = value
        End Set
    End Property

    ''' <summary>
    ''' How many decimals TextoSQL writes; empty keeps the decimals the amount has.
    ''' </summary>
    Public Property TxtMonedaDecimales() As String
        Get
            Return mDecimales
        End Get
        Set(ByVal value As String)
            mDecimales = value
        End Set
    End Property

    ''' <summary>
    ''' Rewrites the text from an amount in the database's form: a number, or its text with a point
    ''' as the decimal sign ("6500.25"); a decimal comma is read as the point. The text becomes that
    ''' amount with a point and no thousands signs, rounded to TxtMonedaDecimales when it is set,
    ''' so it can go back to SQL as it is. Anything that is no amount empties the box.
    ''' </summary>
    Public Sub TextoSQL(ByVal valor As Object)
        Dim importe As Decimal
        If Not LeerImporte(valor, importe) Then
            Text = ""
            Return
        End If
        Dim decimales As Integer
        If Integer.TryParse(mDecimales, decimales) AndAlso decimales >= 0 Then
            importe = Math.Round(importe, decimales, MidpointRounding.AwayFromZero)
            Text = importe.ToString("F" & decimales, CultureInfo.InvariantCulture)
        Else
            Text = importe.ToString(CultureInfo.InvariantCulture)
        End If
    End Sub

    Private Shared Function LeerImporte(ByVal valor As Object, ByRef importe As Decimal) As Boolean
        If valor Is Nothing OrElse IsDBNull(valor) Then Return False
        If TypeOf valor Is String Then
            Dim texto As String = CStr(valor).Trim.Replace(",", ".")
            Return Decimal.TryParse(texto, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, importe)
        End If
        Try
            importe = Convert.ToDecimal(valor, CultureInfo.InvariantCulture)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Text left that is no amount is replaced by TxtMonedaBase; an empty box stays empty.
    ''' </summary>
    Protected Overrides Sub OnValidated(ByVal e As EventArgs)
        Dim importe As Decimal
        If Text.Trim.Length > 0 AndAlso Not LeerImporte(Text, importe) Then Text = mBase
        MyBase.OnValidated(e)
    End Sub
End Class
