Imports System.Data.SqlClient

''' <summary>
''' The account search: Buscar filled from Funcion.BuscarCuenta's reader (CodCuenta, NumCuenta,
''' DesCuenta). The lists keep Buscar's order: description shown, number and code alongside on
''' the same row. ResultadoBusqueda also gives the chosen account's code and number.
''' </summary>
Friend Class BuscarCuenta
    Inherits Buscar

    ''' <summary>
    ''' Extra condition on PLANCUENTAS, e.g. "  and asentable = 1"; empty lists every account.
    ''' </summary>
    Private CondicionCuentas As String = ""

    ''' <summary>
    ''' Keeps only the accounts that also meet condicion. Call it before Cargar_Datos.
    ''' </summary>
    Public Sub CargarConoSinAsentables(ByVal condicion As String)
        CondicionCuentas = If(condicion, "")
    End Sub

    ''' <summary>
    ''' Adds the reader's accounts to the lists, and closes it. With a condition, the accounts that
    ''' meet it are read first through Funcion.BuscarCuenta, the condition riding on the company
    ''' argument as in the Validar_Tabla calls, and the others are left out.
    ''' </summary>
    Shadows Sub Cargar_Datos(ByRef dr As SqlDataReader)
        Dim permitidas As HashSet(Of String) = Nothing
        Try
            If CondicionCuentas.Trim.Length <> 0 Then
                permitidas = New HashSet(Of String)
                Dim fun As New Funcion.Funcion
                Dim cuentas As SqlDataReader = fun.BuscarCuenta(Principal.EmpCodigo & CondicionCuentas, 1)
                Try
                    While cuentas.Read
                        permitidas.Add(CStr(cuentas("CodCuenta")).Trim)
                    End While
                Finally
                    cuentas.Close()
                End Try
            End If

            While dr.Read
                Dim codigo As String = CStr(dr("CodCuenta")).Trim
                If permitidas Is Nothing OrElse permitidas.Contains(codigo) Then
                    lstDetalle1.Items.Add(CStr(dr("DesCuenta")).Trim)
                    lstDetalle2.Items.Add(CStr(dr("NumCuenta")).Trim)
                    lstDetalle3.Items.Add(codigo)
                End If
            End While
        Finally
            dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' CodBuscarCuenta is the chosen account's code and NumBuscarCuenta its number. Read it only
    ''' after an OK, as with Buscar.
    ''' </summary>
    Public Shadows ReadOnly Property ResultadoBusqueda() As Parametros
        Get
            Dim p As Parametros = MyBase.ResultadoBusqueda
            p.CodBuscarCuenta = p.CodBuscar
            p.NumBuscarCuenta = CType(lstDetalle2.SelectedItem, String)
            Return p
        End Get
    End Property

End Class
