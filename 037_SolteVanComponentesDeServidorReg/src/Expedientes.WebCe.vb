' Validates, reads and writes expediente data for the WebCe interface. Each public WebCe method
' builds a messages table with Utilidades, runs validation helpers that add rows to it and set a
' ByRef blocking flag, and touches the database through Database.Item("DBCentral") only while that
' flag stays False. A copy of the messages table is then added as the last table of the returned
' DataSet. The lookup and read methods log an unexpected exception once, record it and rethrow it
' as LogSavedException. The address insert/update method instead rolls back and reports the
' failure only through the messages table.
Imports System.Data
Imports System.Web
Imports System.Configuration
Imports System.Text.RegularExpressions
Imports Generic.Log
Imports Generic.Log.Server.LogServer
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Services
Imports SolteVan.ComponentesDeServidor.VisadoDigital
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.ServiceComponents
Imports Generic.WorkFlow.Activities
Imports Generic.ServiceComponents.Services
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.WorkFlow
Imports WorkFlow = Generic.WorkFlow

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable


#Region "Insertar, Actualizar y Borrar expediente"


#Region "Colegiados"

#Region "Interaccion WebCe"

    ''' <summary>
    ''' Runs the checks that come before an expediente update and writes nothing: results go only
    ''' into dTableMensajesProcesado and the ByRef flag. The stages run in order: an id is present,
    ''' the select-for-operate checks, no visado document exists yet, then the same checks used on
    ''' insert. The flag is only ever set to True here, so a flag already True on entry skips the
    ''' last two stages.
    ''' </summary>
    Private Sub WebCeComprobacionesUpdateExpediente(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenGrabacion As Boolean, ByVal bIgnorarObservaciones As Boolean, ByVal iIdioma As Byte,
                                                    ByVal iIdEntidadPropietario As Integer, ByVal iIdExpediente As Integer, ByVal sCodigoExpedienteEstudio As String, ByVal dtFechaEntrada As Date,
                                                    ByVal sTitulo As String, ByVal sObservaciones As String, ByVal sCodigoAntecedente As String, ByVal dTableEmplazamientos As DataTable)

        Dim dsResultadosSearch As New DataSet
        Dim doc As New Documento

        Try

            'Comprobamos si existe el expediente
            If iIdExpediente = 0 Then

                ' An id of 0 is a blocking error, and the select-for-operate check on the next
                ' line needs a positive id, so 0 never reaches it.
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, ResourcesPool.GetStringServidor("TextExpedientesIndicarIdExpediente", iIdioma))
                bHayIncidenciasQueImpidenGrabacion = True
            End If

            'Si el expediente no se ha creado por WebCe, comprobamos los parámetros de select de expediente
            If iIdExpediente > 0 Then WebCeComprobacionesSelectExpedienteParaOperar(dTableMensajesProcesado, bHayIncidenciasQueImpidenGrabacion, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente)

            'Comprobamos si se ha facturado el expediente
            If Not bHayIncidenciasQueImpidenGrabacion Then
                ' Any result above zero from the last-visado-document lookup counts as a job
                ' already processed and blocks the update.
                Dim bTrabajoTramitado As Byte = doc.DameUltimoDocumentoVisadoDeExpediente(iIdExpediente)

                If bTrabajoTramitado > 0 Then

                    'Se devuelve un error y fin del proceso
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, ResourcesPool.GetStringServidor("TextExpedientesExisteTrabajoTramitado", iIdioma))
                    bHayIncidenciasQueImpidenGrabacion = True
                End If
            End If


            'Comprobaciones procedentes de la inserción en WebCe
            If Not bHayIncidenciasQueImpidenGrabacion Then _
                WebCeComprobacionesInsertaExpediente(dTableMensajesProcesado, bHayIncidenciasQueImpidenGrabacion, bIgnorarObservaciones, iIdioma,
                                                     iIdEntidadPropietario, iIdExpediente, sCodigoExpedienteEstudio, dtFechaEntrada, sTitulo, sObservaciones, sCodigoAntecedente, dTableEmplazamientos)

        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so here it is only copied into the
            ' messages table and rethrown.
            Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Proceso, ex.Message)
            Throw ex

        Catch ex As Exception
            ' Any other exception is logged here once and replaced by LogSavedException, which the
            ' handlers in this class rethrow without logging again.
            Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Proceso, ex.Message)
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            doc = Nothing
        End Try

    End Sub

#End Region


#End Region

    ''' <summary>
    ''' Resolves an expediente code, within one owner, to its numeric id through the query built by
    ''' Consultas, converting the scalar with CType.
    ''' </summary>
    Private Function GetIdExpedienteCodigo(ByVal sCodigoExpediente As String, ByVal pIdPropietario As Integer) As Integer
        Dim idoc As IDbCommand

        Try
            idoc = Consultas.dbCmdSelectIdExpedienteCodigo(sCodigoExpediente, pIdPropietario)
            GetIdExpedienteCodigo = CType(Database.Item("DBCentral").GetScalarFromQuery(idoc), Integer)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
        End Try

    End Function

    ''' <summary>
    ''' The id is an Integer, so its ToString adds only digits and possibly a minus sign to the SQL
    ''' text. The command is disposed in Finally whether or not the query succeeds.
    ''' </summary>
    Public Function ExisteIdExpediente(ByVal iIdExpediente As Integer) As Integer
        Dim idoc As IDbCommand

        Try
            'Retorna 0 si no existe el expediente o el id_expediente en caso contrario
            idoc = Database.Item("DBCentral").NewCommand("Select id_expediente From expedientes where id_expediente=" & iIdExpediente.ToString)
            ExisteIdExpediente = CType(Database.Item("DBCentral").GetScalarFromQuery(idoc), Integer)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            If Not idoc Is Nothing Then
                idoc.Dispose()
                idoc = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' An address counts only when it is linked to this expediente, because id_objeto_con_domicilio
    ''' and id_domicilio must both match. A valid address that belongs to another expediente
    ''' therefore finds no row.
    ''' </summary>
    Public Function ExisteIdEmplazamiento(ByVal iIdExpediente As Integer, ByVal iIdEmplazamiento As Integer) As Integer
        Dim idoc As IDbCommand

        Try
            'Retorna 0 si no existe el emplazamiento o el id_domicilio en caso contrario
            idoc = Database.Item("DBCentral").NewCommand("Select id_domicilio From datos_objetos_domicilios where id_objeto_con_domicilio=" & iIdExpediente.ToString & " And id_domicilio=" & iIdEmplazamiento.ToString)
            ExisteIdEmplazamiento = CType(Database.Item("DBCentral").GetScalarFromQuery(idoc), Integer)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            If Not idoc Is Nothing Then
                idoc.Dispose()
                idoc = Nothing
            End If

        End Try

    End Function




