' Applies changes to an existing encomenda and describes them for the web wizard.
' WebCeOperacionesAltaModificacionEncomenda reads a two-character case code and, inside a
' DBCentral transaction, deletes later works and updates the typology and/or the agents. It then
' either marks the document for resync or commits and inserts a new work. The three
' ComprobarCambios functions compare the current encomenda tables with the new values and return a
' localized change text, or an empty string when nothing differs.
' WebCeDarDeAltaPromotorEnDocumento creates or updates a promoter entity and links it to a
' document, joining the caller's transaction when one is passed. Every method logs unexpected
' errors and rethrows them as LogSavedException.
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos


Imports Generic
Imports Generic.Log
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor
Imports ZipForge
Imports itextsharp.text
Imports itextsharp.text.pdf

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

    ''' <summary>
    ''' Returns True when the chosen case completes. It returns False for first digit 4, for any
    ''' unlisted first digit, or when the inserted work comes back without a "trabajos" table; in
    ''' that last case the MensajesProcesado rows are appended to dTableMensajesProcesado for the
    ''' caller. An empty case string makes Substring throw, which surfaces as LogSavedException.
    ''' </summary>
    Private Function WebCeOperacionesAltaModificacionEncomenda(ByRef dTableMensajesProcesado As DataTable, ByVal iIdExpediente As Integer, ByVal dtFechaEntrada As Date, _
                                                      ByVal iIdTipoGrupoObra As Integer, _
                                                      ByVal iIdTipoTramiteMunicipal As Integer, _
                                                      ByVal IdTipoFase As Integer, _
                                                      ByVal IdTipoTramite As Byte, _
                                                      ByVal iIdTipoTrabajo As Integer, _
                                                      ByVal iEnvioAdministracion As Byte, _
                                                      ByVal dTableColegiados As DataTable, _
                                                      ByVal dTablePromotores As DataTable, _
                                                      ByVal dTableProfesionales As DataTable, _
                                                      ByVal sTipoCasoEnAsistenteModificacionEncomenda As String, _
                                                      ByVal dSetEncomendaActual As DataSet, _
                                                      ByVal iIdioma As Byte, _
                                                      ByVal iIdEntidadPropietario As Integer, _
                                                      ByVal sUsuario As String) As Boolean
        Dim DBTransGlobal As IDbTransaction = Nothing
        Dim Dbconexion As IDbConnection
        ' Set right after each Commit so that a failure in a later step (resync marking or
        ' WebCeInsertTrabajo) does not call Rollback on an already committed transaction.
        Dim bCommitted As Boolean = False
        Try
            Dim dSetDocumentoEntrada As DataSet
            Dim bResult As Boolean = False
            Dim iIdTrabajoInicial As Integer
            ' With no current encomenda row, iIdTrabajoInicial keeps its default 0, and that value
            ' is passed to every later call.
            If dSetEncomendaActual.Tables("EncomendaActual").Rows.Count > 0 Then
                iIdTrabajoInicial = dSetEncomendaActual.Tables("EncomendaActual").Rows(0)("id_trabajo")
            End If

            ' Only the first character picks the branch, and the full two-character code then
            ' picks the actions. For example, "33" enters Case 3 and runs deletion, typology
            ' update and agent update in that order.
            Select Case sTipoCasoEnAsistenteModificacionEncomenda.Substring(0, 1)
                ' Case 4 changes nothing and returns False without opening a transaction.
                Case 4
                Case 3
                    DBTransGlobal = Database.Item("DBCentral").OpenTransaction
                    Dbconexion = DBTransGlobal.Connection
                    If sTipoCasoEnAsistenteModificacionEncomenda = "31" Then
                        ' Agents are updated by comparing the current Colegiados and promotores
                        ' tables with the new ones; the last argument is False here and True only
                        ' for code "30".
                        WebCeActualizarAgentesEncomenda(DBTransGlobal, iIdExpediente, iIdTrabajoInicial, dSetEncomendaActual.Tables("Colegiados"), dSetEncomendaActual.Tables("promotores"), dTableColegiados, dTablePromotores, iIdEntidadPropietario, sUsuario, False)
                    End If
                    If sTipoCasoEnAsistenteModificacionEncomenda = "32" Then
                        WebCeDeleteTrabajosPosteriores(DBTransGlobal, iIdExpediente, iIdTrabajoInicial, dSetEncomendaActual.Tables("TrabajosEnEncomendaActual"), iIdEntidadPropietario, iIdioma, sUsuario)
                        ' The typology is written after the later works are removed and within the
                        ' same transaction, so both are kept or rolled back together.
                        ActualizarTipologiaEncargo(DBTransGlobal, iIdExpediente, iIdTrabajoInicial, iIdTipoGrupoObra, iIdTipoTramiteMunicipal, 0, sUsuario)
                    End If
                    If sTipoCasoEnAsistenteModificacionEncomenda = "33" Then
                        WebCeDeleteTrabajosPosteriores(DBTransGlobal, iIdExpediente, iIdTrabajoInicial, dSetEncomendaActual.Tables("TrabajosEnEncomendaActual"), iIdEntidadPropietario, iIdioma, sUsuario)
                        ActualizarTipologiaEncargo(DBTransGlobal, iIdExpediente, iIdTrabajoInicial, iIdTipoGrupoObra, iIdTipoTramiteMunicipal, 0, sUsuario)
                        WebCeActualizarAgentesEncomenda(DBTransGlobal, iIdExpediente, iIdTrabajoInicial, dSetEncomendaActual.Tables("Colegiados"), dSetEncomendaActual.Tables("promotores"), dTableColegiados, dTablePromotores, iIdEntidadPropietario, sUsuario, False)
                    End If
                    If sTipoCasoEnAsistenteModificacionEncomenda = "30" Then
                        WebCeActualizarAgentesEncomenda(DBTransGlobal, iIdExpediente, iIdTrabajoInicial, dSetEncomendaActual.Tables("Colegiados"), dSetEncomendaActual.Tables("promotores"), dTableColegiados, dTablePromotores, iIdEntidadPropietario, sUsuario, True)
                    End If
                    bResult = True
                    DBTransGlobal.Commit()
                    bCommitted = True
                    ' Runs after Commit and outside the transaction, so it only marks data already
                    ' saved; an error here is logged and rethrown but the commit stays in place.
                    MarcarDocumentoParaResincronizar(iIdExpediente, iIdTrabajoInicial, sUsuario)

                ' Codes starting with 0, 1, 2 or 5 clean up in a short transaction and then insert
                ' a new work separately. Only "52" and "53" delete later works; the other codes in
                ' this group go straight to the insert.
                Case 0, 1, 2, 5
                    DBTransGlobal = Database.Item("DBCentral").OpenTransaction
                    Dbconexion = DBTransGlobal.Connection
                    If sTipoCasoEnAsistenteModificacionEncomenda = "51" Then
                        'nada
                    End If
                    If sTipoCasoEnAsistenteModificacionEncomenda = "52" Then
                        WebCeDeleteTrabajosPosteriores(DBTransGlobal, iIdExpediente, iIdTrabajoInicial, dSetEncomendaActual.Tables("TrabajosEnEncomendaActual"), iIdEntidadPropietario, iIdioma, sUsuario)
                    End If
                    If sTipoCasoEnAsistenteModificacionEncomenda = "53" Then
                        WebCeDeleteTrabajosPosteriores(DBTransGlobal, iIdExpediente, iIdTrabajoInicial, dSetEncomendaActual.Tables("TrabajosEnEncomendaActual"), iIdEntidadPropietario, iIdioma, sUsuario)
                    End If

                    ' Committed before WebCeInsertTrabajo, so the deletions persist even if the
                    ' insert fails afterwards.
                    DBTransGlobal.Commit()
                    bCommitted = True

                    ' Inserts the work with title id 219, the same id that
                    ' WebCeDarDeAltaPromotorEnDocumento tests to find documents created from an
                    ' encomenda. The wizard's colegiados, promoters and professionals are passed
                    ' along with it.
                    dSetDocumentoEntrada = WebCeInsertTrabajo(iIdExpediente, dtFechaEntrada, iIdTipoGrupoObra, iIdTipoTramiteMunicipal, IdTipoFase, IdTipoTramite, 219, "", 1, 0, 0, 0, iEnvioAdministracion, dTableColegiados, dTablePromotores, dTableProfesionales, iIdEntidadPropietario, iIdioma, True, sUsuario)
                    ' A missing "trabajos" table is how the insert reports a rejected work; its
                    ' messages are copied into the caller's table rather than thrown.
                    If dSetDocumentoEntrada.Tables("trabajos") Is Nothing = False Then
                        bResult = True
                    Else
                        Generic.ServiceComponents.Utilities.AppendRowsToDataTable(dTableMensajesProcesado, dSetDocumentoEntrada.Tables("MensajesProcesado"))
                    End If
            End Select

            Return bResult
        Catch ex As Generic.Log.LogSavedException
            ' Rolls back only a transaction that this call opened and has not yet committed.
            If DBTransGlobal Is Nothing = False AndAlso Not bCommitted Then DBTransGlobal.Rollback()
            Throw ex
        Catch ex As Exception
            If DBTransGlobal Is Nothing = False AndAlso Not bCommitted Then DBTransGlobal.Rollback()
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' The transaction is closed whether the call succeeded, failed or had already
            ' committed.
            If DBTransGlobal Is Nothing = False Then
                Database.Item("DBCentral").CloseTransaction(DBTransGlobal)
            End If
        End Try
    End Function


    ''' <summary>
    ''' Compares the first row's group type and municipal authorization type with the new pair. For
    ''' example, a stored 3/1 and a new 3/2 give the change text followed by " de ", the old
    ''' description, " a " and the new description. Identical values give an empty string, and an
    ''' empty table gives the alta text plus the new description.
    ''' </summary>
    Private Function WebCeEncomendaComprobarCambiosTipoEncargo(ByVal dTableEncomendaActual As DataTable, ByVal iIdTipoGrupoObraNueva As Byte, ByVal iIdTipoAutorizacionMunicipalNueva As Byte, ByVal iidioma As Integer) As String
        Dim sDevets As String = ""

        Dim cExpediente As New Expediente

        Try
            If dTableEncomendaActual.Rows.Count > 0 Then
                With dTableEncomendaActual.Rows(0)
                    ' Or evaluates both sides, and a difference in either one is enough to report
                    ' a change.
                    If iIdTipoGrupoObraNueva <> .Item("id_tipo_grupo_tematico") Or iIdTipoAutorizacionMunicipalNueva <> .Item("Id_Tipo_Autorizacion_Municipal") Then
                        sDevets = Resources.ResourcesPool.GetStringServidor("TextCambioencargo", iidioma) _
                            & " de " & cExpediente.GetDescripcionTipoEncomenda(.Item("id_tipo_grupo_tematico"), .Item("Id_Tipo_Autorizacion_Municipal"), iidioma) _
                         & " a " & cExpediente.GetDescripcionTipoEncomenda(iIdTipoGrupoObraNueva, iIdTipoAutorizacionMunicipalNueva, iidioma)
                    End If
                End With
            Else
                sDevets = Resources.ResourcesPool.GetStringServidor("TextAltaencargo", iidioma) _
                 & " " & cExpediente.GetDescripcionTipoEncomenda(iIdTipoGrupoObraNueva, iIdTipoAutorizacionMunicipalNueva, iidioma)

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cExpediente = Nothing
        End Try


        Return sDevets
    End Function

    ''' <summary>
    ''' Reports a promoter change only by count and by NIF membership. An empty current table yields
    ''' the alta text, and a different row count or any new NIF absent from the current rows yields
    ''' the change text; otherwise the result is an empty string.
    ''' </summary>
    Private Function WebCeEncomendaComprobarCambiosAgentesPromotores(ByVal dTablePromotoresEncomendaActual As DataTable, ByVal dTablePromotoresNuevos As DataTable, ByVal iidioma As Integer) As String


        Dim sDevets As String = ""
        Dim drNEwpromotor As DataRow
        Dim bHemosSalidoporCambioNumeroPromotores As Boolean
        Try

            If dTablePromotoresEncomendaActual.Rows.Count = 0 Then
                sDevets = Resources.ResourcesPool.GetStringServidor("TextAltaencargo", iidioma) & " Promotores"
                ' Exit Try leaves through Finally to the Return below, with the text already set.
                Exit Try
            Else
                If dTablePromotoresEncomendaActual.Rows.Count > 0 Then
                    If dTablePromotoresEncomendaActual.Rows.Count <> dTablePromotoresNuevos.Rows.Count Then
                        sDevets = Resources.ResourcesPool.GetStringServidor("TextCambioencargo", iidioma) & " Promotor nuevo"
                        bHemosSalidoporCambioNumeroPromotores = True
                        Exit Try

                    End If
                    For Each drNEwpromotor In dTablePromotoresNuevos.Rows
                        ' NIFs are trimmed and single quotes doubled so the value forms a valid
                        ' string literal inside the DataTable.Select filter; for example, A'1
                        ' becomes 'A''1'.
                        If dTablePromotoresEncomendaActual.Select("nif='" & drNEwpromotor("nif").ToString.Trim.Replace("'", "''") & "'").Length = 0 Then
                            sDevets = Resources.ResourcesPool.GetStringServidor("TextCambioencargo", iidioma) & " Promotor nuevo"
                            bHemosSalidoporCambioNumeroPromotores = True
                            Exit Try
                        End If
                    Next
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
        Return sDevets
    End Function

    ''' <summary>
    ''' Checks colegiados in stages and stops at the first difference. The stages are: an empty
    ''' current table, a different row count, a new (id_colegiado, id_sociedad) pair not present,
    ''' then for matched rows differing functions or, for society members, a differing firma.
    ''' Returns an empty string when every new row passes.
    ''' </summary>
    Private Function WebCeEncomendaComprobarCambiosAgentesColegiados(ByVal dTableColegiadosEncomendaActual As DataTable, ByVal dTableColegiadosNuevos As DataTable, ByVal iidioma As Integer) As String

        Dim sDevets As String = ""
        Dim drNEwColegiado As DataRow
        Dim bHemosSalidoporCambioNumeroColegiados As Boolean
        Dim bHemosSalidoporCambioFuncion As Boolean
        Dim bHemosSalidoporCambioFirma As Boolean
        Try
            If dTableColegiadosEncomendaActual.Rows.Count = 0 Then
                sDevets = Resources.ResourcesPool.GetStringServidor("TextAltaencargo", iidioma) & " Colegiados"
                Exit Try
            Else
                If dTableColegiadosEncomendaActual.Rows.Count > 0 Then
                    If dTableColegiadosEncomendaActual.Rows.Count <> dTableColegiadosNuevos.Rows.Count Then
                        sDevets = Resources.ResourcesPool.GetStringServidor("TextCambioencargo", iidioma) & " Colegiado nuevo"
                        bHemosSalidoporCambioNumeroColegiados = True
                        Exit Try

                    End If
                    For Each drNEwColegiado In dTableColegiadosNuevos.Rows
                        ' The filter is built from the raw values without quotes, so both columns
                        ' are compared as numbers. The pair must match, so the same colegiado
                        ' under another society counts as new.
                        If dTableColegiadosEncomendaActual.Select("id_colegiado=" & drNEwColegiado("id_colegiado") & " And id_sociedad=" & drNEwColegiado("id_sociedad")).Length = 0 Then
                            sDevets = Resources.ResourcesPool.GetStringServidor("TextCambioencargo", iidioma) & " Colegiado nuevo"
                            bHemosSalidoporCambioNumeroColegiados = True
                            Exit Try
                        Else
                            ' Functions are compared with all spaces removed, so "1, 2" and "1,2"
                            ' are equal. The current row is looked up by id_colegiado alone and
                            ' the first match is used. Any error in this comparison is swallowed,
                            ' and the check moves on to firma.
                            Try
                                If drNEwColegiado("ids_funciones") IsNot DBNull.Value Then
                                    If drNEwColegiado("ids_funciones").replace(" ", "").trim <> dTableColegiadosEncomendaActual.Select("id_colegiado=" & drNEwColegiado("id_colegiado"))(0)("ids_funciones").ToString.replace(" ", "").trim Then
                                        sDevets = Resources.ResourcesPool.GetStringServidor("TextCambioencargo", iidioma) & " Función distinta"
                                        bHemosSalidoporCambioFuncion = True
                                        ' Returns directly instead of using Exit Try; Finally is
                                        ' empty, so the result is the same.
                                        Return sDevets
                                    End If
                                End If
                            Catch ex As Exception
                            End Try

                            ' Firma is compared only when id_sociedad is non-zero. Because And
                            ' evaluates both sides, the firma lookup still runs for id_sociedad 0.
                            If drNEwColegiado("id_sociedad") <> 0 And drNEwColegiado("firma") <> dTableColegiadosEncomendaActual.Select("id_colegiado=" & drNEwColegiado("id_colegiado"))(0)("firma") Then
                                sDevets = Resources.ResourcesPool.GetStringServidor("TextCambioencargo", iidioma) & " Firma distinta"
                                bHemosSalidoporCambioFirma = True
                                Exit Try
                            End If

                        End If


                    Next
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
        Return sDevets
    End Function


    ''' <summary>
    ''' Returns the id of the promoter copy linked to the document. iIdEncargante -1 means the
    ''' entity is looked up by NIF within the owner's entities: if it is absent, a new current
    ''' entity and copy are inserted; if it is found, its id replaces iIdEncargante and goes through
    ''' the update path. With iIdEncargante 0, idPromotor stays 0 and no document link is made.
    ''' </summary>
    Private Function WebCeDarDeAltaPromotorEnDocumento(ByVal dbtransGlobal As IDbTransaction, _
                                                ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal iIdEncargante As Single, _
                                                ByVal dtPorcentaje As Single, _
                                                ByVal sNif As String, _
                                                ByVal iTipoEntidad As ComponentesDeServidor.Constantes.TiposEntidades, _
                                                ByVal sNombre As String, _
                                                ByVal sApellido1 As String, _
                                                ByVal sApellido2 As String, _
                                                ByVal iTipoOrganismo As ComponentesDeServidor.Constantes.TiposOrganismos, _
                                                ByVal sObservaciones As String, _
                                                ByVal dTableInfoContacto As DataTable, _
                                                ByVal bPorcentajeEquitativo As Boolean, _
                                                ByVal sNifRepresentado As String, _
                                                ByVal dtColegiados As DataTable, _
                                                ByVal iIdEntidadPropietario As Integer, _
                                                ByVal sUsuario As String, _
                                                Optional ByVal bNuevosEncargantes As Boolean = False) As Integer
        Dim cEntidad As New Entidad
        Dim cDocumento As New Documento
        Dim dbtrans As IDbTransaction
        Dim dbconexion As IDbConnection
        Dim idPromotor As Integer
        Dim contacto As Integer
        Dim idEntidadCopiadesta As Integer
        Dim dset As DataSet
        Dim drow As DataRow
        Dim sLocalizadorExpediente As String
        Dim Cexpediente As New Expediente
        Dim cArquitecto As New Arquitectos.Arquitecto
        Dim comentario As String
        Dim sUsuarioNombre As String
        Try
            sLocalizadorExpediente = Cexpediente.DameExpedienteCodigo(iIdExpediente)
            If sLocalizadorExpediente = "" Then sLocalizadorExpediente = iIdExpediente.ToString

            ' Used as the audit comment for every entity write below; for example, expediente 500
            ' with no code and document 12 give "500,12, promotor".
            comentario = sLocalizadorExpediente & "," & iIdDocumento.ToString & ", promotor"

            sUsuarioNombre = "Col." & CStr(cArquitecto.GetIdColegiadoFromIdEntidad(iIdEntidadPropietario))

            ' A caller's transaction is reused and left for the caller to commit and close;
            ' otherwise this method owns a new one.
            If dbtransGlobal Is Nothing Then
                dbtrans = Database.Item("DBCentral").OpenTransaction
            Else
                dbtrans = dbtransGlobal
            End If
            dbconexion = dbtrans.Connection

            If iIdEncargante = -1 Then
                idPromotor = -1
                contacto = cEntidad.WebCeGetIdEntidadActualDeEntidad(dbtrans, -1, iIdEntidadPropietario, sNif)
                If contacto = -1 Then
                    idPromotor = cEntidad.WebCeInsertaEntidadActualYCopia(dbtrans, True, _
                                                      contacto, _
                                                      sNif, _
                                                      iTipoEntidad, _
                                                      sNombre, sApellido1, sApellido2, _
                                                      iTipoOrganismo, _
                                                      sObservaciones, _
                                                      dTableInfoContacto, _
                                                      ComponentesDeServidor.Constantes.TiposProfesionales.NADA, _
                                                      "", iIdEntidadPropietario, sUsuario, comentario, sUsuarioNombre)
                Else
                    ' Continuing with the found id sends the existing entity down the update path
                    ' below instead of inserting it again.
                    iIdEncargante = contacto
                End If
            End If


            If iIdEncargante > 0 Then
                contacto = cEntidad.WebCeGetIdEntidadActualDeEntidad(dbtrans, iIdEncargante, iIdEntidadPropietario, "")
                idPromotor = cEntidad.WebCeActualizaEntidadActualYCreaoActualizaCopia(dbtrans, True, contacto, -1, _
                                                      iTipoEntidad, _
                                                      sNif, _
                                                      sNombre, sApellido1, sApellido2, _
                                                      ComponentesDeServidor.Constantes.TiposOrganismos.Promotor, _
                                                      sObservaciones, dTableInfoContacto, _
                                                      ComponentesDeServidor.Constantes.TiposProfesionales.NADA, _
                                                      "", iIdEntidadPropietario, _
                                                      sUsuario, comentario, sUsuarioNombre & " Inserta Entidad Encargante copia con nif " & sNif & " para trabajo a partir de entidad actual existente  " & contacto.ToString & ".")
            End If
            ' Runs on every path, including when contacto is -1 or 0, and copies the entity data
            ' to the other colegiados of the work under user "sa".
            cEntidad.WebCeCrearOActualizarEntidadActualAOtrosColegiadosEnTrabajo(dbtrans, True, contacto, idPromotor, _
                                                       sNif, _
                                                       iTipoEntidad, _
                                                       sNombre, sApellido1, sApellido2, _
                                                       iTipoOrganismo, _
                                                       sObservaciones, dTableInfoContacto, _
                                                       ComponentesDeServidor.Constantes.TiposProfesionales.NADA, _
                                                       "", dtColegiados, iIdEntidadPropietario, "sa", comentario, sUsuarioNombre)

            If idPromotor > 0 Then
                ' Tries the update first; if no encargante row exists for this promoter, one is
                ' inserted with the percentage.
                If ActualizarEncarganteDeDocumento(dbtrans, iIdExpediente, iIdDocumento, idPromotor, dtPorcentaje, sUsuario, "", "", "", "", Nothing) = False Then
                    InsertarEncarganteDeDocumento(dbtrans, iIdExpediente, iIdDocumento, idPromotor, dtPorcentaje, New Object() {sUsuario})
                End If
                IncluirInformacionEntidadEncarganteEnDocumento(dbtrans, iIdExpediente, iIdDocumento, idPromotor, sNif, sNombre, sApellido1, sApellido2, dTableInfoContacto, sUsuario)
                ' The equal split is recomputed after the link so that the new promoter is
                ' included in it.
                If bPorcentajeEquitativo Then
                    cDocumento = New Documento
                    cDocumento.ActualizaPorcentajeEquitativoEncargantes(dbtrans, iIdExpediente, iIdDocumento, sUsuario)
                End If

                ' 219 is the title id the alta flow above uses for encomenda documents. Only those
                ' documents pass the promoter on to the documents created from them that have no
                ' fecha_visado and are not marked [Anulado].
                If cDocumento.iDameIdTituloDocumento(dbtrans, iIdExpediente, iIdDocumento) = 219 Then
                    dset = DameDocumentosCreadosAPartirEncomenda(dbtrans, iIdExpediente, iIdDocumento)

                    For Each drow In dset.Tables(0).Rows
                        If drow("fecha_visado") Is DBNull.Value And drow("titulo_complementario").ToString.IndexOf("[Anulado]") = -1 Then
                            ' Derived documents get a plain insert rather than the
                            ' update-or-insert used for the main document.
                            InsertarEncarganteDeDocumento(dbtrans, iIdExpediente, drow("id_documento"), idPromotor, dtPorcentaje, New Object() {sUsuario})
                            IncluirInformacionEntidadEncarganteEnDocumento(dbtrans, iIdExpediente, drow("id_documento"), idPromotor, sNif, sNombre, sApellido1, sApellido2, dTableInfoContacto, sUsuario)
                        End If
                    Next
                End If
            End If

            ' Runs whether or not a promoter copy was produced, after all document links are made.
            cEntidad.WebCeInsertaActualizaEntidadActualColegio(dbtrans, True, contacto, _
                                                 sNif, _
                                                 iTipoEntidad, _
                                                 sNombre, sApellido1, sApellido2, _
                                                 iTipoOrganismo, _
                                                 sObservaciones, dTableInfoContacto, _
                                                 iIdEntidadPropietario, sUsuario, comentario, " Inserta-actualiza Entidad Encargante copia para TORTAFEN " & sNif)


            ' Commits only a transaction this method owns; a shared one is committed by the
            ' caller.
            If dbtransGlobal Is Nothing Then dbtrans.Commit()
            Return idPromotor


        Catch ex As Generic.Log.LogSavedException
            If dbtransGlobal Is Nothing AndAlso dbtrans IsNot Nothing Then dbtrans.Rollback()
            Throw ex
        Catch ex As Exception
            If dbtransGlobal Is Nothing AndAlso dbtrans IsNot Nothing Then dbtrans.Rollback()
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' The owned transaction and its connection are closed here; a shared transaction is
            ' left untouched.
            If dbtransGlobal Is Nothing AndAlso dbtrans IsNot Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbtrans)
                Database.Item("DBCentral").CloseConnection(dbconexion)
            End If
            Cexpediente = Nothing
            cArquitecto = Nothing
        End Try

    End Function

End Class
