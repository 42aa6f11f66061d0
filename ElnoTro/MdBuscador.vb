' Runs a modal grid search over a database table and leaves the chosen row's values in public
' module fields. Buscar_Tabla puts the table and column names on shared members of Principal and
' the filter and extra-column options on a new BuscadoresGrilla form. It then shows the form and
' reads its ResultadoBusqueda when the user confirms. Callers read the fields after the call,
' because the Sub returns nothing.
Imports System.Data.SqlClient
Imports Funcion.Funcion
Module MdBuscador
    ''' <summary>
    ''' Key of the last confirmed selection. It is "0" when the dialog was cancelled.
    ''' </summary>
    Public Campo_clave_tablas As String

    Public Campo_numero_tablas As String

    Public Campo_descripcion_tablas As String

    ''' <summary>
    ''' Values of the optional extra columns (opCampo1 to opCampo4) from the last confirmed
    ''' selection. They are "0" when cancelled.
    ''' </summary>
    Public Campo1_clave As String
    Public Campo2_clave As String
    Public Campo3_clave As String
    Public Campo4_clave As String

    ''' <summary>
    ''' Every optional argument defaults to an empty string and is passed to the form unchanged.
    ''' </summary>
    Public Sub Buscar_Tabla(ByVal nombre_tabla As String, _
                            ByVal nombre_campo_descripcion As String, _
                            ByVal nombre_campo_codigo As String, _
                            ByVal nombre_campo_numcodigo As String, _
                            Optional ByVal Titulo_Buscador As String = "", _
                            Optional ByVal sentencia_where As String = "", _
                            Optional ByVal group_by As String = "", _
                            Optional ByVal having As String = "", _
                            Optional ByVal opCampo1 As String = "", _
                            Optional ByVal opCampo1Text As String = "", _
                            Optional ByVal opCampo2 As String = "", _
                            Optional ByVal opCampo2Text As String = "", _
                            Optional ByVal opCampo3 As String = "", _
                            Optional ByVal opCampo3Text As String = "", _
                            Optional ByVal opCampo4 As String = "", _
                            Optional ByVal opCampo4Text As String = "", _
                            Optional ByVal PrimerasPalabras As String = "")

        Dim frm_buscador As BuscadoresGrilla = New BuscadoresGrilla()
        ' Resets the fields before each search so a cancelled dialog leaves "0" rather than the
        ' previous search's values. The Integer 0 is converted to the String "0".
        Campo_clave_tablas = 0
        Campo_numero_tablas = 0
        Campo_descripcion_tablas = 0

        Campo1_clave = 0
        Campo2_clave = 0
        Campo3_clave = 0
        Campo4_clave = 0

        ' These are set on Principal before ShowDialog, so the dialog has them when it opens.
        Principal.CodigoBus = nombre_campo_codigo
        Principal.NumCodigoBus = nombre_campo_numcodigo
        Principal.DescripcionBus = nombre_campo_descripcion

        Principal.NombreTablaBus = nombre_tabla
        frm_buscador.Titulo_Buscador = Titulo_Buscador
        frm_buscador.sentencia_where = sentencia_where
        frm_buscador.group_by = group_by
        frm_buscador.having = having

        frm_buscador.opCampo1 = opCampo1
        frm_buscador.opCampo2 = opCampo2
        frm_buscador.opCampo3 = opCampo3
        frm_buscador.opCampo4 = opCampo4

        frm_buscador.opCampo1Text = opCampo1Text
        frm_buscador.opCampo2Text = opCampo2Text
        frm_buscador.opCampo3Text = opCampo3Text
        frm_buscador.opCampo4Text = opCampo4Text

        frm_buscador.PrimerasPalabras = PrimerasPalabras

        ' Blocks until the dialog closes.
        frm_buscador.ShowDialog()

        If frm_buscador.DialogResult = DialogResult.OK Then
            Dim _resultado As Parametros = frm_buscador.ResultadoBusqueda

            Campo_clave_tablas = _resultado.CodigoBuscar
            Campo_numero_tablas = _resultado.NumeroBuscar
            Campo_descripcion_tablas = _resultado.DescripcionBuscar
            Campo1_clave = _resultado.Campo1
            Campo2_clave = _resultado.Campo2
            Campo3_clave = _resultado.Campo3
            Campo4_clave = _resultado.Campo4
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is released here,
        ' after its result has been read.
        frm_buscador.Dispose()
    End Sub
End Module