#End Region


#Region "Universos de colegiados y encargantes"

#Region "Interface WebCe"

    ''' <summary>
    ''' Upper-cases the code and tests it against the fixed list of delegation prefixes below. A
    ''' Nothing code fails on ToUpper and comes out as LogSavedException after being logged.
    ''' </summary>
    Friend Function bCompruebaSiEsCodigoExpedienteTORTAFEN(ByVal sCodigo As String) As Boolean
        Dim drColegio As DataRow

        Try

            ' Each code becomes one alternative in the regex built by
            ' CompruebaCodigoExpedienteTORTAFEN, so a new code is added as "|XX".
            Dim sCodsDelegacionesValidasTORTAFEN As String = "CO|LU|OU|PO|VI|SA|FE|VD"
            bCompruebaSiEsCodigoExpedienteTORTAFEN = CompruebaCodigoExpedienteTORTAFEN(sCodigo.ToUpper, sCodsDelegacionesValidasTORTAFEN)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Accepts a code in one of three shapes, tried in order: a prefix from the list followed by
    ''' exactly six digits, a prefix followed by exactly seven digits, or an all-numeric code of at
    ''' least seven characters.
    ''' </summary>
    Private Function CompruebaCodigoExpedienteTORTAFEN(ByVal sCodigo As String, ByVal sCodsDelegacionesComprobar As String) As Boolean
        Dim sPatron As String
        Dim bDevolver As Boolean

        Try
            sCodigo = sCodigo.ToUpper

            ' Only the end of the pattern is anchored, so 'CO123456' and 'XXCO123456' both match.
            ' 'CO1234567' fails here because the last six digits are preceded by '1' rather than a
            ' prefix.
            sPatron = "(" & sCodsDelegacionesComprobar & ")[0-9]{6}$"
            bDevolver = Regex.IsMatch(sCodigo, sPatron)

            If Not bDevolver Then
                ' Seven-digit form, tried only after the six-digit form fails: 'LU1234567' matches
                ' here.
                sPatron = "(" & sCodsDelegacionesComprobar & ")[0-9]{7}$"
                bDevolver = Regex.IsMatch(sCodigo, sPatron)
            End If

            ' Fallback for all-numeric codes. IsNumeric on the whole string is checked first, so
            ' the two-character prefix taken next is made of digits.
            If Not bDevolver AndAlso sCodigo <> "" AndAlso sCodigo.Length >= 2 AndAlso IsNumeric(sCodigo) Then

                Dim sAñoEntradaNuevoCodigo As String = ConfigurationSettings.AppSettings("AnoEntradaNuevoCodigoExpediente")
                Dim sAño As String = sCodigo.Substring(0, 2)
                ' Substring(0, 2) always has length 2, so '20' is always prepended: '2400123'
                ' gives '2024'.
                If sAño.Length < 4 Then sAño = "20" & sAño

                ' Together with the checks above, this accepts any numeric code of seven or more
                ' characters: '2400123' returns True and '240012' returns False.
                If IsNumeric(sAño) AndAlso sCodigo.Length >= 7 AndAlso IsNumeric(sCodigo.Substring(0, 2)) Then

                    bDevolver = True


                End If
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
        End Try

        Return bDevolver

    End Function

    ''' <summary>
    ''' Obtener todos los colegiados del universo de arquitectos de la herramienta
    ''' </summary>
    ''' <param name="pIdPropietario"></param> 
    ''' <param name="iIdioma"></param> 
    ''' <param name="sFiltro">Filtro para obtener los colegiados</param> 
    ''' <returns>Tabla de universo de arquitectos</returns>
    ''' <remarks>Métododo oficial para obtener el colegiado de VisadoWeb</remarks>
    Public Function WebCeGetUniversoDeColegiados(ByVal pIdPropietario As Integer, ByVal iIdioma As Integer, ByVal sFiltro As String) As DataSet

        Try
            ' Unpaged entry point that forwards to the five-argument overload with page number 0
            ' and page size 0.
            WebCeGetUniversoDeColegiados = WebCeGetUniversoDeColegiados(pIdPropietario, iIdioma, sFiltro, 0, 0)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
        End Try

    End Function

    ''' <summary>
    ''' Obtener todos los colegiados del universo de arquitectos de la herramienta
    ''' </summary>
    ''' <param name="pIdPropietario"></param> 
    ''' <param name="iIdioma"></param>
    ''' <param name="sFiltro">Filtro para obtener los colegiados</param> 
    ''' <returns>Tabla de universo de arquitectos</returns>
    ''' <remarks>Métododo oficial para obtener los colegiados de VisadoWeb</remarks>
    Public Function WebCeGetUniversoDeColegiados(ByVal pIdPropietario As Integer, ByVal iIdioma As Integer, ByVal sFiltro As String, ByVal iNumPag As Integer, ByVal iFilasPag As Integer) As DataSet
        Dim dsDevuelto As New DataSet
        Dim idoc As IDbCommand
        Dim dTableMensajesProcesado As New DataTable

        Try
            ' The structured messages table is built before any other work, so the catch blocks
            ' and Finally always have it to write into.
            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            ' Constraint checking is turned off so that rows loaded by the query and by the paging
            ' step are not rejected by keys or uniqueness rules.
            dsDevuelto.EnforceConstraints = False

            ' A Nothing filter becomes an empty string so the Replace calls below do not fail.
            If sFiltro Is Nothing Then sFiltro = ""

            'Eliminar espacios en blanco repetidos del texto del filtro
            sFiltro = sFiltro.Replace("     ", " ")
            ' Each Replace is a single left-to-right pass, so runs of spaces shrink in stages.
            ' Nine spaces become five after the five-space pass, two after the four-space pass,
            ' stay at two through the three-space pass and end as one.
            sFiltro = sFiltro.Replace("    ", " ")
            sFiltro = sFiltro.Replace("   ", " ")
            sFiltro = sFiltro.Replace("  ", " ")


            'Tabla procedente de la base de datos
            idoc = Consultas.dbCmdSelecArquitectosUniversoWebCe(iIdioma, sFiltro, False)
            ' Fills the table named by TABLA_COLEGIADOS with the whole filtered result, then adds
            ' the paged rows beside it as a separate table. Copy is needed because a DataTable can
            ' belong to only one DataSet.
            Database.Item("DBCentral").GetDataSetFromQuery(idoc, dsDevuelto, TABLA_COLEGIADOS)
            'Paginar los resultados.
            dsDevuelto.Tables.Add(Utilities.PaginaResultados(dsDevuelto.Tables(TABLA_COLEGIADOS), iNumPag, iFilasPag).Copy)


        Catch ex As LogSavedException
            ' The error is recorded in the messages table, but because the exception is rethrown,
            ' the caller receives the exception and not this DataSet.
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Throw ex

        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            'Agregar la tabla de mensajes de error
            dsDevuelto.Tables.Add(dTableMensajesProcesado.Copy)

        End Try

        ' On success the set holds the full table, then the page copy, then the messages table
        ' last.
        Return dsDevuelto
    End Function


    ''' <summary>
    ''' Obtener todoslos encargantes del universo de arquitectos de la herramienta
    ''' </summary>
    ''' <param name="pIdPropietario"></param> 
    ''' <param name="iIdioma"></param> 
    ''' <param name="sFiltro">Filtro para obtener los colegiados</param> 
    ''' <returns>Tabla de universo de arquitectos</returns>
    ''' <remarks>Método oficial para VisadoWeb</remarks>
    Public Function WebCeGetUniversoDeEncargantes(ByVal pIdPropietario As Integer, ByVal iIdioma As Integer, ByVal sFiltro As String) As DataSet

        Try
            ' Unpaged form that forwards zeros for page number and page size, as the colegiados
            ' variant does.
            WebCeGetUniversoDeEncargantes = WebCeGetUniversoDeEncargantes(pIdPropietario, iIdioma, sFiltro, 0, 0)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try

    End Function

    Public Function WebCeGetUniversoDeEncargantes(ByVal pIdPropietario As Integer, ByVal iIdioma As Integer, ByVal sFiltro As String, ByVal iNumPag As Integer, ByVal iFilasPag As Integer) As DataSet
        Dim dsDevuelto As New DataSet
        Dim idoc As IDbCommand
        Dim dTableMensajesProcesado As New DataTable
        Dim iIdDelegacion As Integer

        Try
            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            dsDevuelto.EnforceConstraints = False

            'Tabla procedente de la base de datos
            If sFiltro Is Nothing Then sFiltro = ""

            'Eliminar espacios en blanco repetidos del texto del filtro
            sFiltro = sFiltro.Replace("     ", " ")
            sFiltro = sFiltro.Replace("    ", " ")
            sFiltro = sFiltro.Replace("   ", " ")
            sFiltro = sFiltro.Replace("  ", " ")

            ' This query is scoped by pIdPropietario. Its rows land in 'Promotores', the name the
            ' paging step reads back.
            idoc = Consultas.dbCmdSelectEncargantesUniversoWebCe(pIdPropietario, iIdioma, sFiltro, False)
            Database.Item("DBCentral").GetDataSetFromQuery(idoc, dsDevuelto, "Promotores")

            'Paginar los resultados.
            dsDevuelto.Tables.Add(Utilities.PaginaResultados(dsDevuelto.Tables("Promotores"), iNumPag, iFilasPag).Copy)

        Catch ex As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Throw ex

        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            'Agregar la tabla de mensajes de error
            dsDevuelto.Tables.Add(dTableMensajesProcesado.Copy)

        End Try

        Return dsDevuelto
    End Function

    ''' <summary>
    ''' Obtener los profesionales del universo de profesionales de la herramienta
    ''' </summary>
    ''' <param name="iIdioma"></param>
    ''' <param name="sFiltro">Filtro para el nombre del profesional</param>
    ''' <returns>Tabla de universo de profesionales</returns>
    ''' <remarks></remarks>
    Public Function WebCeGetUniversoDeProfesionales(ByVal pIdPropietario As Integer, ByVal iIdioma As Integer, ByVal sFiltro As String) As DataSet

        Try
            ' Unpaged form that forwards zeros for page number and page size to the overload
            ' below.
            WebCeGetUniversoDeProfesionales = WebCeGetUniversoDeProfesionales(pIdPropietario, iIdioma, sFiltro, 0, 0)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Follows the same steps as the colegiados and encargantes lookups: normalize the filter, fill
    ''' the full table, add a paged copy, and append the messages table in Finally.
    ''' </summary>
    Public Function WebCeGetUniversoDeProfesionales(ByVal pIdPropietario As Integer, ByVal iIdioma As Integer, ByVal sFiltro As String, ByVal iNumPag As Integer, ByVal iFilasPag As Integer) As DataSet
        Dim dsDevuelto As New DataSet
        Dim idoc As IDbCommand
        Dim dTableMensajesProcesado As New DataTable
        Dim iIdDelegacion As Integer

        Try
            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            dsDevuelto.EnforceConstraints = False

            'Tabla procedente de la base de datos
            If sFiltro Is Nothing Then sFiltro = ""

            'Eliminar espacios en blanco repetidos del texto del filtro
            sFiltro = sFiltro.Replace("     ", " ")
            sFiltro = sFiltro.Replace("    ", " ")
            sFiltro = sFiltro.Replace("   ", " ")
            sFiltro = sFiltro.Replace("  ", " ")

            ' Fills 'OtrosAgentes'. The paging step asks for 'Otrosagentes', which still resolves
            ' because DataSet table lookup by name ignores case when only one table matches.
            idoc = Consultas.dbCmdSelectProfesionalesUniversoWebCe(pIdPropietario, iIdioma, sFiltro, False)
            Database.Item("DBCentral").GetDataSetFromQuery(idoc, dsDevuelto, "OtrosAgentes")

            'Paginar los resultados.
            dsDevuelto.Tables.Add(Utilities.PaginaResultados(dsDevuelto.Tables("Otrosagentes"), iNumPag, iFilasPag).Copy)

        Catch ex As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Throw ex

        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            'Agregar la tabla de mensajes de error
            dsDevuelto.Tables.Add(dTableMensajesProcesado.Copy)

        End Try

        Return dsDevuelto
    End Function
