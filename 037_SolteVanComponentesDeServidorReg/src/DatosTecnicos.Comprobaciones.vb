' Validates the technical and statistical data of a work submission, and picks which
' complexity-calculation class to build from the document's entry date. Each check routine takes
' the messages DataTable and the blocking flag ByRef. For every failed rule it adds an Incidencia
' row through Utilidades.WebCeMensajesProcesadoNuevoRegistro and sets the flag to True, and it
' never clears the flag. That lets callers run several checks in a row and read the combined
' result once. Type-table lookups go through TablasTipos. Unexpected exceptions are written
' through LogServer and replaced by LogSavedException, and a LogSavedException already raised
' below is passed on without being logged again.
Option Strict Off
Option Explicit On
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Constantes
Imports System.Data
Imports System.Data.SqlClient

Imports Generic
Imports Generic.Resources
Imports Generic.Resources.ResourcesPool
Imports Generic.Databases
Imports Generic.Reports
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.WorkFlow

Partial Public Class DatosTecnicos
    Inherits MarshalByRefObject


#Region "Constantes"

    '2019Guia

    '18-02-2016 - Cambio Comprobaciones Constantes PEM en BBDD

#End Region

#Region "Private Functions"

    '18-02-2016 - Cambio Comprobaciones Constantes PEM en BBDD
    Private Function bCompruebaTrabajoEsObligatorioPEM(ByVal iIdTipoDocumentoTitulo As Integer) As Boolean

        ' Returns True only when the Proporcion_PE column of the Tipos_Documentos_Titulos row for
        ' this work type holds exactly "1". A missing value, "0" or any other text gives False, so
        ' a PEM is then not required by WebCeComprobacionesDatosEstadisticos.
        Dim oTablasTipos As New TablasTipos
        Dim sValorEncontrado As String

        Try
            sValorEncontrado = oTablasTipos.DameValorEnTablaDeTipos("Tipos_Documentos_Titulos", "Proporcion_PE", "Id_Tipo_documento_titulo=" & iIdTipoDocumentoTitulo.ToString)

            ' The Nothing test comes first, and IIf's Object result is turned back into Boolean
            ' because Option Strict is Off.
            Return IIf(sValorEncontrado IsNot Nothing AndAlso sValorEncontrado = "1", True, False)

        Catch LogEx As LogSavedException
            ' Already logged further down, so it is rethrown as is rather than written to the log
            ' a second time.
            Throw LogEx

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally

        End Try
    End Function

    'Controles para recuperar la instanciación con tablas de precios en funcion de la fecha de entrada del documento

