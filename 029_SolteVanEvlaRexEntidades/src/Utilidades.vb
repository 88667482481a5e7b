' Shared helpers for the client forms: constants, a NIF normaliser that checks the check letter
' and may ask the user to correct it, and three handlers that reload a FormResultados through
' FiltrosPredefinidosServidor. Each routine follows the same error pattern. A LogSavedException
' passes through untouched, while any other exception is written to the remote log and replaced by
' a new LogSavedException, so callers see one exception type and an error already logged is not
' logged again here. The handlers take the form from sender and build their query from its
' EntidadABuscar and Consulta.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.Log
Imports Generic.UtilityForms
Imports Gui.Forms

Public Module Utilidades
#Region "Constantes"
    ''' <summary>
    ''' Page size used both for FormResultados.RowsPerPage and for the server page request, so the
    ''' grid's paging matches the number of rows returned.
    ''' </summary>
    Public Const NUMERO_REGISTROS_POR_PAGINA As Integer = 25

    Public Const SEXO_HOMBRE As String = "H"
    Public Const SEXO_MUJER As String = "M"

    ''' <summary>
    ''' Check-letter table of 23 characters; sFormateaNIF indexes it with the digit value Mod 23, so
    ''' every remainder from 0 to 22 selects exactly one letter.
    ''' </summary>
    Private Const DNILET As String = "TRWAGMYFPDXBNJZSQVHLCKE"
    Public Enum TipoOrganismoEncargante
        Persona = 1
        Colegio = 2
        Delegacion = 3
        Banco = 4
        Oficina = 5
        OtroOrganismo = 6
    End Enum
    Public Const PASO_CERO As Integer = 0
    Public Const PASO_UNO As Integer = 1
    Public Const PASO_DOS As Integer = 2
    Public Const PASO_TRES As Integer = 3
    Public Const PASO_CUATRO As Integer = 4
    Public Const PASO_CINCO As Integer = 5
    Public Const PASO_SEIS As Integer = 6
    Public Const PASO_SIETE As Integer = 7

    Public Const KEY_NUEVO As String = "NUEVO"
    Public Const KEY_TIPO_ORGANISMO_ENCARGANTE As String = "KEY_TIPO_ORGANISMO_ENCARGANTE"
    Public Const KEY_TIPO_ENCARGANTE As String = "KEY_TIPO_ENCARGANTE"
    Public Const KEY_ENCARGANTE As String = "KEY_ENCARGANTE"
    Public Const KEY_ENCARGANTES_ACTUALES As String = "KEY_ENCARGANTES_ACTUALES"
    Public Const KEY_NIF_PERSONA As String = "KEY_NIF_PERSONA"
    Public Const KEY_NOMBRE_PERSONA As String = "KEY_NOMBRE_PERSONA"
    Public Const KEY_PAPELLIDO_PERSONA As String = "KEY_PAPELLIDO_PERSONA"
    Public Const KEY_SAPELLIDO_PERSONA As String = "KEY_SAPELLIDO_PERSONA"
    Public Const KEY_NACIMIENTO_PERSONA As String = "KEY_NACIMIENTO_PERSONA"
    Public Const KEY_SEXO_PERSONA As String = "KEY_SEXO_PERSONA"
    Public Const KEY_ARQUITECTO_PERSONA As String = "KEY_ARQUITECTO_PERSONA"
    Public Const KEY_EMPLEADO_PERSONA As String = "KEY_EMPLEADO_PERSONA"
    Public Const KEY_ENCARGANTE_PERSONA As String = "KEY_ENCARGANTE_PERSONA"
    Public Const KEY_OBSERVACIONES_PERSONA As String = "KEY_OBSERVACIONES_PERSONA"
    Public Const KEY_REPRESENTANTE As String = "KEY_REPRESENTANTE"
    Public Const KEY_NIF_ORGANISMO As String = "KEY_NIF_ORGANISMO"
    Public Const KEY_NOMBRE_ORGANISMO As String = "KEY_NOMBRE_ORGANISMO"
    Public Const KEY_OBSERVACIONES_ORGANISMO As String = "KEY_OBSERVACIONES_ORGANISMO"
    Public Const KEY_TIPO_ORGANISMO As String = "KEY_TIPO_ORGANISMO"
    Public Const KEY_PORCENTAJE_ENCARGANTE As String = "KEY_PORCENTAJE_ENCARGANTE"
    Public Const KEY_PORCENTAJE_EQUITATIVO_ENCARGANTE As String = "KEY_PORCENTAJE_EQUITATIVO_ENCARGANTE"
    Public Const KEY_ID_ENCARGANTE_CREADO As String = "KEY_ID_ENCARGANTE"
    Public Const KEY_ID_REPRESENTANTE_CREADO As String = "KEY_ID_REPRESENTANTE"
    Public Const KEY_TIPO_ENCARGANTE_CREADO As String = "KEY_TIPO_ENCARGANTE_CREADO"
    Public Const KEY_TIPO_REPRESENTANTE_CREADO As String = "KEY_TIPO_REPRESENTANTE_CREADO"
