' Builds the in-memory tables that the document-structure form uses for signatures and structure
' actions, fills new folder nodes of the tree with default attributes taken from the documentation
' type tables, checks document formats against the case data, and runs the save. Signature tables
' come from two sources, a DataView read from the database or a DataTable read from a file, and
' both produce the same column layout so callers can handle them alike. Saving sends XML built
' from the tree to the server component, then uses the XML it returns to upload files and update
' node identifiers, and only then clears the deleted-nodes list, refreshes the list view and
' resets the change flag. Unexpected exceptions are written to the remote log and rethrown as
' LogSavedException, while a LogSavedException passes through unchanged so each error is logged
' once.
Imports System.Data
Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml
Imports Generic.Log
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos.ClsConstantes
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Security.Cryptography

Partial Public Class FormEstructuraDocumentalCode

    'Claves de recursos
#Region "CLAVES DE RECURSOS"

#End Region

#Region "Funciones publicas y privadas"

    ''' <summary>Metodo para crear la tabla de firmas</summary>
    ''' <returns>Datatable con las firmas de la tabla recibida</returns>
    ''' <remarks></remarks>
    Private Function CreaTablaFirmasDesdeBd(ByVal dViewFirmas As DataView) As DataTable
        Dim dTableVacia As DataTable
        Dim dRow As DataRow
        Dim i As Integer
        Try
            'creamos una tabla
            dTableVacia = New DataTable("Firmas")
            ' Thirteen columns: IdEntidad is Int32 and the three dates are DateTime, while the
            ' rest are created without a type and so hold strings. The layout matches
            ' CreaTablaFirmasDesdeArchivo column for column.
            dTableVacia.Columns.Add("Nombre")
            dTableVacia.Columns.Add("NombreCA")
            dTableVacia.Columns.Add("NumeroSerie")
            dTableVacia.Columns.Add("Nif")
            dTableVacia.Columns.Add("IdElementoFirmado")
            dTableVacia.Columns.Add("IdEntidad", Type.GetType("System.Int32"))
            dTableVacia.Columns.Add("CA")
            dTableVacia.Columns.Add("FechaFirma", Type.GetType("System.DateTime"))
            dTableVacia.Columns.Add("NifEnArchivo")
            dTableVacia.Columns.Add("NombreCaEnArchivo")
            dTableVacia.Columns.Add("NombreEnArchivo")
            dTableVacia.Columns.Add("FechaInicioValidezCertificado", Type.GetType("System.DateTime"))
            dTableVacia.Columns.Add("FechaFinValidezCertificado", Type.GetType("System.DateTime"))

            ' Rows are copied in view order, so any sort or filter on the view carries over. An
            ' empty view gives an empty table that still has every column. A value that cannot
            ' convert to the Int32 or DateTime target columns throws, and the error is then logged
            ' and rethrown.
            For i = 0 To dViewFirmas.Count - 1
                dRow = dTableVacia.NewRow
                ' Column lookup by name on a DataRow falls back to a case-insensitive match, so
                ' "idelementofirmado" and "NombreCa" still find their columns.
                dRow("IdElementoFirmado") = dViewFirmas.Item(i)("idelementofirmado")
                dRow("Nombre") = dViewFirmas.Item(i)("Nombre")
                dRow("NombreCa") = dViewFirmas.Item(i)("NombreCa")
                dRow("NumeroSerie") = dViewFirmas.Item(i)("NumeroSerie")
                dRow("IdEntidad") = dViewFirmas.Item(i)("IdEntidad")
                dRow("CA") = dViewFirmas.Item(i)("CA")
                dRow("Nif") = dViewFirmas.Item(i)("Nif")
                dRow("FechaFirma") = dViewFirmas.Item(i)("FechaFirma")
                dRow("NifEnArchivo") = dViewFirmas.Item(i)("NifEnArchivo")
                dRow("NombreEnArchivo") = dViewFirmas.Item(i)("NombreEnArchivo")
                dRow("NombreCaEnArchivo") = dViewFirmas.Item(i)("NombreCaEnArchivo")
                ' The two certificate validity columns are optional in the source. The check is
                ' made on the view's underlying table, and when the columns are absent both dates
                ' stay DBNull in the new row.
                If dViewFirmas.Table.Columns.Contains("FechaInicioValidezCertificado") Then
                    dRow("FechaInicioValidezCertificado") = dViewFirmas.Item(i)("FechaInicioValidezCertificado")
                    dRow("FechaFinValidezCertificado") = dViewFirmas.Item(i)("FechaFinValidezCertificado")
                End If
                dTableVacia.Rows.Add(dRow)
            Next
        Catch ex As LogSavedException
            ' An exception that has already been logged is passed on without being logged again.
            Throw ex
        Catch ex As Exception
            ' Any other error is logged remotely and replaced by a LogSavedException, so callers
            ' only learn that a logged failure happened, not the original exception.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
        Return dTableVacia
    End Function

    ''' <summary>Metodo para crear la tabla de firmas</summary>
    ''' <returns>Datatable con las firmas de la tabla recibida</returns>
    ''' <remarks></remarks>
    Private Function CreaTablaFirmasDesdeArchivo(ByVal dTableFirmas As DataTable) As DataTable
        Dim dTableVacia As DataTable
        Dim dRow As DataRow
        Dim i As Integer
        Try
            'creamos una tabla
            dTableVacia = New DataTable("Firmas")
            ' Same schema as CreaTablaFirmasDesdeBd, so both kinds of signature table can be used
            ' by the same code.
            dTableVacia.Columns.Add("Nombre")
            dTableVacia.Columns.Add("NombreCA")
            dTableVacia.Columns.Add("NumeroSerie")
            dTableVacia.Columns.Add("Nif")
            dTableVacia.Columns.Add("IdElementoFirmado")
            dTableVacia.Columns.Add("IdEntidad", Type.GetType("System.Int32"))
            dTableVacia.Columns.Add("CA")
            dTableVacia.Columns.Add("FechaFirma", Type.GetType("System.DateTime"))
            dTableVacia.Columns.Add("NifEnArchivo")
            dTableVacia.Columns.Add("NombreCaEnArchivo")
            dTableVacia.Columns.Add("NombreEnArchivo")
            dTableVacia.Columns.Add("FechaInicioValidezCertificado", Type.GetType("System.DateTime"))
            dTableVacia.Columns.Add("FechaFinValidezCertificado", Type.GetType("System.DateTime"))
            ' A Nothing source yields an empty table with the full schema rather than Nothing.
            If Not dTableFirmas Is Nothing Then
                ' Unlike the database version, the source must contain both validity date columns.
                ' A missing column throws, and the error is then logged and rethrown.
                For i = 0 To dTableFirmas.Rows.Count - 1
                    dRow = dTableVacia.NewRow
                    dRow("Nombre") = dTableFirmas.Rows(i).Item("Nombre")
                    dRow("NombreCa") = dTableFirmas.Rows(i).Item("NombreCa")
                    dRow("NumeroSerie") = dTableFirmas.Rows(i).Item("NumeroSerie")
                    dRow("IdEntidad") = dTableFirmas.Rows(i).Item("IdEntidad")
                    dRow("CA") = dTableFirmas.Rows(i).Item("CA")
                    dRow("Nif") = dTableFirmas.Rows(i).Item("Nif")
                    dRow("FechaFirma") = dTableFirmas.Rows(i).Item("FechaFirma")
                    ' The "EnArchivo" columns are filled from the same Nif, Nombre and NombreCa
                    ' values as the main columns, so for file signatures the two sets always
                    ' match. IdElementoFirmado is not copied and stays DBNull.
                    dRow("NifEnArchivo") = dTableFirmas.Rows(i).Item("Nif")
                    dRow("NombreEnArchivo") = dTableFirmas.Rows(i).Item("Nombre")
                    dRow("NombreCaEnArchivo") = dTableFirmas.Rows(i).Item("NombreCa")
                    dRow("FechaInicioValidezCertificado") = dTableFirmas.Rows(i).Item("FechaInicioValidezCertificado")
                    dRow("FechaFinValidezCertificado") = dTableFirmas.Rows(i).Item("FechaFinValidezCertificado")
                    dTableVacia.Rows.Add(dRow)
                Next
            Else

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
        Return dTableVacia
    End Function

    ''' <summary>
    ''' Returns an empty "AccionesEstructuras" table with nine columns and no rows. Only Fecha_Final
    ''' is typed as DateTime, so the identifier columns hold their values as text.
    ''' </summary>
    Private Function CrearTablaDatosAccionesNodoFichero() As DataTable
        Dim tablaAcciones As DataTable
        Try
            tablaAcciones = New DataTable("AccionesEstructuras")
            tablaAcciones.Columns.Add("Accion")
            tablaAcciones.Columns.Add("Titulo_Anterior")
            tablaAcciones.Columns.Add("Titulo")
            tablaAcciones.Columns.Add("Id_Estructura")
            tablaAcciones.Columns.Add("Id_Estructura_Anterior")
            tablaAcciones.Columns.Add("Id_Tipo_Accion")
            tablaAcciones.Columns.Add("Fecha_Final", Type.GetType("System.DateTime"))
            tablaAcciones.Columns.Add("Id_Estructura_Original")
            tablaAcciones.Columns.Add("Ruta_Anterior")

            Return tablaAcciones
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Clearing the local here does not affect the caller, because Return has already taken
            ' the table reference.
            tablaAcciones = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asignar los atributos por defecto a una nueva carpeta que se crea en el formulario
    ''' </summary>
    ''' <param name="oNodoTmp">Nodo a asignar los atributos</param>
    ''' <param name="sIdGrupoDocumental">Indicador de agrupacion para buscar si tiene asignado el grupo en la tabla de relacion </param>
    ''' <remarks></remarks>
    Private Sub AsignarAtributosTipoDirectorio(ByVal oNodoTmp As System.Windows.Forms.TreeNode,
                                               ByVal iIdDocumentacion As Integer,
                                               ByVal sIdGrupoDocumental As Generic.ServiceComponents.Number,
                                               ByVal iIdTipoDocumentoTitulo As Integer
                                               )
        Dim dr() As DataRow
        Try
            ' With a group number, attributes come from the row that matches the group, the
            ' documentation and the current interface language. Without one, the Else branch
            ' assigns fixed defaults.
            If Not sIdGrupoDocumental.IsNothing Then
                AsignarAtributoANodo(oNodoTmp, "IdGrupoDocumental", TipoAtributos.EstructuraIdGrupoDocumental, True, GetType(System.Int32), sIdGrupoDocumental)
                ' The filter is built by concatenation, with the language enum converted to its
                ' integer id. Only the first matching row is used.
                dr = m_frm.m_dSetTipos.Tables("Tipos_Grupos_Documentales_Documentacion_idiomas").Select("Tipos_Grupos_Documentales_Documentacion.Id_grupo_documental=" & sIdGrupoDocumental.Value & " And Tipos_Grupos_Documentales_Documentacion.Id_documentacion= " & iIdDocumentacion & " And id_idioma=" & CInt(ResourcesPool.ActualLanguage))
                ' When no row matches, only IdGrupoDocumental is set, and the node keeps whatever
                ' directory attributes it already had.
                If dr.GetLength(0) < 1 Then
                Else
                    ' Null fallbacks for the first three are 1 for attaching files, 0 for
                    ' protected files and 0 for unsigned files.
                    AsignarAtributoANodo(oNodoTmp, "Permiteanexararchivos", TipoAtributos.DirectorioPermiteAnexarArchivos, True, GetType(System.Byte), IIf(dr(0).Item("permite_anexar_archivos") Is DBNull.Value, 1, dr(0).Item("permite_anexar_archivos")))
                    AsignarAtributoANodo(oNodoTmp, "DirectorioPermiteArchivosProtegidos", TipoAtributos.DirectorioPermiteArchivosProtegidos, True, GetType(System.Byte), IIf(dr(0).Item("permitir_archivos_protegidos") Is DBNull.Value, 0, dr(0).Item("permitir_archivos_protegidos")))
                    AsignarAtributoANodo(oNodoTmp, "DirectorioPermiteArchivosNoFirmados", TipoAtributos.DirectorioPermiteArchivosNoFirmados, True, GetType(System.Byte), IIf(dr(0).Item("permitir_archivos_no_firmados") Is DBNull.Value, 0, dr(0).Item("permitir_archivos_no_firmados")))
                    ' campo requiere firma tortafen puede venir vacio al haber reutilizado una versión antigua del grupo documental 
                    Try
                        ' Reading a column the table lacks throws. Any exception here falls back
                        ' to 0 instead of aborting the whole assignment.
                        AsignarAtributoANodo(oNodoTmp, "DirectorioRequiereFirmaTortafen", TipoAtributos.DirectorioRequiereFirmaTortafen, True, GetType(System.Byte), IIf(dr(0).Item("Requiere_Firma_Tortafen") Is DBNull.Value, 0, dr(0).Item("Requiere_Firma_Tortafen")))
                    Catch exColNotDefined As Exception
                        AsignarAtributoANodo(oNodoTmp, "DirectorioRequiereFirmaTortafen", TipoAtributos.DirectorioRequiereFirmaTortafen, True, GetType(System.Byte), 0)
                    End Try

                    ' The required-file flag comes from the row only when the node is not marked
                    ' as a modification document (attribute 0) and its IdVisadoTramite is not
                    ' procedure type 2. Otherwise it is forced to 0. For example, a node with the
                    ' modification attribute set to 1 gets 0 even if archivo_requerido is 1.
                    If ObtenerValorAtributoEnNodo(oNodoTmp, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada) = 0 _
                        And Not ObtenerValorAtributoEnNodo(oNodoTmp, TipoAtributos.IdVisadoTramite) = CType(2, ComponentesDeServidor.Constantes.tiposTramite) Then
                        AsignarAtributoANodo(oNodoTmp, "DirectorioArchivoRequerido", TipoAtributos.DirectorioArchivoRequerido, True, GetType(System.Byte), IIf(dr(0).Item("archivo_requerido") Is DBNull.Value, 0, dr(0).Item("archivo_requerido")))
                    Else
                        AsignarAtributoANodo(oNodoTmp, "DirectorioArchivoRequerido", TipoAtributos.DirectorioArchivoRequerido, True, GetType(System.Byte), 0)
                    End If


                    ColoreaCarpeta(oNodoTmp)
                    ' The tooltip is the folder content description, or an empty string when the
                    ' column is null.
                    AsignarAtributoANodo(oNodoTmp, "Tooltip", TipoAtributos.Tooltip, False, GetType(System.String), IIf(dr(0).Item("Descripcion_contenido_carpeta") Is DBNull.Value, "", dr(0).Item("Descripcion_contenido_carpeta").ToString))
                    ' A null maximum file count becomes -1, and a null size proportion becomes 1.
                    AsignarAtributoANodo(oNodoTmp, "DirectorioNumeroMaximoArchivosPermitidos", TipoAtributos.DirectorioNumeroMaximoArchivosPermitidos, True, GetType(System.Int16), IIf(dr(0).Item("Numero_Maximo_Archivos_Permitidos") Is DBNull.Value, -1, dr(0).Item("Numero_Maximo_Archivos_Permitidos")))
                    AsignarAtributoANodo(oNodoTmp, "DirectorioProporcionTamanhoArchivos", TipoAtributos.DirectorioProporcionTamanhoArchivos, True, GetType(System.Double), IIf(dr(0).Item("Proporcion_Tamanho_Maximo_Archivos") Is DBNull.Value, 1, dr(0).Item("Proporcion_Tamanho_Maximo_Archivos")))

                End If
            Else
                ' This branch also sets Permiteanexarfases and both signature-requirement
                ' attributes (architect 1, technical architect 0), which the group branch leaves
                ' untouched.
                AsignarAtributoANodo(oNodoTmp, "Permiteanexararchivos", TipoAtributos.DirectorioPermiteAnexarArchivos, True, GetType(System.Byte), 1)
                AsignarAtributoANodo(oNodoTmp, "Permiteanexarfases", TipoAtributos.DirectorioPermiteAnexarFasesTemporales, True, GetType(System.Byte), 0)
                AsignarAtributoANodo(oNodoTmp, "DirectorioPermiteArchivosProtegidos", TipoAtributos.DirectorioPermiteArchivosProtegidos, True, GetType(System.Byte), 0)
                AsignarAtributoANodo(oNodoTmp, "DirectorioPermiteArchivosNoFirmados", TipoAtributos.DirectorioPermiteArchivosNoFirmados, True, GetType(System.Byte), 0)
                AsignarAtributoANodo(oNodoTmp, "DirectorioRequiereFirmaTortafen", TipoAtributos.DirectorioRequiereFirmaTortafen, True, GetType(System.Byte), 0)
                AsignarAtributoANodo(oNodoTmp, "DirectorioArchivoRequerido", TipoAtributos.DirectorioArchivoRequerido, True, GetType(System.Byte), 0)
                AsignarAtributoANodo(oNodoTmp, "Tooltip", TipoAtributos.Tooltip, False, GetType(System.String), "")
                AsignarAtributoANodo(oNodoTmp, "RequiereFirmaArquitecto", TipoAtributos.RequiereFirmaArquitecto, True, GetType(System.Byte), 1)
                AsignarAtributoANodo(oNodoTmp, "RequiereFirmaArqTecnico", TipoAtributos.RequiereFirmaArqTecnico, True, GetType(System.Byte), 0)
                AsignarAtributoANodo(oNodoTmp, "DirectorioNumeroMaximoArchivosPermitidos", TipoAtributos.DirectorioNumeroMaximoArchivosPermitidos, True, GetType(System.Int16), -1)
                AsignarAtributoANodo(oNodoTmp, "DirectorioProporcionTamanhoArchivos", TipoAtributos.DirectorioProporcionTamanhoArchivos, True, GetType(System.Double), 1)
            End If
            'Segun el tipo de certificado
            If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(ObtenerValorAtributoEnNodo(oNodoTmp, TipoAtributos.IdTipoTituloDocumento)) Then
                ' This lookup filters by documentation only, not by group or language, and takes
                ' the first row. The fallbacks passed are 1, 0 and 0.
                dr = m_frm.m_dSetTipos.Tables("Tipos_Grupos_Documentales_Documentacion").Select(" Id_documentacion= " & iIdDocumentacion)
                ' With no row for the documentation, the values assigned earlier remain.
                If dr.GetLength(0) > 0 Then
                    AsignarAtributoANodo(oNodoTmp, "RequiereFirmaArquitecto", TipoAtributos.RequiereFirmaArquitecto, True, GetType(System.Byte), Isnull(dr(0).Item("firma_arquitectos"), 1))
                    AsignarAtributoANodo(oNodoTmp, "RequiereFirmaArqTecnico", TipoAtributos.RequiereFirmaArqTecnico, True, GetType(System.Byte), Isnull(dr(0).Item("firma_otros_tecnicos"), 0))
                    AsignarAtributoANodo(oNodoTmp, "DirectorioArchivoRequerido", TipoAtributos.DirectorioArchivoRequerido, True, GetType(System.Byte), Isnull(dr(0).Item("archivo_requerido"), 0))
                End If
            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#Region "Guardar"


    ''' <summary>
    ''' Se le pasa el nodo con la fase y comprueba que todos los documentos que contiene del mismo tipo
    ''' documental
    ''' </summary>
    ''' <param name="oNodoActual"></param>
    ''' <returns>Verdadero si lo hay, falso si no</returns>
    ''' <remarks></remarks>
    Private Function bComprobarTipoTratamiento(ByVal oNodoActual As System.Windows.Forms.TreeNode) As Boolean
        ' The function walks the node and its subtree. iRes becomes -1 when a document's Formato
        ' attribute differs from the id_tratamiento_formato stored for it in the case's Documentos
        ' table, and 0 otherwise. On return, -1 converts to True and 0 to False.
        Dim i As Integer
        Dim iIdDocumento As Integer
        Dim iRes As Integer
        Dim dr() As DataRow
        Try
            iRes = 0
            If ObtenerValorAtributoEnNodo(oNodoActual, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                iIdDocumento = ObtenerValorAtributoEnNodo(oNodoActual, TipoAtributos.IdDocumento)
                ' A document that has no row in Documentos counts as matching.
                dr = m_dSetExpediente.Tables("Documentos").Select("id_documento = " & iIdDocumento)
                If dr.Length > 0 Then
                    If ObtenerValorAtributoEnNodo(oNodoActual, TipoAtributos.Formato) <> dr(0).Item("id_tratamiento_formato") Then
                        'Control tipo documento
                        iRes = -1
                    Else
                        iRes = 0
                    End If
                Else
                    iRes = 0
                End If
            Else
                ' Any non-document node has its children checked depth-first, and the loop stops
                ' at the first child that reports a mismatch. A folder with no children returns
                ' False. Example: for children A (format matches) and B (format 2, stored 3), A
                ' gives 0, B gives True, which stores -1, and the loop exits.
                For i = 0 To oNodoActual.Nodes.Count - 1
                    iRes = bComprobarTipoTratamiento(oNodoActual.Nodes(i))
                    ' The Integer -1 stored from a True result is non-zero, so it tests as True
                    ' here.
                    If iRes Then
                        Exit For
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return iRes
    End Function

    ''' <summary>
    ''' Funcion en la que se validan los datos antes de cargar la funcionalidad de guardar en bbdd
    ''' </summary> 
    ''' <remarks></remarks>
    Friend Sub buttonGuardar_Click()
        Dim sXml As String
        Dim oXmlNodo As XmlDocument
        Dim eneEstructuraDocumental As SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Dim sXmlSalida As String
        Dim bGuardarFirma As Boolean

        Try
            ' The wait cursor is shown and painted before the server call. The Finally block
            ' restores the default cursor even when the save fails.
            m_frm.Cursor = Cursors.WaitCursor
            m_frm.Refresh()
            bGuardarFirma = True


            'si hay token en el Pc
            If bGuardarFirma Then
                'Guardar Información de estructura en BBDD. 
                sXml = GenerarXMLEntrega()

                'Guardar Información que modifica lafraccion de estructura documental en BBDD. 
                eneEstructuraDocumental = New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                ' The tree is turned into XML and consolidated by the server component, with the
                ' user state given as connected. The returned XML drives the next two steps, so
                ' they must follow this call.
                sXmlSalida = eneEstructuraDocumental.ConsolidaEstructuraDocumental(sXml, {EstadoDeUsuario.UsuarioConectado})

                oXmlNodo = New XmlDocument
                ' Malformed output makes LoadXml throw. When that happens, none of the following
                ' steps run, so the deleted-nodes list and the change flag keep their unsaved
                ' state.
                oXmlNodo.LoadXml(sXmlSalida)

                'Almacenamiento Documentos Temporales
                'Movemos los ficheros que no se asocian directamente con la BD
                SubirFicheros(oXmlNodo)

                'Actualizar identificadores de estructura recuperados al generar el XML Entrega en el Nodo TreeView
                ActualizarIdDirectorios(oXmlNodo)

                ' The confirmation message is not shown when TORNERA is set; the rest
                ' of the save runs the same either way.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_MENSAJE_GUARDAR_OK))
                End If

                ' Deleted nodes are forgotten only after the server has accepted the structure, so
                ' a failed save keeps them for the next attempt.
                m_oArrayNodosBorrados.Clear()

                ' The list view is refreshed after the node identifiers have been updated, so it
                ' shows the saved values.
                ActualizarListView()

                ' The change flag is reset last. Any exception in an earlier step leaves it True.
                m_frm.m_bCambiosEstructuraDocumental = False
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TEXTO_ERROR_TOKEN))
                m_frm.Refresh()
            End If

        Catch errorImprevisto As LogSavedException
            ' An error that has already been logged propagates unchanged.
            Throw errorImprevisto
        Catch ex As Exception
            ' Any other error is logged remotely and surfaces as a LogSavedException.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
            m_frm.Refresh()
        End Try
    End Sub

#End Region

#End Region

End Class
