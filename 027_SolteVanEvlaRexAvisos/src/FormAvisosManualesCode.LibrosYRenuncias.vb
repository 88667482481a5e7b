' Generates notices (avisos) through GestorAvisos, either in bulk from documents read from the
' DBCentral database or for the expediente and document open in the manual-notices form. The batch
' routines loop over query results, generate one notice per recipient and write each outcome to
' the remote log, so a single failure does not stop the run. The interactive routines require a
' non-empty entity combo, pick a template with CargarTablaDeTipos and FormTipoPlantilla, generate
' the notice and then call Refrescar. All four share the same exception handling:
' BusinessException and LogSavedException pass through, and any other error is logged remotely and
' replaced by a new LogSavedException.
#Region " Imports "

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases
Imports Generic.Resources
Imports Gui.Forms

#End Region

Partial Public Class FormAvisosManualesCode

#Region " Atributos "

#End Region

#Region " Propiedades "

#End Region


    Friend Sub GenerarRevisionObraOficialMasiva3()

        Dim gestorAvisos1 As GestorAvisos
        Dim myDataSet As DataSet

        Dim tempDataRow As DataRow
        Dim iPlantilla As Integer

        Try
            Dim dsTipos As New DataSet
            Dim idUsuario As String = "sa003"

            Dim strSqlString As String
            Dim dbCommand As IDbCommand

            Dim dsDocs As New DataSet()
            ' Selects every document of title type 70 together with its expediente code; the code
            ' is only used in log messages.
            strSqlString = "SELECT documentos.*,expediente_codigo FROM documentos, expedientes where documentos.id_expediente=expedientes.id_expediente and ID_TIPO_DOCUMENTO_TITULO=70"

            dbCommand = Database.Item("DBCentral").NewCommand(strSqlString)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dsDocs, "documentos")
            dsTipos = CargarTablaDeTipos(2, 32, 3, 2)

            'Obtenemos el que deseamos
            Dim uForm As New FormTipoPlantilla(dsTipos)
            uForm.StartPosition = FormStartPosition.CenterParent
            uForm.ApplyStyle(Constantes.oEstilo)
            uForm.ChangeLanguage(ResourcesPool.Manager)
            ' Template choice maps onto iPlantilla: with two or more types the dialog decides, and
            ' Cancel gives -2; with exactly one, its first column is used without a prompt; with
            ' none, -1. For example, a single row holding 5 yields iPlantilla = 5 and no dialog.
            If dsTipos.Tables(0).Rows.Count > 1 Then
                If uForm.ShowDialog = DialogResult.OK Then
                    iPlantilla = uForm.iPlantilla
                Else
                    iPlantilla = -2
                End If
            ElseIf dsTipos.Tables(0).Rows.Count = 1 Then
                iPlantilla = CType(dsTipos.Tables(0).Rows(0)(0), Integer)

            ElseIf dsTipos.Tables(0).Rows.Count = 0 Then
                iPlantilla = -1
            End If
            uForm.Dispose()
            ' Only a positive template id continues, so a cancelled dialog or an empty type table
            ' ends the batch without a message.
            If iPlantilla <= 0 Then Exit Sub

            gestorAvisos1 = New GestorAvisos
            For Each tempDataRow In dsDocs.Tables(0).Rows

                ' Lists the entity and colegiado ids linked to this document, joining
                ' documentos_colegiados to arq_colegiados on id_colegiado.
                strSqlString = "SELECT id_entidad,arq_colegiados.id_colegiado FROM documentos_colegiados, arq_colegiados " & "WHERE  documentos_colegiados.id_colegiado= arq_colegiados.id_colegiado" & " AND id_expediente=" & tempDataRow.Item("id_Expediente").ToString & " And id_documento= " & tempDataRow.Item("Id_documento").ToString

                dbCommand = Database.Item("DBCentral").NewCommand(strSqlString)
                myDataSet = New DataSet
                Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, myDataSet, "colegiados")
                Dim iCol As Integer
                For iCol = 0 To myDataSet.Tables("colegiados").Rows.Count - 1
                    ' The inner Try keeps one failed letter from aborting the remaining colegiados
                    ' and documents; success and failure are logged with the same arguments and
                    ' differ only in the message text.
                    Try
                        ' Each notice is sent by the letter channel in letter format under the
                        ' RevisionObraOficial series, using the chosen template and the fixed user
                        ' id.
                        gestorAvisos1.GeneraAvisoCanal(CInt(myDataSet.Tables("colegiados").Rows(iCol)("id_entidad")), CInt(tempDataRow("id_expediente")), CInt(tempDataRow("id_documento")), ComponentesDeServidor.Constantes.ETipoCanal.Carta, ComponentesDeServidor.Constantes.ETipoFormatoAviso.Carta, ComponentesDeServidor.Constantes.ETipoSerie.RevisionObraOficial, iPlantilla, idUsuario)
                        LogClient.SaveEventInRemoteLogFile("3º Aviso carta generado de documento " & tempDataRow("expediente_codigo"), tempDataRow("id_documento"), myDataSet.Tables("colegiados").Rows(iCol)("id_entidad"), myDataSet.Tables("colegiados").Rows(iCol)("id_colegiado"))
                    Catch errCarta As Exception
                        LogClient.SaveEventInRemoteLogFile("3º Aviso carta fallido de documento " & tempDataRow("expediente_codigo"), tempDataRow("id_documento"), myDataSet.Tables("colegiados").Rows(iCol)("id_entidad"), myDataSet.Tables("colegiados").Rows(iCol)("id_colegiado"))
                    End Try
                Next

            Next

        Catch exBus As BusinessException
            Throw exBus
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Any other exception is recorded remotely first, then replaced by LogSavedException
            ' so callers can tell the error has already been logged.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Only the local reference is cleared here; nothing is disposed.
            If Not gestorAvisos1 Is Nothing Then
                gestorAvisos1 = Nothing
            End If
        End Try
    End Sub

    Friend Sub GenerarLibroOrdenes()

        Dim gestorAvisos1 As GestorAvisos
        Dim dsTipos As DataSet
        Dim iPlantilla As Integer

        Try
            dsTipos = New DataSet
            ' With a blank entity combo the method does nothing and shows no message.
            If Not m_frmMeFormAvisosManuales.comboEntidad.Text.Trim = "" Then

                dsTipos = CargarTablaDeTipos(2, 39, 3, 2)

                'Obtenemos el que deseamos
                Dim uForm As New FormTipoPlantilla(dsTipos)
                uForm.StartPosition = FormStartPosition.CenterParent
                uForm.ApplyStyle(Constantes.oEstilo)
                uForm.ChangeLanguage(ResourcesPool.Manager)
                If dsTipos.Tables(0).Rows.Count > 1 Then
                    If uForm.ShowDialog = DialogResult.OK Then
                        iPlantilla = uForm.iPlantilla
                    Else
                        iPlantilla = -2
                    End If
                ElseIf dsTipos.Tables(0).Rows.Count = 1 Then
                    iPlantilla = CType(dsTipos.Tables(0).Rows(0)(0), Integer)

                ElseIf dsTipos.Tables(0).Rows.Count = 0 Then
                    iPlantilla = -1
                End If
                uForm.Dispose()


                ' A positive id generates the notice, -1 shows the not-available message, and -2
                ' (dialog cancelled) returns quietly.
                If iPlantilla > 0 Then
                    gestorAvisos1 = New GestorAvisos
                    ' The pending and history datasets are replaced with new empty ones before the
                    ' notice is generated and Refrescar reloads the grid.
                    m_dSetAvisosPendientes = New DataSet
                    m_dSetAvisosHistorico = New DataSet

                    Dim sEntidad As String = m_frmMeFormAvisosManuales.comboEntidad.Text.Trim

                    'Generar aviso
                    gestorAvisos1.GeneraAvisoCanal(iEntidad, m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento, _
                                         ComponentesDeServidor.Constantes.ETipoCanal.Fax, ComponentesDeServidor.Constantes.ETipoFormatoAviso.Carta, _
                                         ComponentesDeServidor.Constantes.ETipoSerie.LibroOrdenes, iPlantilla, EstadoDeUsuario.UsuarioConectado)

                    'Recargamos el grid con el nuevo aviso
                    Refrescar()

                ElseIf iPlantilla = -1 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
                End If
            End If

        Catch exBus As BusinessException
            Throw exBus
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not gestorAvisos1 Is Nothing Then
                gestorAvisos1 = Nothing
            End If
        End Try

    End Sub

    Friend Sub GenerarLibroIncidencias()

        Dim gestorAvisos1 As GestorAvisos
        Dim dsTipos As DataSet
        Dim iPlantilla As Integer

        Try
            dsTipos = New DataSet
            If Not m_frmMeFormAvisosManuales.comboEntidad.Text.Trim = "" Then

                ' Same selection flow as GenerarLibroOrdenes, but the types are loaded with 40 as
                ' the second argument instead of 39.
                dsTipos = CargarTablaDeTipos(2, 40, 3, 2)

                'Obtenemos el que deseamos
                Dim uForm As New FormTipoPlantilla(dsTipos)
                uForm.StartPosition = FormStartPosition.CenterParent
                uForm.ApplyStyle(Constantes.oEstilo)
                uForm.ChangeLanguage(ResourcesPool.Manager)
                If dsTipos.Tables(0).Rows.Count > 1 Then
                    If uForm.ShowDialog = DialogResult.OK Then
                        iPlantilla = uForm.iPlantilla
                    Else
                        iPlantilla = -2
                    End If
                ElseIf dsTipos.Tables(0).Rows.Count = 1 Then
                    iPlantilla = CType(dsTipos.Tables(0).Rows(0)(0), Integer)

                ElseIf dsTipos.Tables(0).Rows.Count = 0 Then
                    iPlantilla = -1
                End If
                uForm.Dispose()


                ' The chosen template only gates whether generation runs;
                ' GenerarAvisosLibroIncidencias receives the expediente and document ids, the user
                ' "sa" and True.
                If iPlantilla > 0 Then
                    gestorAvisos1 = New GestorAvisos
                    m_dSetAvisosPendientes = New DataSet
                    m_dSetAvisosHistorico = New DataSet

                    Dim sEntidad As String = m_frmMeFormAvisosManuales.comboEntidad.Text.Trim

                    'Generar aviso
                    gestorAvisos1.GenerarAvisosLibroIncidencias(m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento, "sa", True)

                    'Recargamos el grid con el nuevo aviso
                    Refrescar()

                ElseIf iPlantilla = -1 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
                End If
            End If

        Catch exBus As BusinessException
            Throw exBus
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not gestorAvisos1 Is Nothing Then
                gestorAvisos1 = Nothing
            End If
        End Try

    End Sub


    'Solo del 1220
    Friend Sub GenerarRenunciasCol1220()

        Dim dbCommand As IDbCommand
        Dim strSqlString As String
        Dim myDataSet As DataSet
        Dim tempDataRow As DataRow
        Dim gestorAvisos1 As New GestorAvisos

        Try
            Dim idUsuario As String = "saRenuncias"

            Dim dsDocs As New DataSet()
            ' The query is assembled piecewise: documents of title type 44 linked to colegiado
            ' 1220 with an entry date from the given day onwards, ordered by expediente_codigo so
            ' processing and log entries follow that order.
            strSqlString = "SELECT expediente_codigo,documentos.* FROM documentos, expedientes, documentos_colegiados "
            strSqlString = strSqlString & " where documentos.id_expediente=expedientes.id_expediente and ID_TIPO_DOCUMENTO_TITULO=44"
            strSqlString = strSqlString & " and  documentos.id_expediente=documentos_colegiados.id_expediente "
            strSqlString = strSqlString & " and  documentos.id_documento=documentos_colegiados.id_documento "
            strSqlString = strSqlString & " and documentos.fecha_entrada>='20/11/2012'" & " and id_colegiado=1220 "
            strSqlString = strSqlString & " order by expediente_codigo "

            dbCommand = Database.Item("DBCentral").NewCommand(strSqlString)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dsDocs, "documentos")

            gestorAvisos1 = New GestorAvisos

            Dim iEntidad As Integer
            Dim iColegioPadre As Integer = -1
            Dim lTipoSerie As New ArrayList
            Dim gaGestorAvisosHijo As GestorAvisos

            Dim docDocumento As New RegistroDocumental.Documento

            ' These four series are passed together on every call; the list is filled once and
            ' never shrinks, so the Count check below is true on every pass.
            lTipoSerie.Add(ComponentesDeServidor.Constantes.ETipoSerie.AutoresEstudioGeotecnico)
            lTipoSerie.Add(ComponentesDeServidor.Constantes.ETipoSerie.ProyectoModificado)
            lTipoSerie.Add(ComponentesDeServidor.Constantes.ETipoSerie.CertificadoFinObra)
            lTipoSerie.Add(ComponentesDeServidor.Constantes.ETipoSerie.CertificadoFinalObraModificado)

            For Each tempDataRow In dsDocs.Tables(0).Rows

                ' Reset for each document so that a failed or missing entity lookup falls back to
                ' -1 instead of reusing the previous document's entity.
                iEntidad = -1

                myDataSet = New DataSet

                Dim iMuni As Integer

                'pertenece al mismo colegio?
                dbCommand = SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(CInt(tempDataRow("id_expediente")), 2)
                ' Runs the dbCmdSelectDomicilios query for this expediente with 2 as its second
                ' argument; the results land in the SituacionExpediente table.
                Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, myDataSet, "SituacionExpediente")

                ' With no rows, iEntidad stays -1 and the renunciation call still runs with it.
                If myDataSet.Tables("SituacionExpediente").Rows.Count > 0 Then

                    ' Only the first row's municipality is used, even when several rows come back.
                    iMuni = CType(myDataSet.Tables("SituacionExpediente").Rows(0)("id_municipio"), Integer)
                    dbCommand = SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectIdEntidadFromIdAreaDeMunicipio(iMuni)
                    ' DataColumnCollection.Contains ignores case, so the column is added only when
                    ' no id_entidad column exists in any casing; it is then preset to -1 until the
                    ' lookup succeeds.
                    If Not myDataSet.Tables("SituacionExpediente").Columns.Contains("Id_entidad") Then _
                        myDataSet.Tables("SituacionExpediente").Columns.Add("Id_entidad")
                    myDataSet.Tables("SituacionExpediente").Rows(0)("id_entidad") = -1
                    Try

                        ' If the scalar query or its Integer conversion throws, the exception is
                        ' swallowed and iEntidad keeps -1.
                        iEntidad = CType(Database.Item("DBCentral").GetScalarFromQuery(dbCommand), Integer)

                        myDataSet.Tables("SituacionExpediente").Rows(0)("id_entidad") = iEntidad
                    Catch ex As Exception
                    End Try
                End If


                'ME DEVUELVE EL COLEGIO QUE SOLICITA LA TITULACIÓN INICIAL
                iColegioPadre = docDocumento.GetColegioAparejadoresExpediente(tempDataRow("id_expediente"))

                ' A separate GestorAvisos is created for each document, while the one made before
                ' the loop is not used inside it.
                If lTipoSerie.Count > 0 Then

                    gaGestorAvisosHijo = New GestorAvisos

                    Try

                        ' Passes the four series, the looked-up entity, the colegio from
                        ' GetColegioAparejadoresExpediente, then -1, an empty string and the fixed
                        ' user id.
                        gaGestorAvisosHijo.GenerarAvisosRenunciaDocumento(tempDataRow.Item("id_expediente"), tempDataRow.Item("id_documento"), _
                                                     lTipoSerie, iEntidad, iColegioPadre, -1, "", idUsuario)
                        ' Both outcomes go through SaveErrorInRemoteLogFile; the failure entry
                        ' adds ex.Message, and the loop continues with the next document.
                        LogClient.SaveErrorInRemoteLogFile("renuncias de " & tempDataRow("expediente_codigo"), tempDataRow("id_documento"))
                    Catch ex As Exception
                        LogClient.SaveErrorInRemoteLogFile("error renuncias de " & tempDataRow("expediente_codigo"), tempDataRow("id_documento"), ex.Message)
                    End Try
                End If

            Next

        Catch exBus As BusinessException
            Throw exBus
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not gestorAvisos1 Is Nothing Then
                gestorAvisos1 = Nothing
            End If
        End Try

    End Sub

End Class
