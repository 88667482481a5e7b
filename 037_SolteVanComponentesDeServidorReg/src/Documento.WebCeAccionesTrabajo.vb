' Builds the work-item (trabajo) data that the WebCE client receives for an expediente. Rows are
' queried once per colegiado of the owning entity into a Trabajos table and enriched with incident
' counts, last-delivery ids, convention and file flags. The table then goes through a chain of
' steps that derive an internal state, per-row permission flags, titles and renamed modification
' columns. AnexarInformacionEstadosAccionesPosibles fills Id_Estado_Interno and then adds the
' SePuede_ flag columns, which WebCeMapearAccionesTrabajo turns into a separate Acciones table.
' Every step changes the same DataTable in place and adds columns, so each may run only once per
' table and in the callers' order.
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.WorkFlow
Imports Generic.ServiceComponents.Notices
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "WebCE"

    ''' <summary>
    ''' Adds one Byte flag column per possible action (1 allowed, 0 not) and fills it for every row
    ''' from Entrega_Cerrada, presentado, fecha_tramitacion, en_revision and Id_Estado_Interno. The
    ''' table must not already have these columns, because Columns.Add throws on a duplicate name.
    ''' It must already have Id_Estado_Interno, which AnexarInformacionEstadosAccionesPosibles adds.
    ''' </summary>
    Private Sub WebCeAnexarColumnasSePuedeAcciones(ByRef dTableTrabajos As DataTable, iIdioma As Byte)
        Dim drTrabajos As DataRow
        Dim tt As New TablasTipos
        Dim dsSetTemporal As New DataSet
        Try

            ' Columns.Add raises DuplicateNameException if this method has already run on the same
            ' table.
            dTableTrabajos.Columns.Add("SePuede_Editar", Type.GetType("System.Byte")) '1 Si
            dTableTrabajos.Columns.Add("SePuede_Eliminar", Type.GetType("System.Byte"))
            dTableTrabajos.Columns.Add("SePuede_Entregar", Type.GetType("System.Byte"))
            dTableTrabajos.Columns.Add("SePuede_SolicitarModificarEntrega", Type.GetType("System.Byte"))
            dTableTrabajos.Columns.Add("SePuede_SolicitarUrgencia", Type.GetType("System.Byte"))
            dTableTrabajos.Columns.Add("SePuede_Retirar", Type.GetType("System.Byte"))
            '---------Anota las acciones que se pueden hacer----------
            For Each drTrabajos In dTableTrabajos.Rows
                ' Editing is allowed only while the delivery is open. A row with Entrega_Cerrada =
                ' 1 gets 0, and any other value gets 1.
                drTrabajos("SePuede_Editar") = IIf(drTrabajos("Entrega_Cerrada") = 1, 0, 1)
                ' Every flag but Editar starts at 0, and the checks below can only raise it to 1,
                ' so a row that matches no rule offers no secondary action.
                drTrabajos("SePuede_Eliminar") = 0
                drTrabajos("SePuede_SolicitarModificarEntrega") = 0
                drTrabajos("SePuede_Entregar") = 0
                drTrabajos("SePuede_Retirar") = 0
                drTrabajos("SePuede_SolicitarUrgencia") = 0

                ' A row that was never presented (null or 0) may be deleted, whatever its other
                ' fields hold.
                If drTrabajos("presentado") Is DBNull.Value OrElse drTrabajos("presentado") = 0 Then
                    drTrabajos("SePuede_Eliminar") = 1
                End If

                ' A row with no processing date, a closed delivery and no review in progress can
                ' ask to modify the delivery. For example, fecha_tramitacion null, entrega_cerrada
                ' 1 and en_revision 0 sets this flag and also SePuede_SolicitarUrgencia below,
                ' while Entregar stays 0.
                If (drTrabajos("fecha_tramitacion") Is DBNull.Value OrElse drTrabajos("fecha_tramitacion").Equals(Nothing)) And _
                         drTrabajos("entrega_cerrada") = 1 And _
                         (drTrabajos("en_revision") Is DBNull.Value OrElse drTrabajos("en_revision") = 0) Then
                    drTrabajos("SePuede_SolicitarModificarEntrega") = 1
                End If

                ' Delivering is offered only while there is no processing date and the delivery is
                ' still open. It excludes the two closed-delivery requests above, since those need
                ' entrega_cerrada = 1.
                If (drTrabajos("fecha_tramitacion") Is DBNull.Value OrElse drTrabajos("fecha_tramitacion").Equals(Nothing)) And _
                         drTrabajos("entrega_cerrada") = 0 Then
                    drTrabajos("SePuede_Entregar") = 1
                End If

                ' Uses the same date test as the modify request but ignores en_revision, so a
                ' closed delivery that is under review can still ask for urgency.
                If (drTrabajos("fecha_tramitacion") Is DBNull.Value OrElse drTrabajos("fecha_tramitacion").Equals(Nothing)) And _
                       drTrabajos("entrega_cerrada") = 1 Then
                    drTrabajos("SePuede_SolicitarUrgencia") = 1
                End If

                ' Withdrawing needs a processing date and an internal state at or above
                ' PreparadoParaRetirar. A row whose Id_Estado_Interno stayed DBNull, because no
                ' matching state was found, never gets SePuede_Retirar = 1.
                If drTrabajos("fecha_tramitacion") IsNot DBNull.Value AndAlso Not drTrabajos("fecha_tramitacion").Equals(Nothing) Then
                    If drTrabajos("id_estado_interno") IsNot DBNull.Value AndAlso drTrabajos("id_estado_interno") >= Constantes.EstadosDocumento.PreparadoParaRetirar Then
                        drTrabajos("SePuede_Retirar") = 1
                    End If
                End If
            Next

            ' Marks the derived values as unchanged, so the flag columns do not appear as pending
            ' modifications in the returned table.
            dTableTrabajos.AcceptChanges()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Devolvemos un datatable con todas las acciones mapeadas a los diferentes trabajos con su id_accion.
    ''' El campo Acciones es una cadena con los códigos de acción separados por coma.
    ''' </summary>
    Private Function WebCeMapearAccionesTrabajo(ByRef dTableTrabajos As DataTable, iIdioma As Byte) As DataTable
        ' Turns the SePuede_ flags into action rows. It returns a new Acciones table with one row
        ' per offered action. It also adds two columns to the trabajo table: Acciones, holding
        ' that row's action codes separated by commas, and Url_Accion, set only for the payment
        ' action.
        Dim drDatarowTrabajo, drNewAcciones As DataRow
        Dim dtAcciones As New DataTable("Acciones")

        Try
            'Primero comprueba si el trabajo se puede editar, retirar o entregar
            WebCeAnexarColumnasSePuedeAcciones(dTableTrabajos, iIdioma)
            'Creamos la tabla de acciones que tendrá por columnas el id_expediente, id_trabajo, id_accion y Nombre. 
            dtAcciones.Columns.Add("Id_Expediente", Type.GetType("System.Int32"))
            ' Id_Trabajo and Id_Accion are Byte columns, so a trabajo id above 255 cannot be
            ' stored in Id_Trabajo and makes the row assignment fail.
            dtAcciones.Columns.Add("Id_Trabajo", Type.GetType("System.Byte"))
            dtAcciones.Columns.Add("Id_Accion", Type.GetType("System.Byte"))
            dtAcciones.Columns.Add("Nombre")
            'Añadimos al DataTable del trabajo una columna de acciones
            dTableTrabajos.Columns.Add("Acciones")
            ' Adding Acciones and Url_Accion likewise throws if this function is called twice on
            ' the same table.
            dTableTrabajos.Columns.Add("Url_Accion")

            ' Actions are appended in a fixed order: Editar or Ver, Presentar, Auto retener,
            ' Solicitar urgencia, Retirar, then Efectuar pago. The code string therefore lists
            ' them in that order.
            For Each drDatarowTrabajo In dTableTrabajos.Rows
                ' Starting from an empty string lets the separator test below skip the comma only
                ' for the first code.
                drDatarowTrabajo("acciones") = ""
                '------------Mapeo de la acción principal---------------
                '  -------Es Editar o es Ver?-----------
                If drDatarowTrabajo("SePuede_Editar") = 1 Then
                    '-------Mapea Editar-------
                    drNewAcciones = dtAcciones.NewRow
                    ' Each action row copies the expediente and trabajo ids so that the client can
                    ' join it back to its trabajo row.
                    drNewAcciones("Id_Expediente") = drDatarowTrabajo("id_Expediente")
                    drNewAcciones("Id_Trabajo") = drDatarowTrabajo("id_trabajo")
                    ' Exactly one of Editar (11) or Ver (0) is always added, so Acciones is never
                    ' empty after this block.
                    drNewAcciones("Id_Accion") = 11
                    drNewAcciones("Nombre") = "Editar trabajo"
                    dtAcciones.Rows.Add(drNewAcciones)
                    '---Concatenamos a cadena la key--
                    drDatarowTrabajo("acciones") &= IIf(drDatarowTrabajo("acciones") = "", "", ", ") & drNewAcciones("Id_Accion")
                Else
                    '-------Mapea Ver---------
                    drNewAcciones = dtAcciones.NewRow
                    drNewAcciones("Id_Expediente") = drDatarowTrabajo("id_Expediente")
                    drNewAcciones("Id_Trabajo") = drDatarowTrabajo("id_trabajo")
                    drNewAcciones("Id_Accion") = 0
                    drNewAcciones("Nombre") = "Ver trabajo"
                    dtAcciones.Rows.Add(drNewAcciones)
                    '---Concatenamos a cadena la key--
                    drDatarowTrabajo("acciones") &= IIf(drDatarowTrabajo("acciones") = "", "", ", ") & drNewAcciones("Id_Accion")
                End If
                '------------Mapeo de la acción secundaria 1---------------
                '  -------Puede Entregar?-----------
                If drDatarowTrabajo("SePuede_Entregar") = 1 Then
                    ' Presentar (10) follows SePuede_Entregar.
                    drNewAcciones = dtAcciones.NewRow
                    drNewAcciones("Id_Expediente") = drDatarowTrabajo("id_Expediente")
                    drNewAcciones("Id_Trabajo") = drDatarowTrabajo("id_trabajo")
                    drNewAcciones("Id_Accion") = 10
                    drNewAcciones("Nombre") = "Presentar"
                    dtAcciones.Rows.Add(drNewAcciones)
                    '---Concatenamos a cadena la key--
                    drDatarowTrabajo("acciones") &= IIf(drDatarowTrabajo("acciones") = "", "", ", ") & drNewAcciones("Id_Accion")
                End If
                '------------Mapeo de la acción secundaria 2---------------
                '  -------Puede Solicitar Modificar Entrega?-----------
                If drDatarowTrabajo("SePuede_SolicitarModificarEntrega") = 1 Then
                    ' Auto retener (12) follows SePuede_SolicitarModificarEntrega.
                    drNewAcciones = dtAcciones.NewRow
                    drNewAcciones("Id_Expediente") = drDatarowTrabajo("id_Expediente")
                    drNewAcciones("Id_Trabajo") = drDatarowTrabajo("id_trabajo")
                    drNewAcciones("Id_Accion") = 12
                    drNewAcciones("Nombre") = "Auto retener"
                    dtAcciones.Rows.Add(drNewAcciones)
                    '---Concatenamos a cadena la key--
                    drDatarowTrabajo("acciones") &= IIf(drDatarowTrabajo("acciones") = "", "", ", ") & drNewAcciones("Id_Accion")
                End If

                ' Solicitar urgencia (13) follows SePuede_SolicitarUrgencia, so a closed delivery
                ' without a processing date normally gets both 12 and 13.
                If drDatarowTrabajo("SePuede_SolicitarUrgencia") = 1 Then
                    drNewAcciones = dtAcciones.NewRow
                    drNewAcciones("Id_Expediente") = drDatarowTrabajo("id_Expediente")
                    drNewAcciones("Id_Trabajo") = drDatarowTrabajo("id_trabajo")
                    drNewAcciones("Id_Accion") = 13
                    drNewAcciones("Nombre") = "Solicitar urgencia"
                    dtAcciones.Rows.Add(drNewAcciones)
                    '---Concatenamos a cadena la key--
                    drDatarowTrabajo("acciones") &= IIf(drDatarowTrabajo("acciones") = "", "", ", ") & drNewAcciones("Id_Accion")
                End If
                '------------Mapeo de la acción secundaria 3---------------
                '  -------Puede Retirar?-----------
                If drDatarowTrabajo("SePuede_Retirar") = 1 Then
                    ' Retirar (18) follows SePuede_Retirar.
                    drNewAcciones = dtAcciones.NewRow
                    drNewAcciones("Id_Expediente") = drDatarowTrabajo("id_Expediente")
                    drNewAcciones("Id_Trabajo") = drDatarowTrabajo("id_trabajo")
                    drNewAcciones("Id_Accion") = 18
                    drNewAcciones("Nombre") = "Retirar"
                    dtAcciones.Rows.Add(drNewAcciones)
                    '---Concatenamos a cadena la key--
                    drDatarowTrabajo("acciones") &= IIf(drDatarowTrabajo("acciones") = "", "", ", ") & drNewAcciones("Id_Accion")
                End If
                '------------Mapeo de la Accion pago. Los pagos en la webce consistirán en un link pues se paga en plataforma de pago---
                If drDatarowTrabajo("id_estado") >= 3 And drDatarowTrabajo("id_estado") < 11 And drDatarowTrabajo("SePuede_Retirar") = 0 Then 'Los estados nuevo, presentado, en curso, en correcciones, entregado, anulado, copiado, Se puede pagar
                    ' Payment is the only action that also fills Url_Accion. Every other row
                    ' leaves that column null.
                    drNewAcciones = dtAcciones.NewRow
                    drNewAcciones("Id_Expediente") = drDatarowTrabajo("id_Expediente")
                    drNewAcciones("Id_Trabajo") = drDatarowTrabajo("id_trabajo")
                    drNewAcciones("Id_Accion") = 17
                    drNewAcciones("Nombre") = "Efectuar pago"
                    dtAcciones.Rows.Add(drNewAcciones)
                    '---Concatenamos a cadena la key--
                    drDatarowTrabajo("acciones") &= IIf(drDatarowTrabajo("acciones") = "", "", ", ") & drNewAcciones("Id_Accion")
                    '---Se añade la accion url para el link---
                    drDatarowTrabajo("url_Accion") = "http:\\www.pasarela-pagos.example"
                End If

            Next

            ' Accepts the new Acciones and Url_Accion values, so the caller receives the table
            ' with no pending changes.
            dTableTrabajos.AcceptChanges()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try

        ' Only reached when no exception was thrown. On failure the caller gets LogSavedException
        ' instead of a partial table.
        Return dtAcciones
    End Function
    ''' <summary>
    ''' Devuelve un DATASET a la capa cliente con toda la informacion del trabajo.
    ''' </summary>
    Friend Sub WebCeDatosTrabajo(iIdExpediente As Integer, iIdTrabajo As Integer, _
                          iIdioma As Byte, iIdEntidadPropietario As Integer, ByRef dSetResult As DataSet, _
                          Optional ByVal bNoIncluirDatosAgentes As Boolean = False, _
                          Optional ByVal bModoVistaBasicadeTrabajo As Boolean = False, _
                          Optional ByVal bModoAdmin As Boolean = False)

        ' Fills dSetResult with Trabajos, Estados_Trabajos and Incidencias for the expediente,
        ' then enriches and reshapes Trabajos through the helper chain. Agents are appended unless
        ' bNoIncluirDatosAgentes is set or iIdTrabajo is -1.
        Dim oDocumento As New EstructuraDocumental
        Dim dbCmd, dbCmdSelEstados As IDbCommand
        Dim dRowColegiados As DataRow
        Dim drTrabajos() As DataRow
        Dim oExpediente As New Expediente
        Dim tt As New TablasTipos
        Dim sNombreColegiado As String = ""
        Dim sNIFColegiado As String = ""
        Dim oArquitecto As New Arquitecto
        Dim bEsConvenio As Boolean
        Dim oDatosTecnicos As New DatosTecnicos
        Dim dsetTemporal As New DataSet
        Dim dvDataViewAux As DataView

        Try

            'Recorremos todos los colegiados asociados
            For Each dRowColegiados In oArquitecto.GetIdColegiadosFromIdEntidad(iIdEntidadPropietario).Tables("colegiado").Rows
                '---Montamos la sentenecia SQL y la lanzamos---
                dbCmd = Consultas.dbCmdSelectDocumentosEstructuraDocumentalWEbCe(iIdExpediente, iIdTrabajo, dRowColegiados("id_colegiado"))
                ' Each colegiado's query loads into the same Trabajos table of dSetResult, so rows
                ' from several colegiados end up together in one table.
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResult, "Trabajos")
            Next

            ' If no colegiado rows came back and dSetResult had no Trabajos table, this lookup
            ' returns Nothing. The resulting error is logged and rethrown as LogSavedException.
            dvDataViewAux = dSetResult.Tables("Trabajos").DefaultView
            ' Sorting through the view and replacing the table with ToTable orders the merged rows
            ' by id_trabajo. ToTable keeps the source table's name, so the table is still found as
            ' Trabajos.
            dvDataViewAux.Sort = "id_trabajo"
            dSetResult.Tables.Remove("Trabajos")

            dSetResult.Tables.Add(dvDataViewAux.ToTable)

            dbCmdSelEstados = Consultas.dbCmdSelectEstadosDocumentosEstructuraDocumentalWebCe(iIdExpediente, iIdTrabajo)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelEstados, dSetResult, "Estados_Trabajos")
            ' The open-incident counts are loaded once for the whole expediente and matched per
            ' row below, instead of being queried once per trabajo.
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectNumIncidenciasAbiertasDocumento(iIdExpediente),
                                          dSetResult, "Incidencias")

            'Para que calcule los Acuses habriendo recuperado la utlima entre id_version=Maxima o  sea nueva versión
            'Enviamos todos los trabajos para amortizar la comprobacion y no consultar una vez por trabajo.
            dSetResult.Tables("Trabajos").Columns.Add("Incidencias", Type.GetType("System.Byte"))
            ' The four enrichment columns are added before the loop that fills them. Incidencias
            ' defaults to 0, while the other three stay DBNull where the loop does not set them.
            dSetResult.Tables("Trabajos").Columns.Add("Id_Estructura_Ultima_Entrega", Type.GetType("System.Int32"))
            dSetResult.Tables("Trabajos").Columns.Add("Convenio_Administracion", Type.GetType("System.Byte"))
            dSetResult.Tables("Trabajos").Columns.Add("Tiene_Archivos", Type.GetType("System.Byte"))
            ' The convention check depends only on the expediente, so it runs once and its result
            ' is copied to every row.
            bEsConvenio = bCompruebaDocumentoConvenioAdministracion(iIdExpediente)
            For Each dRowColegiados In dSetResult.Tables("Trabajos").Rows
                dRowColegiados("Incidencias") = 0
                ' Takes the first Incidencias row whose id_documento equals this trabajo's id.
                ' Without a match the count stays 0.
                drTrabajos = dSetResult.Tables("Incidencias").Select("id_documento=" & dRowColegiados("id_trabajo"))
                If drTrabajos.Length > 0 Then dRowColegiados("Incidencias") = drTrabajos(0)("NumIncidenciasAbiertas")

                ' A failing last-delivery lookup is swallowed for that row only.
                ' Id_Estructura_Ultima_Entrega stays DBNull and the remaining rows are still
                ' processed.
                Try
                    dRowColegiados("Id_Estructura_Ultima_Entrega") = oDocumento.BuscarIdUltimaEntrega(Nothing,
                                                                                                    iIdExpediente, dRowColegiados("id_trabajo"))
                Catch ex As Exception

                End Try
                ' Stored as 1 or 0 because the column is Byte.
                dRowColegiados("Convenio_Administracion") = IIf(bEsConvenio = True, 1, 0)
                ' Files are checked only for the requested trabajo. Every other row keeps
                ' Tiene_Archivos as DBNull.
                If dRowColegiados("id_trabajo") = iIdTrabajo Then dRowColegiados("Tiene_Archivos") = oDocumento.WebCeCompruebaSiHayArchivos(iIdExpediente, iIdTrabajo)
            Next

            ' Adds Id_Estado_Interno from Estados_Trabajos and then the SePuede_ flag columns, so
            ' later steps see the action flags for every row.
            AnexarInformacionEstadosAccionesPosibles(dSetResult.Tables("Trabajos"), dSetResult.Tables("Estados_Trabajos"), iIdioma)

            CompruebaTrabajoSePuedeEditarCampos(iIdExpediente, iIdTrabajo, dSetResult.Tables("Trabajos"))

            WebCeFormateaTituloDocumentoSegunTipoTramite(dSetResult.Tables("Trabajos"))
            ' The lowercase name still finds Trabajos because DataTableCollection lookups ignore
            ' case when no two tables differ only by case.
            ConstruyeCampoTituloConPrefijosTiposModificaciones(dSetResult.Tables("trabajos"))
            ' Renames the modification columns. After this, nuevo_documento, modificaciones,
            ' sustancial and requerido_Administracion no longer exist under those names, so this
            ' step cannot be repeated on the same table.
            FormatearColumnasTrabajoTiposModificaciones(dSetResult.Tables("Trabajos"))

            AnexarDescripcionesTipoTrabajo(dSetResult.Tables("Trabajos"), iIdioma, bModoVistaBasicadeTrabajo)

            EliminarTablasYColumnasdSetTrabajos(dSetResult, bModoVistaBasicadeTrabajo, bModoAdmin)

            CompruebaTrabajoEditarDatosTecnicosPrecioRequerido(iIdExpediente, dSetResult.Tables("Trabajos"))

            ' An iIdTrabajo of -1 skips agent loading even when agents were requested.
            If bNoIncluirDatosAgentes = False AndAlso iIdTrabajo <> -1 Then

                WebCeDameAgentesDocumento(Nothing, dSetResult, iIdExpediente, iIdTrabajo, iIdioma)

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' These assignments only drop the local references. dSetResult keeps everything loaded
            ' above.
            oExpediente = Nothing
            oDocumento = Nothing
            tt = Nothing
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Devuelve un DATASET a la capa cliente con toda la informacion básica del trabajo para el visualizador de acuses.
    ''' Esta función nace para poder editar Datos técnicos desde una vista, más rápido,
    ''' desde el DSet de trabajos solo incluye columnas para visualizador de acuses
    ''' </summary>
    Friend Sub WebCeDatosTrabajoParaDatosTecnicos(iIdExpediente As Integer, iIdTrabajo As Integer, _
                         iIdioma As Byte, iIdEntidadPropietario As Integer, ByRef dSetResult As DataSet)

        ' A lighter version of WebCeDatosTrabajo. It loads trabajos and states without sorting or
        ' incident counts, always uses the basic view with admin mode off, and skips titles and
        ' agents.
        Dim oDocumento As New EstructuraDocumental
        Dim dbCmd, dbCmdSelEstados As IDbCommand
        Dim dRowColegiados As DataRow
        Dim oExpediente As New Expediente
        Dim tt As New TablasTipos
        Dim sNombreColegiado As String = ""
        Dim sNIFColegiado As String = ""
        Dim oArquitecto As New Arquitecto
        Dim oDatosTecnicos As New DatosTecnicos
        Dim dsetTemporal As New DataSet

        Try

            'Recorremos todos los colegiados asociados
            For Each dRowColegiados In oArquitecto.GetIdColegiadosFromIdEntidad(iIdEntidadPropietario).Tables("colegiado").Rows
                '---Montamos la sentenecia SQL y la lanzamos---
                dbCmd = Consultas.dbCmdSelectDocumentosEstructuraDocumentalWEbCe(iIdExpediente, iIdTrabajo, dRowColegiados("id_colegiado"))
                ' As in WebCeDatosTrabajo, each colegiado's rows accumulate in the same Trabajos
                ' table.
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResult, "Trabajos")
            Next

            dbCmdSelEstados = Consultas.dbCmdSelectEstadosDocumentosEstructuraDocumentalWebCe(iIdExpediente, iIdTrabajo)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelEstados, dSetResult, "Estados_Trabajos")

            'Para que calcule los Acuses habriendo recuperado la utlima entre id_version=Maxima o  sea nueva versión
            'Enviamos todos los trabajos para amortizar la comprobacion y no consultar una vez por trabajo.
            dSetResult.Tables("Trabajos").Columns.Add("Incidencias", Type.GetType("System.Byte"))
            ' These columns are added so the table has the same shape as in WebCeDatosTrabajo.
            ' Here they are never filled and remain DBNull.
            dSetResult.Tables("Trabajos").Columns.Add("Id_Estructura_Ultima_Entrega", Type.GetType("System.Int32"))
            dSetResult.Tables("Trabajos").Columns.Add("Convenio_Administracion", Type.GetType("System.Byte"))
            dSetResult.Tables("Trabajos").Columns.Add("Tiene_Archivos", Type.GetType("System.Byte"))

            ' Must run before the column renaming and pruning below, because it adds
            ' Id_Estado_Interno and the SePuede_ flags to the table.
            AnexarInformacionEstadosAccionesPosibles(dSetResult.Tables("Trabajos"), dSetResult.Tables("Estados_Trabajos"), iIdioma)

            FormatearColumnasTrabajoTiposModificaciones(dSetResult.Tables("Trabajos"))

            ' The fixed arguments select the basic view of the work and turn admin mode off.
            EliminarTablasYColumnasdSetTrabajos(dSetResult, True, False)

            CompruebaTrabajoEditarDatosTecnicosPrecioRequerido(iIdExpediente, dSetResult.Tables("Trabajos"))


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpediente = Nothing
            oDocumento = Nothing
            tt = Nothing
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Computes Id_Estado_Interno for each trabajo as the highest id_estado_documento, among a
    ''' fixed set of document states, found in Estados_Trabajos for that trabajo. It then maps
    ''' states and derives the SePuede_ action flags. Because it adds columns, it can run only once
    ''' per table.
    ''' </summary>
    Private Sub AnexarInformacionEstadosAccionesPosibles(ByRef dTableTrabajos As DataTable, dTableEstados As DataTable, iIdioma As Byte)
        Dim drDatarowTrabajo As DataRow
        Dim sWhere As String
        Dim drEstadosSSDD_Aux() As DataRow
        Dim tt As New TablasTipos
        Try
            'Creamos la columna id_estado_interno para guardar lo que haya traido la BBDD de la maxima versión del documento
            dTableTrabajos.Columns.Add("Id_Estado_Interno", Type.GetType("System.Byte"))
            ' Filter fragment appended to each row's id_trabajo condition. Only states from this
            ' list can become Id_Estado_Interno.
            sWhere = " And ( id_Estado_documento=" & Constantes.EstadosDocumento.Retirado & _
                     " Or  id_Estado_documento=" & Constantes.EstadosDocumento.enCorreccion & _
                     " Or  id_Estado_documento=" & Constantes.EstadosDocumento.Pagado & _
                     " Or  id_Estado_documento=" & Constantes.EstadosDocumento.Entregado & _
                     " Or  id_Estado_documento=" & Constantes.EstadosDocumento.enDigitalSinOriginalPap & _
                     " Or  id_Estado_documento=" & Constantes.EstadosDocumento.Notificado & _
                     " Or  id_Estado_documento=" & Constantes.EstadosDocumento.DigitalCompletado & " ) "
            '---Rellena el campo id_estado_interno con el estado del doc en la ultima version 
            For Each drDatarowTrabajo In dTableTrabajos.Rows

                ' Sorting descending by id_estado_documento puts the largest matching state first.
                ' If a trabajo has rows in two listed states, the one with the larger numeric code
                ' wins.
                drEstadosSSDD_Aux = dTableEstados.Select("id_trabajo= " & drDatarowTrabajo("id_trabajo") & sWhere, "id_Estado_documento desc")
                ' Trabajos with no listed state keep Id_Estado_Interno as DBNull, which later
                ' keeps SePuede_Retirar at 0.
                If drEstadosSSDD_Aux.Length > 0 Then drDatarowTrabajo("id_estado_interno") = drEstadosSSDD_Aux(0)("id_estado_documento")

            Next

            ' Runs between filling Id_Estado_Interno and computing the flags.
            WebCeMapearEstadosTrabajo(dTableTrabajos, iIdioma)

            ' Must come after the loop, because the withdraw flag reads Id_Estado_Interno.
            WebCeAnexarColumnasSePuedeAcciones(dTableTrabajos, iIdioma)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Renames the four modification columns to their Es_Trabajo_ names. For rows whose
    ''' Es_Trabajo_Nuevo is not null, it replaces a null sustancial value with 0 and derives the
    ''' basic-correction flag. Later code must use the new names, and a second call fails because
    ''' the old names are gone.
    ''' </summary>
    Friend Sub FormatearColumnasTrabajoTiposModificaciones(ByRef dTableTrabajos As DataTable)
        Dim drTrabajos As DataRow
        Try

            dTableTrabajos.Columns("nuevo_documento").ColumnName = "Es_Trabajo_Nuevo"
            ' ReadOnly is cleared on the two columns that the loop writes to, so the assignments
            ' below do not throw.
            dTableTrabajos.Columns("modificaciones").ReadOnly = False
            dTableTrabajos.Columns("modificaciones").ColumnName = "Es_Trabajo_Modificado_Correcion_Basica"
            dTableTrabajos.Columns("sustancial").ReadOnly = False
            dTableTrabajos.Columns("sustancial").ColumnName = "Es_Trabajo_Modificado_Sustancial"
            ' Only renamed. The loop never writes this column, so it keeps its original ReadOnly
            ' setting.
            dTableTrabajos.Columns("requerido_Administracion").ColumnName = "Es_Trabajo_Modificado_Requerido_Administracion"
            '-------Recorre los datarow de los trabajos y asigna la modificacion básica si sustancial y nuevo son 0-----
            For Each drTrabajos In dTableTrabajos.Rows
                ' Rows with a null Es_Trabajo_Nuevo are left exactly as loaded, including null
                ' values in the other modification columns.
                If Not drTrabajos("Es_Trabajo_Nuevo") Is DBNull.Value Then
                    ' Normalises a null sustancial value to 0, so the test on the next line sees a
                    ' number.
                    drTrabajos("Es_Trabajo_Modificado_sustancial") = IIf(drTrabajos("Es_Trabajo_Modificado_Sustancial") Is DBNull.Value, 0, drTrabajos("Es_Trabajo_Modificado_Sustancial"))
                    ' The basic-correction flag is 1 only for a row that is not new and not
                    ' substantial. Nuevo 0 with sustancial null (now 0) gives 1. Nuevo 0 with
                    ' sustancial 1 gives 0. Nuevo 1 always gives 0.
                    drTrabajos("Es_Trabajo_Modificado_Correcion_Basica") = IIf((drTrabajos("Es_Trabajo_Nuevo") = 0 AndAlso (drTrabajos("Es_Trabajo_Modificado_Sustancial") Is DBNull.Value OrElse drTrabajos("Es_Trabajo_Modificado_Sustancial")) = 0), 1, 0)
                End If
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

#End Region 'Portal del Colegiado

End Class
