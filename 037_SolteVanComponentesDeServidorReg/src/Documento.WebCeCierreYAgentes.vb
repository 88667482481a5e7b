' Closes a work submitted through WebCe and registers the people attached to a document, as part
' of Documento. The close runs one DBCentral transaction: it may assign a new case code, moves the
' delivery files into the document-structure folder, repoints the file rows and marks the work as
' Presentado. After the commit it appends the state history. The other methods build small
' DataTables from incoming rows and pass them to overloads that do the registering. Nearly every
' method logs an unexpected exception once and rethrows it as LogSavedException, while an existing
' LogSavedException passes through unchanged.
Imports System.IO
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad


Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "WEBCE"
    ''' <summary>
    ''' Returns True when the whole close succeeds; on any exception it rolls back, tries to remove
    ''' a destination folder and returns False. The exception is not rethrown. iIdExpediente is the
    ''' numeric case id, which names the temporary upload folder; sCodigoExpediente is the case
    ''' code, which names the folders under the document-structure root.
    ''' </summary>
    Private Function WebCeOperacionesCerrarTrabajo(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraEntrega As Integer, ByVal dTableEstructuras As DataTable, dTableArchivos As DataTable, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal sUsuario As String) As Boolean
        Dim dTransact As IDbTransaction = Nothing
        Dim dbConnection As IDbConnection
        Dim oExpediente As Expediente = New Expediente
        Dim lOEstructuraDocumental As EstructuraDocumental = New EstructuraDocumental
        Dim sCodigoExpediente As String = ""
        ' There are two roots. Uploads wait under the WebCe temporary root, keyed by numeric id;
        ' closed deliveries live under the structure root, keyed by case code.
        Dim sRutaBaseWebCe As String = lOEstructuraDocumental.DameRutaBaseWebCeDirectorioArchivosTemporal
        Dim sRutaBase As String = lOEstructuraDocumental.DameRutaBaseEstructuraDocumental
        Dim bUsuarioExterno As Boolean = False
        Dim sCarpetaExpediente As String
        ' The setting is converted implicitly to Byte when the method starts, before the Try. A
        ' missing value or one outside 0 to 255 therefore throws straight to the caller instead of
        ' returning False.
        Dim iCodDelegacion As Byte = Configuration.ConfigurationManager.AppSettings.Get("CodDelegacionDigital")

        Try
            ' An empty code skips the check, so bUsuarioExterno stays False and the code may be
            ' regenerated below.
            sCodigoExpediente = oExpediente.DameExpedienteCodigo(iIdExpediente)
            If sCodigoExpediente <> "" Then
                If oExpediente.bCompruebaSiEsCodigoExpedienteTORTAFEN(sCodigoExpediente) Then
                    bUsuarioExterno = True
                End If
            End If

            ' This is read before the transaction opens. It decides which folder the files come
            ' from and whether Presentado is set, and it is compared against the state inserts
            ' made after the commit.
            Dim bYaEstabaEnTramit As Boolean = Me.ComprobarEstados(iIdExpediente, iIdTrabajo, EstadosDocumento.EnTramite)

            ' The code updates, path updates, folder-name assignment and Presentado mark all share
            ' this transaction. The file copies below are not part of it, so a rollback does not
            ' undo them.
            dTransact = Database.Item("DBCentral").OpenTransaction
            dbConnection = dTransact.Connection

            ' A new case code and archive code are assigned only for codes not recognised by
            ' bCompruebaSiEsCodigoExpedienteTORTAFEN, and only while Presentado is null or 0. The
            ' first pass sets Presentado to 1 in this same transaction, so later calls keep the
            ' existing code.
            If Not bUsuarioExterno And (Me.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "Presentado") Is Nothing OrElse Me.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "Presentado") = 0) Then
                sCodigoExpediente = iIdExpediente.ToString
                ' The generated code replaces the earlier value and names every destination path
                ' built below. The code, the archive code and the entry date are each written in
                ' the transaction with the user as audit value.
                sCodigoExpediente = oExpediente.GetCodigoGeneralNuevoExpediente(dTransact, Now, 9, True)

                oExpediente.UpdateExpedienteCodigo(dTransact, iIdExpediente, sCodigoExpediente, New Object() {sUsuario})
                oExpediente.UpdateExpedienteCodigoArchivo(dTransact, iIdExpediente, oExpediente.GetCodigoArchivoNuevoExpediente(dTransact, Now, iCodDelegacion, True), New Object() {sUsuario})
                oExpediente.UpdateExpedienteFechaEntrada(dTransact, iIdExpediente, Now, New Object() {sUsuario})

                LogServer.SaveEventInLogFile("expediente creado:" & sCodigoExpediente)
            End If

            ' Returns the name of the delivery subfolder under the work, which both branches use
            ' as the destination. If this call throws, sCarpetaExpediente stays Nothing, which VB
            ' compares as equal to "", so the catch skips the folder cleanup.
            sCarpetaExpediente = lOEstructuraDocumental.WebCeCerrarEntrega(dTransact, iIdExpediente, iIdTrabajo, iIdEstructuraEntrega, dTableEstructuras, New Object() {sUsuario})

            ' First close: the files are still in the temporary root under the numeric id.
            ' Example: id 120, work 3, folder F gives rows repointed from "120\3\CARPETA_ENTREGA"
            ' to "<code>\3\F", and files copied from sRutaBaseWebCe\120\3\CARPETA_ENTREGA to
            ' sRutaBase\<code>\3\F.
            If Not bYaEstabaEnTramit Then

                lOEstructuraDocumental.WebCeActualizarRutaEstructurasArchivo(dTransact, dTableArchivos, iIdExpediente.ToString & "\" & iIdTrabajo.ToString & "\" & CARPETA_ENTREGA, sCodigoExpediente & "\" & iIdTrabajo.ToString & "\" & sCarpetaExpediente.ToString, False, New Object() {sUsuario})

                Generic.ServiceComponents.IOUtils.CopyDirectories(sRutaBaseWebCe & "\" & iIdExpediente & "\" & iIdTrabajo.ToString & "\" & CARPETA_ENTREGA, sRutaBase & "\" & sCodigoExpediente & "\" & iIdTrabajo.ToString & "\" & sCarpetaExpediente.ToString)
            Else

                lOEstructuraDocumental.WebCeActualizarRutaEstructurasArchivo(dTransact, dTableArchivos, sCodigoExpediente & "\" & iIdTrabajo.ToString & "\" & CARPETA_ENTREGA, sCodigoExpediente & "\" & iIdTrabajo.ToString & "\" & sCarpetaExpediente.ToString, False, New Object() {sUsuario})
                IO.Directory.CreateDirectory(sRutaBase & "\" & sCodigoExpediente & "\" & iIdTrabajo.ToString & "\" & sCarpetaExpediente.ToString)

                LogServer.SaveErrorInLogFile(" copiando de   " & sRutaBase & "\" & sCodigoExpediente & "\" & iIdTrabajo.ToString & "\" & CARPETA_ENTREGA & "     a    " & sRutaBase & "\" & sCodigoExpediente & "\" & iIdTrabajo.ToString & "\" & sCarpetaExpediente.ToString)

                Generic.ServiceComponents.IOUtils.CopyDirectories(sRutaBase & "\" & sCodigoExpediente & "\" & iIdTrabajo.ToString & "\" & CARPETA_ENTREGA, sRutaBase & "\" & sCodigoExpediente & "\" & iIdTrabajo.ToString & "\" & sCarpetaExpediente.ToString)
            End If

            ' Presentado is written only on the first close, inside the same transaction as the
            ' code change.
            If Not bYaEstabaEnTramit Then
                Me.WebCeMarcarTrabajoComoPresentado(dTransact, iIdExpediente, iIdTrabajo, New Object() {sUsuario})
            End If

            ' The state inserts and entry-date update below run after the commit and outside the
            ' transaction, which is why Nothing is passed as the transaction.
            dTransact.Commit()

            ' A work that never reached IncorporadoAGestion gets Entregado, IncorporadoAGestion
            ' and EnTramite in that order, plus its entry date. A work that already reached it
            ' only gets PendienteAprobadoTecnico.
            If Not Me.ComprobarEstados(iIdExpediente, iIdTrabajo, EstadosDocumento.IncorporadoAGestion) Then
                Me.InsertarEstadoDocumento(iIdTrabajo, iIdExpediente, EstadosDocumento.Entregado, New Object() {sUsuario})
                Me.InsertarEstadoDocumento(iIdTrabajo, iIdExpediente, EstadosDocumento.IncorporadoAGestion, New Object() {sUsuario})
                Me.InsertarEstadoDocumento(iIdTrabajo, iIdExpediente, EstadosDocumento.EnTramite, New Object() {sUsuario})

                Me.UpdateTrabajoFechaEntrada(Nothing, iIdExpediente, iIdTrabajo, Now, New Object() {sUsuario})
            Else
                Me.InsertarEstadoDocumento(iIdTrabajo, iIdExpediente, EstadosDocumento.PendienteAprobadoTecnico, New Object() {sUsuario})

            End If

            ' Pauses one second, then removes the whole temporary folder id\work, including the
            ' delivery subfolder copied above.
            Threading.Thread.Sleep(1000)
            Generic.ServiceComponents.IOUtils.DeleteDirectories(sRutaBaseWebCe & "\" & iIdExpediente.ToString & "\" & iIdTrabajo.ToString)
            Return True

        Catch oLogEx As LogSavedException
            If dTransact IsNot Nothing Then
                dTransact.Rollback()
            End If
            Try
                ' The path is built from the numeric id, the work and the delivery folder name.
                ' Any error while deleting is swallowed so the method still returns False.
                If sCarpetaExpediente <> "" Then
                    Generic.ServiceComponents.IOUtils.DeleteDirectories(sRutaBase & "\" & iIdExpediente.ToString & "\" & iIdTrabajo.ToString & "\" & sCarpetaExpediente.ToString)
                End If
            Catch ex As Exception

            End Try

            Return False
        Catch ex As Exception
            If dTransact IsNot Nothing Then
                dTransact.Rollback()
            End If
            Try
                If sCarpetaExpediente <> "" Then
                    Generic.ServiceComponents.IOUtils.DeleteDirectories(sRutaBase & "\" & iIdExpediente.ToString & "\" & iIdTrabajo.ToString & "\" & sCarpetaExpediente.ToString)
                End If
            Catch

            End Try

            Return False
        Finally
            ' Only the local reference is released; the Expediente object and the connection are
            ' left as they are.
            lOEstructuraDocumental = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets Presentado to 1 through the command from dbCmdUpdateDocumentoPresentado, enlisted in
    ''' the caller's transaction. iIdTrabajo is Byte, so an Integer work id above 255 fails when
    ''' converted at the call.
    ''' </summary>
    Private Sub WebCeMarcarTrabajoComoPresentado(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Byte, ByVal oAuditValues() As Object)
        Dim command As IDbCommand

        Try

            command = dbCmdUpdateDocumentoPresentado(iIdExpediente, iIdTrabajo, 1)

            command.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(command)

        Catch oLogExc As LogSavedException
            Throw oLogExc

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Returns the value from ExecuteQuery for the entry-date update and always disposes the
    ''' command in Finally. It accepts a Nothing transaction, which is how the close calls it after
    ''' committing.
    ''' </summary>
    Public Function UpdateTrabajoFechaEntrada(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Byte, ByVal dtFechaEntrada As Date, ByVal oAuditUpdate() As Object) As Integer
        Dim command As IDbCommand

        Try
            command = dbCmdUpdateTrabajoFechaEntrada(iIdExpediente, iIdTrabajo, dtFechaEntrada, oAuditUpdate)
            command.Transaction = dbtrans

            Return Database.Item("DBCentral").ExecuteQuery(command)

        Catch oLogExc As LogSavedException
            Throw oLogExc

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            ' The command is still Nothing if building it threw, so the guard keeps Finally from
            ' failing.
            If command IsNot Nothing Then
                command.Dispose()
                command = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Trims the incident dataset in place by dropping two tables and the two audit columns of
    ''' Incidencias. Any error, such as a missing Incidencias table, is swallowed, leaving whatever
    ''' was already removed.
    ''' </summary>
    Private Sub WebCeFormateardSetIncidencias(ByRef dSet As DataSet)
        Try

            If dSet.Tables.Contains("DelegacionTramite") Then dSet.Tables.Remove("DelegacionTramite")
            If dSet.Tables.Contains("PendienteModificacionTecnica") Then dSet.Tables.Remove("PendienteModificacionTecnica")

            If dSet.Tables("Incidencias").Columns.Contains("Alta") Then dSet.Tables("Incidencias").Columns.Remove("Alta")
            If dSet.Tables("Incidencias").Columns.Contains("Ultima_modificacion") Then dSet.Tables("Incidencias").Columns.Remove("Ultima_Modificacion")

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Works in two passes. Rows with id_sociedad &gt; 0 go into a member table first. Then each
    ''' row whose id_sociedad is DBNull or 0 is registered with the members whose id_sociedad equals
    ''' that row's id_colegiado. Example: row A (colegiado 50, sociedad 0) and row B (colegiado 7,
    ''' sociedad 50) register A once, with B as its member.
    ''' </summary>
    Private Sub WebCeDarDeAltaColegiadosEnDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal dtColegiados As DataTable, ByVal iIdEntidadPropietario As Integer, ByVal oAuditValues() As Object)
        Dim oRow As DataRow
        Dim dtMiembrosDeColectivo As DataTable
        Try
            dtMiembrosDeColectivo = WebCePreparadtColegiadosParaAltaMiembrosDeSociedadesEnDocumento(dbtrans, iIdExpediente, iIdTrabajo, dtColegiados, iIdEntidadPropietario, oAuditValues)

            For Each oRow In dtColegiados.Rows
                If oRow("id_sociedad") Is DBNull.Value OrElse oRow("id_sociedad") = 0 Then
                    ' The filter uses DataViewRowState.Added because the member rows were added
                    ' without AcceptChanges, so all of them are still in the Added state.
                    DardeAltaColegiadoDeDocumento(dbtrans, iIdExpediente, iIdTrabajo, oRow("id_colegiado"), oRow("ids_funciones"), oRow("porcentaje"), 1, New DataView(dtMiembrosDeColectivo, "id_sociedad=" & oRow("id_colegiado"), "", DataViewRowState.Added).ToTable(), 9, oRow("porcentaje_equitativo"), oAuditValues)
                End If
            Next


        Catch oLogExc As LogSavedException
            Throw oLogExc
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Builds the member table with five string-typed columns and one row per collaborator with
    ''' id_sociedad &gt; 0. Porcentaje is always 0, rows with a null, zero or negative id_sociedad
    ''' are left out, and the table is empty when no row qualifies.
    ''' </summary>
    Private Function WebCePreparadtColegiadosParaAltaMiembrosDeSociedadesEnDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal dtColegiados As DataTable, ByVal iIdEntidadPropietario As Integer, ByVal oAuditValues() As Object) As DataTable
        Dim dtMiembrosDeColectivo As DataTable
        Dim oRowColegiado As DataRow
        Try

            dtMiembrosDeColectivo = New DataTable
            dtMiembrosDeColectivo.Columns.Add("Id_Sociedad")
            dtMiembrosDeColectivo.Columns.Add("Id_Colegiado_Actual")
            dtMiembrosDeColectivo.Columns.Add("Porcentaje")
            dtMiembrosDeColectivo.Columns.Add("Firma")
            dtMiembrosDeColectivo.Columns.Add("Ids_Funciones")

            For Each oRowColegiado In dtColegiados.Rows
                If Not oRowColegiado("id_sociedad") Is DBNull.Value AndAlso oRowColegiado("id_sociedad") > 0 Then
                    dtMiembrosDeColectivo.Rows.Add(oRowColegiado("id_sociedad"), oRowColegiado("id_colegiado"), 0, oRowColegiado("firma"), oRowColegiado("ids_funciones"))
                End If
            Next
        Catch oLogExc As LogSavedException
            Throw oLogExc
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

        Return dtMiembrosDeColectivo
    End Function

    ''' <summary>
    ''' Registers each promoter row in order within dbtrans. The first failure stops the loop, and
    ''' the rows already registered are left to the caller's transaction.
    ''' </summary>
    Public Sub WebCeDarDeAltaPromotoresEnDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal dtPromotores As DataTable, ByVal dtColegiados As DataTable, ByVal iIdEntidadPropietario As Integer, ByVal oAuditValues() As Object)
        Dim oRow As DataRow

        Try

            For Each oRow In dtPromotores.Rows
                WebCeDarDeAltaPromotorEnDocumento(dbtrans, iIdExpediente, iIdTrabajo, oRow, dtColegiados, iIdEntidadPropietario, oAuditValues)
            Next

        Catch oLogExc As LogSavedException
            Throw oLogExc
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Puts the promoter's address columns into a one-row table and calls the overload. apellido1,
    ''' apellido2 and nif_representado become "" and id_tipo_organismo becomes 0 when DBNull; other
    ''' fields pass as they are. Only the first audit value is forwarded, with False as the last
    ''' argument.
    ''' </summary>
    Private Sub WebCeDarDeAltaPromotorEnDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal dRowPromotor As DataRow, ByVal dtColegiados As DataTable, ByVal iIdEntidadPropietario As Integer, ByVal oAuditValues() As Object)
        Dim dtDomicilio As DataTable
        Try

            dtDomicilio = New DataTable

            dtDomicilio.Columns.Add("id_domicilio")
            dtDomicilio.Columns.Add("Calle")
            dtDomicilio.Columns.Add("Numero")
            dtDomicilio.Columns.Add("Piso")
            dtDomicilio.Columns.Add("Codigo_Postal")
            dtDomicilio.Columns.Add("id_Concello")
            dtDomicilio.Columns.Add("Telefono")
            dtDomicilio.Columns.Add("Mail")

            dtDomicilio.Rows.Add(dRowPromotor("id_domicilio"), dRowPromotor("calle"), dRowPromotor("numero"), dRowPromotor("piso"), dRowPromotor("codigo_postal"), dRowPromotor("id_concello"), dRowPromotor("telefono"), dRowPromotor("mail"))
            WebCeDarDeAltaPromotorEnDocumento(dbtrans, iIdExpediente, iIdTrabajo, dRowPromotor("id_entidad"), dRowPromotor("porcentaje"), dRowPromotor("nif"), dRowPromotor("Id_Tipo_Entidad"), dRowPromotor("nombre"), IIf(dRowPromotor("apellido1") Is DBNull.Value, "", dRowPromotor("apellido1")), IIf(dRowPromotor("apellido2") Is DBNull.Value, "", dRowPromotor("apellido2")), IIf(dRowPromotor("id_tipo_organismo") Is DBNull.Value, 0, dRowPromotor("id_tipo_organismo")), "", dtDomicilio, dRowPromotor("porcentaje_equitativo"), IIf(dRowPromotor("nif_representado") Is DBNull.Value, "", dRowPromotor("nif_representado")), dtColegiados, iIdEntidadPropietario, oAuditValues(0), False)

        Catch oLogExc As LogSavedException
            Throw oLogExc
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Same reshaping as the insert path, but it updates the promoter already linked as
    ''' iIdEntidadEncarganteEnTrabajo. Mail and telefono are also passed as separate arguments with
    ''' DBNull turned into "", while the address table keeps the raw values.
    ''' </summary>
    Private Sub WebCeActualizarPromotorEnDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEntidadEncarganteEnTrabajo As Integer, ByVal dRowPromotor As DataRow, ByVal dtColegiados As DataTable, ByVal iIdEntidadPropietario As Integer, ByVal oAuditValues() As Object)
        Dim dtDomicilio As DataTable
        Try

            dtDomicilio = New DataTable

            dtDomicilio.Columns.Add("id_domicilio")
            dtDomicilio.Columns.Add("Calle")
            dtDomicilio.Columns.Add("Numero")
            dtDomicilio.Columns.Add("Piso")
            dtDomicilio.Columns.Add("Codigo_Postal")
            dtDomicilio.Columns.Add("id_Concello")
            dtDomicilio.Columns.Add("Telefono")
            dtDomicilio.Columns.Add("Mail")

            dtDomicilio.Rows.Add(dRowPromotor("id_domicilio"), dRowPromotor("calle"), dRowPromotor("numero"), dRowPromotor("piso"), dRowPromotor("codigo_postal"), dRowPromotor("id_concello"), dRowPromotor("telefono"), dRowPromotor("mail"))


            ' Logs the incoming entity id and percentage through the error log before the update.
            LogServer.SaveErrorInLogFile("viene " & iIdEntidadEncarganteEnTrabajo & "," & dRowPromotor("porcentaje"))

            WebCeActualizarPromotorEnDocumento(dbtrans, iIdExpediente, iIdTrabajo, iIdEntidadEncarganteEnTrabajo, dRowPromotor("porcentaje"), dRowPromotor("nif"), dRowPromotor("Id_Tipo_Entidad"), dRowPromotor("nombre"), IIf(dRowPromotor("apellido1") Is DBNull.Value, "", dRowPromotor("apellido1")), IIf(dRowPromotor("apellido2") Is DBNull.Value, "", dRowPromotor("apellido2")), IIf(dRowPromotor("id_tipo_organismo") Is DBNull.Value, 0, dRowPromotor("id_tipo_organismo")), "", dtDomicilio, IIf(dRowPromotor("mail") Is DBNull.Value, "", dRowPromotor("mail")), IIf(dRowPromotor("telefono") Is DBNull.Value, "", dRowPromotor("telefono")), dRowPromotor("porcentaje_equitativo"), IIf(dRowPromotor("nif_representado") Is DBNull.Value, "", dRowPromotor("nif_representado")), dtColegiados, iIdEntidadPropietario, oAuditValues(0))


        Catch oLogExc As LogSavedException
            Throw oLogExc
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' For every encargante and then every profesional of the document, this marks the entity as
    ''' consolidated, reads its data and copies it into the document. A failure in the consolidation
    ''' step is only logged, so the loop continues.
    ''' </summary>
    Public Sub WebCeConsolidarPromotoresDeTrabajo(ByVal dbtrans As IDbTransaction, ByVal iidExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String, ByVal sCodigoDocumento As String)
        Dim lOEntidad As New Entidad
        Dim dSetPromotorEncargante As New DataSet
        Dim oRow As DataRow
        Dim oRow2 As DataRow
        Dim sApellido1Encargante As String = ""
        Dim sApellido2Encargante As String = ""

        Try

            For Each oRow In DameEncargantesDeDocumento(dbtrans, iidExpediente, iIdDocumento, True).Tables(0).Rows

                Try
                    lOEntidad.WebCeUpdateConsolidarEntidadesPropietario(dbtrans, oRow("id_encargante"), -1, sUsuario, sCodigoDocumento)
                Catch ex As Exception
                    LogServer.SaveErrorInLogFile(ex)
                End Try

                ' Row 0 must exist. If the entity returns no data, the index fails and the whole
                ' method ends with a LogSavedException.
                dSetPromotorEncargante = lOEntidad.WebCeGetEntidadDatos(dbtrans, oRow("id_encargante"), 2, True)
                oRow2 = dSetPromotorEncargante.Tables(0).Rows(0)

                If dSetPromotorEncargante.Tables(0).Columns.Contains("apellido1") Then sApellido1Encargante = oRow2("apellido1")
                If dSetPromotorEncargante.Tables(0).Columns.Contains("apellido2") Then sApellido2Encargante = oRow2("apellido2")
                IncluirInformacionEntidadEncarganteEnDocumento(dbtrans, iidExpediente, iIdDocumento, oRow("id_encargante"), oRow2("nif"), oRow2("Nombre"), sApellido1Encargante, sApellido2Encargante, dSetPromotorEncargante.Tables(0), sUsuario)
            Next
            ' The professionals go through the same consolidate, read and copy sequence, using
            ' id_profesional and the professional-specific include method.
            For Each oRow In DameProfesionalesDeDocumento(dbtrans, iidExpediente, iIdDocumento).Tables(0).Rows
                Try
                    lOEntidad.WebCeUpdateConsolidarEntidadesPropietario(dbtrans, oRow("id_profesional"), -1, sUsuario, sCodigoDocumento)
                Catch ex As Exception
                    LogServer.SaveErrorInLogFile(ex)
                End Try

                dSetPromotorEncargante = lOEntidad.WebCeGetEntidadDatos(dbtrans, oRow("id_profesional"), 2, True)
                oRow2 = dSetPromotorEncargante.Tables(0).Rows(0)

                If dSetPromotorEncargante.Tables(0).Columns.Contains("apellido1") Then sApellido1Encargante = oRow2("apellido1")
                If dSetPromotorEncargante.Tables(0).Columns.Contains("apellido2") Then sApellido2Encargante = oRow2("apellido2")

                IncluirInformacionEntidadProfesionalEnDocumento(dbtrans, iidExpediente, iIdDocumento, oRow("id_profesional"), oRow2("nif"), oRow2("Nombre"), sApellido1Encargante, sApellido2Encargante, dSetPromotorEncargante.Tables(0), sUsuario)
            Next

        Catch oLogExc As LogSavedException
            Throw oLogExc
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region

End Class