#End Region

    ''' <summary>
    ''' Chooses the calculation class by entry year and returns it as Object, so callers use it
    ''' late-bound. An entry in year 2020 gets NuevoCalculoComplejidad_2016, and one in 2021 or
    ''' later gets NuevoCalculoComplejidad_2021. The ids are passed as strings, together with the
    ''' "DBCentral" name and the caller's transaction.
    ''' </summary>
    Friend Function InstanciaClaseDatosTecnicos(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dtFechaEntrada As Date) As Object

        Try

            ' Date.MinValue stands for an entry date that was never set, and such documents are
            ' routed to the newer class, just like current ones.
            If (dtFechaEntrada.Equals(Date.MinValue) OrElse dtFechaEntrada.Year >= 2021) Then
                Return New NuevoCalculoComplejidad_2021(CStr(iIdExpediente), CStr(iIdDocumento), "DBCentral", dbtrans)
            Else
                Return New NuevoCalculoComplejidad_2016(CStr(iIdExpediente), CStr(iIdDocumento), "DBCentral", dbtrans)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Public counterpart of the Friend overload that applies the same year rule. It builds the
    ''' calculator from a language and a provider name instead of an expedient and document. The
    ''' provider string is passed for both of the constructor's last two arguments.
    ''' </summary>
    Public Function InstanciaClaseDatosTecnicos(ByVal dtFechaEntrada As Date, ByVal iIdioma As Byte, ByVal sdbProvider As String) As Object

        Try

            If (dtFechaEntrada.Equals(Date.MinValue) OrElse dtFechaEntrada.Year >= 2021) Then

                ' The language byte is cast to the Idioma enum of the chosen class, so its numeric
                ' value must match that enum's members.
                Return New NuevoCalculoComplejidad_2021(CType(iIdioma, NuevoCalculoComplejidad_2021.Idioma), sdbProvider, sdbProvider)

            Else
                Return New NuevoCalculoComplejidad_2016(CType(iIdioma, NuevoCalculoComplejidad_2016.Idioma), sdbProvider, sdbProvider)

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    Private Function WebCeComprobacionesCamposObligatoriosDatosTecnicosYEstadísticos(ByVal iIdExpediente As Integer, _
                                                                        ByVal iIdTrabajo As Integer, _
                                                                        ByVal m_iTipoCalculo As Byte, _
                                                                        ByVal dTableSuperficies As DataTable, _
                                                                        ByVal dEdificabilidad As Double, _
                                                                        ByVal dSuperficieBruta As Double, _
                                                                        ByVal iTipoUsoCaracteristico As Byte, _
                                                                        ByVal dVolumenDemolicion As Double, _
                                                                        ByVal iNumeroViviendas As Integer, _
                                                                        ByVal iNumeroViviendasAfectadas As Integer, _
                                                                        ByVal dPem As Double) As Boolean

        Try

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Function

#Region "Plugin Datos Tecnicos"

    Private Sub WebCeComprobacionesTipoCalculoDatosTecnicos(ByRef dTableMensajesProcesado As DataTable, _
                                                    ByRef bHayIncidenciasQueImpidenOperacion As Boolean, _
                                                    ByVal bIgnorarObservaciones As Boolean, _
                                                    ByVal iIdioma As Byte, _
                                                    ByVal iIdEntidadPropietario As Integer, _
                                                    ByVal iTipoCalculo As Byte, _
                                                    ByVal iIdTipoGrupoObra As Byte, _
                                                    ByVal sTipoTrabajoEncomenda As String)

        Dim sMensaje As String = ""

        Try

            ' The message is built once before the Select, so every group reports the same
            ' localised text. Only the "TextTrabajo" word comes from ResourcesPool in the
            ' requested language.
            sMensaje = "Tipo de Cálculo inapropiado para " & ResourcesPool.GetStringServidor("TextTrabajo", iIdioma) & " de " & sTipoTrabajoEncomenda

            ' Groups 1 to 5 each accept exactly one calculation type plus NoDefinido, and groups 1
            ' and 2 share ObraNueva. For example, group 3 with ObraNueva records an incidence,
            ' while group 3 with PrimeraOcupacion or NoDefinido passes. Any group number outside 1
            ' to 6 is not checked at all.
            Select Case iIdTipoGrupoObra
                Case 1 '"Licencia de obra mayor"
                    If ((iTipoCalculo <> NuevoCalculoComplejidad.TiposCalculo.ObraNueva) And (iTipoCalculo <> NuevoCalculoComplejidad.TiposCalculo.NoDefinido)) Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, sMensaje)
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                Case 2 '"Licencia de parcelación y urbanización"
                    If ((iTipoCalculo <> NuevoCalculoComplejidad.TiposCalculo.ObraNueva) And (iTipoCalculo <> NuevoCalculoComplejidad.TiposCalculo.NoDefinido)) Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, sMensaje)
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                Case 3 '"Licencia de primera ocupación"
                    If ((iTipoCalculo <> NuevoCalculoComplejidad.TiposCalculo.PrimeraOcupacion) And (iTipoCalculo <> NuevoCalculoComplejidad.TiposCalculo.NoDefinido)) Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, sMensaje)
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                Case 4 '"Declaración responsable"
                    If ((iTipoCalculo <> NuevoCalculoComplejidad.TiposCalculo.DeclaracionResponsable) And (iTipoCalculo <> NuevoCalculoComplejidad.TiposCalculo.NoDefinido)) Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, sMensaje)
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                Case 5 '"Inicio de apertura"
                    If ((iTipoCalculo <> NuevoCalculoComplejidad.TiposCalculo.AperturaYFuncionamiento) And (iTipoCalculo <> NuevoCalculoComplejidad.TiposCalculo.NoDefinido)) Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, sMensaje)
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                Case 6 '"Otros registros"
                    ' Group 6 accepts no calculation type. Since the value is a Byte, only 0
                    ' passes and any other value blocks the operation.
                    If (iTipoCalculo > 0) Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, sMensaje)
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                Case Else
            End Select

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Sub

    Friend Sub WebCeComprobacionesValoresGuiaMetodoCalculo(ByRef dTableMensajesProcesado As DataTable, _
                                                           ByRef bHayIncidenciasQueImpidenOperacion As Boolean, _
                                                           ByVal iIdioma As Integer, _
                                                           ByVal IdTipoGrupoObra As Integer, _
                                                           ByVal IdTipoTramiteMunicipal As Integer, _
                                                           ByVal IdTipoFase As Integer, _
                                                           ByVal iIdTipoTrabajo As Integer, _
                                                           ByVal iIdTipoTramite As tiposTramite, _
                                                           ByVal iIdTipoMetodoCalculo As Byte)

        Dim sMensaje As String = ""
        ' The whole guide table is loaded once and then filtered in memory with DataTable.Select,
        ' using a criteria string built from integer ids.
        Dim dsGuia As New DataSet
        Dim oTablasTipos As New TablasTipos
        Dim sCriterio As String = ""
        Dim sValor As String = ""
        Dim bCriterioSQL As Byte
        Dim sValorAComparar As String = Nothing

        Try

            dsGuia = oTablasTipos.GetTablaTipos("Tipos_Wizard_Documentos_Grupos_Tematicos", True)

            ' The procedure type decides which guide column marks a row as applying. Licences use
            ' visado and communications use rexistro, and bCriterioSQL records the choice as 0 or
            ' 2. Any other type blocks at once and leaves sCriterio empty.
            Select Case iIdTipoTramite
                Case tiposTramite.licencias 'Licencias
                    sCriterio = "id_tipo_grupo_tematico=" & IdTipoGrupoObra.ToString & " And Id_Tipo_Autorizacion_municipal=" & IdTipoTramiteMunicipal.ToString & " And Id_tipo_fase= " & IdTipoFase.ToString & " And Id_Tipo_Documento_Titulo=" & iIdTipoTrabajo.ToString & " And visado Is Not null "
                    bCriterioSQL = 0
                Case tiposTramite.comunicaciones 'Comunicaciones
                    sCriterio = "id_tipo_grupo_tematico=" & IdTipoGrupoObra.ToString & " And Id_Tipo_Autorizacion_municipal=" & IdTipoTramiteMunicipal.ToString & " And Id_tipo_fase= " & IdTipoFase.ToString & " And Id_Tipo_Documento_Titulo=" & iIdTipoTrabajo.ToString & " And rexistro Is Not null "
                    bCriterioSQL = 2
                Case Else
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Id_Tipo_Tramite inexistente")
                    bHayIncidenciasQueImpidenOperacion = True

            End Select

            ' The guide lookup runs only while the flag is still False, which also covers
            ' incidences recorded by checks the caller ran before this one.
            If Not bHayIncidenciasQueImpidenOperacion Then

                ' When no guide row matches, the incidence quotes the filter itself so the missing
                ' combination can be seen. In that case sValor stays empty and the method
                ' comparison below is skipped.
                If dsGuia.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sCriterio).Length > 0 Then

                    If bCriterioSQL = 2 Then
                        sValorAComparar = dsGuia.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sCriterio)(0).Item("rexistro")
                    End If

                    If bCriterioSQL = 0 Then
                        sValorAComparar = dsGuia.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sCriterio)(0).Item("visado")
                    End If

                    ' "0" means the guide imposes no method. The required Id_Metodo_Calculo is
                    ' read only when the selected visado or rexistro value of the first matching
                    ' row is "0", and a database null also reads as "0". Example: visado "0" with
                    ' Id_Metodo_Calculo 3 and a received method of 2 gives "3" versus "2", which
                    ' records "Id_Tipo_Calculo debe ser 3". If visado is "1", no method check is
                    ' made.
                    sValor = "0"
                    If sValorAComparar = "0" Then
                        sValor = IsNull(dsGuia.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sCriterio)(0).Item("Id_Metodo_Calculo"), "0")
                    End If

                Else
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Inexistente en Guía " & sCriterio)
                    bHayIncidenciasQueImpidenOperacion = True
                End If

                ' Both sides are compared as text, so the Byte method id is turned into its
                ' decimal string before the comparison.
                If sValor <> "" AndAlso sValor <> "0" Then
                    If sValor <> iIdTipoMetodoCalculo.ToString Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Id_Tipo_Calculo debe ser " & sValor & " para Id_Tipo_Grupo_Tematico=" & IdTipoGrupoObra.ToString & ", Id_Tipo_Autorizacion_Municipal = " & IdTipoTramiteMunicipal.ToString & ", Id_Tipo_Fase = " & IdTipoFase.ToString & ", Id_Tipo_Trabajo = " & iIdTipoTrabajo.ToString & ", Id_Tipo_Tramite = " & iIdTipoTramite)
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                End If

            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception

            ' The exception text is also added to the messages table before the log write, so the
            ' caller still sees the reason after the exception is replaced by LogSavedException.
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Sub


    ''' <summary>
    ''' The dwelling counts and the PEM arrive as strings, where Nothing means the field was not
    ''' supplied. Numeric text is converted only when it is present.
    ''' </summary>
    Friend Sub WebCeComprobacionesDatosEstadisticos(ByRef dTableMensajesProcesado As DataTable, _
                                                        ByRef bHayIncidenciasQueImpidenOperacion As Boolean, _
                                                        ByVal iIdioma As Integer, _
                                                        ByVal iIdTipoTrabajo As Integer, _
                                                        ByVal iNumViviendas As String, _
                                                        ByVal iNumViviendasAfectadas As String, _
                                                        ByVal dPem As String, _
                                                        ByVal dTableSuperficies As DataTable)

        Dim bTrabajoObligatorioPEM As Boolean
        Dim bSuperficiesVivienda As Boolean
        Dim sExpresiones() As String

        ' Dwelling surfaces count as present when any row has a positive unifamiliar or collective
        ' surface. A Nothing table leaves the flag False, so no dwelling count is then required.
        Try

            'Campos 'Superficies de vivienda, Numero de Viviendas y PEM'
            If Not dTableSuperficies Is Nothing AndAlso dTableSuperficies.Select("Superficie_Uso_Vivienda_Unifamiliar>0").GetLength(0) > 0 Then bSuperficiesVivienda = True
            If Not dTableSuperficies Is Nothing AndAlso dTableSuperficies.Select("Superficie_Uso_Vivienda_Colectiva>0").GetLength(0) > 0 Then bSuperficiesVivienda = True

            '18-02-2016 - Cambio Comprobaciones Constantes PEM en BBDD
            bTrabajoObligatorioPEM = bCompruebaTrabajoEsObligatorioPEM(iIdTipoTrabajo)

            ' A missing dwelling count is an incidence only when dwelling surfaces exist. Without
            ' them the count is never read.
            If bSuperficiesVivienda AndAlso iNumViviendas Is Nothing Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Debe especificar número de " & ResourcesPool.GetStringServidor("TextViviendasNuevas", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If

            ' CDbl throws on non-numeric text, and that path ends in the general catch below. A
            ' negative count such as "-1" is rejected, while "0" is accepted.
            If bSuperficiesVivienda AndAlso Not iNumViviendas Is Nothing AndAlso CDbl(iNumViviendas) < 0 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Debe especificar número de " & ResourcesPool.GetStringServidor("TextViviendasNuevas", iIdioma) & " válido ")
                bHayIncidenciasQueImpidenOperacion = True
            End If

            ' Whether a PEM is required comes from the Proporcion_PE lookup made just above.
            ' Missing and negative values are separate incidences, and a PEM of "0" passes.
            If bTrabajoObligatorioPEM AndAlso dPem Is Nothing Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Debe especificar un PEM")
                bHayIncidenciasQueImpidenOperacion = True
            End If

            If bTrabajoObligatorioPEM AndAlso Not dPem Is Nothing AndAlso CDbl(dPem) < 0 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Debe especificar un PEM válido")
                bHayIncidenciasQueImpidenOperacion = True
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception

            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Sub

    Friend Sub WebCeComprobacionesSuperficies(ByRef dTableMensajesProcesado As DataTable, _
                                 ByRef bHayIncidenciasQueImpidenOperacion As Boolean, _
                                 ByVal iIdioma As Integer, _
                                 ByVal iIdTipoTrabajo As Integer, _
                                 ByVal dTableSuperficies As DataTable, _
                                 ByVal dtFechaEntrada As Date, _
                                 ByVal iIdTipoGrupoTematico As Byte, _
                                 ByVal bPresentaMejorasEnvolvente As Boolean, _
                                 ByVal bPresentaAcondicionamientosOElementos As Boolean)

        ' Starts True and is cleared when the table is Nothing, has no rows, or has no row with
        ' any positive surface.
        Dim bHaySuperficies As Boolean = True

        Try

            ' The whole check applies only to work types for which
            ' bCompruebaTrabajoRequiereSuperficies returns True. Other types pass without any
            ' message.
            If bCompruebaTrabajoRequiereSuperficies(iIdTipoTrabajo) Then

                'Si es anterior a 2019 se mantiene toda la lógica original.

                'A partir de ese año

                If dTableSuperficies Is Nothing OrElse (dTableSuperficies.Rows.Count = 0 Or Not ComprobarHaySuperficiesIntroducidas(dTableSuperficies)) Then
                    ' OrElse keeps a Nothing table from being read. An empty table also reaches
                    ' ComprobarHaySuperficiesIntroducidas through the plain Or, which returns
                    ' False when there are zero rows.
                    bHaySuperficies = False
                End If

                If Not bHaySuperficies Then
                    ' From the year held in AN0_ENTRADA_GUIA_2019 onward, missing surfaces block
                    ' only when neither envelope improvements nor conditionings or elements are
                    ' presented. For example, an empty table with bPresentaMejorasEnvolvente True
                    ' passes, and with both flags False it blocks. Earlier entries always block
                    ' when surfaces are missing.
                    If dtFechaEntrada.Year >= AN0_ENTRADA_GUIA_2019 Then
                        'Si no presenta mejoras en la envolvente o algún acondicionamiento o elemento no será obligatoria la introducción de superficies

                        If Not bPresentaMejorasEnvolvente And Not bPresentaAcondicionamientosOElementos Then
                            Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Debe introducir superficies " & ResourcesPool.GetStringServidor("TextErrorIntroducirSuperficies2", iIdioma))
                            bHayIncidenciasQueImpidenOperacion = True
                        End If

                    Else

                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Incidencia, "Debe introducir superficies.")
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                End If


                If bHaySuperficies Then
                    ' The per-row scope compatibility check runs only once surfaces exist, and it
                    ' adds to the same messages table and flag.
                    ComprobarEnFilaSuperficiesAlcancesCompatibles(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, iIdioma, dTableSuperficies)
                End If

            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception

            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Sub

    Private Function ComprobarHaySuperficiesIntroducidas(ByVal dTableSuperficies As DataTable) As Boolean

        Dim bHaySuperficies As Boolean
        Dim row As DataRow

        Try

            ' The loop does not stop at the first hit, so every row is passed to
            ' ComprobarHaySuperficieEnLineaDeSuperficies. The result is True when at least one row
            ' has a surface, and False for a table with no rows.
            For Each row In dTableSuperficies.Rows

                If ComprobarHaySuperficieEnLineaDeSuperficies(row) Then
                    bHaySuperficies = True
                End If

            Next

            Return bHaySuperficies

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Tests eleven surface columns, with IsNull turning a database null into 0. Any single value
    ''' above zero makes the row count as having surfaces. Every one of these columns must exist in
    ''' the row, or the indexer throws and the error is logged.
    ''' </summary>
    Private Function ComprobarHaySuperficieEnLineaDeSuperficies(ByVal drowAdaptado As DataRow) As Boolean
        Dim bHaySuperficies As Boolean
        Try

            If IsNull(drowAdaptado("Superficie_Uso_Envolvente_Muros"), 0) > 0 Then
                bHaySuperficies = True

            End If

            If IsNull(drowAdaptado("Superficie_Uso_Vivienda_Unifamiliar"), 0) > 0 Then
                bHaySuperficies = True
            End If

            If IsNull(drowAdaptado("Superficie_Uso_Vivienda_Colectiva"), 0) > 0 Then
                bHaySuperficies = True
            End If

            If IsNull(drowAdaptado("Superficie_Uso_Aparcamiento"), 0) > 0 Then
                bHaySuperficies = True
            End If

            If IsNull(drowAdaptado("Superficie_Uso_Publica_Concurrencia"), 0) > 0 Then
                bHaySuperficies = True
            End If

            If IsNull(drowAdaptado("Superficie_Uso_Sanitario"), 0) > 0 Then
                bHaySuperficies = True
            End If

            If IsNull(drowAdaptado("Superficie_Uso_Administrativo"), 0) > 0 Then
                bHaySuperficies = True
            End If

            If IsNull(drowAdaptado("Superficie_Uso_Docente"), 0) > 0 Then
                bHaySuperficies = True
            End If

            If IsNull(drowAdaptado("Superficie_Uso_Residencial_Publico"), 0) > 0 Then
                bHaySuperficies = True
            End If

            If IsNull(drowAdaptado("Superficie_Uso_Industrial_No_Asimilable"), 0) > 0 Then
                bHaySuperficies = True
            End If

            If IsNull(drowAdaptado("Superficie_Uso_Comercial"), 0) > 0 Then
                bHaySuperficies = True
            End If

            Return bHaySuperficies

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try
    End Function

    Private Function ComprobarEnFilaSuperficiesSiHaySoloAlcanceEnvolventeConSuperficiesEnOtrosUsos(ByVal drowAdaptado As DataRow) As Boolean
        Dim iFila As Integer
        Dim bHaySolo As Boolean
        Dim drowAdaptadoDatos As DataRow

        Try

            ' The first condition holds when the envolvente column is "1" and either at least one
            ' use from unifamiliar to industrial is positive, or the commercial surface is
            ' positive. Superficie_Uso_Envolvente_Muros takes no part in it.
            If drowAdaptado("envolvente") = "1" AndAlso
                (Not (Not IsNull(drowAdaptado("Superficie_Uso_Vivienda_Unifamiliar"), 0) > 0 AndAlso
                Not IsNull(drowAdaptado("Superficie_Uso_Vivienda_Colectiva"), 0) > 0 AndAlso
                Not IsNull(drowAdaptado("Superficie_Uso_Aparcamiento"), 0) > 0 AndAlso
                Not IsNull(drowAdaptado("Superficie_Uso_Publica_Concurrencia"), 0) > 0 AndAlso
                Not IsNull(drowAdaptado("Superficie_Uso_Sanitario"), 0) > 0 AndAlso
                Not IsNull(drowAdaptado("Superficie_Uso_Administrativo"), 0) > 0 AndAlso
                Not IsNull(drowAdaptado("Superficie_Uso_Docente"), 0) > 0 AndAlso
                Not IsNull(drowAdaptado("Superficie_Uso_Residencial_Publico"), 0) > 0 AndAlso
                Not IsNull(drowAdaptado("Superficie_Uso_Industrial_No_Asimilable"), 0) > 0) OrElse
                IsNull(drowAdaptado("Superficie_Uso_Comercial"), 0) > 0) Then

                ' The plain And reads all four scope columns, which therefore must exist. The
                ' result is True only if none of them is "1". Example: envolvente "1", collective
                ' 120 and the four scopes "0" returns True, but setting Instalaciones to "1"
                ' returns False.
                If drowAdaptado("Edificacion") <> "1" And
                    drowAdaptado("Mayor_Estructura") <> "1" And
                    drowAdaptado("Mayor_Reforma_Interior") <> "1" And
                    drowAdaptado("Instalaciones") <> "1" Then

                    bHaySolo = True

                End If

            End If

            Return bHaySolo

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try
    End Function


#End Region

#Region "Plugin Otros Datos"

#End Region

End Class
