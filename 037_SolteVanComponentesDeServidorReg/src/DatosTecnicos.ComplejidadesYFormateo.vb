' Builds the technical-data DataSets that the server returns for a file and document, formats them
' for display, and saves edited technical data back. The read path loads each section from the
' DBCentral database into one DataSet, keeps only selected rows, swaps ids for names in the
' requested language, pivots surface rows into one row per transformation with a column per use,
' and drops columns callers don't see. A separate routine renames or removes columns across every
' table of such a DataSet to give display headers. The write path runs all its updates in one
' transaction, so they are saved together or not at all. Errors are logged through LogServer and
' surface as LogSavedException; most methods rethrow an existing LogSavedException unchanged.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.IO.Path
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Log.Server.LogServer
Imports Generic.XmlFiles
Imports Generic.Reports
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.WorkFlow
Imports Generic.Resources
Imports Generic.ElectronicForms
Imports vb = Microsoft.VisualBasic
Imports Generic.Utils
Imports System.Collections.Generic
Imports Generic.ServiceComponents.My.Resources

Partial Public Class DatosTecnicos
    Inherits MarshalByRefObject


#Region "Métodos BD"

#Region "WebCe"


#Region "WebCed"

    ''' <summary>
    ''' Returns the data for a manual complexity calculation of a building document: a one-row
    ''' Tipo_Calculo table plus one table per section, each filled by a Consultas command run on
    ''' DBCentral. The steps must keep this order, because later blocks read tables by the names
    ''' given at load time, and the confirmation value is copied before its source table is dropped.
    ''' iIdIdioma selects the language of every looked-up name and of the surfaces query.
    ''' </summary>
    Public Function WebCedSetGetDatosTecnicosCalculoComplejidadesDeEdificacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Byte) As Data.DataSet

        Dim dbCmd As Data.IDbCommand
        Dim dsData As Data.DataSet
        Dim dTableSuperficies As Data.DataTable
        Dim dvQuery As New Data.DataView
        Dim drDatos As DataRow
        Dim tTiposTablas As New TablasTipos
        Try
            dsData = New Data.DataSet

            ' Tipo_Calculo has exactly one row; its second column starts as "1" and is overwritten
            ' below with the first cell of the Baremado state query.
            dsData.Tables.Add(New DataTable("Tipo_Calculo"))
            dsData.Tables("Tipo_Calculo").Columns.Add("Tipo_Calculo")
            dsData.Tables("Tipo_Calculo").Columns.Add("Datos_Tecnicos_Precio_Confirmados_En_TORTAFEN")
            dsData.Tables("Tipo_Calculo").Rows.Add(New Object() {"Manual Cálculo Complejidad", "1"})

            'TiposModificaciones
            dbCmd = Consultas.dbCmdSelectDocumentoTiposModificaciones(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsData, "TiposModificaciones")

            'DocumentacionParcialVisada
            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdSelectDocumentoDocumentacionParcialVisada(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsData, "DocumentacionParcialVisada")
            ' Only rows whose Valor is 1 are kept. ToTable copies the view into a table with the
            ' same name, so it replaces the original under "DocumentacionParcialVisada" and later
            ' lookups by that name still work.
            dvQuery = New DataView(dsData.Tables("DocumentacionParcialVisada"))
            dvQuery.RowFilter = "Valor=1"
            dsData.Tables.Remove("DocumentacionParcialVisada")
            dsData.Tables.Add(dvQuery.ToTable)

            'Tipo Obra
            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdSelectDocumentosTipoObra(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsData, "TipoObra")

            'ElementosSingulares
            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdSelectDocumentoElementosSingulares(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsData, "ElementosSingulares")
            ' Same Valor=1 filter; the remaining id column is turned into a name further down.
            dvQuery = New DataView(dsData.Tables("ElementosSingulares"))
            dvQuery.RowFilter = "Valor=1"
            dsData.Tables.Remove("ElementosSingulares")
            dsData.Tables.Add(dvQuery.ToTable)

            'ReformasParciales
            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdSelectDocumentosReformasParciales(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsData, "ReformasParciales")
            dvQuery = New DataView(dsData.Tables("ReformasParciales"))
            dvQuery.RowFilter = "Valor=1"
            dsData.Tables.Remove("ReformasParciales")
            dsData.Tables.Add(dvQuery.ToTable)

            'ReformasParcialesInstalaciones
            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdSelectDocumentosReformasParcialesInstalaciones(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsData, "ReformasParcialesInstalaciones")
            dvQuery = New DataView(dsData.Tables("ReformasParcialesInstalaciones"))
            dvQuery.RowFilter = "Valor=1"
            dsData.Tables.Remove("ReformasParcialesInstalaciones")
            dsData.Tables.Add(dvQuery.ToTable)

            'superficies
            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdSelectDocumentoSuperficies(iIdExpediente, iIdDocumento, iIdIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsData, "DocumentoSuperficies")
            ' The raw surface rows are pivoted into one row per transformation. The result keeps
            ' the name DocumentoSuperficies, so the column removals further down still find it.
            dTableSuperficies = WebCeTransformaDataSetSuperficies(dsData.Tables("DocumentoSuperficies"))
            dsData.Tables.Remove("DocumentoSuperficies")
            dsData.Tables.Add(dTableSuperficies.Copy)

            'DocumentoDatosTecnicos
            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdSelectDatosTecnicos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsData, "DocumentoDatosTecnicos")

            '3. honorarios
            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsData, "honorarios")

            dbCmd.Dispose()
            ' Reads the document's Baremado state; the first cell of the first row becomes the
            ' confirmation flag in Tipo_Calculo. With no such row, Rows(0) throws, which ends in
            ' the generic catch and a LogSavedException.
            dbCmd = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.Baremado})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsData, BAREMACION_CONFIRMACION)
            dsData.Tables("Tipo_Calculo").Rows(0).Item("Datos_Tecnicos_Precio_Confirmados_En_TORTAFEN") = dsData.Tables(BAREMACION_CONFIRMACION).Rows(0).Item(0)

            'tablas hijas de uno a muchos
            'documentación parcial visada
            dsData.Tables("DocumentacionParcialVisada").Columns.Add("Documentacion_Parcial_Visada")
            ' Each kept row gets its localized name from TablasTipos, filtered by language and id.
            ' For example, language 1 and id 4 give "id_idioma=1 And id_Documentacion_Parcial=4".
            ' The id column is read inside the loop, so it can only be removed after the loop.
            For Each drDatos In dsData.Tables("DocumentacionParcialVisada").Rows
                drDatos.Item("Documentacion_Parcial_Visada") = tTiposTablas.DameValorEnTablaDeTipos("Tipos_Documentacion_Parcial_Idiomas", "Nombre",
                                                    "id_idioma=" + iIdIdioma.ToString + " And id_Documentacion_Parcial=" + drDatos.Item("Id_Documentacion_Parcial").ToString)
            Next
            dsData.Tables("DocumentacionParcialVisada").Columns.Remove("Id_Documentacion_Parcial")

            'elementos singulares
            dsData.Tables("ElementosSingulares").Columns.Add("Elementos_Singulares")
            For Each drDatos In dsData.Tables("ElementosSingulares").Rows
                drDatos.Item("Elementos_Singulares") = tTiposTablas.DameValorEnTablaDeTipos("Tipos_Elementos_Singulares_Idiomas", "Nombre",
                                                    "id_idioma=" + iIdIdioma.ToString + " And id_elemento_singular=" + drDatos.Item("Id_elemento_singular").ToString)
            Next
            dsData.Tables("ElementosSingulares").Columns.Remove("Id_Elemento_Singular")

            'reformas parciales
            dsData.Tables("ReformasParciales").Columns.Add("Reformas_Parciales")
            For Each drDatos In dsData.Tables("ReformasParciales").Rows
                drDatos.Item("Reformas_Parciales") = tTiposTablas.DameValorEnTablaDeTipos("Tipos_Reformas_Parciales_idiomas", "Nombre",
                                                     "id_idioma=" + iIdIdioma.ToString + " And id_reforma_parcial=" + drDatos.Item("Id_reforma_parcial").ToString)
            Next
            dsData.Tables("ReformasParciales").Columns.Remove("Id_Reforma_Parcial")

            'reformas parciales instalaciones
            dsData.Tables("ReformasParcialesInstalaciones").Columns.Add("Instalaciones")
            ' Same id-to-name swap as the blocks above, here for installations of partial reforms.
            For Each drDatos In dsData.Tables("ReformasParcialesInstalaciones").Rows
                drDatos.Item("Instalaciones") = tTiposTablas.DameValorEnTablaDeTipos("Tipos_Reformas_Parciales_Instalaciones_idiomas", "Nombre",
                                                    "id_idioma=" + iIdIdioma.ToString + " And Id_reforma_parcial_instalacion=" + drDatos.Item("Id_reforma_parcial_instalacion").ToString)
            Next
            dsData.Tables("ReformasParcialesInstalaciones").Columns.Remove("Id_Reforma_Parcial_Instalacion")

            ' The plant-type name is added and then moved to the position of Id_Tipo_Planta. Once
            ' that id column is removed below, the name sits where the id used to be.
            dsData.Tables("DocumentoSuperficies").Columns.Add("Tipo_Planta")
            For Each drDatos In dsData.Tables("DocumentoSuperficies").Rows
                drDatos.Item("Tipo_Planta") = tTiposTablas.DameValorEnTablaDeTipos("TIPOS_Baremacion_Plantas_Idiomas", "Nombre",
                                                    "Id_Tipo_Planta=" + drDatos.Item("id_tipo_planta").ToString + " And id_idioma=" + iIdIdioma.ToString)
            Next
            dsData.Tables("DocumentoSuperficies").Columns("Tipo_Planta").SetOrdinal(dsData.Tables("DocumentoSuperficies").Columns("Id_Tipo_Planta").Ordinal)
            ' TiposModificaciones was loaded above but is dropped here, so it is not part of the
            ' returned DataSet.
            dsData.Tables.Remove("tiposmodificaciones")

            '3. honorarios
            dsData.Tables("DocumentoSuperficies").Columns.Remove("id_superficie")
            ' Together with id_superficie above, this drops ids, the raw use columns and the
            ' single surface value. The per-use area columns added by the pivot remain as the
            ' surface figures.
            dsData.Tables("DocumentoSuperficies").Columns.Remove("id_uso")
            dsData.Tables("DocumentoSuperficies").Columns.Remove("uso_corto")
            dsData.Tables("DocumentoSuperficies").Columns.Remove("Id_tipo_planta")
            dsData.Tables("DocumentoSuperficies").Columns.Remove("uso")
            dsData.Tables("DocumentoSuperficies").Columns.Remove("id_fila_transformacion")
            dsData.Tables("DocumentoSuperficies").Columns.Remove("fecha_eliminacion")
            dsData.Tables("DocumentoSuperficies").Columns.Remove("superficie")

            dsData.Tables("honorarios").Columns.Remove("honorarios_referencia")
            dsData.Tables("honorarios").Columns.Remove("honorarios_finales")
            dsData.Tables("honorarios").Columns.Remove("honorarios_reales")
            dsData.Tables("honorarios").Columns.Remove(ID_MOTIVO)
            dsData.Tables("DocumentacionParcialVisada").Columns.Remove("porcentaje")
            dsData.Tables("DocumentacionParcialVisada").Columns.Remove("maximo")

            ' The state table is dropped only after its value was copied into Tipo_Calculo.
            dsData.Tables.Remove(BAREMACION_CONFIRMACION)

            Return dsData
        Catch ex As BusinessException

            ' Business errors are logged and rethrown as they are, so callers still see the
            ' BusinessException type.
            LogServer.SaveErrorInLogFile(ex)

            Throw ex
        Catch ex As LogSavedException

            ' A LogSavedException marks an error that has been logged, so it is rethrown without
            ' logging it again.
            Throw ex
        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)

            ' Any other error is logged here and replaced by a LogSavedException, so callers deal
            ' with one exception type.
            Throw New LogSavedException
        Finally
            ' dbCmd is Nothing if the first command could not be built; each earlier command was
            ' disposed before being replaced.
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            ' Return has already taken the DataSet reference, so clearing the local here does not
            ' change what the caller receives.
            dsData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Puts every table of a technical-data DataSet into display form in place. Keys and a
    ''' constraint are dropped first, internal columns are removed, known columns get display names,
    ''' and remaining underscores become spaces. When Honorarios is present but empty, the step
    ''' after the loop clears the rows of Tipo_Calculo, so that table must then exist.
    ''' </summary>
    Private Sub WebCeFormateoGeneralDataSetDatosTecnicosAntiguos(ByRef dset As Data.DataSet)
        Dim dt As Data.DataTable
        Dim dc As DataColumn

        Try

            For Each dt In dset.Tables
                ' A DataTable refuses to remove a column that is part of its primary key or a
                ' constraint. So the key and the constraint at index 0 are cleared before the
                ' column removals below.
                dt.PrimaryKey = Nothing
                If dt.Constraints.Count > 0 Then
                    dt.Constraints.Remove(dt.Constraints.Item(0))
                End If
                dt.AcceptChanges()

                If dt.Columns.Contains("id_expediente") Then dt.Columns.Remove("id_expediente")
                If dt.Columns.Contains("id_documento") Then dt.Columns.Remove("id_documento")

                ' Valor is kept only in the TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS table and
                ' dropped from every other table.
                If dt.TableName <> TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS And dt.Columns.Contains("valor") Then dt.Columns.Remove("valor")

                If dt.Columns.Contains("expediente_codigo") Then dt.Columns.Remove("expediente_codigo")
                If dt.Columns.Contains("fecha_visado") Then dt.Columns.Remove("fecha_visado")
                If dt.Columns.Contains("fecha_entrada") Then dt.Columns.Remove("fecha_entrada")

                If dt.Columns.Contains("id_tipo_baremacion") Then dt.Columns.Remove("id_tipo_baremacion")
                If dt.Columns.Contains("datos_tecnicos_precio_confirmados_en_tortafen") Then dt.Columns.Remove("datos_tecnicos_precio_confirmados_en_tortafen")

                ' Specific renames happen before the underscore pass. For example,
                ' numero_viviendas_afectadas becomes "Viviendas Afectadas" here, while an unlisted
                ' column such as Tipo_Planta only becomes "Tipo Planta" in the loop below.
                If dt.Columns.Contains("numero_viviendas") Then dt.Columns.Item("numero_viviendas").ColumnName = "Viviendas"
                If dt.Columns.Contains("numero_viviendas_afectadas") Then dt.Columns.Item("numero_viviendas_afectadas").ColumnName = "Viviendas Afectadas"

                If dt.Columns.Contains("ct") Then dt.Columns.Remove("ct")
                If dt.Columns.Contains("fila") Then dt.Columns.Remove("fila")
                If dt.Columns.Contains("id modulo") Then dt.Columns.Remove("id modulo")

                If dt.Columns.Contains("honorarios_reales") Then dt.Columns.Remove("honorarios_reales")

                If dt.Columns.Contains("Es_reforma") Then dt.Columns.Item("Es_reforma").ColumnName = "Reforma"
                If dt.Columns.Contains("Es_Sup_No_Requiere_Rev_Normativa") Then dt.Columns.Item("Es_Sup_No_Requiere_Rev_Normativa").ColumnName = "No Requiere Rev Normativa"
                If dt.Columns.Contains("mc_positivo") Then dt.Columns.Item("mc_positivo").ColumnName = "Mc pos."
                If dt.Columns.Contains("mc_negativo") Then dt.Columns.Item("mc_negativo").ColumnName = "Mc neg."
                If dt.Columns.Contains("mc_anterior") Then dt.Columns.Item("mc_anterior").ColumnName = "Mc ant."
                If dt.Columns.Contains("tipo_superficie") Then dt.Columns.Item("tipo_superficie").ColumnName = "Tipo Sup."
                If dt.Columns.Contains("numero_plantas") Then dt.Columns.Item("numero_plantas").ColumnName = "Num."
                If dt.Columns.Contains("planta") Then dt.Columns.Item("planta").ColumnName = "Nivel"
                ' Ajusto los nombres de las columnas
                For Each dc In dt.Columns
                    ' Runs last, so the renames above still match names with underscores. Renaming
                    ' a column to a name already used in the same table throws, which ends in a
                    ' LogSavedException.
                    dc.ColumnName = dc.ColumnName.Replace("_", " ")
                Next
            Next
            ' A dataset without fee rows loses its calculation-type row as well. The edificacion
            ' baremo view has no Honorarios table (its fees are Baremacion_Honorarios) and keeps it.
            If dset.Tables.Contains("Honorarios") AndAlso dset.Tables("Honorarios").Rows.Count = 0 Then
                dset.Tables("Tipo_Calculo").Rows.Clear()
            End If
            ' Marks all remaining rows as unchanged before the DataSet is handed on.
            dset.AcceptChanges()
        Catch ex As Exception
            ' Every error here, a LogSavedException included, is logged and replaced by a new
            ' LogSavedException.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Pivots surface rows into one row per Id_Fila_Transformacion. The output has the input
    ''' columns plus one Double column per use from CargaUsosDocumento, holding that use's area.
    ''' Rows are grouped only when consecutive, so a repeated id after another id starts a second
    ''' output row. For example, with uses V and C, the rows (5,V,120), (5,C,30), (7,V,80) give fila
    ''' 5 with V=120 and C=30, and fila 7 with V=80 and C=0. Rows with Fecha_Eliminacion set are
    ''' skipped.
    ''' </summary>
    Private Function WebCeTransformaDataSetSuperficies(ByVal dTableSuperficies As DataTable) As DataTable

        Dim dr As DataRow
        Dim drNew As DataRow
        Dim dv As DataView
        Dim idFilaTransformacion As Integer
        Dim iIndex As Integer
        Dim iIndexRow As Integer
        Dim strUso As String
        Dim dTable As DataTable
        Dim alUsos As ArrayList

        Try
            ' Clone copies the columns but no rows, so output positions 0 to 13 match the input by
            ' index.
            dTable = dTableSuperficies.Clone

            ' An output row with a null in either of these two columns fails at Rows.Add and ends
            ' in a LogSavedException.
            dTable.Columns(ID_TIPO_MOTIVO_CANTIDAD_MINIMA).AllowDBNull = False
            dTable.Columns(9).AllowDBNull = False

            alUsos = CargaUsosDocumento(dTableSuperficies)

            ' CReamos las columnas
            For Each strUso In alUsos
                dTable.Columns.Add(strUso, Type.GetType("System.Double"))
            Next

            ' -1 means no group is open yet, so the first kept row does not add an empty row.
            idFilaTransformacion = -1

            For Each dr In dTableSuperficies.Rows
                If dr.Item("Fecha_Eliminacion") Is System.DBNull.Value Then
                    If CInt(dr.Item("Id_Fila_Transformacion")) <> idFilaTransformacion Then

                        If idFilaTransformacion <> -1 Then
                            ' Closes the previous group before a new row is started.
                            dTable.Rows.Add(drNew)
                        End If
                        idFilaTransformacion = CInt(dr.Item("Id_Fila_Transformacion"))

                        drNew = dTable.NewRow
                        ' Las 14 primeras columnas son conocidas y no hay que hacer nada más que copiarlas
                        For iIndexRow = 0 To 13
                            ' The copy is by position, which ties this code to the column order of
                            ' the surfaces query.
                            drNew(iIndexRow) = dr(iIndexRow)
                        Next
                        ' Hago los datos de superficie
                        For Each strUso In alUsos
                            ' The row's own use gets its area and every other use column starts at
                            ' 0. Uses absent from a group therefore read as 0 rather than null;
                            ' later rows of the same group overwrite their own use only.
                            If strUso = dr("Uso_Corto") Then
                                drNew.Item(strUso) = dr.Item(SUPERFICIE)
                            Else
                                drNew.Item(strUso) = 0
                            End If
                        Next
                    Else
                        'AQUI PONER SUP. ADICIONALES SI LAS HUBIERA
                        drNew.Item(dr.Item("Uso_Corto")) = dr.Item(SUPERFICIE)

                    End If
                End If


            Next

            ' The last open group is added after the loop. If no row was kept, drNew stays Nothing
            ' and the table is returned with columns only.
            If Not drNew Is Nothing Then
                dTable.Rows.Add(drNew)
                iIndex = CInt(dr.Item("Id_Fila_Transformacion"))
            End If
            dTable.AcceptChanges()

            dv = dTable.DefaultView
            ' The rows come back sorted by plant type, not in the order of the transformation ids.
            dv.Sort = "Id_Tipo_Planta"
            Return (dv.ToTable)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        End Try

    End Function


    ''' <summary>
    ''' Lists the distinct Uso_Corto values of non-deleted rows in order of first appearance; these
    ''' become the pivot columns. Only when the input has no rows at all are default uses taken
    ''' instead, from Tipos_Usos_Supervision_Tecnica rows with Orden&gt;0 and Visible=1. A table
    ''' whose rows are all deleted yields an empty list, so no use columns are added.
    ''' </summary>
    Private Function CargaUsosDocumento(ByVal dTableSuperficies As Data.DataTable) As ArrayList

        Dim dr As DataRow
        Dim drUsos() As DataRow
        Dim k As Integer

        Dim tTiposTablas As New TablasTipos
        Dim alUsos As New ArrayList
        Dim dsTiposUsos As New Data.DataSet

        Try


            ' Loaded before the loop, but read only in the empty-table case below.
            tTiposTablas.DameTablaEnIdioma(dsTiposUsos, "Tipos_Usos_Supervision_Tecnica", "Id_Uso", 1, "")

            For Each dr In dTableSuperficies.Rows
                If dr.Item("Fecha_Eliminacion") Is System.DBNull.Value Then

                    ' ArrayList.Contains compares with Equals, so a short name seen twice is
                    ' listed once.
                    If Not alUsos.Contains(dr.Item("Uso_Corto")) Then
                        alUsos.Add(dr.Item("Uso_Corto"))
                    End If

                End If


            Next

            ' Si no hay superficies cargadas cargo los usos por defecto
            If dTableSuperficies.Rows.Count = 0 Then
                drUsos = dsTiposUsos.Tables("Tipos_Usos_Supervision_Tecnica").Select("Orden>0 And Visible=1")

                If drUsos.GetLength(0) > 0 Then

                    For k = 0 To drUsos.GetLength(0) - 1
                        alUsos.Add(drUsos(k).Item("Nombre_corto"))
                    Next

                End If
            End If


            Return alUsos

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Saves the edited technical data of one work in a single DBCentral transaction. The order is
    ''' calculation parameters, then surfaces, then PEM, dwelling and surface figures, then
    ''' complexity and price. A failure in any step rolls back all of them, and the transaction and
    ''' its connection are closed in every case.
    ''' </summary>
    Private Sub WebCeActualizarDatosTecnicosPreciosTrabajo(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdTipoTrabajo As Integer, ByVal iTipoCalculo As Byte,
                                                        ByVal dtSuperficies As DataTable,
                                                        ByVal bPresentaProyectoParcialInstalacionesVisado As Boolean, ByVal bPresentaMejorasEnvolvente As Boolean, ByVal bPresentaAcondicionamientosOElementos As Boolean,
                                                         ByVal dEdificabilidad As Double, ByVal dSuperficieBruta As Double, ByVal iTipoUsoCaracteristico As Byte, ByVal dVolumenDemolicion As Double,
                                                        ByVal iViviendas As Number, ByVal iViviendasAfectadas As Number,
                                                        ByVal dPem As Number, ByVal dSuperficie As Number,
                                                        ByVal dComplejidad As Double, ByVal dPrecio As Double, ByVal sUsuario As String)
        Dim dbCmd As Data.IDbCommand
        Dim dbTrans As IDbTransaction
        Dim dbConn As IDbConnection
        Try
            dbTrans = Database.Item("DBCentral").OpenTransaction
            dbConn = dbTrans.Connection

            WebCeActualizaParametrosCalculoPrecio(dbTrans, iIdExpediente, iIdTrabajo, iTipoCalculo, bPresentaProyectoParcialInstalacionesVisado, bPresentaMejorasEnvolvente, bPresentaAcondicionamientosOElementos,
                                                  dEdificabilidad, dSuperficieBruta, iTipoUsoCaracteristico, dVolumenDemolicion, sUsuario)
            EliminarInsertarSuperficiesTrabajos(dbTrans, iIdExpediente, iIdTrabajo, dtSuperficies, sUsuario)


            ' If at least one of the four figures has a value, the row is upserted: an update that
            ' touches no row is followed by an insert. When all four are empty, only the update
            ' runs, so a missing row is not created.
            If Not (dSuperficie.IsNothing And dPem.IsNothing And iViviendas.IsNothing And iViviendasAfectadas.IsNothing) Then
                dbCmd = Consultas.dbCmdUpdateDocumentoDatosTecnicos(iIdExpediente, iIdTrabajo, dPem, iViviendas, iViviendasAfectadas, dSuperficie, sUsuario)
                ' Enlisting the command in the shared transaction makes it commit or roll back
                ' together with the other steps.
                dbCmd.Transaction = dbTrans
                If Database.Item("DBCentral").ExecuteQuery(dbCmd) = 0 Then
                    dbCmd = Consultas.dbCmdInsertDocumentoDatosTecnicos(iIdExpediente, iIdTrabajo, dPem, iViviendas, iViviendasAfectadas, dSuperficie, sUsuario)
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If
            Else
                dbCmd = Consultas.dbCmdUpdateDocumentoDatosTecnicos(iIdExpediente, iIdTrabajo, dPem, iViviendas, iViviendasAfectadas, dSuperficie, sUsuario)
                dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            End If
            ' Saco la complejidad que es la global
            ActualizaComplejidad(dbTrans, iIdExpediente, iIdTrabajo, dComplejidad, dPrecio, dComplejidad, dPrecio, New Number(System.DBNull.Value), sUsuario)

            ' Commit comes only after every write has succeeded; nothing is saved before this
            ' line.
            dbTrans.Commit()
        Catch ex As BusinessException
            ' Rollback is skipped when the transaction was never opened.
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on success and failure alike, releasing the transaction and then the connection
            ' taken from it.
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbConn)
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            dbTrans = Nothing
        End Try

    End Sub

#End Region

#End Region

#End Region

End Class
