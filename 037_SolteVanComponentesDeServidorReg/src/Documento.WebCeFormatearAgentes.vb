' Reshapes work, document and agent DataSets before they are returned to web or municipal clients.
' It drops internal tables and columns, adds language-specific descriptions looked up through
' TablasTipos, puts change-type codes in front of titles, and renames columns and tables to the
' names clients see. The entry formatters call the per-table formatters in a fixed order. Each
' per-table formatter expects its table under an exact name ("colegiados", "encargantes") and
' throws if a column it removes is missing. Tables are changed in place through ByRef parameters,
' and several methods finish with AcceptChanges so no pending row states are returned.
Imports System.Web
Imports ServiciosComunes
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Integracion
Imports System.Web.Mail
Imports Generic.Resources

Partial Public Class Documento
    Inherits MarshalByRefObject

#Region "Autorizaciones"
#Region "Componentes Web"

    ''' <summary>
    ''' Removes tables and columns that the web view must not show. The two flags decide whether the
    ''' title/observation columns and the internal state column also go. Every Remove throws if its
    ''' table or column is missing. The empty Catch then silently skips every removal after the one
    ''' that failed, so the result can be partly pruned.
    ''' </summary>
    Private Sub EliminarTablasYColumnasdSetTrabajos(ByRef dSetTrabajos As DataSet, ByVal bModoVistaBasicaTrabajo As Boolean, ByVal bModoAdmin As Boolean)
        Try
            dSetTrabajos.Tables.Remove("Incidencias")
            dSetTrabajos.Tables.Remove("Estados_trabajos")
            Dim dTableTrabajo As DataTable = dSetTrabajos.Tables("Trabajos")
            dTableTrabajo.Columns.Remove("afectan_edificacion")
            dTableTrabajo.Columns.Remove("no_afectan_edificacion")
            dTableTrabajo.Columns.Remove("documentacion_adicional")
            dTableTrabajo.Columns.Remove("en_revision")
            dTableTrabajo.Columns.Remove("Convenio_Administracion")
            ' In basic view the complementary title and the observations are hidden as well.
            If bModoVistaBasicaTrabajo Then
                dTableTrabajo.Columns.Remove("Titulo_Complementario")
                dTableTrabajo.Columns.Remove("Observaciones")
            End If
            ' Only administrators keep the internal state id.
            If Not bModoAdmin Then dTableTrabajo.Columns.Remove("id_estado_interno")
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Maps a thematic group to a phase number: groups below 5 give 1, group 5 gives 6 and group 6
    ''' gives 7. Any other value matches no branch, so the function reaches its end and returns the
    ''' Byte default of 0.
    ''' </summary>
    Private Function AsignarFaseAEncomendaSegunGrupoTematico(iIdGrupoTematico As tiposGrupostematicos) As Byte
        Try
            If iIdGrupoTematico < 5 Then Return 1
            If iIdGrupoTematico = 5 Then Return 6
            If iIdGrupoTematico = 6 Then Return 7
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function
    ''' <summary>
    ''' Appends " (Rex)" to each title column present in the table, for façade-permit rows only. The
    ''' text is appended again on every call, so calling this twice on the same table doubles the
    ''' suffix.
    ''' </summary>
    Friend Sub WebCeFormateaTituloDocumentoSegunTipoTramite(ByRef dTableDocumentos As DataTable)

        Try
            Dim drDocumento As DataRow
            For Each drDocumento In dTableDocumentos.Rows
                ' Compares the row value with the enum through late binding. A DBNull in
                ' id_tipo_tramite ends up in the generic catch and is rethrown as
                ' LogSavedException.
                If drDocumento("id_tipo_tramite") = SolteVan.ComponentesDeServidor.Constantes.tiposTramite.PermisoFachada Then
                    If dTableDocumentos.Columns.Contains("documento") Then drDocumento("documento") = drDocumento("documento") & " (Rex)"
                    If dTableDocumentos.Columns.Contains("titulo_documento") Then drDocumento("titulo_documento") = drDocumento("titulo_documento") & " (Rex)"
                    If dTableDocumentos.Columns.Contains("titulo") Then
                        ' The "titulo" column may come in read-only, so it is unlocked before it
                        ' is written. The other two columns are written without unlocking.
                        dTableDocumentos.Columns("titulo").ReadOnly = False
                        drDocumento("titulo") = drDocumento("titulo") & " (Rex)"
                    End If
                End If
            Next
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Adds five text columns with descriptions of each work in the language iIdioma, filled by
    ''' lookups in the type tables. Lookup filters are built by concatenating the row ids into
    ''' expressions such as "id_tipo_fase=3 And id_idioma=1".
    ''' </summary>
    Private Sub AnexarDescripcionesTipoTrabajo(ByRef dTableTrabajo As DataTable, ByVal iIdioma As Byte, ByVal bModoVistaBasicadeTrabajo As Boolean)
        Dim oTiposLocal As New TablasTipos
        Try
            dTableTrabajo.Columns.Add("Tipo_Grupo_tematico")
            dTableTrabajo.Columns.Add("Tipo_Autorizacion_Municipal")
            dTableTrabajo.Columns.Add("Tipo_Fase")
            dTableTrabajo.Columns.Add("Tipo_Tramite")
            dTableTrabajo.Columns.Add("Descripcion_Encomenda")
            Dim drTrabajo As DataRow
            For Each drTrabajo In dTableTrabajo.Rows
                ' Defaults are set first, so rows without a thematic group show "-" for group,
                ' authorization and phase and an empty task description.
                drTrabajo("Tipo_Grupo_tematico") = "-"
                drTrabajo("Tipo_Autorizacion_Municipal") = "-"
                drTrabajo("Tipo_Fase") = "-"
                drTrabajo("Descripcion_Encomenda") = ""
                If Not (drTrabajo("id_tipo_grupo_tematico") Is DBNull.Value) Then
                    drTrabajo("Tipo_Grupo_tematico") = oTiposLocal.DameValorEnTablaDeTipos("Tipos_Wizard_Grupos_tematicos_idiomas", "Nombre", "id_tipo_grupo_tematico= " & drTrabajo("id_tipo_grupo_tematico") & " And id_idioma=" & iIdioma.ToString)
                    drTrabajo("Tipo_Autorizacion_Municipal") = oTiposLocal.DameValorEnTablaDeTipos("Tipos_autorizacion_municipal_idiomas", "Nombre", "id_tipo_autorizacion_municipal=" & drTrabajo("id_tipo_autorizacion_municipal") & " And id_idioma=" & iIdioma.ToString)
                    drTrabajo("Tipo_Fase") = oTiposLocal.DameValorEnTablaDeTipos("Tipos_Wizard_fases_idiomas", "Nombre", "id_tipo_fase=" & drTrabajo("id_tipo_fase") & " And id_idioma=" & iIdioma.ToString)
                    ' With group name G and authorization name A, the description becomes "G > A".
                    ' When id_Tipo_Autorizacion_Municipal compares equal to "0", it is just "G".
                    drTrabajo("Descripcion_Encomenda") = drTrabajo("Tipo_Grupo_tematico") & IIf(drTrabajo("id_Tipo_Autorizacion_Municipal") <> "0", " > " & drTrabajo("Tipo_Autorizacion_Municipal"), "")
                End If
                ' The procedure type is looked up for every row, whatever the thematic group.
                drTrabajo("Tipo_Tramite") = oTiposLocal.DameValorEnTablaDeTipos("Tipos_Documentos_VisadoTramite_idiomas", "Nombre", "id_visado_tramite=" & drTrabajo("id_tipo_tramite") & " And id_idioma=" & iIdioma.ToString)
            Next
            ' The two columns are dropped only after the loop, because Descripcion_Encomenda has
            ' already been built from them.
            If bModoVistaBasicadeTrabajo Then
                dTableTrabajo.Columns.Remove("Tipo_Grupo_tematico")
                dTableTrabajo.Columns.Remove("Tipo_Autorizacion_Municipal")
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Puts a bracketed code in front of each document's Titulo, built from flag columns. The flags
    ''' are: n. new, m. modifications, e./ne. affects or does not affect the building, s./ns./b.
    ''' substantial or not, da. additional documentation. The active date of the new complexity
    ''' calculation selects which codes can appear.
    ''' </summary>
    Friend Sub ConstruyeCampoTituloConPrefijosTiposModificaciones(ByRef dTableDocumentos As DataTable)
        Try
            Dim sPrefijo As String
            Dim drDocumento As DataRow
            Dim bCalculoNuevaEntradaVigor As Boolean
            ' Both title columns are unlocked, but only Titulo is rewritten below.
            If dTableDocumentos.Columns.Contains("Titulo_Documento") Then dTableDocumentos.Columns("Titulo_Documento").ReadOnly = False
            If dTableDocumentos.Columns.Contains("Titulo") Then dTableDocumentos.Columns("Titulo").ReadOnly = False
            ' Date.MinValue asks whether the new calculation is in force at the current time, not
            ' at any document date.
            bCalculoNuevaEntradaVigor = bEntradaEnVigorNuevoCalculoComplejidad(Date.MinValue)
            For Each drDocumento In dTableDocumentos.Rows
                sPrefijo = ""
                If Not drDocumento("nuevo_documento") Is DBNull.Value Then
                    If drDocumento("nuevo_documento") = 1 Then
                        sPrefijo = "n."
                    End If
                End If
                If Not drDocumento("modificaciones") Is DBNull.Value Then
                    If drDocumento("modificaciones") = 1 Then
                        sPrefijo = sPrefijo & "m."
                    End If
                End If
                ' Not binds tighter than Or. The old full set of codes is used when the new
                ' calculation is not yet in force, or when the row has no municipal authorization
                ' type.
                If Not bCalculoNuevaEntradaVigor Or drDocumento("id_tipo_autorizacion_municipal") Is DBNull.Value Then
                    If Not drDocumento("afectan_edificacion") Is DBNull.Value Then
                        If drDocumento("afectan_edificacion") = 1 Then
                            sPrefijo = sPrefijo & "e."
                        End If
                    End If
                    If Not drDocumento("no_afectan_edificacion") Is DBNull.Value Then
                        If drDocumento("no_afectan_edificacion") = 1 Then
                            sPrefijo = sPrefijo & "ne."
                        End If
                    End If
                    If Not drDocumento("modificaciones") Is DBNull.Value Then
                        If drDocumento("modificaciones") = 1 Then
                            If Not drDocumento("sustancial") Is DBNull.Value Then
                                If drDocumento("sustancial") = 1 Then
                                    sPrefijo = sPrefijo & "s."
                                ElseIf drDocumento("sustancial") = 0 Then
                                    sPrefijo = sPrefijo & "ns."
                                End If
                            End If
                        End If
                    End If
                    If Not drDocumento("documentacion_adicional") Is DBNull.Value Then
                        If drDocumento("documentacion_adicional") = 1 Then
                            sPrefijo = sPrefijo & "da."
                        End If
                    End If
                Else
                    ' Under the new scheme only the substantial marker is added, and only for
                    ' modified documents. A null or 0 "sustancial" gives "b.", and 1 gives "s.".
                    If Not drDocumento("modificaciones") Is DBNull.Value Then
                        If drDocumento("modificaciones") = 1 Then
                            If Not drDocumento("sustancial") Is DBNull.Value Then
                                If drDocumento("sustancial") = 1 Then
                                    sPrefijo = sPrefijo & "s."
                                ElseIf drDocumento("sustancial") = 0 Then
                                    sPrefijo = sPrefijo & "b."
                                End If
                            Else
                                sPrefijo = sPrefijo & "b."
                            End If
                        End If
                    End If
                End If
                ' A new document with nothing else flagged gets no prefix. Example: nuevo=1,
                ' modificaciones=1, sustancial=0 under the old scheme gives "n.m.ns.", so the
                ' title becomes "[n.m.ns.] Titulo". A lone "n." becomes "".
                If sPrefijo = "n." Then sPrefijo = ""
                If sPrefijo <> "" Then sPrefijo = "[" & sPrefijo & "]"
                If sPrefijo <> "" Then
                    drDocumento("Titulo") = sPrefijo & " " & drDocumento("Titulo")
                End If
            Next
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the analysis date, or the current time if Date.MinValue is passed, is
    ''' strictly after the date in app setting FechaEntradaNuevoCalculoComplejidad. Equal dates
    ''' count as not yet in force.
    ''' </summary>
    Friend Function bEntradaEnVigorNuevoCalculoComplejidad(ByVal dtFechaAnalisis As Date) As Boolean
        Dim dtNuevoCalculoComplejidad As Date
        Try
            Try
                dtNuevoCalculoComplejidad = CDate(System.Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculoComplejidad"))
            Catch ex As Exception
                dtNuevoCalculoComplejidad = CDate("01/04/2045")
            End Try

            If dtFechaAnalisis.Equals(Date.MinValue) Then
                If Now > dtNuevoCalculoComplejidad Then Return True
            Else
                If dtFechaAnalisis > dtNuevoCalculoComplejidad Then Return True
            End If
            Return False
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Fills dSetResult with the agents of one work. The value -1 for iIdTrabajo means no work, and
    ''' the DataSet is then left untouched.
    ''' </summary>
    Private Sub WebCeDatosTrabajosAgentes(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByRef dSetResult As DataSet)
        Dim dsetAgentes As DataSet
        Try
            If iIdTrabajo <> -1 Then
                WebCeDameAgentesDocumento(Nothing, dSetResult, iIdExpediente, iIdTrabajo, iIdioma)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Loads all agents of the work and keeps only the "OtrosAgentes" table, with an added Mail
    ''' column. Removing the "Colegiados" and "Promotores" tables throws if the loader did not
    ''' create them.
    ''' </summary>
    Private Sub WebCeDatosTrabajosAgentesProfesionales(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByRef dSetResult As DataSet)
        Dim dsetAgentes As DataSet
        Try
            If iIdTrabajo <> -1 Then
                WebCeDameAgentesDocumento(Nothing, dSetResult, iIdExpediente, iIdTrabajo, iIdioma)
                dSetResult.Tables.Remove("Colegiados")
                dSetResult.Tables.Remove("Promotores")
                Dim dTableLocal As DataTable = dSetResult.Tables("OtrosAgentes")
                WebCeDatosTrabajosAgentesProfesionalesAnexaMail(dTableLocal)
                ' Accepts the mail values written into the rows, so the returned DataSet has no
                ' pending row changes.
                dSetResult.AcceptChanges()

            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Adds a "Mail" column to the professionals table. The current work-professional address is
    ''' preferred. When that comes back empty, the general-professional address is used; if that is
    ''' empty too, the column holds "".
    ''' </summary>
    Private Sub WebCeDatosTrabajosAgentesProfesionalesAnexaMail(ByRef dTableProfesionales As DataTable)
        Dim oEntidad As New Entidad
        Dim dRowProf As DataRow
        Dim sMail As String

        Try

            ' Throws if the table already has a Mail column, so this must run only once per table.
            dTableProfesionales.Columns.Add("Mail")
            For Each dRowProf In dTableProfesionales.Rows
                sMail = ""
                sMail = oEntidad.GetMailVigente(dRowProf("id_entidad"), TiposMail.TrabajoProfesional)
                If sMail = "" Then
                    sMail = oEntidad.GetMailVigente(dRowProf("id_entidad"), TiposMail.GeneralProfesional)
                End If
                dRowProf("Mail") = sMail
            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oEntidad = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Adds a copy of the first table returned for the work's registered members, then formats it.
    ''' The copy is needed because a DataTable can belong to only one DataSet. Formatting looks the
    ''' table up as "colegiados", so the loader's table must use that name.
    ''' </summary>
    Private Sub WebCeDatosTrabajosColegiados(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdColegiado As Integer, ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByRef dSetResult As DataSet)
        Dim dsetColegiados As DataSet
        Dim oDoc As New Documento

        Try
            If iIdTrabajo <> -1 Then
                dSetResult.Tables.Add(DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdTrabajo, True, iIdColegiado).Tables(0).Copy)
                WebCeFormatearTablaColegiados(dSetResult, iIdioma)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oDoc = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Web formatting of the agent tables. It runs colegiados first, then promoters, then
    ''' professionals. bModoExpediente keeps the document id under the name
    ''' Id_Trabajo_Encomenda_Actual instead of removing it.
    ''' </summary>
    Public Sub WebCeFormatearTablasAgentes(ByRef dsetResult As DataSet, ByVal iIdioma As Byte, Optional ByVal bModoExpediente As Boolean = False)
        Try
            WebCeFormatearTablaColegiados(dsetResult, iIdioma, bModoExpediente)
            WebCeFormatearTablaPromotores(dsetResult, iIdioma, bModoExpediente)
            WebCeFormatearTablaProfesionales(dsetResult, iIdioma, bModoExpediente)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Municipal counterpart of the web formatter, in the same order. Its colegiados step also
    ''' simplifies type names and drops rows.
    ''' </summary>
    Public Sub ConcellosFormatearTablasAgentes(ByRef dsetResult As DataSet, ByVal iIdioma As Byte, Optional ByVal bModoExpediente As Boolean = False)
        Try
            ConcellosFormatearTablaColegiados(dsetResult, iIdioma, bModoExpediente)
            ConcellosFormatearTablaPromotores(dsetResult, iIdioma, bModoExpediente)
            ConcellosFormatearTablaProfesionales(dsetResult, iIdioma, bModoExpediente)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Adds a language-specific Tipo_Colegiado name to each registered member and trims "funcion".
    ''' It then removes internal columns and renames the member id for the web client.
    ''' </summary>
    Private Sub WebCeFormatearTablaColegiados(ByRef dsetResult As DataSet, ByVal iIdioma As Byte, Optional ByVal bModoExpediente As Boolean = False)
        Dim drColegiado As DataRow
        Dim oTipos As New TablasTipos

        Try
            dsetResult.Tables("colegiados").Columns.Add("Tipo_Colegiado")
            dsetResult.Tables("colegiados").Columns("Id_Tipo_Colegiado").ReadOnly = False
            For Each drColegiado In dsetResult.Tables("colegiados").Rows
                drColegiado("funcion") = drColegiado("funcion").ToString.Trim
                ' A type id of -1 marks an architect acting inside a company. That row gets a
                ' fixed label, and its type id is rewritten to tiposColegiados.arquitecto. This is
                ' why the id column was unlocked above.
                If drColegiado("id_tipo_colegiado") <> -1 Then
                    drColegiado("Tipo_Colegiado") = oTipos.DameValorEnTablaDeTipos("Tipos_arq_Colegiados_idiomas", "Nombre", "id_idioma=" & iIdioma.ToString & " And id_tipo_colegiado=" & drColegiado("id_tipo_colegiado"))
                Else
                    drColegiado("Tipo_Colegiado") = "Arquitecto (en Soc.)"
                    drColegiado("Id_Tipo_Colegiado") = tiposColegiados.arquitecto
                End If
            Next
            dsetResult.Tables("colegiados").Columns.Remove("funciones")
            dsetResult.Tables("colegiados").Columns.Remove("id_funcion")
            dsetResult.Tables("colegiados").Columns.Remove("id_gestion_cobro")
            dsetResult.Tables("colegiados").Columns.Remove("id_expediente")
            dsetResult.Tables("colegiados").Columns("id_colegiado_actual").ColumnName = "Id_Colegiado"
            ' In file mode the document id is kept under a new name so the client can tell which
            ' work each member belongs to.
            If bModoExpediente Then
                dsetResult.Tables("colegiados").Columns("id_documento").ColumnName = "Id_Trabajo_Encomenda_Actual"
            Else
                dsetResult.Tables("colegiados").Columns.Remove("id_documento")
            End If
            ' Commits the edits so the client receives the rows unchanged.
            dsetResult.Tables("colegiados").AcceptChanges()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oTipos = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Municipal version: collapses member types into two fixed labels and drops members with no
    ''' role. It removes more internal columns and lowercases every column name.
    ''' </summary>
    Private Sub ConcellosFormatearTablaColegiados(ByRef dsetResult As DataSet, ByVal iIdioma As Byte, Optional ByVal bModoExpediente As Boolean = False)
        Dim drColegiado As DataRow
        Dim columnaColegiado As DataColumn
        Dim oTipos As New TablasTipos
        Try
            dsetResult.Tables("colegiados").Columns.Add("Tipo_Colegiado")
            dsetResult.Tables("colegiados").Columns("Id_Tipo_Colegiado").ReadOnly = False
            dsetResult.Tables("colegiados").Columns("Tipo_Colegiado").ReadOnly = False
            For Each drColegiado In dsetResult.Tables("colegiados").Rows
                drColegiado("funcion") = drColegiado("funcion").ToString.Trim
                If drColegiado("id_tipo_colegiado") <> -1 Then
                    ' Any type id above 1 is reduced to 2 and shown as "Sociedade". Id 1 stays and
                    ' is shown as "Arquitecto".
                    If drColegiado("id_Tipo_Colegiado") > 1 Then
                        drColegiado("Id_Tipo_Colegiado") = 2
                        drColegiado("Tipo_Colegiado") = "Sociedade"
                    Else
                        drColegiado("Tipo_Colegiado") = "Arquitecto"
                    End If
                Else
                    drColegiado("Tipo_Colegiado") = "Arquitecto (en Soc.)"
                    drColegiado("Id_Tipo_Colegiado") = tiposColegiados.arquitecto
                End If
                ' This check runs after the type id may have been rewritten above. Delete only
                ' marks the row, so the For Each over Rows is not disturbed. The marked rows are
                ' physically removed by the AcceptChanges at the end.
                If (drColegiado("firma") = 0 And drColegiado("id_sociedad") = 0 And drColegiado("id_tipo_colegiado") = 1) Then
                    'Si no da firmas ni visa trabajos ni es Sociedad lo eliminamos del dataSet devuelto al cliente
                    drColegiado.Delete()
                End If
            Next
            dsetResult.Tables("colegiados").Columns.Remove("id_expediente")
            dsetResult.Tables("colegiados").Columns("id_colegiado_actual").ColumnName = "Id_Colegiado"
            dsetResult.Tables("colegiados").Columns.Remove("id_documento")

            dsetResult.Tables("colegiados").Columns.Remove("id_gestion_cobro")
            dsetResult.Tables("colegiados").Columns.Remove("id_funcion")
            dsetResult.Tables("colegiados").Columns.Remove("funciones")
            dsetResult.Tables("colegiados").Columns.Remove("nombre_completo")
            dsetResult.Tables("colegiados").Columns.Remove("id_entidad")
            dsetResult.Tables("colegiados").Columns.Remove("porcentaje")
            ' After this loop, names such as Id_Colegiado and Tipo_Colegiado reach the client as
            ' id_colegiado and tipo_colegiado.
            For Each columnaColegiado In dsetResult.Tables("colegiados").Columns
                columnaColegiado.ColumnName = columnaColegiado.ColumnName.ToLower
            Next

            dsetResult.Tables("colegiados").AcceptChanges()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oTipos = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Strips the internal columns from the "encargantes" table and returns it renamed
    ''' "Promotores". After the rename, later code must use the new name.
    ''' </summary>
    Private Sub WebCeFormatearTablaPromotores(ByRef dsetResult As DataSet, ByVal iIdioma As Byte, Optional ByVal bModoExpediente As Boolean = False)
        Try
            dsetResult.Tables("encargantes").Columns.Remove("id_representante")
            ' The original id_entidad must be removed before id_encargante is renamed to
            ' Id_Entidad. Column names are unique within a DataTable, so renaming first would
            ' throw a duplicate-name error.
            dsetResult.Tables("encargantes").Columns.Remove("id_entidad")
            dsetResult.Tables("encargantes").Columns.Remove("ids_funciones")
            dsetResult.Tables("encargantes").Columns.Remove("firma")
            dsetResult.Tables("encargantes").Columns.Remove("TipoOrganismo")
            dsetResult.Tables("encargantes").Columns("id_encargante").ColumnName = "Id_Entidad"
            If bModoExpediente Then
                dsetResult.Tables("encargantes").Columns("id_documento").ColumnName = "Id_Trabajo_Encomenda_Actual"
            Else
                dsetResult.Tables("encargantes").Columns.Remove("id_documento")
            End If
            ' The table has just been renamed, so AcceptChanges is called through its new name.
            dsetResult.Tables("encargantes").TableName = "Promotores"
            dsetResult.Tables("Promotores").AcceptChanges()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub
#End Region
#End Region
End Class