#End Region

    ''' <summary>
    ''' Keeps a leading letter, all digits and a trailing letter, dropping spaces, dashes and any
    ''' letter in the middle, and upper-cases the letters it keeps. Empty input after trimming
    ''' returns an empty string, while Nothing fails on Trim and surfaces as LogSavedException.
    ''' </summary>
    Public Function sFormateaNIF(ByVal sNIF As String) As String
        Try
            sNIF = sNIF.Trim
            Dim letrasDNI As String = DNILET
            Dim ultimaLetra As String = ""
            Dim primeraLetra As String = ""
            Dim letraCorrecta As String = ""
            Dim numeros As String = ""
            Dim i As Integer
            Dim sRut As String = ""

            If sNIF = "" Then Return sRut

            If Char.IsLetter(sNIF, 0) Then
                primeraLetra = sNIF.Substring(0, 1).ToUpper
            End If

            If Char.IsLetter(sNIF, sNIF.Length - 1) Then
                ultimaLetra = sNIF.Substring(sNIF.Length - 1, 1).ToUpper
            End If

            For i = 0 To (sNIF.Length - 1)
                If Char.IsNumber(sNIF.Substring(i, 1)) Then
                    numeros = numeros & sNIF.Substring(i, 1)
                End If
            Next

            If numeros <> "" Then
                ' Example: the digits 12345678 give 12345678 Mod 23 = 14, which selects Z. A digit
                ' run too long for Integer makes CInt overflow, and that ends as
                ' LogSavedException.
                letraCorrecta = letrasDNI.Substring(CInt(numeros) Mod 23, 1).ToUpper
            End If

            ' When the typed letter differs from the computed one, the user is asked only if both
            ' letters exist, and answering No keeps the typed letter. With neither a trailing nor
            ' a leading letter, the computed one is appended, so 12345678 becomes 12345678Z. With
            ' a leading letter but no trailing one, nothing is appended.
            If ultimaLetra <> letraCorrecta Then
                If ultimaLetra <> "" And letraCorrecta <> "" Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageNIFIncorrecto"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                        ultimaLetra = letraCorrecta
                    End If
                ElseIf primeraLetra = "" Then
                    ultimaLetra = letraCorrecta
                End If
            End If

            sRut = String.Concat(primeraLetra, numeros, ultimaLetra)
            Return sRut
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Page-change handler: it reapplies the page size, then asks the server for page iPageNum of
    ''' the form's query in the current language with the given ordering, and binds the result.
    ''' sender must be a FormResultados, otherwise CType fails and the error is logged and wrapped.
    ''' </summary>
    Public Sub frmResultados_PaginarResultados(ByVal sender As Object, ByVal iPageNum As Integer, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Utilities.DataOrdering)
        Dim oFiltro As FiltrosPredefinidosServidor
        Try
            oFiltro = New FiltrosPredefinidosServidor
            Dim oForm As FormResultados = CType(sender, FormResultados)

            oForm.RowsPerPage = NUMERO_REGISTROS_POR_PAGINA
            oForm.Bind(oFiltro.ObtenerResultadosPaginados(oForm.EntidadABuscar, oForm.Consulta, NUMERO_REGISTROS_POR_PAGINA, iPageNum, ResourcesPool.ActualLanguage, iOrderingColumn, iOrderingDirection))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oFiltro = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Column-sort handler: it always reloads page 1 so the new ordering starts from the top, and
    ''' colIndex chooses the sort column. Unlike the page handler, it does not reset RowsPerPage.
    ''' </summary>
    Public Sub frmResultados_OrderByColumn(ByVal sender As Object, ByVal colName As String, ByVal colIndex As Integer, ByVal iTipoOrdenacion As Utilities.DataOrdering)
        Dim oFiltro As FiltrosPredefinidosServidor
        Try
            oFiltro = New FiltrosPredefinidosServidor
            Dim oForm As FormResultados = CType(sender, FormResultados)

            oForm.Bind(oFiltro.ObtenerResultadosPaginados(oForm.EntidadABuscar, oForm.Consulta, NUMERO_REGISTROS_POR_PAGINA, 1, ResourcesPool.ActualLanguage, colIndex, iTipoOrdenacion))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oFiltro = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Before printing, rebinds the form with ObtenerResultados, which takes no page size or
    ''' number. It reuses the grid's current ordering column and direction, so the printout keeps
    ''' the on-screen sort.
    ''' </summary>
    Public Sub frmResultados_BeforePrint(ByVal sender As Object)
        ' The value -1 is only a starting point; it is overwritten from the grid before the query
        ' runs.
        Dim iOrderingColumn As Integer = -1
        Dim oFiltro As FiltrosPredefinidosServidor
        Try
            oFiltro = New FiltrosPredefinidosServidor
            Dim oForm As FormResultados = CType(sender, FormResultados)

            iOrderingColumn = oForm.oWinPaginationDataGrid.OrderingColumn
            Dim iOrderingDirection As Utilities.DataOrdering = oForm.oWinPaginationDataGrid.OrderingDirection

            oForm.Bind(oFiltro.ObtenerResultados(oForm.EntidadABuscar, oForm.Consulta, ResourcesPool.ActualLanguage, iOrderingColumn, iOrderingDirection))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oFiltro = Nothing
        End Try
    End Sub
End Module
