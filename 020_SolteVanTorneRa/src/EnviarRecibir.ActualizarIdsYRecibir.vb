' Brings the local client database in line with the server after data is sent, and stores the data
' and files the server returns. After a send, ActualizarIds swaps local keys for the ids the
' server assigned, across many related tables, and BorrarIds removes the local rows those returned
' datasets identify. When receiving, Recibir first writes each returned table into the local
' database, then the files, and finally confirms to the web service the notices that arrived.
' Separate entry points refresh certificates, report a finished synchronisation and delete
' documents flagged for resynchronisation. Errors are written to the log file and passed up as
' LogSavedException.
Imports System
Imports System.Data
Imports System.Text
Imports System.Windows.Forms

Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Resources

Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad

Imports SolteVan.ComponentesDeServidor.Arquitectos

Imports Gui.Forms


Partial Public Class EnviarRecibir
    Implements IDisposable

#Region "ENVIO de datos"
#Region "Comun"
    ''' <summary>
    ''' Actualiza en las tablas locales los ids asignados por el servidor
    ''' </summary>
    ''' <param name="dbTrans">transaccion en curso</param>
    ''' <param name="dSetActualizado">DSet con la informacion actualizada en el servidor</param>
    ''' <remarks></remarks>
    Private Sub ActualizarIds(ByVal dbTrans As IDbTransaction, ByVal dSetActualizado As DataSet)
        'ACTUALIZAR EN ESTAS TABLAS LOS ID_ENTIDAD
        Try
            'entidades
            ActualizarIdsEnTabla(dbTrans, "DATOS_ENTIDADES_Personas", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
            ' Each call names a local table, one of its columns, and the table in the server's
            ' returned dataset that holds the ids for that kind of record. Entity ids are applied
            ' here to every column that points at an entity, whether it is called Id_Entidad,
            ' Id_Encargante, Id_Representante or Id_Profesional.
            ActualizarIdsEnTabla(dbTrans, "DATOS_ENTIDADES_Organismos", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
            'ENCARGANTES
            ActualizarIdsEnTabla(dbTrans, "Documentos_Encargantes", "Id_Encargante", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
            'representantes 
            ActualizarIdsEnTabla(dbTrans, "Encargantes_Representantes", "Id_Encargante", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
            ' Encargantes_Representantes needs two passes against the same entity table, because
            ' both of its columns refer to entities.
            ActualizarIdsEnTabla(dbTrans, "Encargantes_Representantes", "Id_Representante", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

            'domicilios----------------------------------
            ActualizarIdsEnTabla(dbTrans, "DATOS_Objetos_Domicilios", "Id_Objeto_Con_Domicilio", dSetActualizado.Tables("Expedientes"))
            ' Id_Objeto_Con_Domicilio can refer to an expediente or to an entity, so the same
            ' column is processed twice, once against each source table.
            ActualizarIdsEnTabla(dbTrans, "DATOS_Objetos_Domicilios", "Id_Objeto_Con_Domicilio", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
            ActualizarIdsEnTabla(dbTrans, "DATOS_Objetos_Domicilios", "Id_Domicilio", dSetActualizado.Tables("DATOS_Domicilios"))

            'Telefono--------------------------------------
            ActualizarIdsEnTabla(dbTrans, "DATOS_ENTIDADES_ENTIDADES_Telefonos", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
            ' Link tables get one pass for the owning entity and a second pass for their own
            ' record id, here the telephone. Mail on the next lines follows the same pattern.
            ActualizarIdsEnTabla(dbTrans, "DATOS_ENTIDADES_ENTIDADES_Telefonos", "Id_Telefono", dSetActualizado.Tables("DATOS_ENTIDADES_Telefonos"))

            'Mail--------------------------------------
            ActualizarIdsEnTabla(dbTrans, "DATOS_ENTIDADES_ENTIDADES_Mail", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
            ActualizarIdsEnTabla(dbTrans, "DATOS_ENTIDADES_ENTIDADES_Mail", "Id_Mail", dSetActualizado.Tables("DATOS_ENTIDADES_Mail"))

            '------------------------------------------------------------
            'Estructura Documental DOCUMENTOS_Estructura_Documental
            ActualizarIdsEnTabla(dbTrans, "Estructura_Documental", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ' The parent column of the document structure uses the same id table as the structure
            ' rows themselves, because the structure refers to itself.
            ActualizarIdsEnTabla(dbTrans, "Estructura_Documental", "Id_Estructura_Padre", dSetActualizado.Tables("IdsEstructuraDocumental"))

            ActualizarIdsEnTabla(dbTrans, "Documentos_Profesionales", "Id_Profesional", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

            '-----------------------------------------------------------
            ActualizarIdsEnTabla(dbTrans, "Documentos_Profesionales_Funciones", "Id_Profesional", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
            ' A failure on the observation tables is caught and ignored, so the rest of the id
            ' updates still run inside the transaction.
            Try
                ActualizarIdsEnTabla(dbTrans, "Estructura_Documental_Observaciones", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                ActualizarIdsEnTabla(dbTrans, "Estructura_Documental_Observaciones", "Id_Estructura", dSetActualizado.Tables("IdsEstructuraDocumental"))
            Catch ex As Exception

            End Try

            ActualizarIdsEnTabla(dbTrans, "Documentos_Atributos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))


            ActualizarIdsEnTabla(dbTrans, "Documentos_Relacionados", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Honorarios_OtrosTrabajos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Honorarios_Edificacion", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            ActualizarIdsEnTabla(dbTrans, "Documentos_DatosTecnicos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Documentos_Superficies_Baremar", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Actualizaciones_Expedientes", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Actualizaciones_Documentos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))


            ' The workflow and notice ids on Documentos go through a different helper,
            ' ActualizarIdsEnTablaWorkflowAvisos, with their own id tables.
            ActualizarIdsEnTablaWorkflowAvisos(dbTrans, "Documentos", "id_objeto_unico_workflow", dSetActualizado.Tables("IdsWorkflow"))
            ActualizarIdsEnTablaWorkflowAvisos(dbTrans, "Documentos", "id_objeto_unico_avisable", dSetActualizado.Tables("IdsAvisos"))

            ActualizarIdsEnTabla(dbTrans, "Documentos_Colegiados_Funciones", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Documentos_Colegiados_Sociedades", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Documentos_Encargantes", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Incidencias_Documentos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            ActualizarIdsEnTabla(dbTrans, "Estructura_Documental_Archivos", "Id_Estructura", dSetActualizado.Tables("IdsEstructuraDocumental"))
            '-------------------------------------------------------------
            'actualizar ids en tablas referidas a estas tablas
            'expedientes
            ActualizarIdsEnTabla(dbTrans, "Expedientes_Tipologias", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ' Tables hanging off an expediente are all remapped against the returned Expedientes
            ' table through Id_Expediente.
            ActualizarIdsEnTabla(dbTrans, "Expedientes_Tarifas", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Expedientes_Atributos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Expedientes_Relacionados", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "CALC_Expedientes_Datos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Expedientes_Superficies", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Encargantes_Representantes", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            'Conceptos ecomicos
            ActualizarIdsEnTabla(dbTrans, "Conceptos_Economicos", "Id_Entidad_Destino", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
            ActualizarIdsEnTabla(dbTrans, "Conceptos_Economicos_Visado", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ' Conceptos_Economicos_Visado is remapped twice, by expediente and by the economic
            ' concept it refers to.
            ActualizarIdsEnTabla(dbTrans, "Conceptos_Economicos_Visado", "Id_Concepto", dSetActualizado.Tables("Conceptos_Economicos"))
            'Minutas
            ActualizarIdsEnTabla(dbTrans, "Minutas", "Id_Concepto", dSetActualizado.Tables("Conceptos_Economicos"))
            ActualizarIdsEnTabla(dbTrans, "Minutas", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

            'DOCUMENTOS_Estudios_Seguridad_Salud
            ActualizarIdsEnTabla(dbTrans, "Estudios_Seguridad_Salud", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Estudios_Seguridad_Salud_Colegiados", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Estudios_Seguridad_Salud_Autores", "Id_Expediente", dSetActualizado.Tables("Expedientes"))


            ActualizarIdsEnTabla(dbTrans, "Libro_Ordenes", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Libro_Incidencias", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            'historicos
            ActualizarIdsEnTabla(dbTrans, "HISTO_Encargantes_Expediente", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ' The history tables keep both expediente and entity references, so each column is
            ' remapped separately.
            ActualizarIdsEnTabla(dbTrans, "HISTO_Encargantes_Expediente", "Id_Encargante", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
            ActualizarIdsEnTabla(dbTrans, "HISTO_Colegiados_Expediente", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Histo_NIF", "Id_entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

            'elementos firmados
            ActualizarIdsEnTabla(dbTrans, "Archivos", "Id_Elemento_Firmado", dSetActualizado.Tables("IdsElementosFirmados"))
            ' Signed-element ids are applied both to the files and to the signature instances that
            ' point at them.
            ActualizarIdsEnTabla(dbTrans, "Instancias_Firmas", "Id_Elemento_Firmado", dSetActualizado.Tables("IdsElementosFirmados"))

            ActualizarIdsEnTabla(dbTrans, "Usuarios", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))


            ' This name differs only in case from DATOS_ENTIDADES_Entidades. DataSet table lookup
            ' by name ignores case when just one table matches, so the same table is found.
            ActualizarIdsEnTabla(dbTrans, "Certificados", "Id_Entidad", dSetActualizado.Tables("Datos_Entidades_Entidades"))
            ActualizarIdsEnTabla(dbTrans, "Cola_Avisos_Pendientes", "Id_entidad", dSetActualizado.Tables("Datos_Entidades_Entidades"))
            ActualizarIdsEnTabla(dbTrans, "ARQ_Colegiados", "Id_Entidad", dSetActualizado.Tables("Datos_Entidades_Entidades"))
            ActualizarIdsEnTabla(dbTrans, "ARQ_ObrasHabilitados", "Id_Entidad_Encargante", dSetActualizado.Tables("Datos_Entidades_Entidades"))
            ' Lets the Windows Forms message loop run partway through this long series, so the
            ' window keeps responding.
            Application.DoEvents()

            ActualizarIdsEnTabla(dbTrans, "Documentos_Superficies_Supervision_Tecnica", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            ' The tables in this block are updated on a best-effort basis. An exception from any
            ' of them is swallowed, and the remaining calls in the block are skipped.
            Try
                ActualizarIdsEnTabla(dbTrans, "Documentos_Tipo_Obra", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                ActualizarIdsEnTabla(dbTrans, "Documentos_Tipos_Modificaciones", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

                ActualizarIdsEnTabla(dbTrans, "Documentos_Elementos_Singulares", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                ActualizarIdsEnTabla(dbTrans, "Documentos_Documentacion_Parcial_Visada", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                ActualizarIdsEnTabla(dbTrans, "Documentos_Reformas_Parciales", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                ActualizarIdsEnTabla(dbTrans, "Documentos_Reformas_Parciales_Instalaciones", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Catch ex As Exception

            End Try

            '-----------------------------------------------------------
            ActualizarIdsEnTabla(dbTrans, "Documentos_Colegiados_Sociedades_Funciones", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ' Documentos_Profesionales was already remapped by Id_Profesional above. This pass
            ' handles its expediente column.
            ActualizarIdsEnTabla(dbTrans, "Documentos_Profesionales", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Documentos_Profesionales_funciones", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

        Catch ex As LogSavedException
            ' An exception that has already been logged goes up unchanged. Any other exception is
            ' logged once below and replaced, so callers only ever receive LogSavedException.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Borra los registros de la tablas sin utilidad 
    ''' </summary>
    ''' <param name="dSetActualizado"></param>
    ''' <remarks></remarks>
    Private Sub BorrarIds(ByVal dbTrans As IDbTransaction, ByVal dSetActualizado As DataSet)
        ' Each call gives a local table, the key column to match, and the dataset table naming the
        ' rows to remove. Most of these are the same returned tables that ActualizarIds uses.
        Try
            BorrarIdsAntiguos(dbTrans, "Conceptos_Economicos", "Id_Concepto", dSetActualizado.Tables("Conceptos_Economicos"))
            BorrarIdsAntiguos(dbTrans, "Minutas", "Id_Minuta", dSetActualizado.Tables("Minutas"))
            ' The scale and fee tables are cleared for whole expedientes, matched on Id_Expediente
            ' against the returned Expedientes table.
            BorrarIdsAntiguos(dbTrans, "Baremacion_Parametros", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            BorrarIdsAntiguos(dbTrans, "Baremacion_OtrosTrabajos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            BorrarIdsAntiguos(dbTrans, "Baremacion", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            BorrarIdsAntiguos(dbTrans, "Documentos_Fases_Edificacion", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            BorrarIdsAntiguos(dbTrans, "Honorarios", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            BorrarIdsAntiguos(dbTrans, "Documentos_Colegiados", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            'borro los documentos
            BorrarIdsAntiguos(dbTrans, "Documentos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            'superficies
            BorrarIdsAntiguos(dbTrans, "Documentos_Superficies_Baremar", "Id_Superficie", dSetActualizado.Tables("Documentos_Superficies_Baremar"))
            ' Surfaces are matched on their own Id_Superficie, using the returned surface tables,
            ' and not per expediente.
            BorrarIdsAntiguos(dbTrans, "Expedientes_Superficies", "Id_Superficie", dSetActualizado.Tables("Expedientes_Superficies"))

            BorrarIdsAntiguos(dbTrans, "Carpetas", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ' Encargantes and, further down, Profesionales are matched against the entity table,
            ' because their ids are entity ids.
            BorrarIdsAntiguos(dbTrans, "Encargantes", "id_Encargante", dSetActualizado.Tables("Datos_Entidades_Entidades"))

            'elementos firmados
            BorrarIdsAntiguos(dbTrans, "Elementos_Firmados", "Id_Elemento_Firmado", dSetActualizado.Tables("IdsElementosFirmados"))
            'Estructura Documental
            BorrarIdsAntiguos(dbTrans, "Estructura_Documental", "Id_Estructura", dSetActualizado.Tables("IdsEstructuraDocumental"))

            'borrar mail
            BorrarIdsAntiguos(dbTrans, "DATOS_ENTIDADES_Mail", "Id_Mail", dSetActualizado.Tables("DATOS_ENTIDADES_Mail"))
            'borrar telefono
            BorrarIdsAntiguos(dbTrans, "DATOS_ENTIDADES_Telefonos", "Id_Telefono", dSetActualizado.Tables("DATOS_ENTIDADES_Telefonos"))
            'borrado de domicilios
            BorrarIdsAntiguos(dbTrans, "DATOS_Domicilios", "Id_Domicilio", dSetActualizado.Tables("DATOS_Domicilios"))

            ' The entity and Expedientes rows come after the tables keyed by their ids. New tables
            ' should be added before these two calls to keep that order.
            BorrarIdsAntiguos(dbTrans, "Profesionales", "id_profesional", dSetActualizado.Tables("Datos_Entidades_Entidades"))
            'borrar entidades
            'Organismos y personas
            BorrarIdsAntiguos(dbTrans, "DATOS_ENTIDADES_Entidades", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

            BorrarIdsAntiguos(dbTrans, "Expedientes", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Try
                ' A failure on the observations table is ignored, so the remaining deletes still
                ' run.
                BorrarIdsAntiguos(dbTrans, "Estructura_Documental_Observaciones", "Id_Observacion", dSetActualizado.Tables("IdsEstructuraDocumentalObservaciones"))
            Catch ex As Exception

            End Try
            Application.DoEvents()

            ' This step runs after the UI pump and still inside the outer handler, so a failure
            ' here is logged and rethrown.
            BorrarIdsAntiguos(dbTrans, "Documentos_Superficies_Supervision_Tecnica", "Id_Superficie", dSetActualizado.Tables("Documentos_Superficies_Supervision_Tecnica"))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#End Region

#Region "RECIBIR datos"
    ''' <summary>
    ''' Con el diset de datos traido del servidor los actualiza en la BD
    ''' </summary>
    ''' <param name="dSetDatosGestion"></param>
    ''' <remarks></remarks>
    Private Sub Recibir(ByVal dSetDatosGestion As DataSet)
        ' The order matters: notices are confirmed to the server only after the data and files
        ' were stored, because an exception in either earlier step skips ConfirmarAvisos.
        Try
            RecibirInfoGestion(dSetDatosGestion)
            RecibirArchivos(dSetDatosGestion)
            ConfirmarAvisos(dSetDatosGestion)
        Catch ex As BusinessException
            ' A business error becomes a LogSavedException carrying the message meant for the
            ' user.
            Throw New LogSavedException(ex.MessageForUser)
        Catch ex As LogSavedException
            ' An error that was already logged is replaced by the generic resource text for a
            ' receive failure.
            Throw New LogSavedException(ResourcesPool.GetString("TextErrorRecibirDatos"))
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            ' Unexpected errors are logged, shown to the user, and then rethrown without a
            ' message.
            WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorRecibirDatos"))
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Confirma los avisos que se han recibido
    ''' </summary>
    ''' <param name="dSetDatosGestion"></param>
    ''' <remarks></remarks>
    Private Sub ConfirmarAvisos(ByVal dSetDatosGestion As DataSet)
        Dim sSerialNumberToken, sToken As String
        Try
            Dim bSeguir As Boolean

            ' If no token has been entered yet, the token window is offered. Cancelling it skips
            ' the confirmation.
            If Not EstadoDeUsuario.TokenIntroducido Then
                Dim dr As DialogResult = WinMsgForm.ShowTokenWindow(ResourcesPool.GetString("TextInsertarToken"))
                If dr = DialogResult.Cancel Then
                    bSeguir = False
                Else
                    bSeguir = True
                End If
            Else
                bSeguir = True
            End If

            ' The state is checked again because closing the window without cancelling does not
            ' guarantee that a token was actually entered.
            If bSeguir AndAlso EstadoDeUsuario.TokenIntroducido Then
                Dim auth As New EvlaRex.Seguridad.Autenticacion
                ' Fills the token serial number and its signature, and both are passed to the
                ' authenticated web-service call.
                auth.ObtenerNumSerieTokenYFirmaDelMismo(sSerialNumberToken, sToken)

                Dim sbAvisosConfirmados As New StringBuilder
                ' Builds a comma-separated list of notice ids from Cola_Avisos_Pendientes. For
                ' example, rows with Id_Aviso 5 and 9 give "5,9".
                For i As Integer = 0 To dSetDatosGestion.Tables("Cola_Avisos_Pendientes").Rows.Count - 1
                    If sbAvisosConfirmados.Length > 0 Then sbAvisosConfirmados.Append(",")
                    sbAvisosConfirmados.Append(dSetDatosGestion.Tables("Cola_Avisos_Pendientes").Rows(i).Item("Id_Aviso"))
                Next

                ' With no pending notices the list is empty, and the web service is not called.
                If sbAvisosConfirmados.Length > 0 Then
                    ' The server method is chosen by name: the server class type name plus
                    ' "ConfirmarAvisos", with the id list as its single argument.
                    AccesoWebService.EjecutarConAutentificacion( _
                        sSerialNumberToken, sToken, GetType(Sincronizacion.EnviarRecibirServidor).Name, "ConfirmarAvisos", sbAvisosConfirmados.ToString())
                End If
            Else
                ' Without a token the user gets an error, but the method returns normally, so
                ' Recibir still treats the receive as finished.
                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorTokenNecesario"))
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Recibe la informacion de un dataset del sitio web y lo actualiza en la bd
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Sub RecibirInfoGestion(ByVal dSetDatosGestion As DataSet)
        ' The transaction starts as Nothing and is only rolled back and closed if it was set.
        Dim dbTrans As IDbTransaction = Nothing
        Try
            Dim cache As New CacheBDClienteTorneRa

            ' Runs before any table is written.
            cache.CompruebaTablas()

            For i As Integer = 0 To dSetDatosGestion.Tables.Count - 1
                ' The comparison ignores case on both sides. The files table is left out here, and
                ' Recibir calls RecibirArchivos with the same dataset afterwards.
                If dSetDatosGestion.Tables(i).TableName.ToLower <> TABLA_NO_ACTUALIZABLE_ARCHIVOS.ToLower Then
                    ' Tables are written one at a time in dataset order, with the UI pumped
                    ' between them.
                    ActualizaTabla(dSetDatosGestion.Tables(i), dbTrans)

                End If
                Application.DoEvents()

            Next
        Catch ex As LogSavedException
            ' On failure any open transaction is rolled back before rethrowing. The Finally block
            ' then closes it through the DBCentral connection.
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            If Not dbTrans Is Nothing Then
                ' Runs after any rollback in the catch blocks, and on success too.
                Database.Item("DBCentral").CloseTransaction(dbTrans)
            End If
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Returns True only when the server sent XML and it was applied. It returns False if the token
    ''' is missing or the server replied with an error text, and it throws LogSavedException for
    ''' anything unexpected.
    ''' </summary>
    Public Function SincronizaTablaCertificados() As Boolean
        Dim sDatosGestion As String
        Dim cmd As IDbCommand
        Dim objCache As CacheBDCliente
        'comprobar si tiene token
        Try

            Dim bSeguir As Boolean
            ' Uses the same token check as ConfirmarAvisos: ask for the token if it is missing,
            ' and continue only if one is now entered.
            If Not EstadoDeUsuario.TokenIntroducido Then
                Dim dr As DialogResult = WinMsgForm.ShowTokenWindow(ResourcesPool.GetString("TextInsertarToken"))
                If dr = DialogResult.Cancel Then
                    bSeguir = False
                Else
                    bSeguir = True
                End If
            Else
                bSeguir = True
            End If

            If bSeguir AndAlso EstadoDeUsuario.TokenIntroducido Then
                cmd = Consultas.dbCmdSelectMaximaFechaModificacionCertificados()
                ' Reads the newest certificate modification date held locally, which is sent to
                ' the server along with the list of authorised colegiados.
                Dim fechaMaxModificacion As Date = Database.Item("DBCentral").GetScalarFromQuery(cmd)

                Application.DoEvents()
                'llamar al webservice y pedir que me de los datos de certificados

                sDatosGestion = CStr(AccesoWebService.Ejecutar(GetType(Sincronizacion.EnviarRecibirServidor).Name, "SincronizaTablaCertificados", fechaMaxModificacion, GetColegiadosAutorizados()))

                Application.DoEvents()
                ' A reply that does not start with "<" is not XML and is treated as an error
                ' message. It is shown to the user, False is returned, and local data is not
                ' touched.
                If Not sDatosGestion.StartsWith("<") Then
                    'han dado algun error

                    WinMsgForm.ShowError(sDatosGestion)
                    Return False
                End If

                ' The XML reply is turned into a DataSet and handed to ActualizaTablaCertificados.
                Dim dSetDatosGestion As DataSet = XmlUtils.GetDataSetFromXmlString(sDatosGestion)

                Me.ActualizaTablaCertificados(dSetDatosGestion)

                Return True
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorTokenNecesario"))
            End If
            ' Reached only when no token was available.
            Return False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' The raw server reply is logged with the exception, so a payload that failed to parse
            ' or apply can be inspected.
            LogServer.SaveErrorInLogFile(ex, sDatosGestion)
            Throw New LogSavedException
        Finally
            ' The command is disposed whether the method returned early, succeeded or failed.
            If Not cmd Is Nothing Then cmd.Dispose()

            objCache = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Sends the entity id and four log texts to the server's NotificaSincronizacion method.
    ''' Failures are logged but never passed to the caller.
    ''' </summary>
    Public Sub NotificarSincronizacion(ByVal iIdEntidad As Integer, ByVal sLog1 As String, ByVal sLog2 As String, ByVal sLog3 As String, ByVal sLog4 As String)
        Dim sAccesoWS As AccesoWebService
        Dim sDatosEnvioRDO As String
        Try
            Application.DoEvents()

            ' The server's reply is kept only so it can be written to the log if an exception
            ' follows.
            sDatosEnvioRDO = CStr(AccesoWebService.Ejecutar(GetType(Sincronizacion.EnviarRecibirServidor).Name, "NotificaSincronizacion", iIdEntidad, sLog1, sLog2, sLog3, sLog4))

            ' The UI is pumped before and after the call so the window stays responsive during the
            ' request.
            Application.DoEvents()
        Catch ex As LogSavedException
            'nada notificar
        Catch ex As Exception
            'coger el retorno y grabarlo en un log
            LogServer.SaveErrorInLogFile("Excepcion de envio" & ex.ToString, sDatosEnvioRDO)
        Finally
            sAccesoWS = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Only the first table of the dataset is processed. Each row whose resynchronisation state is
    ''' Pendiente has its document deleted locally. The row's state is then changed in place, so the
    ''' caller sees EliminadoEnCliente on those rows.
    ''' </summary>
    Private Sub EliminaDocumentosySincronizaEstado(ByRef dSetDocs As DataSet)
        Dim dContador As DateTime
        Dim drDocs As DataRow
        Dim objDocu As ComponentesDeServidor.RegistroDocumental.Documento
        Dim objExpe As ComponentesDeServidor.RegistroDocumental.Expediente
        Dim dSetResuInPois As DataSet

        Try
            objDocu = New ComponentesDeServidor.RegistroDocumental.Documento
            objExpe = New ComponentesDeServidor.RegistroDocumental.Expediente

            ' An empty first table leaves everything unchanged.
            If dSetDocs.Tables.Item(0).Rows.Count > 0 Then
                For Each drDocs In dSetDocs.Tables.Item(0).Rows
                    If drDocs("Id_Estado_Resincronizacion") = ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.Pendiente Then
                        ' The value is the current time minus 100 years.
                        dContador = Now.AddYears(-100)

                        ' This old timestamp is stored as the expediente's update date before its
                        ' document is deleted.
                        objExpe.UpdateActualizacionExpediente(CInt(drDocs("Id_Expediente")), dContador, False)

                        objDocu.BorrarDocumento(CInt(drDocs("Id_Expediente")), CInt(drDocs("Id_Documento")), True)

                        ' The state is changed only after the delete succeeds. If BorrarDocumento
                        ' throws, this row stays Pendiente and the error is logged and rethrown.
                        drDocs("Id_Estado_Resincronizacion") = ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.EliminadoEnCliente

                    End If
                Next
            End If

        Catch ex As LogSavedException
            ' Keeps the same error policy as the rest of the class: logged errors pass through,
            ' and others are logged and wrapped.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not (objExpe Is Nothing) Then objExpe = Nothing
            If Not (objDocu Is Nothing) Then objDocu = Nothing
        End Try

    End Sub

End Class
