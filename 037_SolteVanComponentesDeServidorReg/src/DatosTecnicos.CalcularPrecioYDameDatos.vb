' Computes a work item's price and complexity and assembles its technical data for display.
' WebCeDatosTecnicosObtenerCaracteristicasComprobarParametrosYCalcularPrecio reads the document's
' classification from the Documento component and runs validation routines. Those routines share a
' ByRef message table and a blocking flag. Only when nothing blocks does it call
' DatosTecnicosCalcularPrecio, which fills a late-bound calculation object, calls Calcula and
' packages the results. WebCeDameDatosTecnicos fills a caller-owned DataSet with either
' guide-based prices and statistics or an HTML rendering of older calculation modes. Each method
' logs unexpected errors and rethrows them as LogSavedException, passing already-logged ones
' through unchanged.
Imports Generic.ServiceComponents.Utilities
Imports Generic.ServiceComponents.CustomData.TypedDataSets
Imports Generic.ServiceComponents.Entities
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic
Imports Generic.Log
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas
Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class DatosTecnicos
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Returns a new DataSet with two tables. "Precios" holds one row with the engine's complexity
    ''' and price, each rounded to two places and duplicated into the _Final columns.
    ''' "DetallesCalculo" is a copy of the engine's "parametroscalculo" table. Inputs are not
    ''' validated here; the caller runs the checks first.
    ''' </summary>
    Private Function DatosTecnicosCalcularPrecio(ByVal iIdTipoGrupoObra As Byte, ByVal iIdTipoAutorizacionMunicipal As Byte, ByVal iIdTipoFase As Byte, ByVal iIdTipoTrabajo As Integer,
                                                       ByVal iTipoTramite As Byte,
                                                       ByVal sdtFechaEntrada As String,
                                                       ByVal bNuevoDocumento As Boolean,
                                                       ByVal bCorreccionBasica As Boolean,
                                                       ByVal bCorreccionSustancial As Boolean,
                                                       ByVal bRequerimientoAdministrativo As Boolean,
                                                       ByVal iTipoCalculo As Byte,
                                                       ByVal dTableSuperficiesIntroducidas As DataTable,
                                                       ByVal bPresentaProyectoParcialInstalacionesVisado As Boolean,
                                                       ByVal dEdificabilidad As Double,
                                                       ByVal dSuperficieBruta As Double,
                                                       ByVal iTipoUsoCaracteristico As Byte,
                                                       ByVal dVolumenDemolicion As Double,
                                                       ByVal idIdioma As Byte) As DataSet

        Dim dSetDetallesCalculo As New DataSet
        Dim row As DataRow = Nothing

        ' Typed as Object, so every member access below is late-bound and a wrong member name
        ' fails only at run time, surfacing as a logged LogSavedException.
        Dim scclsDatosTecnicos As Object = Nothing

        Try
            If dTableSuperficiesIntroducidas IsNot Nothing Then
                ' Client surfaces are normalized before use; a Nothing table skips both this step
                ' and the row copy further down.
                dTableSuperficiesIntroducidas = dtPreparaSuperficiesClienteParaCalcular(dTableSuperficiesIntroducidas)
            End If

            scclsDatosTecnicos = InstanciaClaseDatosTecnicos(Now, idIdioma, "DBCentral")
            ' Called before any property is assigned, so whatever it does to earlier parameters
            ' cannot undo the values set below.
            scclsDatosTecnicos.Reinicia_Parametros_Calculo()
            scclsDatosTecnicos.Idioma_Configuracion = idIdioma
            ' Both properties receive the same value; the caller passes the document title id in
            ' this parameter.
            scclsDatosTecnicos.Identificador_Documento = iIdTipoTrabajo
            scclsDatosTecnicos.Tipo_Documento_Titulo = iIdTipoTrabajo

            ' A missing or empty date defaults to today. Otherwise CDate parses it with the
            ' current culture and it is reformatted as a short date, dropping any time part. An
            ' unparseable string throws and ends up as LogSavedException.
            If sdtFechaEntrada Is Nothing OrElse sdtFechaEntrada = "" Then
                sdtFechaEntrada = Now.ToShortDateString
            Else
                sdtFechaEntrada = CDate(sdtFechaEntrada).ToShortDateString
            End If
            scclsDatosTecnicos.FechaEntradaTraballo = sdtFechaEntrada

            scclsDatosTecnicos.Tipo_Calculo_Grupo_Tematico = iTipoCalculo
            scclsDatosTecnicos.Tipo_Grupo_Obra = iIdTipoGrupoObra
            scclsDatosTecnicos.Tipo_Tramitacion_Municipal = iIdTipoAutorizacionMunicipal
            scclsDatosTecnicos.Tipo_Fase = iIdTipoFase
            scclsDatosTecnicos.Tipo_Tramitacion = iTipoTramite
            scclsDatosTecnicos.Tipo_Modificacion_Traballo_Novo = bNuevoDocumento
            scclsDatosTecnicos.Tipo_Modificacion_Correccion_Basica = bCorreccionBasica
            scclsDatosTecnicos.Tipo_Modificacion_Modificacion_Substancial = bCorreccionSustancial
            scclsDatosTecnicos.Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion = bRequerimientoAdministrativo
            'Campos de Calculo D.T.
            scclsDatosTecnicos.dSetDatosCalcular.Tables("Superficies").Clear()

            scclsDatosTecnicos.Tiene_Proyecto_Parcial_Instalaciones_Previamente_Visado = bPresentaProyectoParcialInstalacionesVisado

            ' Surface rows are copied only for EdificioPreexistente; every other calculation type
            ' runs with the engine's Superficies table left empty by the Clear above. The eleven
            ' values are added positionally, so their order must match the engine table's column
            ' order.
            If iTipoCalculo = SolteVan.ComponentesDeServidor.Constantes.tiposCalculoGrupoTematico.EdificioPreexistente Then

                If dTableSuperficiesIntroducidas IsNot Nothing Then
                    For Each row In dTableSuperficiesIntroducidas.Rows
                        scclsDatosTecnicos.dSetDatosCalcular.Tables("Superficies").Rows.Add(
                            row("Id_Tipo_Planta"),
                            row("Nivel"),
                            row("Numero_Plantas"),
                            row("edificacion"),
                            row("Mayor_Estructura"),
                            row("Mayor_Envolvente"),
                            row("Mayor_reforma_interior"),
                            row("Instalaciones"),
                            row("Acabados"), row("Id_Uso"),
                            row(SUPERFICIE)
                            )
                    Next
                End If
            End If
            ' Demolition volume is passed only for Demoler_Baleirar_Edificio, and the three
            ' planning values only for the two urbanization types; any other type sends none of
            ' them.
            If iTipoCalculo = SolteVan.ComponentesDeServidor.Constantes.tiposCalculoGrupoTematico.Demoler_Baleirar_Edificio Then
                scclsDatosTecnicos.Derrubo_Volume_Edificacion_Demoler_Baleirar = dVolumenDemolicion
            ElseIf iTipoCalculo = tiposCalculoGrupoTematico.Demolicion_Urbanizacion Or iTipoCalculo = tiposCalculoGrupoTematico.sustitucionDeRedesYPavimentacion Then
                scclsDatosTecnicos.Urbanizacion_Planeamento_Edificabilidade = dEdificabilidad
                scclsDatosTecnicos.Urbanizacion_Planeamento_Superficie_bruta_ambito = dSuperficieBruta
                scclsDatosTecnicos.Urbanizacion_Planeamento_Tipo_De_Edificabilidade = iTipoUsoCaracteristico
            End If

            ' Calcula must run after every input is set; the results are then read from
            ' Complejidad_Variable and Prezo, e.g. a price of 12.3449 is stored as 12.34.
            scclsDatosTecnicos.Calcula()
            Dim dComplejidad As Double = Utilities.Round(scclsDatosTecnicos.Complejidad_Variable, 2)
            Dim dPrecio As Double = Utilities.Round(scclsDatosTecnicos.Prezo, 2)

            Dim dtPrecios As New DataTable("Precios")
            dtPrecios.Columns.Add("Complejidad", Type.GetType("System.Double"))
            dtPrecios.Columns.Add(PRECIO, Type.GetType("System.Double"))
            dtPrecios.Columns.Add("Complejidad_Final", Type.GetType("System.Double"))
            dtPrecios.Columns.Add(PRECIO_FINAL, Type.GetType("System.Double"))
            ' The same two values fill both the initial and the _Final columns.
            dtPrecios.Rows.Add(dComplejidad, dPrecio, dComplejidad, dPrecio)
            dSetDetallesCalculo.Tables.Add(dtPrecios.Copy())


            ' A copy is required because the engine's table already belongs to its own DataSet and
            ' cannot be added to a second one. It is renamed after adding, so callers find it as
            ' "DetallesCalculo".
            dSetDetallesCalculo.Tables.Add(scclsDatosTecnicos.dSetDatosCalculoRealizado.Tables("parametroscalculo").Copy())
            dSetDetallesCalculo.Tables("parametroscalculo").TableName = "DetallesCalculo"

        Catch ex1 As Log.LogSavedException
            ' Already-logged exceptions are rethrown as they are; any other exception is written
            ' to the log once and replaced, so callers see its details only through the log.
            Throw ex1
        Catch ex2 As Exception
            Server.LogServer.SaveErrorInLogFile(ex2)
            Throw New Log.LogSavedException
        Finally
            scclsDatosTecnicos = Nothing
        End Try

        Return dSetDetallesCalculo

    End Function

    ''' <summary>
    ''' Classification fields come from the stored document, while the technical inputs come from
    ''' the caller. Messages accumulate in the ByRef table and flag. The returned DataSet is empty
    ''' when any check blocks; otherwise it holds copies of Precios and DetallesCalculo.
    ''' </summary>
    Private Function WebCeDatosTecnicosObtenerCaracteristicasComprobarParametrosYCalcularPrecio(ByRef dTableMensajesProcesado As DataTable,
                                                 ByRef bHayMensajesQueImpidenOperacion As Boolean,
                                                 ByVal iIdExpediente As Integer,
                                                 ByVal iIdTrabajo As Integer,
                                                 ByVal iTipoCalculo As Byte,
                                                 ByVal dTableSuperficiesIntroducidas As DataTable,
                                                 ByVal bPresentaProyectoParcialInstalacionesVisado As Boolean,
                                                 ByVal bPresentaMejorasEnvolvente As Boolean,
                                                 ByVal bPresentaAcondicionamientosOElementos As Boolean,
                                                 ByVal dEdificabilidad As Double,
                                                 ByVal dSuperficieBruta As Double,
                                                 ByVal iTipoUsoCaracteristico As Byte,
                                                 ByVal dVolumenDemolicion As Double,
                                                 ByVal idIdioma As Byte) As DataSet
        Dim dSetFinal As New DataSet()
        Dim dSetDetallesCalculo As New DataSet
        Dim scServiceComponentsDocumental As New Documento
        Dim scTipoDocumentoTitulo As Integer
        Dim iIdGrupoTematicoDeTrabajo As Integer
        Dim iIdTipoAutorizacionMunicipal As Integer
        Dim iIdTipoFase As Integer
        Dim iTipoTramite As Integer
        Dim dtaTiposModificaciones As DataTable
        Dim bNuevoDocumento, bCorreccionBasica, bCorreccionSustancial, bRequerimientoAdministrativo As Boolean
        Dim scServiceComponentsExpediente As New Expediente
        Dim sFechaEntrada As String
        Dim sDescTipoEncomenda As String
        Try


            ' Values returned by DameValorCampoEnDocumento are converted implicitly to the
            ' declared types.
            iIdGrupoTematicoDeTrabajo = scServiceComponentsDocumental.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "Id_tipo_grupo_obra")
            iIdTipoAutorizacionMunicipal = scServiceComponentsDocumental.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "Id_tipo_autorizacion_municipal")
            scTipoDocumentoTitulo = scServiceComponentsDocumental.iDameIdTituloDocumento(iIdExpediente, iIdTrabajo)
            ' Only the first row of the modification types is read; an empty table throws and is
            ' logged.
            dtaTiposModificaciones = scServiceComponentsDocumental.GetDocumentoTiposModificaciones(Nothing, iIdExpediente, iIdTrabajo)
            bNuevoDocumento = dtaTiposModificaciones.Rows.Item(0)("nuevo_documento")
            ' sustancial and requerido_administracion pass through IsNull with 0 before the
            ' comparison with 1, so a null becomes False. nuevo_documento and
            ' no_afectan_edificacion are used as stored.
            bCorreccionBasica = IIf(dtaTiposModificaciones.Rows.Item(0)("no_afectan_edificacion") = 1, True, False)
            bCorreccionSustancial = IIf(IsNull(dtaTiposModificaciones.Rows.Item(0)("sustancial"), 0) = 1, True, False)
            bRequerimientoAdministrativo = IIf(IsNull(dtaTiposModificaciones.Rows.Item(0)("requerido_administracion"), 0) = 1, True, False)
            iTipoTramite = scServiceComponentsDocumental.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "Id_Visado_tramite")
            ' A Nothing date defaults to today; any other value is parsed with CDate and
            ' reformatted as a short date.
            sFechaEntrada = scServiceComponentsDocumental.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, FECHA_ENTRADA)
            If sFechaEntrada Is Nothing Then
                sFechaEntrada = Now.ToShortDateString
            Else
                sFechaEntrada = CDate(sFechaEntrada).ToShortDateString
            End If
            iIdTipoFase = scServiceComponentsDocumental.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "Id_tipo_fase")
            sDescTipoEncomenda = scServiceComponentsExpediente.GetDescripcionTipoEncomenda(iIdGrupoTematicoDeTrabajo, iIdTipoAutorizacionMunicipal, idIdioma)

            ' The guide checks always run. Surface checks run only for EdificioPreexistente on a
            ' new document or a substantial change. Parameter checks run only when nuevo_documento
            ' is 1. Because the flag is ByRef, a True passed in by the caller also blocks the
            ' calculation below.
            WebCeComprobacionesValoresGuiaMetodoCalculo(dTableMensajesProcesado, bHayMensajesQueImpidenOperacion, idIdioma, iIdGrupoTematicoDeTrabajo, iIdTipoAutorizacionMunicipal, iIdTipoFase, scTipoDocumentoTitulo, iTipoTramite, iTipoCalculo)
            If iTipoCalculo = tiposCalculoGrupoTematico.EdificioPreexistente And (bNuevoDocumento Or bCorreccionSustancial) Then
                WebCeComprobacionesSuperficies(dTableMensajesProcesado, bHayMensajesQueImpidenOperacion, idIdioma, scTipoDocumentoTitulo, dTableSuperficiesIntroducidas, sFechaEntrada, iIdGrupoTematicoDeTrabajo, bPresentaMejorasEnvolvente, bPresentaAcondicionamientosOElementos)
            End If
            If dtaTiposModificaciones.Rows.Item(0)("nuevo_documento") = 1 Then WebCeComprobacionesParametros(dTableMensajesProcesado, bHayMensajesQueImpidenOperacion, idIdioma, iTipoCalculo, dVolumenDemolicion, dSuperficieBruta, dEdificabilidad, iTipoUsoCaracteristico)

            If bHayMensajesQueImpidenOperacion = False Then
                ' Each CByte throws OverflowException for a value outside 0 to 255; that error is
                ' logged and rethrown as LogSavedException.
                dSetDetallesCalculo = DatosTecnicosCalcularPrecio(CByte(iIdGrupoTematicoDeTrabajo), CByte(iIdTipoAutorizacionMunicipal), CByte(iIdTipoFase), scTipoDocumentoTitulo, CByte(iTipoTramite),
                                                                  sFechaEntrada,
                                                                  bNuevoDocumento, bCorreccionBasica, bCorreccionSustancial, bRequerimientoAdministrativo,
                                                                  iTipoCalculo, dTableSuperficiesIntroducidas,
                                                                  bPresentaProyectoParcialInstalacionesVisado,
                                                                  dEdificabilidad, dSuperficieBruta, iTipoUsoCaracteristico, dVolumenDemolicion, idIdioma)
                ' Copies are needed because these tables still belong to dSetDetallesCalculo.
                dSetFinal.Tables.Add(dSetDetallesCalculo.Tables("Precios").Copy()) 'Precios
                dSetFinal.Tables.Add(dSetDetallesCalculo.Tables("DetallesCalculo").Copy()) 'DetallesCalculo
            End If
        Catch ex1 As Log.LogSavedException
            Throw ex1
        Catch ex2 As Exception
            Server.LogServer.SaveErrorInLogFile(ex2)
            Throw New Log.LogSavedException
        Finally
            scServiceComponentsDocumental = Nothing
            scServiceComponentsExpediente = Nothing
        End Try
        Return dSetFinal
    End Function


    ''' <summary>
    ''' Fills the caller's DataSet, starting with the "Trabajos" table. If a grupo tematico is set,
    ''' guide data, prices and statistics are added. Otherwise one of three older calculation modes
    ''' is rendered to HTML in a "Parametros" table. Finally "Trabajos" is renamed "Caracteristicas"
    ''' and its internal columns are removed.
    ''' </summary>
    Friend Sub WebCeDameDatosTecnicos(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByRef dSet As DataSet)
        Dim scRegDocFase As New Documento
        Dim scTipos As New TablasTipos
        Dim sHTMLTablaDatosTecnicos As String = Nothing
        Dim drowTrabajo As DataRow


        Dim dSetDatosTecnicos As DataSet

        Dim sTablaHtml As String
        Dim dtTableParametrosHTML As DataTable

        Dim sNombreTabla As String = "Parametros"
        Dim dttableDatosParciales As New DataTable


        Try


            'Obtemos/Xeramos todolos datos necesarios do expediente, trabajo para dicir si semostraran os datos tecnicos
            '(por exemplo, podera editarse xa que non posible, fechas, etc.)
            scRegDocFase.WebCeDatosTrabajoParaDatosTecnicos(iIdExpediente, iIdTrabajo, iIdIdioma, iIdEntidadPropietario, dSet)
            ' These columns are added after the Trabajos table is loaded; if any already exists,
            ' Add throws DuplicateNameException.
            dSet.Tables("Trabajos").Columns.Add("Tipo_Calculo")
            dSet.Tables("Trabajos").Columns.Add("Requiere_Viviendas", Type.GetType("System.Byte"))
            dSet.Tables("Trabajos").Columns.Add("Requiere_Pem", Type.GetType("System.Byte"))
            dSet.Tables("Trabajos").Columns.Add("Datos_Tecnicos_Precio_Confirmados_En_TORTAFEN", Type.GetType("System.Byte"))


            ' Only the first row of Trabajos is used.
            drowTrabajo = dSet.Tables("Trabajos").Rows.Item(0)

            If Not drowTrabajo("id_tipo_grupo_tematico") Is DBNull.Value Then


                WebCeDameDatosTecnicosGuia(iIdExpediente, iIdTrabajo, dSet, iIdIdioma, True)
                ' Requiere_Viviendas mirrors Requiere_Superficies.
                dSet.Tables("Trabajos").Rows.Item(0).Item("Requiere_Viviendas") = dSet.Tables("Trabajos").Rows.Item(0).Item("Requiere_Superficies")

                dSet.Tables("Trabajos").Rows.Item(0).Item("Requiere_Pem") = bCompruebaTrabajoEsObligatorioPEM(drowTrabajo("Id_tipo_Trabajo"))
                ' The scalar for the Baremado state is stored in a Byte column, so the query
                ' result must convert to Byte.
                dSet.Tables("Trabajos").Rows.Item(0).Item("Datos_Tecnicos_Precio_Confirmados_En_TORTAFEN") = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdTrabajo, {Constantes.EstadosDocumento.Baremado}))
                ' The display name is found by filtering tipos_datos_tecnicos on the row's
                ' Id_Tipo_Calculo. No match makes (0) throw, and a null id produces an invalid
                ' filter expression.
                dSet.Tables("Trabajos").Rows.Item(0).Item("Tipo_Calculo") = scTipos.GetTablaTiposEspecial("tipos_datos_tecnicos", iIdIdioma).Tables(0).Select("id_tipo_calculo=" & dSet.Tables("Trabajos").Rows.Item(0).Item("Id_Tipo_Calculo"))(0).Item("Nombre")
                ' Adds DatosEstadisticos and Precios, each guaranteed to hold at least one row.
                WebCeDamePrecioDatosEstadisticos(iIdExpediente, iIdTrabajo, dSet)
                ' When present, DetallesCalculo is copied out, removed and re-added, which moves
                ' it to the end of the Tables collection. The AcceptChanges in between also
                ' commits pending changes in every remaining table, including the columns just set
                ' on Trabajos.
                If Not dSet.Tables("DetallesCalculo") Is Nothing Then
                    Dim dSetAuxiliar As New DataSet
                    dSetAuxiliar.Tables.Add(dSet.Tables("DetallesCalculo").Copy)
                    dSet.Tables.Remove("DetallesCalculo")
                    dSet.AcceptChanges()
                    dSet.Tables.Add(dSetAuxiliar.Tables("DetallesCalculo").Copy)
                End If

            Else
                ' Without a grupo tematico the price counts as confirmed. Id_Tipo_Calculo then
                ' takes a negative code: -1 for manual complexity, -2 for building bases, -3 for
                ' other works' bases.
                dSet.Tables("Trabajos").Rows.Item(0).Item("Datos_Tecnicos_Precio_Confirmados_En_TORTAFEN") = "1"
                drowTrabajo("Id_Tipo_Calculo") = -1
                ' Both branches choose manual complexity when bDocumentoModoCalculoPrecioYNoBases
                ' is True, using the row's entry date; only the bases variant depends on whether
                ' the work type is Edificacion.
                If scRegDocFase.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "Id_tipo_trabajo") = tiposTrabajos.Edificacion Then
                    If bDocumentoModoCalculoPrecioYNoBases(iIdExpediente, iIdTrabajo, dSet.Tables("Trabajos").Rows.Item(0).Item("Fecha_entrada")) Then
                        drowTrabajo("Id_Tipo_Calculo") = -1
                        drowTrabajo("Tipo_Calculo") = "Manual Cálculo Complejidad"
                        dSetDatosTecnicos = WebCedSetGetDatosTecnicosCalculoComplejidadesDeEdificacion(iIdExpediente, iIdTrabajo, iIdIdioma)
                    Else
                        drowTrabajo("Id_Tipo_Calculo") = -2
                        drowTrabajo("Tipo_Calculo") = "Baremo-Edificación"
                        dSetDatosTecnicos = WebCedSetGetDatosTecnicosCalculoBasesDeFasesEdificacion(iIdExpediente, iIdTrabajo, iIdIdioma)
                    End If
                Else
                    If bDocumentoModoCalculoPrecioYNoBases(iIdExpediente, iIdTrabajo, dSet.Tables("Trabajos").Rows.Item(0).Item("Fecha_entrada")) Then
                        drowTrabajo("Id_Tipo_Calculo") = -1
                        drowTrabajo("Tipo_Calculo") = "Manual Cálculo Complejidad"
                        dSetDatosTecnicos = WebCedSetGetDatosTecnicosCalculoComplejidadesDeEdificacion(iIdExpediente, iIdTrabajo, iIdIdioma)
                    Else
                        drowTrabajo("Id_Tipo_Calculo") = -3
                        drowTrabajo("Tipo_Calculo") = "Baremo-Otros trabajos"
                        dSetDatosTecnicos = WebCedSetGetDatosTecnicosBasesDeOtrosTrabajos(iIdExpediente, iIdTrabajo, iIdIdioma)
                    End If
                End If
                ' The formatted DataSet becomes a single HTML string, stored as the only row of a
                ' one-column "Parametros" table.
                WebCeFormateoGeneralDataSetDatosTecnicosAntiguos(dSetDatosTecnicos)
                sTablaHtml = ConvertDataSetToHTMLTable(dSetDatosTecnicos)
                dtTableParametrosHTML = New DataTable("Parametros")
                dtTableParametrosHTML.Columns.Add("Contenido")
                dtTableParametrosHTML.Rows.Add(sTablaHtml)
                dSet.Tables.Add(dtTableParametrosHTML.Copy)


            End If

            ' The rename and column removal come last because earlier steps read Id_Tipo_Calculo,
            ' Fecha_entrada and other columns that are dropped here.
            dSet.Tables("Trabajos").TableName = "Caracteristicas"
            Utilities.DeleteColumnsFromTable(dSet.Tables("Caracteristicas"), {ID_EXPEDIENTE, ID_TRABAJO, "Id_Tipo_Grupo_Tematico", "Id_Tipo_Autorizacion_Municipal", "Id_Tipo_Fase", "Id_Tipo_Trabajo", "Id_Tipo_Tramite", "Titulo", FECHA_ENTRADA, "Es_Trabajo_Nuevo", "Es_Trabajo_Modificado_Correcion_Basica", "Es_Trabajo_Modificado_Sustancial", "Es_Trabajo_Modificado_Requerido_Administracion", "SeRequiere_IntroducirDatosTecnicos", "Tipo_Grupo_tematico", "Tipo_Autorizacion_Municipal", "Tipo_Fase", "Tipo_Tramite", "Id_Tipo_Calculo", "Tipo_Calculo", "Datos_Tecnicos_Precio_Pendientes", "SePuede_Editar", "Requiere_Superficies", "Datos_Tecnicos_Precio_Confirmados_En_TORTAFEN"})


        Catch ex1 As Log.LogSavedException
            Throw ex1
        Catch ex2 As Exception
            Server.LogServer.SaveErrorInLogFile(ex2)
            Throw New Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Loads DatosEstadisticos and Precios from DBCentral into the given DataSet. Empty results get
    ''' a placeholder row: an all-null row for DatosEstadisticos and four zeros for Precios. This
    ''' way callers reading Rows(0) always find a row. The zero row requires Precios to have at
    ''' least four columns.
    ''' </summary>
    Private Sub WebCeDamePrecioDatosEstadisticos(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByRef dSet As DataSet)

        Dim cmdCommand As IDbCommand

        Try

            cmdCommand = dbCmdSelectDatosTecnicosWebCe(iIdExpediente, iIdTrabajo)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdCommand, dSet, "DatosEstadisticos")
            cmdCommand.Dispose()
            If dSet.Tables("DatosEstadisticos").Rows.Count = 0 Then
                dSet.Tables("DatosEstadisticos").Rows.Add()
            End If
            cmdCommand = dbCmdSelectDocumentoPreciosWebCe(iIdExpediente, iIdTrabajo)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdCommand, dSet, "Precios")
            If dSet.Tables("Precios").Rows.Count = 0 Then
                dSet.Tables("Precios").Rows.Add(0, 0, 0, 0)
            End If
        Catch ex1 As Log.LogSavedException
            Throw ex1
        Catch ex2 As Exception
            Server.LogServer.SaveErrorInLogFile(ex2)
            Throw New Log.LogSavedException
        Finally
            If Not cmdCommand Is Nothing Then cmdCommand.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the calculation method id as a string. It is "-1" when no grupo tematico is set.
    ''' Otherwise the value comes from Tipos_wizard_documentos_Grupos_Tematicos, and it is "0" when
    ''' nothing applies or the document is a basic correction.
    ''' </summary>
    Friend Function WebceDameMetodoCalculoGuia(ByVal drowTrabajo As DataRow) As String
        Dim sMetodoCalculo As String = Nothing
        Dim stringWhere As String
        Dim scTipos As New TablasTipos
        Dim sValor As String = ""
        Try
            If drowTrabajo("id_tipo_grupo_tematico") IsNot DBNull.Value Then

                ' The same filter, built from the work's title type, grupo tematico and municipal
                ' authorization, selects the row for both lookups below.
                stringWhere = "id_tipo_documento_titulo=" & drowTrabajo("Id_tipo_Trabajo") &
                                    " And id_tipo_grupo_tematico= " & drowTrabajo("id_tipo_grupo_tematico") &
                                    " And id_tipo_autorizacion_municipal=" & drowTrabajo("id_tipo_autorizacion_municipal")

                ' The column read depends on the procedure type: Visado or Rexistro. Any other
                ' procedure type leaves sValor as "".
                If drowTrabajo("id_tipo_tramite") = tiposTramite.Visado Then
                    sValor = scTipos.DameValorEnTablaDeTipos("Tipos_wizard_documentos_Grupos_Tematicos", "Visado", stringWhere)

                ElseIf drowTrabajo("id_tipo_tramite") = tiposTramite.Rexistro Then
                    sValor = scTipos.DameValorEnTablaDeTipos("Tipos_wizard_documentos_Grupos_Tematicos", "Rexistro", stringWhere)
                End If
                ' The comparison with 0 converts sValor to a number, so a non-numeric value
                ' throws. Example: Visado is "0" and Id_metodo_Calculo is "3" gives "3". Visado
                ' "1" skips the lookup, and the Nothing result later becomes "0".
                If sValor <> "" AndAlso sValor = 0 Then
                    sMetodoCalculo = scTipos.DameValorEnTablaDeTipos("Tipos_wizard_documentos_Grupos_Tematicos", "Id_metodo_Calculo", stringWhere)
                End If


                ' A basic correction overrides any method found, so the result ends as "0".
                If drowTrabajo("es_trabajo_modificado_correcion_basica") = 1 Then
                    sMetodoCalculo = ""
                End If
            Else
                ' The integer -1 is converted implicitly to the string "-1".
                sMetodoCalculo = -1
            End If
            ' In Visual Basic, Nothing compares equal to "", so a skipped or empty lookup also
            ' yields "0".
            If sMetodoCalculo = "" Then
                sMetodoCalculo = 0
            End If
            Return sMetodoCalculo
        Catch ex1 As Log.LogSavedException
            Throw ex1
        Catch ex2 As Exception
            Server.LogServer.SaveErrorInLogFile(ex2)
            Throw New Log.LogSavedException
        Finally

        End Try

    End Function


End Class