#End Region


#End Region

#Region "Emplazamientos"

#Region "Interaccion WebCe"

    ''' <summary>
    ''' Returns every address of the expediente. The select-for-query checks run with observations
    ''' ignored, and only if they leave no blocking issue are the addresses loaded, with an empty
    ''' address filter.
    ''' </summary>
    Public Function WebCeGetEmplazamientosExpediente(ByVal iIdExpediente As Integer, ByVal iIdioma As Integer, ByVal iIdEntidadPropietario As Integer) As DataSet
        Dim dsDevuelto As New DataSet
        Dim dTableMensajesProcesado As New DataTable
        Dim bHayIncidenciasQueImpidenGrabacion As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Comprobaciones previas del select
            WebCeComprobacionesSelectExpedienteParaConsulta(dTableMensajesProcesado, bHayIncidenciasQueImpidenGrabacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente)


            'Si no hay incidencias bloqueantes
            If Not bHayIncidenciasQueImpidenGrabacion Then WebCeGetDireccionesExpediente(iIdExpediente, dsDevuelto, iIdioma, "")


        Catch ex As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Throw ex

        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            dsDevuelto.Tables.Add(dTableMensajesProcesado.Copy)

        End Try

        Return dsDevuelto

    End Function

    ''' <summary>
    ''' Single-address variant. After the expediente checks it also checks the address id converted
    ''' with CInt, so a non-numeric sIdEmplazamiento throws and ends up as LogSavedException. The
    ''' original string, not the converted number, is passed on as the filter.
    ''' </summary>
    Public Function WebCeGetEmplazamientosExpediente(ByVal iIdExpediente As Integer, ByVal iIdioma As Integer, ByVal sIdEmplazamiento As String, ByVal iIdEntidadPropietario As Integer) As DataSet
        Dim dsDevuelto As New DataSet
        Dim dTableMensajesProcesado As New DataTable
        Dim bHayIncidenciasQueImpidenGrabacion As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Comprobaciones previas del select
            WebCeComprobacionesSelectExpedienteParaConsulta(dTableMensajesProcesado, bHayIncidenciasQueImpidenGrabacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente)

            ' Runs only when the expediente checks passed, so an address is never checked against
            ' an expediente that failed validation.
            If Not bHayIncidenciasQueImpidenGrabacion Then WebCeComprobacionesSelectEmplazamiento(dTableMensajesProcesado, bHayIncidenciasQueImpidenGrabacion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, CInt(sIdEmplazamiento))


            'Si no hay incidencias bloqueantes
            If Not bHayIncidenciasQueImpidenGrabacion Then WebCeGetDireccionesExpediente(iIdExpediente, dsDevuelto, iIdioma, sIdEmplazamiento)


        Catch ex As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Throw ex

        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            dsDevuelto.Tables.Add(dTableMensajesProcesado.Copy)

        End Try

        Return dsDevuelto

    End Function

    ''' <summary>
    ''' Validates the incoming address rows, inserts or updates all of them in one transaction, and
    ''' returns the expediente's addresses filtered to the ids it touched. Unlike the read methods,
    ''' exceptions are not rethrown: after rollback they appear only as rows in the messages table,
    ''' and the DataSet is always returned.
    ''' </summary>
    Public Function WebCeInsertUpdateEmplazamientos(ByVal iIdExpediente As Integer, ByVal dTableDirecciones As DataTable, ByVal iIdEntidadPropietario As Integer, ByVal idIdioma As Byte, ByVal bIgnorarObservaciones As Boolean, ByVal sUsuario As String) As DataSet
        Dim dTableMensajesProcesado As New DataTable
        Dim ds_dir As New DataSet
        Dim bIncidenciasBloqueantes As Boolean
        Dim dr As DataRow
        Dim objTrWorkFlow As New Entidad
        Dim iIdDomicilio As Integer
        Dim idc As IDbConnection
        Dim idt As IDbTransaction
        ' Collects the id of every inserted or updated address as a comma-separated list, which is
        ' later passed as the address filter.
        Dim sIds As String = ""

        Try
            Utilidades.CargarRecursosEnIdioma(4)
            dTableMensajesProcesado = Utilidades.WebCeMensajesProcesadoGenerarTabla()

            'Comprobaciones
            WebCeComprobacionesInsertUpdateEmplazamiento(dTableMensajesProcesado, bIncidenciasBloqueantes, bIgnorarObservaciones, idIdioma, iIdEntidadPropietario, iIdExpediente, dTableDirecciones)

            If Not bIncidenciasBloqueantes Then

                'Conectarse a la operativa de insercion o actualizacion en WebCE
                idt = Database.Item("DBCentral").OpenTransaction
                ' Every insert and update below runs in this one transaction, so a failure on any
                ' row rolls back all rows. The connection is kept so it can be closed in Finally.
                idc = idt.Connection

                For Each dr In dTableDirecciones.Rows

                    ' A row with no id, or an id of zero or less, is a new address, and any other
                    ' id updates an existing one. The DBNull test comes first so the comparison
                    ' only ever sees a value.
                    If dr("id_domicilio") Is DBNull.Value OrElse dr("id_domicilio") <= 0 Then
                        Generic.Log.Server.LogServer.SaveErrorInLogFile("aquí insertando " & dr("id_municipio").ToString & " " & dr("georeferencia"))
                        ' Optional columns that hold DBNull are passed as Nothing through IIf.
                        ' Calle and id_municipio are converted directly, so a DBNull in either one
                        ' throws and rolls back the whole batch.
                        iIdDomicilio = objTrWorkFlow.InsertDomicilioConRefCatastral(idt, iIdExpediente,
                                                                                   3,
                                                                                   False, Now, CStr(dr("Calle")), IIf(dr("numero") Is DBNull.Value, Nothing, dr("numero")),
                                                                                   IIf(dr("piso") Is DBNull.Value, Nothing, dr("piso")), _
                                                                                   IIf(dr("codigo_postal") Is DBNull.Value, Nothing, dr("codigo_postal")),
                                                                                   CInt(dr("id_municipio")), New Number(ID_LOCALIDAD_DEFAULT), New Object() {sUsuario}, IIf(dr("georeferencia") Is DBNull.Value, Nothing, dr("georeferencia")), IIf(dr("alias") Is DBNull.Value, Nothing, dr("alias")), _
                                                                                   IIf(dr("longitud") Is DBNull.Value, Nothing, dr("longitud")), _
                                                                                   IIf(dr("latitud") Is DBNull.Value, Nothing, dr("latitud")))
                        ' The id returned by the insert is recorded so the rows just created
                        ' appear in the result.
                        sIds += iIdDomicilio.ToString & ", "
                    Else
                        Generic.Log.Server.LogServer.SaveErrorInLogFile("aquí actualizando " & dr("id_domicilio").ToString & " con " & dr("id_municipio").ToString & " " & dr("georeferencia"))
                        ' The update uses the row's own id_domicilio. It reads the column 'Alias'
                        ' while the insert reads 'alias'; both resolve because DataRow column
                        ' lookup by name ignores case when only one column matches.
                        objTrWorkFlow.UpdateDomicilioConRefCatastral(idt, CInt(dr("id_domicilio")), iIdExpediente, 3, _
                                                   CStr(dr("Calle")), IIf(dr("numero") Is DBNull.Value, Nothing, dr("numero")), _
                                                   IIf(dr("piso") Is DBNull.Value, Nothing, dr("piso")), _
                                                   IIf(dr("codigo_postal") Is DBNull.Value, Nothing, dr("codigo_postal")),
                                                    CInt(dr("id_municipio")), New Number(ID_LOCALIDAD_DEFAULT), False, New Object() {sUsuario}, IIf(dr("georeferencia") Is DBNull.Value, Nothing, dr("georeferencia")), IIf(dr("Alias") Is DBNull.Value, Nothing, dr("Alias")), _
                                                  IIf(dr("longitud") Is DBNull.Value, Nothing, dr("longitud")), _
                                                  IIf(dr("latitud") Is DBNull.Value, Nothing, dr("latitud")))
                        sIds += dr("id_domicilio").ToString & ", "

                    End If

                Next
                ' Closes the list after the trailing ', ' so it ends with a number. Updated rows
                ' 12 and 15 give '12, 15,  - 1 ', and an empty table gives ' - 1 '.
                sIds &= " - 1 "
                ' Commit comes before the read that follows, so the returned addresses reflect the
                ' rows just saved.
                idt.Commit()

                'Generar los datos para devolver a WebCE. Siempre se ha de llamar a este método para la devolución en ODBC
                WebCeGetDireccionesExpediente(iIdExpediente, ds_dir, idIdioma, sIds)

            End If

        Catch ex As LogSavedException
            ' Rolls back only when a transaction exists and still has a connection. With ADO.NET
            ' providers the connection becomes Nothing after Commit, so a failure in the read
            ' after commit does not try to roll back.
            If Not idt Is Nothing AndAlso Not idt.Connection Is Nothing Then idt.Rollback()
            ' The exception is not rethrown, so this message row is the only way the caller learns
            ' of the failure.
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)

        Catch ex As Exception
            If Not idt Is Nothing AndAlso Not idt.Connection Is Nothing Then idt.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)

        Finally
            ' Runs on every path, including when validation blocked and no transaction was opened.
            Database.Item("DBCentral").CloseTransaction(idt)
            Database.Item("DBCentral").CloseConnection(idc)
            ' When validation blocks, the returned set holds only this messages table.
            ds_dir.Tables.Add(dTableMensajesProcesado.Copy)

        End Try

        Return ds_dir

    End Function


#End Region

#End Region

End Class
