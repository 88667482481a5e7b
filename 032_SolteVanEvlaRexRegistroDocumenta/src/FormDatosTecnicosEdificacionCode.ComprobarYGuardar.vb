Imports Gui
Imports Gui.Forms
Imports Gui.FormsC
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.RegistroDocumental.Eventos
Imports SolteVan.EvlaRex.RegistroDocumental.RepartoHonorarios
Imports SolteVan.EvlaRex.Seguridad
Imports System.Text
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports System.Runtime.InteropServices
Imports Generic
Imports Generic.Log
Imports Generic.Resources
Imports Generic.ServiceComponents

Partial Public Class FormDatosTecnicosEdificacionCode

#Region "miembros privados-Documento_Datos_Tecnicos"

    'Baremación de superficies

    'Variables para baremar por plantas


#End Region

#Region "constantes"

    'Grid Superficies
    'Tabla Documentos_Datos_Tecnicos

    'Tabla Documentos_Superficies_Baremar_Temp , copia local de la tabla original pare saber que cambios hacer

    'Temporal para permitir guardar

#End Region

#Region "Metodos Privados"
    'Carga de los datos ya existentes de Documentos_Superficies
    Private Sub DameDocumentoSuperficies()
        Dim oTablesManagerServer As Generic.DataManager.Server.TablesManagerServer
        Try
            ' Each call builds a new DataSet, which drops any temp table made earlier.
            ' CreadTableSuperficiesTempEnDset must run again after a reload.
            m_dSetSuperficies = New DataSet
            oTablesManagerServer = New Generic.DataManager.Server.TablesManagerServer
            m_dSetSuperficies.Tables.Add(oTablesManagerServer.GetTable("DBCentral", TABLA_SUPERFICIES,
                                                                       oTablesManagerData.Tables,
                                                                       oTablesManagerData.TablesOnlyForFilter,
                                                                       oTablesManagerData.Columns,
                                                                       oTablesManagerData.ColumnsOnlyForFilter,
                                                                       100,
                                                                       1))
            ' Later SaveTable calls write the table that dTable points to.
            oTablesManagerData.dTable = m_dSetSuperficies.Tables(TABLA_SUPERFICIES)

        Catch ex1 As Generic.Log.LogSavedException
            ' An exception that was already logged is passed on unchanged, so it is not logged
            ' twice. Any other exception is logged remotely and then replaced by a
            ' LogSavedException, so callers never see the original exception.
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If oTablesManagerServer IsNot Nothing Then
                oTablesManagerServer = Nothing
            End If
        End Try
    End Sub

    'Comprueba si hay datos de Documento Datos Técnicos.
    Private Sub ComprobarDatosTecnicos()
        Dim oDatosTecnicos As ComponentesDeServidor.RegistroDocumental.DatosTecnicos
        Try

            'Inicializamos variables a sus valores por defecto
            m_bHayPresupuestos = False
            m_bHayBaremacion = False
            m_bHayDocumentos = False
            m_bHayFases = False
            m_bHayHonorarios = False
            m_bHayCambioMc = False
            m_bDocumentoCobrado = False
            m_bDocumentoTramitado = False
            m_bDocumentoVisado = False
            m_bDocumentoDatosEconomicos = False
            m_bExpedienteVPO = False


            With m_dSetDatosTecnicos

                'Obtenemos informacion del Honorarios
                If .Tables("Baremacion_Honorarios").Rows.Count > 0 Then
                    m_bHayHonorarios = True
                End If

                'Obtenemos información de la Baremación
                If .Tables("BAREMACION_PRESUPUESTOS").Rows.Count > 0 Then
                    m_bHayPresupuestos = True
                    m_bHayBaremacion = True
                End If

                'Obtenemos información del Documento
                If .Tables("Baremacion_Documentos").Rows.Count > 0 Then

                    m_bHayDocumentos = True
                    ' All document values come from the first row of Baremacion_Documentos only.
                    m_iIdEnvioCompleto = .Tables("Baremacion_Documentos").Rows(0)("enviocompleto")

                    'Asignamos IdTipoTrabajo y IdTituloDocumento ya que se utilizan variables privadas y no públicas
                    'los valores a dichas variables privadas m_dSetDatosTecnicos no se obtienen de m_dSetDatos
                    'por lo que es relevante asignarlas aquí
                    m_iIdTipoTrabajoDocumento = .Tables("Baremacion_Documentos").Rows(0)("id_tipo_trabajo")

                    If Not (.Tables("Baremacion_Documentos").Rows(0)("id_tipo_documento_titulo") Is DBNull.Value) Then
                        m_iIdTituloDocumento = .Tables("Baremacion_Documentos").Rows(0)("id_tipo_documento_titulo")
                    Else
                        ' A document with no title gets -1. That value is then passed to the PEM
                        ' and modified-document checks below.
                        m_iIdTituloDocumento = -1
                    End If

                    m_iIdTipoFormato = .Tables("Baremacion_Documentos").Rows(0)("id_tratamiento_Formato")

                    'Obtenemos el tipo de baremación para controlar su número de viviendas afectadas
                    'en caso de tipo de proyecto - Proyecto Básico o de Ejecución - esta referencia
                    'puede estar en la tabla de superficies obtenidas de mediciones
                    m_iTipoBaremacion = IsNull(.Tables("Baremacion_Documentos").Rows(0).Item(ID_TIPO_BAREMACION), "0")

                    'Ponemos un mensaje y borramos la baremación de edificación si se trata de un documento 
                    'que tiene id_tipo_trabajo diferente a 1 y 10
                    If Not (m_iIdTipoTrabajoDocumento = 1 Or m_iIdTipoTrabajoDocumento = 10) Then

                        ' For work types other than 1 and 10, the message is shown first. Then the
                        ' building scaling is deleted on the server and the form Tag is set to
                        ' "-1".
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoDatosTecnicosOtrosTrabajos"))
                        m_oFrm.Refresh()
                        oDatosTecnicos = New ComponentesDeServidor.RegistroDocumental.DatosTecnicos
                        oDatosTecnicos.EliminaBaremacionEdificacion(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                        m_oFrm.Tag = "-1"

                    End If


                End If

                'Obtnemos información de las Fases
                If .Tables("Baremacion_Fases").Rows.Count > 0 Then
                    m_bHayFases = True
                End If

                'Añadimos dos columnas para rellenarlas de las tablas Anteriores
                'y saber si está marcado el checkbox cobrar
                .Tables("Baremacion_Documentos_Presupuestos_Anteriores").Columns.Add(" ", Type.GetType("System.Int16"))
                .Tables("Baremacion_Fases_Anteriores").Columns.Add(" ", Type.GetType("System.Int16"))


                'Si hay baremación, comprobamos que la suma de todos los McPositivos de Presupuestos y Fases coincidan con
                'el McPositivo del documento

                'Para cambiar el valor de este dato se llama a la función utils.Round() en la que se pasa como argumento de precisión
                'el número 2, esto significa que solo se mostrarán dos decimales, es decir, los centimos
                'si hay diferencia de céntimos observaremos que el cálculo siempre está bien, pero nos pondrá un mensaje de cambio de mc
                'y no guardaremos automáticamente hasta que lo hagamos desde el principio el usuario


                If m_bHayDocumentos And m_bHayBaremacion Then


                    ' Skipped for scaling type 1. Null totals count as 0. The sums and the
                    ' document values are compared after rounding to 2 decimals: 1000.004 against
                    ' 1000.001 is no change, while 1000.01 against 1000.00 sets m_bHayCambioMc.
                    ' Both total tables must hold at least one row.
                    If m_iTipoBaremacion <> 1 Then
                        If Not (ServiceComponents.Utilities.Round((IsNull(.Tables("BAREMACION_MCPOSITIVO").Rows(0).Item(0), "0")), 2) = _
                            ServiceComponents.Utilities.Round((IsNull(.Tables("Baremacion_Documentos").Rows(0)("Mc_Positivo"), "0")), 2)) _
                            Or Not (ServiceComponents.Utilities.Round((IsNull(.Tables("BAREMACION_MCNEGATIVO").Rows(0).Item(0), "0")), 2) = _
                            ServiceComponents.Utilities.Round((IsNull(.Tables("Baremacion_Documentos").Rows(0)("Mc_Negativo"), "0")), 2)) Then
                            m_bHayCambioMc = True
                        End If
                    End If
                End If

                'Obtenemos información del Documento valor de cobrar
                If .Tables("Baremacion_Conceptos_Cobrados").Rows(0).Item(0) Then
                    m_bDocumentoCobrado = True
                End If

                'Comprobamos si hay información sobre Datos Técnicos de edificación
                If .Tables(DOCUMENTOS_DATOS_TECNICOS).Rows.Count > 0 Then
                    m_bHayDocumentoDatosTecnicos = True
                Else
                    m_bHayDocumentoDatosTecnicos = False
                End If

                'Obtenemos información sobre la necesidad de la especificación del número de viviendas afectadas
                m_bObligatorioEspecificarViviendas = bCompruebaEsObligatorioNumViviendasSegunTipologia(.Tables("Expediente_Tipologia").Rows(0).Item(0))

                'Obtenemos información sobre si el documento está tramitado
                If m_dSetDatosTecnicos.Tables("Documento_Tramitado").Rows.Count > 0 Then
                    ' Any non-zero value marks the document as processed. An empty table leaves
                    ' the flag False.
                    If m_dSetDatosTecnicos.Tables("Documento_Tramitado").Rows(0).Item(0) = 0 Then
                        m_bDocumentoTramitado = False
                    Else
                        m_bDocumentoTramitado = True
                    End If
                End If

                If .Tables("Expediente_VPO").Rows.Count > 0 Then
                    ' Only a Valor equal to "1" marks the file as VPO. A missing row or any other
                    ' value leaves it False.
                    If .Tables("Expediente_VPO").Rows(0)("Valor") = "1" Then
                        m_bExpedienteVPO = True
                    End If
                End If

                ' The title used here may be -1, or a value left over from an earlier load when
                ' there were no document rows.
                m_bObligatorioEspecificarPEM = bCompruebaEsObligatorioPEMSegunTitulo(m_iIdTituloDocumento)
                m_bDocumentoPedirViviendasAfectadas = bCompruebaEsDocumentoModificadoSegunTitulo(m_iIdTituloDocumento)

                'Obtenemos información sobre la necesidad de visar y facturar el honorario inicial
                If m_dSetDatosTecnicos.Tables("Documento_Visado").Rows.Count > 0 Then
                    If m_dSetDatosTecnicos.Tables("Documento_Visado").Rows(0).Item(0) = 0 Then
                        m_bDocumentoVisado = False
                    Else
                        m_bDocumentoVisado = True
                    End If
                End If


                If m_dSetDatosTecnicos.Tables("Documento_DatosEconomicos_Introducidos").Rows.Count > 0 Then
                    If m_dSetDatosTecnicos.Tables("Documento_DatosEconomicos_Introducidos").Rows(0).Item(0) = 0 Then
                        m_bDocumentoDatosEconomicos = False
                    Else
                        m_bDocumentoDatosEconomicos = True
                    End If
                End If

            End With

        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDatosTecnicos = Nothing
        End Try

    End Sub

    'Habilitamos o deshabilitamos los menus de datos economicos y visado
    Private Sub ComprobarMenuDatosEconomicosVisado()
        Try

            ' When TORNERA is set, neither menu picture is changed.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                If m_bDocumentoDatosEconomicos Then
                    m_oFrm.m_oWCMDatosEconomicos.PictureVisible = True
                    m_oFrm.m_oWCMDatosEconomicos.Refresh()
                Else
                    m_oFrm.m_oWCMDatosEconomicos.PictureVisible = False
                    m_oFrm.m_oWCMDatosEconomicos.Refresh()
                End If

                If m_bDocumentoVisado Then
                    m_oFrm.m_oWCMVisar.PictureVisible = True
                    m_oFrm.m_oWCMVisar.Refresh()
                Else
                    m_oFrm.m_oWCMVisar.PictureVisible = False
                    m_oFrm.m_oWCMVisar.Refresh()
                End If

            End If

        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    Private Sub ComprobarSuperficiesImportadas()
        Try

            'Controlamos si hay superficies sin uso ct uso Cu
            If m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Select("Id_coeficiente_Uso_ct=0 or Id_coeficiente_Uso_cu=0").GetLength(0) > 0 Then
                m_bHaySuperficiesSinUsoCtCu = True
            Else
                m_bHaySuperficiesSinUsoCtCu = False
            End If

            'Establecemos la fila activa para visualizar el grid y control el item edit
            If m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows.Count > 0 Then
                ' With an empty table the previous active row is kept.
                m_iFilaActiva = 1
            End If

        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    'Nueva función que elimita cualquier control de plantas sobre cualquier control de las tablas Superficies de la BBDD
    Private Sub CompruebaCambiosEnTablaOriginal()
        ' The temp table is a copy of the original, so row i of one matches row i of the other
        ' only by position. This method relies on that order, and added rows are appended only
        ' after this loop. Whatever is in the temp table is moved into the original table here,
        ' and SaveTable later writes only the original.
        Try
            'Proceso para comprobar si el controlador de la temporal de Superficies ha introducido algúnchange o algún insert 
            'a la tabla origen antes de salir del grid
            Dim i As Integer, rSuperficiesTemp As DataTable = m_dSetSuperficies.Tables(TABLA_SUPERFICIES_TEMP), intNumCols As Integer
            For i = 0 To rSuperficiesTemp.Rows.Count - 1
                'Proceso para comprobar si el contralor de la temporal de Superficies ha introducido algún update a la tabla origen 
                'antes de salir del grid
                If rSuperficiesTemp.Rows(i).RowState = DataRowState.Modified Then
                    ' Any difference in the seven compared fields copies all seven back. So does a
                    ' deletion date that is set in the temp row but not in the original. Other
                    ' Modified rows are left alone.
                    If rSuperficiesTemp.Rows(i).Item(CAMPO_NUMERO_PLANTAS) <> m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item(CAMPO_NUMERO_PLANTAS) OrElse _
                    rSuperficiesTemp.Rows(i).Item(CAMPO_PLANTA) <> m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item(CAMPO_PLANTA) OrElse _
                    rSuperficiesTemp.Rows(i).Item("Id_Tipo_Planta") <> m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item("Id_Tipo_Planta") OrElse _
                    rSuperficiesTemp.Rows(i).Item("Id_Tipo_Superficie") <> m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item("Id_Tipo_Superficie") OrElse _
                    rSuperficiesTemp.Rows(i).Item(CAMPO_ID_COEFICIENTE_CT) <> m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item(CAMPO_ID_COEFICIENTE_CT) OrElse _
                    rSuperficiesTemp.Rows(i).Item(CAMPO_CT) <> m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item(CAMPO_CT) OrElse _
                    rSuperficiesTemp.Rows(i).Item("Superficie") <> m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item("Superficie") OrElse _
                    (rSuperficiesTemp.Rows(i).Item(CAMPO_FECHA_ELIMINACION) IsNot DBNull.Value And m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item(CAMPO_FECHA_ELIMINACION) Is DBNull.Value) Then
                        ' The deletion date is copied only when the temp row has one. A deletion
                        ' date already in the original row is never cleared here.
                        m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item(CAMPO_NUMERO_PLANTAS) = rSuperficiesTemp.Rows(i).Item(CAMPO_NUMERO_PLANTAS)
                        m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item(CAMPO_PLANTA) = rSuperficiesTemp.Rows(i).Item(CAMPO_PLANTA)
                        m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item("Id_Tipo_Planta") = rSuperficiesTemp.Rows(i).Item("Id_Tipo_Planta")
                        m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item("Id_Tipo_Superficie") = rSuperficiesTemp.Rows(i).Item("Id_Tipo_Superficie")
                        m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item(CAMPO_ID_COEFICIENTE_CT) = rSuperficiesTemp.Rows(i).Item(CAMPO_ID_COEFICIENTE_CT)
                        m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item(CAMPO_CT) = rSuperficiesTemp.Rows(i).Item(CAMPO_CT)
                        m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item("Superficie") = rSuperficiesTemp.Rows(i).Item("Superficie")
                        'Comentario , En los guardados se elimina físicamente si existe ya document , si no existe document físicamente
                        'No preguntar porque hay que guardar datos y eliminar de manera lógica
                        If Not rSuperficiesTemp.Rows(i).Item(CAMPO_FECHA_ELIMINACION) Is DBNull.Value Then _
                            m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(i).Item(CAMPO_FECHA_ELIMINACION) = rSuperficiesTemp.Rows(i).Item(CAMPO_FECHA_ELIMINACION)
                    End If
                ElseIf rSuperficiesTemp.Rows(i).RowState = DataRowState.Added Then
                    'si las superficies tienen uso ct, cu,sup,coef ,no hacemos nada
                    'si falta algún dato y hay nulos en las columnas superficie, se controla en los cambios de columnas del grid
                    'el guardado de las columnas a nulo con inserts de nuevas filas, esto no interesa por ejemplo una nueva fila lleva 0
                    'y se eliminan esos registros cuando coinciden hay que insertarlos y cuando no se ejecuta el eliminar

                End If
            Next

            ' GetChanges returns Nothing when the temp table has no Added rows, so this block runs
            ' only for rows created in the grid. Because AcceptChanges on the temp table follows,
            ' the next call does not see the same added rows or modifications again. Without that
            ' they would be copied twice.
            If Not rSuperficiesTemp.GetChanges(DataRowState.Added) Is Nothing Then

                'copiar las filas añadidas temporades de la datatable temporal  y pasarlas a la doriginal

                Dim rFilas As DataTable = rSuperficiesTemp.GetChanges(DataRowState.Added).Copy
                intNumCols = rFilas.Columns.Count
                'eliminamos todas las columnas de las filas añadidas a la tabla origen, excepto los nombres originales
                For i = intNumCols - 1 To m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Columns.Count Step -1
                    rFilas.Columns.Remove(rFilas.Columns(i).ColumnName)
                Next
                ' BeginLoadData suspends notifications, index upkeep and constraint checks while
                ' the rows are loaded. EndLoadData checks them again and can throw if a loaded row
                ' breaks a constraint.
                m_dSetSuperficies.Tables(TABLA_SUPERFICIES).BeginLoadData()
                For i = 0 To rFilas.Rows.Count - 1
                    ' With AcceptChanges False, a new row stays Added, so SaveTable inserts it. A
                    ' row whose primary key matches an existing row updates that row instead.
                    m_dSetSuperficies.Tables(TABLA_SUPERFICIES).LoadDataRow(rFilas.Rows(i).ItemArray, False)
                Next
                m_dSetSuperficies.Tables(TABLA_SUPERFICIES).EndLoadData()

            End If


            'Aceptamos cambios en la tabla temporal
            rSuperficiesTemp.AcceptChanges()
            rSuperficiesTemp = Nothing

        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Guardar Superficies
    Private Sub GuardarSuperficies()
        Dim alErrores As ArrayList
        Try


            'Si hay cambios en el grid por plantas, los volvemos a cargar en el Dataset de Superficies SOLO si está habilitado
            'el botón guardar de la pantalla ya que el grid está habilitado siempre incluso en modo consulta
            If m_bVistaPlantasActiva Then
                ' Runs only while the per-floor view is active. The sync into the original table
                ' must come after it, so that whatever this call leaves in the temp table is
                ' copied before the save.
                m_oSuperficiesTransformacion.PreparaVistaPlantasParaGuardar()
                'Nueva función 
                CompruebaCambiosEnTablaOriginal()
            End If

            'Si hay cambios en la tabla , la guardamos, sino la hay no hacemos nada
            'Si no hay llamada a bCompruebaCambiosEntabla que es una función muy lenta con tablas de pocos registros dá positivo
            'aun así nos sirve para procesos adicionales
            If bCompruebaCambiosEnTabla(m_dSetSuperficies.Tables(TABLA_SUPERFICIES)) Then
                'Las modificaciones en el grid generan una inserción modificación en la tabla temporal j , en algunas ocasiones esa
                'modificacion puede tener la fecha a eliminación y habría que borrar físicamente ó insertar en el servidor y luego borrar
                'un proceso para conseguir cuando borramos y a la vez qué borramos lo completo , cuando borramos físicamente y cuando no.

                Dim bGuardar As Boolean = True

                ' When a confirmed scaling exists, the user must agree first. Any answer other
                ' than Yes skips the whole save and nothing is written.
                If m_bHayBaremacion Then
                    If m_bBaremacionConfirmada Then
                        If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageGuardarSuperficiesExisteBaremacionConfirmada"), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                            bGuardar = False
                        End If

                    End If
                End If

                If bGuardar Then
                    alErrores = New ArrayList
                    ' SaveTable writes whatever table dTable points to, so it is pointed again at
                    ' the current surfaces table. The connected user goes in as the audit value.
                    oTablesManagerData.dTable = m_dSetSuperficies.Tables(TABLA_SUPERFICIES)
                    oTablesManagerData.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
                    alErrores = oTablesManagerData.SaveTable("DBCentral")

                    ' A Nothing result is handled like a failed save: an error message is shown,
                    ' and the grid is not reconfigured and no recalculation is offered.
                    If alErrores IsNot Nothing AndAlso alErrores.Count = 0 Then
                        'Configuramos el grid por plantas y sumas totales afectadas
                        If m_bVistaPlantasActiva Then
                            ' Grid setup, totals and the import check run only after a successful
                            ' save. The recalculation and the default scaling below pass
                            ' m_dSumaMcPos and m_dSumaMcNeg, so the totals must be summed first.
                            ConfiguracionGridSuperficiesPlanta()
                        Else
                            ConfiguracionGridSuperficies()
                        End If
                        'con el grid configurado sumamos todas las superficies para conocer el tipo de obra que tiene el documento
                        SumaMuestraSuperficiesTotales()

                        'Comprobamos si el contenido es suficiente o no
                        ComprobarSuperficiesImportadas()


                        'Con los datos a salvo preguntamos si se quiere recalcular la baremación,
                        'y tratándose de una baremación guardada
                        If m_bHayBaremacion Then
                            ' A confirmed scaling only gets a message. An unconfirmed one on a
                            ' paid document gets nothing. Otherwise a recalculation is offered
                            ' only when the scaling type is not 1, and type 1 gets its own
                            ' message. With no scaling at all, a default one is tried below only
                            ' if either sum is non-zero.
                            If m_bBaremacionConfirmada Then
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageGuardarSuperficiesExisteBaremacion"))

                            Else
                                If Not m_bDocumentoCobrado Then
                                    If m_iTipoBaremacion <> 1 Then
                                        If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageGuardarSuperficiesModificarBaremacion"), _
                                                                   MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                                            'Copiamos la función RecalcularBaremacion(Inicial) ya que recalcularBaremacion(todos los valores a 0)
                                            ReCalcularDatosTecnicosEdificacion(m_oFrm.comboModulos.SelectedValue, _
                                                                m_oFrm.textboxCa.DecimalNumber, _
                                                                 m_oFrm.textboxCaAnual.DecimalNumber, _
                                                                                                         m_dSumaMcPos, _
                                                                                                         m_dSumaMcNeg, _
                                                                                                         m_oFrm.textboxMcAnterior.DecimalNumber)
                                            ' Order matters: the recalculated values fill the
                                            ' controls before edit mode is switched on, and the
                                            ' save check runs last on the new state.
                                            RellenarBaremacionControlesCalculados()
                                            'Activamos el modo de edición y estados de botones y mnúes después de una baremación inicial
                                            ModoEdicionBaremacion()
                                            'Llamada a la función para saber si el documento se puede baremar o no
                                            ComprobarSiPodemosGuardarBaremacionInicial()
                                        End If
                                    Else
                                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageGuardarSuperficiesExisteBaremacionDireccion"))
                                    End If
                                End If
                            End If
                        End If

                        'Comprobamos si hay baremación y si no hay Baremación en Documento datos técnicos y no existe
                        'la baremación por defecto y existe sup sobre rasante o bajo rasante, procedemos a realizar la baremación 
                        'con baremo al ocho

                        If Not m_bHayBaremacion And (m_dSumaMcPos <> 0 Or m_dSumaMcNeg <> 0) Then
                            'Baremar, y mostrar datos de baremación
                            If BaremacionDefault(m_dSumaMcPos, m_dSumaMcNeg) Then
                                'Asignamos los datos de las sumas a los McObtenidos de baremación inicial  para su visualización en los controles
                                RellenarBaremacionControlesCalculados()
                                'Activamos el modo de edición y estados de botones y mnúes después de una baremación inicial
                                ModoEdicionBaremacion()
                                'Llamada a la función para saber si el documento se puede baremar o no
                                ComprobarSiPodemosGuardarBaremacionInicial()
                            End If

                        End If

                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_SAVE_CHANGES_ERROR_KEY))
                    End If
                End If

            End If

        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If alErrores IsNot Nothing Then
                alErrores = Nothing
            End If
        End Try
    End Sub

    Private Sub CambiarValorCt(ByVal iFilaGrid As Integer, ByVal sTextoCt As String)
        Try
            'Intercambiar entre los textos
            Dim aDrTipos As DataRow(), sValor As String
            ' Single quotes are doubled so that a name containing ' still works in the Select
            ' filter. The trimmed name must match exactly. The first match's Valor goes into
            ' column 8, and with no match the cell is left unchanged.
            aDrTipos = m_dSetTipos.Tables(TIPOS_CT).Select("Nombre ='" & sTextoCt.Trim.Replace("'", "''") & "'")
            If aDrTipos.GetLength(0) > 0 Then
                sValor = aDrTipos(0).Item("Valor")
                m_oFrm.GridSuperficies(iFilaGrid, 8).Text = sValor
            End If
        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try


    End Sub

    Private Sub CambiarValorCu(ByVal iFilaGrid As Integer, ByVal sTextoCu As String)
        Dim sValor As String

        Try
            'Intercambiar entre los textos
            Dim aDrTipos As DataRow()
            ' Same lookup as for Ct, using the Cu types and writing into column 10.
            aDrTipos = m_dSetTipos.Tables(TIPOS_CU).Select("Nombre ='" & sTextoCu.Trim.Replace("'", "''") & "'")
            If aDrTipos.GetLength(0) > 0 Then
                sValor = aDrTipos(0).Item("Valor")
                m_oFrm.GridSuperficies(iFilaGrid, 10).Text = sValor
            End If

        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Private Sub RellenarVectorValoresCuColumnasVistaTransformada()
        Try
            If Not m_oSuperficiesTransformacion Is Nothing Then
                ' Columns from index 7 on are the Cu columns. With 10 columns, the last index is 9
                ' and the vector gets 3 slots, for columns 7, 8 and 9. When there is no
                ' transformation, the previous vector is kept.
                Dim i As Integer, intNumeroColumnas As Integer = m_oFrm.GridSuperficiesPlanta.Binder.InternalColumns.Count - 1
                ReDim m_dVectorCu(intNumeroColumnas - 7)
                For i = 7 To intNumeroColumnas
                    m_dVectorCu(i - 7) = m_oSuperficiesTransformacion.dDameValorCuFromColumnaCU(m_oFrm.GridSuperficiesPlanta.Binder.DataSource.Columns(i).ColumnName.ToString)
                Next
            End If
        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub CreadTableSuperficiesTempEnDset()
        Try
            Dim rSuperfiesTemp As New DataTable
            ' Copy takes the schema, the data and the row states. AcceptChanges then marks every
            ' row Unchanged, so the later sync sees only edits made in the grid after this point.
            rSuperfiesTemp = m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Copy
            rSuperfiesTemp.TableName = TABLA_SUPERFICIES_TEMP
            'eliminamos el dset temp si existe
            If m_dSetSuperficies.Tables(TABLA_SUPERFICIES_TEMP) IsNot Nothing Then
                m_dSetSuperficies.Tables.Remove(TABLA_SUPERFICIES_TEMP)
            End If
            m_dSetSuperficies.Tables.Add(rSuperfiesTemp)
            m_dSetSuperficies.Tables(TABLA_SUPERFICIES_TEMP).AcceptChanges()

        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Function CalculoViviendasAfectadasEnModificado() As Integer
        Dim i As Integer, iViviendasAnteriores As Double, iNumViviendasAfectadas As Integer
        Try
            'Viviendas afectadas
            For i = 0 To m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Rows.Count - 1
                If Not m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Rows(i)(NUMERO_VIVIENDAS) Is DBNull.Value Then
                    If m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Rows(i)(NUMERO_VIVIENDAS) > 0 Then
                        iViviendasAnteriores = m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Rows(i)(NUMERO_VIVIENDAS)
                    End If
                End If
            Next
            ' An empty textbox gives 0. Otherwise the previous count is subtracted from the typed
            ' count: 15 typed and 12 previous gives 3, while 8 typed gives -4. Text that is not a
            ' number makes CShort throw, which ends as a LogSavedException.
            If m_oFrm.textboxNumeroViviendas.Text.Trim <> "" Then
                iNumViviendasAfectadas = CShort(m_oFrm.textboxNumeroViviendas.Text) - iViviendasAnteriores
            End If
            Return iNumViviendasAfectadas

        Catch ex1 As Generic.Log.LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#End Region

End Class
