' Brings this client's data into line with the server after synchronisation. Documents the server
' lists for resynchronisation are checked against the local store, marked as resynchronised or
' deleted on the client, and reported back together with local delivered documents. Entity fusions
' are fetched in pages, ordered by modification date, given local destination rows, and then
' merged. Certificates are applied inside one DBCentral transaction that is committed or rolled
' back as a whole. Every method logs an unexpected exception once and replaces it with
' LogSavedException, and it rethrows an incoming LogSavedException unchanged so that callers never
' log the same failure twice.
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.AppUpdater
Imports Generic.Databases

Imports Gui.Forms

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.EstadoDeUsuario
Imports SolteVan.ComponentesDeServidor.Entidades

Partial Public Class EnviarRecibir
    Implements IDisposable

#Region "Comprueba Estado Documentos Tras Sincronizacion"
    ''' <summary>
    ''' Marks each row of the first table by whether the document still exists locally, then reports
    ''' the marked set to the server. Because dSetDocs is ByRef, the caller's variable is disposed
    ''' and set to Nothing on exit, even when an exception occurs.
    ''' </summary>
    Private Sub CompruebaEstadoDocsTrasSincronizacion(ByRef dSetDocs As DataSet)

        Dim doc As Documento = Nothing

        Try
            doc = New Documento()

            ' An empty table skips the marking but is still sent on, so the server also receives
            ' the delivered-documents set on every call.
            If dSetDocs.Tables(0).Rows.Count > 0 Then
                Dim bExiste As Boolean
                For Each dRow As DataRow In dSetDocs.Tables(0).Rows
                    ' Existence is looked up by the pair Id_Expediente and Id_Documento. For
                    ' example, a row whose document has been removed locally is marked
                    ' EliminadoEnCliente.
                    bExiste = doc.bExisteDocumento(dRow("Id_Expediente"), dRow("Id_Documento"))
                    If bExiste = True Then
                        dRow("Id_Estado_Resincronizacion") = ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.Resincronizado
                    Else
                        dRow("Id_Estado_Resincronizacion") = ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.EliminadoEnCliente
                    End If
                Next
            End If

            ' Runs before the Finally block disposes dSetDocs, so the marked rows are serialised
            ' while they are still alive.
            SincronizaEstadoDocResincronizados_DocRetirados(dSetDocs)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If doc IsNot Nothing Then
                doc = Nothing
            End If

            If dSetDocs IsNot Nothing Then
                dSetDocs.Dispose()
                dSetDocs = Nothing
            End If
        End Try
    End Sub
#End Region

#Region "Documentos a resincronizar"

    ''' <summary>
    ''' Obtiene la tabla de documentos a resincronizar
    ''' </summary>
    ''' <param name="sEnvioDatosWebService">Estado en el envío de datos en el que se desea</param>
    ''' <returns>Un DataSet con la tabla de documentos</returns>
    Private Function ObtieneTablaDocumentosAResincronizar(ByVal sEnvioDatosWebService As String) As DataSet
        Dim resultadoTable As DataSet = Nothing
        Dim objAutenticacion As Autenticacion = Nothing
        Dim sSerial As String = Nothing
        Dim sSerialFirmado As String = Nothing
        Dim sEnvioLoteLlaves As String = Nothing

        Try
            'Introducimos el Token
            Dim dlgResultadoto As DialogResult
            Dim bEntrada As Boolean
            ' The token window is shown only when no token is registered yet. Cancelling it leaves
            ' bEntrada False, so the request is never sent.
            If Not EstadoDeUsuario.TokenIntroducido Then
                dlgResultadoto = WinMsgForm.ShowTokenWindow(ResourcesPool.GetString("TextInsertarToken"))
                If (dlgResultadoto = DialogResult.Cancel) Then bEntrada = False Else bEntrada = True
            Else
                bEntrada = True
            End If

            ' TokenIntroducido is checked again because closing the window with a result other
            ' than Cancel does not by itself prove that a token was registered.
            If bEntrada = True AndAlso EstadoDeUsuario.TokenIntroducido Then
                objAutenticacion = New Autenticacion
                ' Fills sSerial and sSerialFirmado through their ByRef parameters. Each call to
                ' EjecutarConAutentificacion uses this pair as its credentials.
                objAutenticacion.ObtenerNumSerieTokenYFirmaDelMismo(sSerial, sSerialFirmado)

                ' Lets the UI repaint and handle input between the token signature and the
                ' blocking web service call.
                Application.DoEvents()

                ' The server-side class is named through GetType(EnviarRecibirServidor).Name and
                ' the operation by name, with the caller's state string as its only argument.
                sEnvioLoteLlaves = AccesoWebService.EjecutarConAutentificacion(sSerial, sSerialFirmado, GetType(EnviarRecibirServidor).Name, "DameDocumentosResincronizar", sEnvioDatosWebService)

                Application.DoEvents()
                ' A reply that starts with "<" is treated as XML data, and any other reply as an
                ' error text to show. In the error case, and when no token is available, the
                ' function returns Nothing rather than an empty DataSet.
                If Not sEnvioLoteLlaves.StartsWith("<") Then
                    WinMsgForm.ShowError(sEnvioLoteLlaves)
                Else
                    resultadoTable = New DataSet
                    resultadoTable = XmlUtils.GetDataSetFromXmlString(sEnvioLoteLlaves)
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorTokenNecesario"))
            End If

            Return resultadoTable
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            ' The raw reply, if one arrived, is logged next to the exception so that a failed XML
            ' parse can be diagnosed.
            LogServer.SaveErrorInLogFile(ex, sEnvioLoteLlaves)
            Throw New LogSavedException
        Finally
            If objAutenticacion IsNot Nothing Then objAutenticacion = Nothing
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Sends two sets to the server: the resynchronized documents with their marks, and the
    ''' local documents delivered complete (Entregado) that are not held (Retenido).
    ''' An error reply is only shown; the XML reply is not read.
    ''' </summary>
    Private Sub SincronizaEstadoDocResincronizados_DocRetirados(ByVal dSetResincronizados As DataSet)

        Dim iEstadosDocEnEvidencia() As Integer = {EstadosDocumento.Retenido}
        Dim objAutenticacion As Autenticacion = Nothing
        Dim doc As Documento = Nothing
        Dim sSerialEncriptado As String = Nothing
        Dim sSerialFirmado As String = Nothing
        Dim sResultado As String = Nothing

        Try
            Dim dSetDocs As New DataSet

            doc = New Documento()

            ' Fetches local documents in the Entregado state. iEstadosDocEnEvidencia carries
            ' Retenido so that held documents are left out.
            dSetDocs = doc.DameDocumentosCuyoEstado(EstadosDocumento.Entregado, Nothing, iEstadosDocEnEvidencia, "", "")

            Dim sEnvioDatosDocs As String
            ' Both sets are serialised with their schema, so the server receives the column types
            ' together with the rows.
            sEnvioDatosDocs = XmlUtils.GetXmlDataAndSchemaFromDataset(dSetDocs)
            Dim sEnvioDatosResincronizados As String
            sEnvioDatosResincronizados = XmlUtils.GetXmlDataAndSchemaFromDataset(dSetResincronizados)

            objAutenticacion = New Autenticacion
            objAutenticacion.ObtenerNumSerieTokenYFirmaDelMismo(sSerialEncriptado, sSerialFirmado)
            Application.DoEvents()

            ' Sends the resynchronised marks, the delivered documents and the user's entity id in
            ' one authenticated call.
            sResultado = AccesoWebService.EjecutarConAutentificacion(sSerialEncriptado, sSerialFirmado, GetType(ComponentesDeServidor.Sincronizacion.EnviarRecibirServidor).Name, "ActualizaEstadosDocumentosResincronizados", sEnvioDatosResincronizados, sEnvioDatosDocs, EstadoDeUsuario.IdEntidadUsuario)
            Application.DoEvents()
            If Not sResultado.StartsWith("<") Then
                WinMsgForm.ShowError(sResultado)
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sResultado)
            Throw New LogSavedException
        Finally
            If objAutenticacion IsNot Nothing Then objAutenticacion = Nothing
            If doc IsNot Nothing Then doc = Nothing
            ' Only this local reference is cleared, because the parameter is ByVal. The DataSet
            ' itself is disposed by CompruebaEstadoDocsTrasSincronizacion.
            If dSetResincronizados IsNot Nothing Then

                dSetResincronizados = Nothing
            End If
        End Try

    End Sub

#Region "Fusion-Escision Entidades"
    ''' <summary>
    ''' Follows the same token, authentication and reply rules as
    ''' ObtieneTablaDocumentosAResincronizar. It uses the paged web service call for
    ''' DameEntidadesFusionar and returns Nothing when there is no token or the reply is an error.
    ''' </summary>
    Private Function ObtieneTablaEntidadesFusionar(ByVal sEnvioDatosWebService As String) As DataSet
        Dim resultadoTable As DataSet = Nothing
        Dim objAutenticacion As Autenticacion = Nothing
        Dim sSerial As String = Nothing
        Dim sSerialFirmado As String = Nothing
        Dim sEnvioLoteLlaves As String = Nothing

        Try
            'Introducimos el Token
            Dim dlgResultadoto As DialogResult
            Dim bEntrada As Boolean
            If Not EstadoDeUsuario.TokenIntroducido Then
                dlgResultadoto = WinMsgForm.ShowTokenWindow(ResourcesPool.GetString("TextInsertarToken"))
                If (dlgResultadoto = DialogResult.Cancel) Then bEntrada = False Else bEntrada = True
            Else
                bEntrada = True
            End If

            If bEntrada = True AndAlso EstadoDeUsuario.TokenIntroducido Then
                objAutenticacion = New Autenticacion
                objAutenticacion.ObtenerNumSerieTokenYFirmaDelMismo(sSerial, sSerialFirmado)

                Application.DoEvents()

                sEnvioLoteLlaves = AccesoWebService.EjecutarConAutentificacionPaginado(sSerial, sSerialFirmado, GetType(EnviarRecibirServidor).Name, "DameEntidadesFusionar", sEnvioDatosWebService)

                Application.DoEvents()
                If Not sEnvioLoteLlaves.StartsWith("<") Then
                    WinMsgForm.ShowError(sEnvioLoteLlaves)
                Else
                    resultadoTable = New DataSet
                    resultadoTable = XmlUtils.GetDataSetFromXmlString(sEnvioLoteLlaves)
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorTokenNecesario"))
            End If

            Return resultadoTable
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sEnvioLoteLlaves)
            Throw New LogSavedException
        Finally
            If objAutenticacion IsNot Nothing Then objAutenticacion = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reorders the fusion rows by Ultima_Modificacion_Fecha into a new table, creates any missing
    ''' destination entities, and then asks Encargante to perform the merge as the connected user.
    ''' </summary>
    Private Sub FusionarEntidades(ByVal dtableEntidadesFusionadas As DataTable)
        Dim entidadEncargante As Encargante = Nothing
        Try
            entidadEncargante = New Encargante
            Dim dtableFusionadasOrdenadas As New DataTable
            ' Clone copies only the columns, so the loop below fills a new, empty table with the
            ' same schema.
            dtableFusionadasOrdenadas = dtableEntidadesFusionadas.Clone

            'Se ordenan las entidades según Ultima_Modificacion_Fecha para agilizar el proceso de fusión
            Dim dviewEntidadesFusionadas As DataView = New DataView(dtableEntidadesFusionadas)
            ' The sort is ascending. Indexing the DataView with i returns rows in sorted order, so
            ' older fusions come first.
            dviewEntidadesFusionadas.Sort = "Ultima_Modificacion_Fecha"

            Dim dRow As DataRow
            For i As Integer = 0 To dviewEntidadesFusionadas.Table.Rows.Count - 1
                dRow = dtableFusionadasOrdenadas.NewRow()
                For j As Integer = 0 To dviewEntidadesFusionadas.Table.Columns.Count - 1
                    ' Values are copied column by column by position, which works because the
                    ' clone has the same column order as the source.
                    dRow(j) = dviewEntidadesFusionadas(i)(j)
                Next
                dtableFusionadasOrdenadas.Rows.Add(dRow)
            Next

            ' Destination entities and encargantes are created first, so each destination
            ' exists locally before FusionarEntidadesTorneRa merges into it.
            InsertarEntidadesFusionadasDestino(dtableFusionadasOrdenadas)
            entidadEncargante.FusionarEntidadesTorneRa(dtableFusionadasOrdenadas, EstadoDeUsuario.UsuarioConectado)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            entidadEncargante = Nothing
        End Try
    End Sub
    'Si la entidad destino no existe se inserta en la tabla ENTIDADES
    'Si no existe el encargante, se inserta también en la tabla ENCARGANTES
    Private Sub InsertarEntidadesFusionadasDestino(ByVal dtableEntidadesFusionadas As DataTable)
        Dim objEntidad As Entidad = Nothing
        Dim objEncargante As Encargante = Nothing
        Dim entidadOrigen As DataSet = Nothing
        Try
            objEntidad = New Entidad
            objEncargante = New Encargante
            entidadOrigen = New DataSet
            Dim encargOrigen As New DataSet
            Dim id_entidad_origen As Integer
            Dim id_entidad_destino As Integer

            If dtableEntidadesFusionadas IsNot Nothing Then
                For i As Integer = 0 To dtableEntidadesFusionadas.Rows.Count - 1
                    ' Both ids are read as Integer, so a DBNull value in either column raises an
                    ' exception, which is logged and ends the whole loop.
                    id_entidad_origen = dtableEntidadesFusionadas.Rows(i)("id_entidad_origen")
                    id_entidad_destino = dtableEntidadesFusionadas.Rows(i)("id_entidad_destino")
                    ' When the destination entity is missing, it is created from the first row of
                    ' the origin entity. For example, origin 10 and destination 20 with no entity
                    ' 20 gives a new entity 20 with 10's type, nif, modifying user and
                    ' observations.
                    If Not objEntidad.ExisteEntidad(id_entidad_destino) Then
                        entidadOrigen = objEntidad.GetEntidad(id_entidad_origen)
                        If (entidadOrigen.Tables(0).Rows.Count > 0) Then
                            Dim strObservaciones As String = ""
                            ' A DBNull observation is passed on as an empty string.
                            If Not entidadOrigen.Tables(0).Rows(0)("observaciones") Is DBNull.Value Then
                                strObservaciones = CType(entidadOrigen.Tables(0).Rows(0)("observaciones"), String)
                            End If
                            objEntidad.InsertEntidad(id_entidad_destino, entidadOrigen.Tables(0).Rows(0)("id_tipo_entidad"), entidadOrigen.Tables(0).Rows(0)("nif"), entidadOrigen.Tables(0).Rows(0)("ultima_modificacion_usuario"), strObservaciones)
                        End If
                        ' The origin's encargante row is copied to the destination only if the
                        ' origin has one. Otherwise the new entity is left without an encargante.
                        encargOrigen = objEncargante.GetEntidadEncargante(id_entidad_origen)
                        If (encargOrigen.Tables(0).Rows.Count > 0) Then
                            objEncargante.InsertEncargante(id_entidad_destino, encargOrigen.Tables(0).Rows(0)("id_tipo"), encargOrigen.Tables(0).Rows(0)("ultima_modificacion_usuario"))
                        End If
                    Else
                        'el encargante no existe en BBDD destino
                        If Not objEncargante.ExisteEncargante(id_entidad_destino) Then
                            encargOrigen = objEncargante.GetEntidadEncargante(id_entidad_origen)
                            If (encargOrigen.Tables(0).Rows.Count > 0) Then
                                objEncargante.InsertEncargante(id_entidad_destino, encargOrigen.Tables(0).Rows(0)("id_tipo"), encargOrigen.Tables(0).Rows(0)("ultima_modificacion_usuario"))
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objEntidad = Nothing
            objEncargante = Nothing
            entidadOrigen = Nothing
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns the id_colegiado values from the Autorizados query as one comma-separated string.
    ''' For example, rows 5, 8 and 13 give "5,8,13", and no rows give an empty string.
    ''' </summary>
    Private Function GetColegiadosAutorizados() As String
        Try
            Dim dbCmd As IDbCommand = Nothing
            dbCmd = dbCmdSelectArqAutorizados()
            Dim dSetAutorizados As New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetAutorizados, "Autorizados")

            Dim dview As New DataView(dSetAutorizados.Tables("Autorizados"))
            Dim sText As New Text.StringBuilder
            For i As Integer = 0 To dview.Count - 1
                ' The comma is written before every item except the first, so there is no trailing
                ' separator.
                If Not i = 0 Then
                    sText.Append(",")
                End If
                sText.Append(dview.Item(i)("id_colegiado").ToString)
            Next

            Return sText.ToString
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads old and new certificate id pairs and rewrites each pair in the instance signatures.
    ''' Every command is bound to the caller's transaction, so a failure undoes all of them
    ''' together.
    ''' </summary>
    Private Sub ActualizarIdsInstanciasFirmas(ByVal dbTrans As IDbTransaction)

        Try
            Dim dSetCertificado As New DataSet
            Dim dbCmdInstanciasFirmas As IDbCommand
            dbCmdInstanciasFirmas = dbCmdSelectIdCertificadosActualizarInstanciasFirmas()
            dbCmdInstanciasFirmas.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdInstanciasFirmas, dSetCertificado, "Certificados")

            For Each certificados As DataRow In dSetCertificado.Tables("Certificados").Rows
                Dim dbCmd As IDbCommand = dbCmdUpdateIdCertificadoInstanciasFirmas(certificados("antiguoCertificado"), certificados("nuevoCertificado"))
                dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            Next
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Applies received certificates in one transaction, in a fixed order. Holder entity ids are
    ''' repaired first, then certificate rows are written, then signature instances are remapped,
    ''' then negative certificates are deleted, and only then is the transaction committed.
    ''' </summary>
    Private Sub ActualizaTablaCertificados(ByVal dSetCertificados As DataSet)
        Dim dbConn As IDbConnection = Nothing
        Dim dbTrans As IDbTransaction = Nothing
        Try
            dbTrans = Database.Item("DBCentral").OpenTransaction
            dbConn = dbTrans.Connection

            ' Entity ids for the certificate holders are settled before any certificate row is
            ' written.
            CheckEntidadCertificado(dSetCertificados.Tables("CertificadosColegiados"), dbTrans)

            ' Makes Id_Certificado the table's primary key before ActualizaTabla receives it.
            ' Duplicate or null Id_Certificado values make this assignment throw, which rolls back
            ' the transaction.
            dSetCertificados.Tables("Certificados").PrimaryKey = New DataColumn() {dSetCertificados.Tables("Certificados").Columns("Id_Certificado")}

            ActualizaTabla(dSetCertificados.Tables("Certificados"), dbTrans)

            ' Runs after ActualizaTabla, so the signature instances are remapped once the updated
            ' certificate rows are in the same transaction.
            ActualizarIdsInstanciasFirmas(dbTrans)

            EliminaCertificadosNegativos(dbTrans)

            dbTrans.Commit()

        Catch ex1 As LogSavedException
            ' Either exception path rolls back everything done since OpenTransaction, including
            ' the entity id changes made by CheckEntidadCertificado.
            If Not dbTrans Is Nothing Then
                dbTrans.Rollback()
            End If
            Throw ex1
        Catch ex As Exception
            If Not dbTrans Is Nothing Then
                dbTrans.Rollback()
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The transaction and its connection are closed only if OpenTransaction succeeded,
            ' whether the work was committed or rolled back.
            If Not dbTrans Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbConn)
                dbTrans = Nothing
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Runs the delete for negative certificates inside the caller's transaction and always
    ''' disposes the command.
    ''' </summary>
    Private Sub EliminaCertificadosNegativos(ByVal dbTrans As IDbTransaction)
        Dim dbCmd As IDbCommand = Nothing
        Try
            dbCmd = dbCmdDeleteCertificadosNegativos()
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' For each holder row whose Id_Entidad is not found in DBCentral, works out the holder's
    ''' current entity and passes both ids to ActualizaIdEntidad.
    ''' </summary>
    Private Sub CheckEntidadCertificado(ByVal dTable As DataTable, ByVal dbTrans As IDbTransaction)
        Try
            Dim dview As New DataView(dTable)
            Dim objIdColegiado As Object
            Dim iIdColegiado As Integer
            Dim iIdEntidadActual As Integer
            Dim iIdEntidad As Integer
            For i As Integer = 0 To dview.Count - 1
                iIdEntidad = dview.Item(i)("Id_Entidad")
                If Not CheckIdEntidad(dbTrans, iIdEntidad) Then
                    objIdColegiado = dview.Item(i)("Id_Colegiado")
                    ' A DBNull Id_Colegiado is detected by its type name and mapped to the
                    ' Integer.MinValue value for both ids.
                    If objIdColegiado.GetType.ToString = "System.DBNull" Then
                        iIdColegiado = Integer.MinValue
                        iIdEntidadActual = Integer.MinValue
                    Else
                        iIdColegiado = CType(objIdColegiado, Integer)
                        ' This lookup runs through EncuentraIdEntidadActualColegiado, which does
                        ' not take dbTrans.
                        iIdEntidadActual = EncuentraIdEntidadActualColegiado(iIdColegiado)
                    End If
                    ActualizaIdEntidad(dbTrans, iIdEntidad, iIdEntidadActual)
                End If
            Next
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the entity id of the given member, or Integer.MinValue when the query returns
    ''' Nothing. A DBNull scalar fails the Integer conversion and surfaces as LogSavedException.
    ''' </summary>
    Private Function EncuentraIdEntidadActualColegiado(ByVal iIdColegiado As Integer) As Integer
        Dim iIdEntidadActual As Integer = Integer.MinValue
        Dim dbCmd As IDbCommand
        Try
            dbCmd = ComponentesDeServidor.Consultas.dbCmdSelectIdEntidadDeColegiado(iIdColegiado)
            Dim objIdEntidadActual As Object = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            If Not objIdEntidadActual Is Nothing Then
                iIdEntidadActual = CType(objIdEntidadActual, Integer)
            End If
            Return iIdEntidadActual
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reports True unless the scalar query returns Nothing. Because it runs inside dbTrans, it
    ''' sees rows written earlier in the same transaction.
    ''' </summary>
    Private Function CheckIdEntidad(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer) As Boolean
        Try
            Dim bExisteEntidad As Boolean = True
            Dim dbCmd As IDbCommand = dbCmdSelectIdEntidad(iIdEntidad)
            dbCmd.Transaction = dbTrans
            Dim obj As Object = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            If obj Is Nothing Then
                bExisteEntidad = False
            End If
            Return bExisteEntidad
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Acts only when iIdEntidadActual is negative, and that includes the Integer.MinValue value
    ''' set by CheckEntidadCertificado. A non-negative current id leaves everything unchanged.
    ''' </summary>
    Private Sub ActualizaIdEntidad(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdEntidadActual As Integer)
        Dim dbcmd As IDbCommand = Nothing
        Dim dbCmdInsert As IDbCommand = Nothing
        Dim sAuditInsert As String = Nothing
        Dim sAuditValues As String = Nothing
        Try
            Dim objAudit(0) As Object
            objAudit(0) = EstadoDeUsuario.UsuarioConectado
            ' Audit columns and their values for the connected user are added only when present.
            ' Otherwise both strings stay Nothing for the insert builder.
            If Audit.IsAuditColumnsPresent Then
                sAuditInsert = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(objAudit)
            End If

            If iIdEntidadActual < 0 Then
                ' The empty entity row iIdEntidad is inserted before the referencing tables are
                ' updated to point at it.
                dbCmdInsert = dbCmdInsertEntidadVacia(iIdEntidad, sAuditInsert, sAuditValues)
                dbCmdInsert.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdInsert)

                ' Each table in m_sTablasUpdateEntidades is updated through its first primary key
                ' column, moving references from iIdEntidadActual to iIdEntidad.
                For i As Integer = 0 To m_sTablasUpdateEntidades.Length - 1
                    UpdateIdEntidad(dbTrans, iIdEntidad, iIdEntidadActual, m_sTablasUpdateEntidades(i).TableName, m_sTablasUpdateEntidades(i).ColumnPK(0))
                Next

                ' Keeps the session's entity id in step when it was the id just replaced.
                If iIdEntidadActual = EstadoDeUsuario.IdEntidadUsuario Then
                    EstadoDeUsuario.IdEntidadUsuario = iIdEntidad
                End If

                ' The old entity is deleted only after every listed table has been pointed away
                ' from it.
                dbcmd = dbCmdDeleteEntidad(iIdEntidadActual)
                dbcmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbcmd)

            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmdInsert Is Nothing Then
                dbCmdInsert.Dispose()
            End If
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Builds and runs the id update for one table and column inside the given transaction, then
    ''' disposes the command.
    ''' </summary>
    Private Sub UpdateIdEntidad(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdEntidadActual As Integer, ByVal sTableName As String, ByVal sColumnaId As String)
        Dim dbcmd As IDbCommand = Nothing
        Try
            dbcmd = dbCmdUpdateIdEntidad(iIdEntidad, iIdEntidadActual, sTableName, sColumnaId)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmd)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Convenience overload that uses Id_Entidad as the column to update.
    ''' </summary>
    Private Sub UpdateIdEntidad(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdEntidadActual As Integer, ByVal sTableName As String)
        Try
            UpdateIdEntidad(dbtrans, iIdEntidad, iIdEntidadActual, sTableName, "Id_Entidad")
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
