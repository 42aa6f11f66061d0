' Startup code and application-wide state for the program. main shows the Acceso dialog and then
' calls CargarConfiguraciones, which loads the settings row of company EmpCodigo into the module's
' public string fields. It then shows a confirmation dialog titled with EmpDescripcion and ends
' the process if Entrar is still 0. Configuraciones separately fills the user, company and branch
' fields from an XML file beside the executable. Parametros is a plain holder of similar values
' with no behaviour of its own.
Imports System
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Reflection
Imports SentConfiguracion


''' <summary>
''' Members of a Module are shared implicitly, so every public field here is a single global value
''' that any form can read or overwrite at any time.
''' </summary>
Module Principal
    Public dsImportar As DataSet
    ''' <summary>
    ''' One reader kept at module level; CargarConfiguraciones replaces it on each call and closes
    ''' it in its Finally block.
    ''' </summary>
    Dim dr As SqlDataReader
    Public UsuCodigo As Long
    Public UsuPassword, UsuDescripcion As String
    Public UsuNivel As Integer
    Public EmpCodigo As Long
    Public EmpDescripcion As String
    Public SucCodigo As Long
    Public SucDescripcion As String
    Public Entrar As Long
    Public CodBuscar As Long
    Public CodBuscarCuenta, NumBuscarCuenta As Long
    Public FORMATOCUENTA As String
    Public CUEDIFCAMPAGO As String
    Public NUMCUEDIFCAMPAGO As String
    Public DESCUEDIFCAMPAGO As String
    Public CUEDIFCAMCOBRO As String
    Public NUMCUEDIFCAMCOBRO As String
    Public DESCUEDIFCAMCOBRO As String
    Public CANDECIMALESIMPORTE As String
    Public CANDECIMALESCANTIDAD As String
    Public MONEDA1 As String
    Public MONEDA2 As String
    Public PRODUCTO1 As String
    Public PRODUCTO2 As String
    Public PRODUCTO3 As String
    Public CALCIVA As String
    Public CALCDESC As String
    Public PORCENDESC As String
    Public COSTOPP As String
    Public COSTOUC As String
    Public CONCOLOR1 As String
    Public CONCOLOR2 As String
    Public CONCOLOR3 As String
    Public CONCOLOR4 As String
    Public CONCOLOR5 As String
    Public CONCOLOR6 As String
    Public CONCOLOR7 As String
    Public CONCOLOR8 As String
    Public CONCOLOR9 As String
    Public CONCOLOR10 As String
    Public TAMANO1 As String
    Public TAMANO2 As String
    Public TAMANO3 As String
    Public TAMANO4 As String
    Public TAMANO5 As String
    Public TAMANO6 As String
    Public FORMATOFECHA As String
    Public FECGRA As String
    Public CONCOMPRAS As String
    Public CONVENTAS As String
    Public CONCAJA As String
    Public CONCOBROS As String
    Public CONPAGOS As String
    Public CONBANCOS As String
    Public CONDEVO As String
    Public CONTRANSFER As String
    Public CONAJUSTE As String
    Public CONTARJE As String
    Public CONNDEBITO As String
    Public CONNCREDITO As String
    Public CONRETENPRO As String
    Public CONRETENCLI As String
    Public CenCosto As Long
    Public CodCliente As Long
    Public TipoIva As Long
    Public TcodIva As Long
    Public PorCenIva As String
    Public CoefIva As String
    Public CuentaH As Long
    Public CuentaD As Long
    Public ComentarioD As String
    Public ComentarioH As String
    Public TipoCompC As Long
    Public TipoCompR As Long
    ''' <summary>
    ''' Created when the module is first used; CargarConfiguraciones goes through this instance to
    ''' query the settings.
    ''' </summary>
    Dim sentConfiguracion As New SentConfiguracion.Configuracion

    ''' <summary>
    ''' Only Activo is Object, because the first As clause binds just that name; Pasivo through
    ''' Futuro2 take the trailing As Long.
    ''' </summary>
    Public Activo As Object, Pasivo, Ingresos, Egresos, Resultados, Patrimonio, Futuro1, Futuro2 As Long
    ''' <summary>
    ''' A fixed set of punctuation, Spanish and English letters with accented forms, and digits,
    ''' followed by backspace (Chr 8), carriage return (Chr 13) and a space.
    ''' </summary>
    Public StringCadena As String = ",.-;:_´ç¨Ç`+^*¡ºª!·$%&/()=?¿¡\|@#~€¬[]{}<>abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ@0123456789*" & Chr(8) & Chr(13) & " "
    Public Sub main()
        Dim ACCESO As New Acceso
        Dim confirma As New ConfirmaNetDevolucion

        ' ShowDialog blocks until Acceso closes, so the settings load only afterwards and use
        ' whatever EmpCodigo holds at that moment.
        ACCESO.ShowDialog()
        CargarConfiguraciones()
        ' If EmpDescripcion was never set, the concatenation treats Nothing as empty and the
        ' caption is just "Empresa = ".
        confirma.Text = "Empresa = " & EmpDescripcion
        confirma.ShowDialog()
        ' End stops the process at once, and no further code in main or the forms runs.
        If Entrar = 0 Then
            End
        End If
    End Sub
    ''' <summary>
    ''' Fills the shared settings from the configuration of company EmpCodigo. With no row every
    ''' field stays as it was; with several rows the last one wins. When the settings cannot be
    ''' read at all, the error is shown.
    ''' </summary>
    Public Sub CargarConfiguraciones()
        Try
            ' If this call throws, the inner Try is never entered and the outer Catch reports the
            ' error, so dr keeps its previous value and no Close happens here.
            dr = sentConfiguracion.BuscarConfiguracion(EmpCodigo)
            ' A NULL column is read as an empty string. Any other read error is swallowed and ends
            ' the loop, so fields after the failing column keep their earlier values.
            Try
                Do While dr.Read
                    MONEDA1 = dr.Item("MONEDA1") & ""
                    MONEDA2 = dr.Item("MONEDA2") & ""
                    CANDECIMALESIMPORTE = dr.Item("CANDECIMALESIMPORTE") & ""
                    CANDECIMALESCANTIDAD = dr.Item("CANDECIMALESCANTIDAD") & ""
                    PRODUCTO1 = dr.Item("PRODUCTO1") & ""
                    FORMATOFECHA = dr.Item("FORMATOFECHA") & ""
                    FORMATOCUENTA = dr.Item("FORMATOCUENTA") & ""
                    PRODUCTO2 = dr.Item("PRODUCTO2") & ""
                    PRODUCTO3 = dr.Item("PRODUCTO3") & ""
                    CALCIVA = dr.Item("CALCIVA") & ""
                    CALCDESC = dr.Item("CALCDESC") & ""
                    COSTOPP = dr.Item("COSTOPP") & ""
                    ' The ten CONCOLOR fields come from columns named COLOR1 to COLOR10, not
                    ' CONCOLOR.
                    CONCOLOR1 = dr.Item("COLOR1") & ""
                    CONCOLOR2 = dr.Item("COLOR2") & ""
                    CONCOLOR3 = dr.Item("COLOR3") & ""
                    CONCOLOR4 = dr.Item("COLOR4") & ""
                    CONCOLOR5 = dr.Item("COLOR5") & ""
                    CONCOLOR6 = dr.Item("COLOR6") & ""
                    CONCOLOR7 = dr.Item("COLOR7") & ""
                    CONCOLOR8 = dr.Item("COLOR8") & ""
                    CONCOLOR9 = dr.Item("COLOR9") & ""
                    CONCOLOR10 = dr.Item("COLOR10") & ""
                    TAMANO1 = dr.Item("TAMANO1") & ""
                    TAMANO2 = dr.Item("TAMANO2") & ""
                    TAMANO3 = dr.Item("TAMANO3") & ""
                    TAMANO4 = dr.Item("TAMANO4") & ""
                    TAMANO5 = dr.Item("TAMANO5") & ""
                    TAMANO6 = dr.Item("TAMANO6") & ""
                    CONCOMPRAS = dr.Item("CONCOMPRAS") & ""
                    CONVENTAS = dr.Item("CONVENTAS") & ""
                    CONCAJA = dr.Item("CONCAJA") & ""
                    CONCOBROS = dr.Item("CONCOBROS") & ""
                    CONPAGOS = dr.Item("CONPAGOS") & ""
                    CONBANCOS = dr.Item("CONBANCOS") & ""
                    CONDEVO = dr.Item("CONDEVO") & ""
                    CONTRANSFER = dr.Item("CONTRANSFER") & ""
                    CONAJUSTE = dr.Item("CONAJUSTE") & ""
                    CONTARJE = dr.Item("CONTARJE") & ""
                    CONNDEBITO = dr.Item("CONNDEBITO") & ""
                    CONNCREDITO = dr.Item("CONNCREDITO") & ""
                    CONRETENPRO = dr.Item("CONRETENPRO") & ""
                    CONRETENCLI = dr.Item("CONRETENCLI") & ""
                    CUEDIFCAMPAGO = dr.Item("CUEDIFCAMPAGO") & ""
                    CUEDIFCAMCOBRO = dr.Item("CUEDIFCAMCOBRO") & ""
                    ' The NUM and DES fields for exchange differences read columns without the CUE
                    ' part, for example NUMDIFCAMPAGO into NUMCUEDIFCAMPAGO. The loop reads no
                    ' column for PORCENDESC, COSTOUC or FECGRA, so those fields keep whatever they
                    ' held before.
                    NUMCUEDIFCAMPAGO = dr.Item("NUMDIFCAMPAGO") & ""
                    NUMCUEDIFCAMCOBRO = dr.Item("NUMDIFCAMCOBRO") & ""
                    DESCUEDIFCAMPAGO = dr.Item("DESDIFCAMPAGO") & ""
                    DESCUEDIFCAMCOBRO = dr.Item("DESDIFCAMCOBRO") & ""

                    
                Loop
            Catch
            Finally
                ' The reader closes here even when the inner Catch has swallowed a read error.
                dr.Close()
            End Try
        Catch ex As Exception
            ' After the message the settings fields keep any values already assigned, and control
            ' returns to the caller, so main still goes on to the confirmation dialog.
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Reads user, company and branch from ElriVo.XML beside the executable. Nothing here catches
    ''' errors: a missing file or Usuario element, an add without key or value, or a non-number for
    ''' a numeric key throws to the caller.
    ''' </summary>
    Public Sub Configuraciones()
        'Configuraciones
        Dim AppPath As String
        Dim strMsg As String
        ' Location is the full path of the loaded assembly file. GetDirectoryName below strips the
        ' file name so that ElriVo.XML is looked up in the same folder.
        Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        AppPath = assembly.Location
        ' This value is overwritten on the next line; only the directory is used.
        strMsg = AppPath

        strMsg = Path.GetDirectoryName(AppPath)
        Dim fi As New System.IO.FileInfo(strMsg & "\ElriVo.XML")

        Dim doc As New XmlDocument

        doc.Load(fi.FullName)


        Dim properties As XmlNode
        Dim node As XmlNode
        ' Item returns the first child element with that name, so only the first Usuario under
        ' configuration is read.
        properties = doc.Item("configuration").Item("Usuario")

        ' Enumerating an XmlNode visits its child nodes; comments, whose Name is "#comment", and
        ' other non-add nodes fall through the Name check.
        For Each node In properties
            If node.Name = "add" Then
                ' Every add element is tested against all seven keys. Unknown keys are ignored,
                ' and a repeated key leaves the value of the last occurrence.
                If node.Attributes.GetNamedItem("key").Value = "UsuCodigo" Then
                    ' The attribute string converts implicitly to the Long field, for example "42"
                    ' becomes 42.
                    UsuCodigo = node.Attributes.GetNamedItem("value").Value
                End If
                If node.Attributes.GetNamedItem("key").Value = "UsuDescripcion" Then
                    UsuDescripcion = node.Attributes.GetNamedItem("value").Value
                End If
                If node.Attributes.GetNamedItem("key").Value = "UsuNivel" Then
                    UsuNivel = node.Attributes.GetNamedItem("value").Value
                End If
                If node.Attributes.GetNamedItem("key").Value = "EmpCodigo" Then
                    EmpCodigo = node.Attributes.GetNamedItem("value").Value
                End If
                If node.Attributes.GetNamedItem("key").Value = "EmpDescripcion" Then
                    EmpDescripcion = node.Attributes.GetNamedItem("value").Value
                End If
                If node.Attributes.GetNamedItem("key").Value = "SucCodigo" Then
                    SucCodigo = node.Attributes.GetNamedItem("value").Value
                End If
                If node.Attributes.GetNamedItem("key").Value = "SucDescripcion" Then
                    SucDescripcion = node.Attributes.GetNamedItem("value").Value
                End If
            End If
        Next
    End Sub

End Module
''' <summary>
''' Fields only, no logic. The codes are Integer and NumBuscarCuenta is String, whereas the matching
''' module fields are Long. Copying a Long larger than Integer.MaxValue into them throws an
''' OverflowException.
''' </summary>
Public Class Parametros
    Public CodUsuario, CodEmpresa, CodSucursal As Integer
    Public Usuario, Empresa, Sucursal As String
    Public Nivel As Integer
    Public CodBuscar, CodBuscarCuenta As Long
    Public NumBuscarCuenta As String
End Class
