' Builds the list of files under a selected tree node that an entity may sign, and lets the user
' choose which to sign. PresentaArchivosParaFirma creates the ArchivosFirma table and fills it
' through the recursive GetArchivosAFirmar. It then copies the rows flagged for display into a
' grid dialog and writes the user's checkbox choices back. GetArchivosAFirmar sets each file's
' Valor_Firmar, Valor_Firmar_Mostrar and Resultado_firma from node attributes, the cached type
' tables in m_frm.m_dSetTipos, the agent's function tables and the file's existing signatures.
' Each method logs unexpected exceptions remotely and rethrows them as LogSavedException, passing
' an existing LogSavedException through unchanged so an error deep in the recursion is logged only
' where it first occurred.
Imports System.Windows.Forms
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.UtilityForms
Imports Generic.Resources

Partial Public Class FormEstructuraDocumentalCode
    Inherits Object

#Region "Constantes"

#End Region
    ''' <summary>
    ''' Appends one row to dtArchivos for every file node at or below oNodoSeleccionado, walking
    ''' depth-first so rows appear in tree order; only the table's rows change, not the reference.
    ''' The caller must already have created the columns written here, as PresentaArchivosParaFirma
    ''' does.
    ''' </summary>
    Friend Sub GetArchivosAFirmar(ByVal oNodoSeleccionado As TreeNode, _
                                  ByVal iIdEntidad As Integer, _
                                  ByVal dSetFuncionesAgente As DataSet, _
                                  ByRef dtArchivos As DataTable)
        Try
            Dim oNodoAdmin As TreeNode
            Dim iTipoNodo As Integer


            ' The node type picks the path: a file node produces one row, and any other type only
            ' recurses into its children.
            iTipoNodo = CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, _
                                                         TipoAtributos.TipoNodo), _
                              Integer)
            If (iTipoNodo) = TipoNodo.Archivo Then

                'documento
                Dim oNumGrupoDoc As Number
                Dim iIdDocumentacion As Integer
                iIdDocumentacion = CInt(ObtenerValorAtributoEnNodo(oNodoSeleccionado, _
                                                                   TipoAtributos.EstructuraIdDocumentacion))

                'por necesidades de memoría se debe realizar la select de datarows

                oNumGrupoDoc = CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado.Parent, _
                                                                TipoAtributos.EstructuraIdGrupoDocumental), _
                                     Number)
                ' The group id and the DocumentoNuevoModelo flag are read from the parent node,
                ' the file's folder. A missing group id, a Number whose IsNothing is set, or a
                ' parent not marked as the new model sends the file down the simple path, with no
                ' function or signature checks.
                If oNumGrupoDoc Is Nothing OrElse _
                   oNumGrupoDoc.IsNothing Or _
                   ObtenerValorAtributoEnNodo(oNodoSeleccionado.Parent, TipoAtributos.DocumentoNuevoModelo) = False Then
                    Dim sRuta As String
                    Dim iIdArchivo As Integer
                    Dim filaArchivo As DataRow
                    filaArchivo = dtArchivos.NewRow
                    sRuta = sDameRutaFichero(oNodoSeleccionado)
                    iIdArchivo = CInt(ObtenerValorAtributoEnNodo(oNodoSeleccionado, _
                                                                 TipoAtributos.ArchivoIdArchivo))
                    filaArchivo.Item("Id_Archivo") = iIdArchivo
                    filaArchivo.Item("Ruta") = sRuta
                    ' IIf evaluates both arms, so the title attribute is read even when the
                    ' fallback is used; the folder column falls back to the parent's visible text
                    ' when no title is stored.
                    filaArchivo.Item("Carpeta") = IIf(ObtenerValorAtributoEnNodo(oNodoSeleccionado.Parent, _
                                                                                 TipoAtributos.EstructuraTitulo) Is Nothing, _
                                                      oNodoSeleccionado.Parent.Text, _
                                                      ObtenerValorAtributoEnNodo(oNodoSeleccionado.Parent, _
                                                                                 TipoAtributos.EstructuraTitulo))

                    ' The file name column uses the same fallback, here to the file node's own
                    ' text.
                    filaArchivo.Item(TAG_ARCHIVO) = IIf(ObtenerValorAtributoEnNodo(oNodoSeleccionado, _
                                                                                   TipoAtributos.EstructuraTitulo) Is Nothing, _
                                                        oNodoSeleccionado.Text, _
                                                        ObtenerValorAtributoEnNodo(oNodoSeleccionado, _
                                                                                   TipoAtributos.EstructuraTitulo))
                    ' On the simple path only documentation id 8 is left unmarked (Valor_Firmar 0,
                    ' YaFirmado); every other file is preselected with Valor_Firmar 1.
                    ' Valor_Firmar_Mostrar stays 0, so these rows never reach the selection
                    ' dialog.
                    If iIdDocumentacion = 8 Then
                        filaArchivo.Item("Valor_Firmar") = 0
                        filaArchivo.Item("Resultado_firma") = TiposResultadosFirma.YaFirmado
                    Else
                        filaArchivo.Item("Valor_Firmar") = 1
                        filaArchivo.Item("Resultado_firma") = TiposResultadosFirma.AgenteSinFuncionRequerida
                    End If
                    filaArchivo.Item("Valor_Firmar_Mostrar") = 0
                    dtArchivos.Rows.Add(filaArchivo)
                Else

                    'el documento no permite subida de archivos desde tortafen pero puede tener varios archivos
                    Dim sRuta As String
                    Dim iIdArchivo As Integer
                    sRuta = sDameRutaFichero(oNodoSeleccionado)
                    iIdArchivo = CInt(ObtenerValorAtributoEnNodo(oNodoSeleccionado, _
                                                                 TipoAtributos.ArchivoIdArchivo))
                    Dim filaArchivo As DataRow
                    'comprobar si esta firmado 
                    Dim valorFirmar As TiposRequerimientosFirmaAchivosFuncion

                    Dim iIdGrupoDoc As Integer

                    ' oNumGrupoDoc is known here to be a present Number, so its Value can be
                    ' converted. Together with the documentation id it forms the filter used on
                    ' both type tables below.
                    iIdGrupoDoc = CInt(oNumGrupoDoc.Value)

                    Dim strSelectFuncionFirma As String
                    strSelectFuncionFirma = "Id_Grupo_Documental = " & iIdGrupoDoc & _
                                            " AND Id_Documentacion = " & iIdDocumentacion
                    Dim resultadofirma As TiposResultadosFirma
                    'comprobar si se permite archivo no firmado
                    If m_frm.m_dSetTipos.Tables("Tipos_Grupos_Documentales_Documentacion").Select(strSelectFuncionFirma)(0).Item("Permitir_Archivos_No_Firmados") = 1 Then
                        valorFirmar = TiposRequerimientosFirmaAchivosFuncion.NoPuede
                        resultadofirma = TiposResultadosFirma.YaFirmado
                    Else

                        'comprobar si puede firmar
                        Dim filaFuncion As DataRow
                        Dim filasFuncion As DataRow()
                        Dim iIdFuncion As Integer
                        ' no se lee de la base de datos al ya comprobar que el documento lo necesita
                        filasFuncion = m_frm.m_dSetTipos.Tables("Tipos_Grupos_Documentales_Documentacion_Funciones").Select(strSelectFuncionFirma)


                        Dim dtFuncionesColegiado As DataTable
                        Dim dtFuncionesProfesional As DataTable
                        Dim dtFuncionesPromotor As DataTable

                        Dim tienefuncion As Boolean
                        ' Any of the three agent function tables may be absent from the DataSet; a
                        ' missing table is skipped rather than treated as an error.
                        dtFuncionesColegiado = dSetFuncionesAgente.Tables("FuncionesColegiado")
                        dtFuncionesProfesional = dSetFuncionesAgente.Tables("FuncionesProfesional")
                        dtFuncionesPromotor = dSetFuncionesAgente.Tables("FuncionesPromotor")

                        ' tienefuncion becomes True as soon as one required function id appears in
                        ' any of the agent's tables. An empty filasFuncion leaves it False.
                        tienefuncion = False
                        For Each filaFuncion In filasFuncion
                            iIdFuncion = CType(filaFuncion.Item("Id_Funcion"), Integer)

                            ' existe como "colegiado"
                            If (Not dtFuncionesColegiado Is Nothing AndAlso dtFuncionesColegiado.Select("Id_Funcion = " & iIdFuncion).Length > 0) Then
                                tienefuncion = True
                                Exit For
                            ElseIf (Not dtFuncionesProfesional Is Nothing AndAlso dtFuncionesProfesional.Select("Id_Funcion = " & iIdFuncion).Length > 0) Then
                                'existe como "profesional"
                                tienefuncion = True
                                Exit For
                            ElseIf (Not dtFuncionesPromotor Is Nothing AndAlso dtFuncionesPromotor.Select("Id_Funcion = " & iIdFuncion).Length > 0) Then
                                'existe como "promotor"
                                tienefuncion = True
                                Exit For
                            End If
                        Next filaFuncion

                        ' -1 means no decision has been made yet; the Select Case below treats it
                        ' like NoPuede.
                        valorFirmar = -1
                        Dim firmasArchivo As DataTable
                        Dim entidad As FirmaDigital
                        Dim puedeFirmar As Boolean
                        entidad = New FirmaDigital
                        ' Fetches the file's new signatures. A row whose Id_Entidad equals
                        ' iIdEntidad sets puedeFirmar, and in the branches below that case leads
                        ' to the file not being offered again.
                        firmasArchivo = entidad.GetFirmasNuevasArchivo(Nothing, iIdArchivo)
                        puedeFirmar = False
                        If Not firmasArchivo Is Nothing Then
                            If (firmasArchivo.Rows.Count > 0) Then
                                If firmasArchivo.Select("Id_Entidad = " & iIdEntidad).Length > 0 Then
                                    puedeFirmar = True
                                End If
                            End If

                        End If
                        If puedeFirmar = False Then
                            If tienefuncion = True Then
                                ' Walks the required functions in order. A NoPuede row ends the
                                ' loop at once, and the two DebenTodos values overwrite
                                ' valorFirmar and keep going. Any other value yields Puede only on
                                ' the last row. So for Firma values
                                ' [DebenTodosConAlmenosUnaFuncion, other] the result is Puede, and
                                ' for [other, DebenTodosConTodaslasFunciones] it is
                                ' DebenTodosConTodaslasFunciones.
                                For Each filaFuncion In filasFuncion

                                    If filaFuncion.Item("Firma") = TiposRequerimientosFirmaAchivosFuncion.NoPuede Then
                                        'ese elemento está firmado
                                        valorFirmar = TiposRequerimientosFirmaAchivosFuncion.NoPuede
                                        resultadofirma = TiposResultadosFirma.AgenteSinFuncionRequerida
                                        Exit For
                                    ElseIf filaFuncion.Item("Firma") = TiposRequerimientosFirmaAchivosFuncion.DebenTodosConAlmenosUnaFuncion Then 'esta en fase de aprobacion
                                        valorFirmar = TiposRequerimientosFirmaAchivosFuncion.DebenTodosConAlmenosUnaFuncion
                                    ElseIf filaFuncion.Item("Firma") = TiposRequerimientosFirmaAchivosFuncion.DebenTodosConTodaslasFunciones Then 'esta en fase de revision
                                        valorFirmar = TiposRequerimientosFirmaAchivosFuncion.DebenTodosConTodaslasFunciones
                                    Else
                                        ' DataRow does not override Equals, so this is a reference
                                        ' comparison that tests whether the current row is the
                                        ' last element of filasFuncion.
                                        If filaFuncion.Equals(filasFuncion(filasFuncion.Length - 1)) = True Then
                                            valorFirmar = TiposRequerimientosFirmaAchivosFuncion.Puede
                                        End If
                                    End If
                                Next filaFuncion
                            Else
                                ' The agent holds none of the required functions, so the file is
                                ' marked unsignable with AgenteSinFuncionRequerida.
                                valorFirmar = TiposRequerimientosFirmaAchivosFuncion.NoPuede
                                resultadofirma = TiposResultadosFirma.AgenteSinFuncionRequerida
                            End If
                        Else
                            ' Reached when the entity already has a signature row for this file.
                            valorFirmar = TiposRequerimientosFirmaAchivosFuncion.NoPuede
                            'Debe seleccionar firmar en el panel de firmas
                            resultadofirma = TiposResultadosFirma.AgenteSinFuncionRequerida
                        End If
                    End If
                    ' The row is built as on the simple path, then the Select Case maps the
                    ' decision onto the two flags. Only Puede makes the row visible in the dialog,
                    ' and it starts unchecked. The DebenTodos cases mark it for signing without
                    ' showing it, and NoPuede or -1 neither shows nor marks it.
                    filaArchivo = dtArchivos.NewRow
                    filaArchivo.Item("Id_Archivo") = iIdArchivo
                    filaArchivo.Item("Ruta") = sRuta
                    filaArchivo.Item("Carpeta") = IIf(ObtenerValorAtributoEnNodo(oNodoSeleccionado.Parent, TipoAtributos.EstructuraTitulo) Is Nothing, oNodoSeleccionado.Parent.Text, ObtenerValorAtributoEnNodo(oNodoSeleccionado.Parent, TipoAtributos.EstructuraTitulo))
                    filaArchivo.Item(TAG_ARCHIVO) = IIf(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraTitulo) Is Nothing, oNodoSeleccionado.Text, ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraTitulo))
                    filaArchivo.Item("Valor_Firmar") = 0
                    filaArchivo.Item("Valor_Firmar_Mostrar") = 0
                    Select Case valorFirmar
                        Case -1, TiposRequerimientosFirmaAchivosFuncion.NoPuede
                            filaArchivo.Item("Valor_Firmar") = 0
                            filaArchivo.Item("Valor_Firmar_Mostrar") = 0
                            filaArchivo.Item("Resultado_Firma") = resultadofirma
                        ' Resultado_Firma is not set for Puede, so it stays DBNull until
                        ' PresentaArchivosParaFirma copies the dialog choice back.
                        Case TiposRequerimientosFirmaAchivosFuncion.Puede
                            filaArchivo.Item("Valor_Firmar") = 0
                            filaArchivo.Item("Valor_Firmar_Mostrar") = 1
                        Case TiposRequerimientosFirmaAchivosFuncion.DebenTodosConAlmenosUnaFuncion
                            filaArchivo.Item("Valor_Firmar") = 1
                            filaArchivo.Item("Valor_Firmar_Mostrar") = 0
                            filaArchivo.Item("Resultado_Firma") = TiposResultadosFirma.AgenteSinFuncionRequerida
                        Case TiposRequerimientosFirmaAchivosFuncion.DebenTodosConTodaslasFunciones
                            filaArchivo.Item("Valor_Firmar") = 1
                            filaArchivo.Item("Valor_Firmar_Mostrar") = 0
                            filaArchivo.Item("Resultado_Firma") = TiposResultadosFirma.AgenteSinFuncionRequerida
                    End Select
                    dtArchivos.Rows.Add(filaArchivo)
                End If
            Else
                ' Any other node type is expanded by recursing into each direct child, walked
                ' through FirstNode and NextNode; each child is handled with the same entity and
                ' agent functions.
                oNodoAdmin = oNodoSeleccionado.FirstNode
                While Not oNodoAdmin Is Nothing
                    GetArchivosAFirmar(oNodoAdmin, _
                                       iIdEntidad, _
                                       dSetFuncionesAgente, _
                                       dtArchivos)

                    oNodoAdmin = oNodoAdmin.NextNode
                End While
            End If
            Exit Sub
        Catch eLog As LogSavedException
            ' An exception that has already been logged passes through as it is; any other
            ' exception is logged remotely and replaced, so callers only ever see
            ' LogSavedException.
            Throw eLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the integer group id of the first Directorio child of a Documento node that carries
    ''' a group Number. It returns 0 when the node is not a document or no such child exists. Unlike
    ''' the Number-returning variant below, it does not skip a Number whose IsNothing is set.
    ''' </summary>
    Private Function DameIdGrupoDocumentalDeNodosCarpetasEnNodoDocumento(ByVal oNodeDocumento As TreeNode) As Integer
        Try
            Dim oNodoCarpeta As TreeNode
            Dim oIdGrupoDocumental As Number
            Dim iIdGrupoDoc As Integer


            If m_frm.ObtenerValorAtributoEnNodo(oNodeDocumento, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                For Each oNodoCarpeta In oNodeDocumento.Nodes

                    If m_frm.ObtenerValorAtributoEnNodo(oNodoCarpeta, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                        oIdGrupoDocumental = CType(m_frm.ObtenerValorAtributoEnNodo(oNodoCarpeta, TipoAtributos.EstructuraIdGrupoDocumental), Number)
                        If Not oIdGrupoDocumental Is Nothing Then
                            iIdGrupoDoc = CInt(oIdGrupoDocumental.Value)
                            Exit For
                        End If
                    End If

                Next oNodoCarpeta
            End If

            Return iIdGrupoDoc
        Catch eLog As LogSavedException
            Throw eLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Runs the same scan but returns the Number itself, stopping only at one that is present and
    ''' not IsNothing. If none qualifies, it returns the value read from the last Directorio child,
    ''' which may be Nothing or an IsNothing Number. It returns Nothing when there is no Directorio
    ''' child or the node is not a document.
    ''' </summary>
    Private Function DameoIdGrupoDocumentalDeNodosCarpetaEnNodoDocumento(ByVal oNodeDocumento As TreeNode) As Number
        Try
            Dim oNodoCarpeta As TreeNode
            Dim oIdGrupoDocumental As Number = Nothing


            If m_frm.ObtenerValorAtributoEnNodo(oNodeDocumento, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                For Each oNodoCarpeta In oNodeDocumento.Nodes

                    If m_frm.ObtenerValorAtributoEnNodo(oNodoCarpeta, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                        oIdGrupoDocumental = CType(m_frm.ObtenerValorAtributoEnNodo(oNodoCarpeta, TipoAtributos.EstructuraIdGrupoDocumental), Number)
                        If Not oIdGrupoDocumental Is Nothing AndAlso Not oIdGrupoDocumental.IsNothing Then
                            Exit For
                        End If
                    End If

                Next oNodoCarpeta
            End If

            Return oIdGrupoDocumental
        Catch eLog As LogSavedException
            Throw eLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when no node is selected. Otherwise it returns the full ArchivosFirma table,
    ''' including rows never shown, with the user's choices merged in.
    ''' </summary>
    Friend Function PresentaArchivosParaFirma(ByVal oNodoSeleccionado As TreeNode, ByVal iIdEntidad As Integer, ByVal dSetFuncionesAgente As DataSet) As DataTable

        Try
            Dim dtArchivos As DataTable = Nothing
            Dim dtArchivosImprimir As DataTable = Nothing
            Dim dtArchivosMostrar As DataTable = Nothing
            Dim oForm As FormSeleccionElementos
            Dim filaAux As DataRow
            Dim iIdArchivo As Integer
            Dim foInfo As FormInformacion
            If Not oNodoSeleccionado Is Nothing Then

                ' Only Id_Archivo and Resultado_firma are typed as Int32. The other columns take
                ' DataTable's default String type, so the 0 and 1 flags are stored as text.
                dtArchivos = New DataTable("ArchivosFirma")
                dtArchivos.Columns.Add("Id_Archivo", Type.GetType("System.Int32"))
                dtArchivos.Columns.Add("Ruta")
                dtArchivos.Columns.Add("Carpeta")
                dtArchivos.Columns.Add(TAG_ARCHIVO)
                dtArchivos.Columns.Add("Valor_Firmar")
                dtArchivos.Columns.Add("Valor_Firmar_Mostrar")
                dtArchivos.Columns.Add("Resultado_firma", Type.GetType("System.Int32"))

                GetArchivosAFirmar(oNodoSeleccionado, iIdEntidad, dSetFuncionesAgente, dtArchivos)
                ' Clone copies only the schema. Displayed rows are added as value copies through
                ' ItemArray, so edits made in the dialog land in dtArchivosImprimir and must be
                ' copied back by Id_Archivo afterwards.
                dtArchivosImprimir = dtArchivos.Clone
                Dim filas As DataRow()
                filas = dtArchivos.Select("Valor_Firmar_Mostrar = 1")
                Dim contaux As Integer
                contaux = 0
                While contaux < filas.Length
                    filaAux = filas(contaux)
                    dtArchivosImprimir.Rows.Add(filaAux.ItemArray)
                    contaux = contaux + 1
                End While

                ' The dialog is skipped entirely when no row has Valor_Firmar_Mostrar 1. In that
                ' case dtArchivos is returned exactly as GetArchivosAFirmar built it.
                If Not dtArchivosImprimir Is Nothing AndAlso dtArchivosImprimir.Rows.Count > 0 Then
                    foInfo = New FormInformacion(ResourcesPool.GetString("TextMensajeFirmaDocumentosTecnicos"), "")
                    foInfo.ShowCheck = False
                    foInfo.ShowCancel = False
                    foInfo.ShowIcon = True
                    foInfo.ShowImage = True
                    foInfo.IconImage = "imgIconoFirma32"
                    foInfo.NumeroLineasTitulo = 4
                    foInfo.Height = 400
                    foInfo.Width = 800
                    foInfo.ShowGrid = True
                    foInfo.GridInfo = dtArchivosImprimir
                    foInfo.ShowCheckGridSeleccion = True
                    ' The checkbox column is bound to Valor_Firmar, which starts at 0 for every
                    ' displayed Puede row, so the user opts in to each file.
                    foInfo.GridColumnaValoresColumnaSeleccion = "Valor_Firmar"
                    foInfo.GridNombreColumnaSeleccion = ResourcesPool.GetString("TextColumnFirmar")
                    Dim lstImagenes As ArrayList
                    lstImagenes = New ArrayList
                    lstImagenes.Add("imgIconoFichero")
                    foInfo.GridRecursosImagenes = lstImagenes
                    foInfo.GridColumnaValoresImagen = "Imagen"

                    ' Internal columns are hidden, leaving the folder and file name visible beside
                    ' the checkbox.
                    Dim slColNoVisibles As ArrayList
                    slColNoVisibles = New ArrayList
                    slColNoVisibles.Add("Ruta")
                    slColNoVisibles.Add("Id_Archivo")
                    slColNoVisibles.Add("Valor_Firmar")
                    slColNoVisibles.Add("Valor_Firmar_Mostrar")
                    slColNoVisibles.Add("Resultado_firma")
                    foInfo.GridColumnasNoVisibles = slColNoVisibles


                    foInfo.ChangeColor()
                    foInfo.ChangeLanguage(ResourcesPool.Manager)
                    foInfo.ShowDialog()
                    ' After the modal dialog closes, each row whose Id_Archivo appears in the grid
                    ' takes the grid's Valor_Firmar; if several grid rows share an id, the first
                    ' match wins. An unchecked file (0) gets AgenteNoFirmaDocTecnico and a checked
                    ' one gets AgenteSinFuncionRequerida. Rows not in the grid keep their values.
                    For Each filaArch As DataRow In dtArchivos.Rows
                        iIdArchivo = CType(filaArch.Item("Id_Archivo"), Integer)
                        If foInfo.GridInfo.Select("Id_Archivo = " & iIdArchivo).Length > 0 Then
                            filaArch.Item("Valor_Firmar") = foInfo.GridInfo.Select("Id_Archivo = " & iIdArchivo)(0).Item("Valor_Firmar")
                            If filaArch.Item("Valor_Firmar") = 0 Then
                                filaArch.Item("Resultado_firma") = TiposResultadosFirma.AgenteNoFirmaDocTecnico
                            Else
                                filaArch.Item("Resultado_firma") = TiposResultadosFirma.AgenteSinFuncionRequerida

                            End If
                        End If
                    Next

                    ' The dialog is closed and disposed only after its grid has been read back,
                    ' and the owning form is refreshed in between.
                    foInfo.Close()
                    m_frm.Refresh()
                    foInfo.Dispose()
                End If
            End If
            Return dtArchivos
        Catch eLog As LogSavedException
            Throw eLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function
End Class
