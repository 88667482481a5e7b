' Keeps the document-structure tree of an expediente in step with its data and builds the commands
' for the archivos_por_subir table. The form's treeEstructura is cleared and rebuilt through
' OnLoad, or a single document node is rebuilt from the cached "documentos" table, and then
' expanded by the rules in ExpandirNodosRecursivamente. PonIconoSegunNodo picks each node's image
' from the attributes stored on the node. Refrescar uses the form's m_bRefrescando and
' m_bCambiosEstructuraDocumental flags. Each method rethrows a LogSavedException as it is, and
' logs any other exception remotely before replacing it with a new LogSavedException, so an error
' is logged only once.
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Entidades.Vistas
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Avisos
Imports System.Text
Imports Generic.Databases
Imports Generic.DataManager
Imports Generic.Resources
Imports Generic.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports SolteVan.EvlaRex.Arquitectos
Imports Gui.Forms
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.Drawing.Design
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Partial Public Class FormEstructuraDocumentalCode

#Region "constantes"

#End Region


  ''' <summary>
  ''' Opens FormDatosEconomicos for the selected tree node, passing the expediente id, the
  ''' expediente text box, and the document id, work type, format, complete-send flag, title type
  ''' and delegacion read from that node's attributes.
  ''' </summary>
  Friend Sub MuestraDatosEconomicos()
    Try
      Dim oFormDEcon As New FormDatosEconomicos(m_frm.m_iIdExpediente, _
                                                m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, _
                                                TipoAtributos.IdDocumento), _
                                                m_frm.textBoxExpediente.Text, _
                                                m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoTrabajo), _
                                                m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Formato), _
                                                m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, _
                                                TipoAtributos.EnvioCompleto), _
                                                m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento), _
                                                m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDelegacionTramite))

      m_frm.OnFormShow(oFormDEcon, True)
    Catch even As LogSavedException
      ' An exception that was already logged is passed up unchanged; anything else is logged and
      ' wrapped below.
      Throw even
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    Finally
      ' The cursor is reset here whether or not the form opened.
      m_frm.Cursor = Cursors.Default
    End Try
  End Sub

  ''' <summary>
  ''' Parameterless refresh: passes False, so the user is not asked about unsaved structure changes.
  ''' </summary>
  Friend Sub Refrescar()
    Try
      Refrescar(False)
    Catch even As LogSavedException
      Throw even
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' With True, and when TORNERA is off and m_bCambiosEstructuraDocumental is set, the user is
  ''' asked whether to save first. In either case the tree is then cleared and fully reloaded.
  ''' </summary>
  Friend Sub Refrescar(ByVal bObviarPreguntarCambios As Boolean)
    Try
      ' Under TORNERA the save question is never asked and the change flag is left as it is.
      If TORNERA Then
      Else
        If bObviarPreguntarCambios Then
          If m_frm.m_bCambiosEstructuraDocumental Then
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextDeseaGuardarCambios"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
              m_frm.Refresh()
              ' Saving happens before the tree is cleared, so the pending changes are stored
              ' before they are discarded from the view.
              buttonGuardar_Click()
            End If
            m_frm.Refresh()
            ' The flag is cleared after either answer, so answering No drops the pending-change
            ' mark and the question is not repeated on the next refresh.
            m_frm.m_bCambiosEstructuraDocumental = False
          End If
        End If
      End If

      m_frm.Refresh()
      ' Set while the tree is being rebuilt and cleared in the Finally block, so it is reset even
      ' if loading fails.
      m_frm.m_bRefrescando = True
      ' Repainting stays suspended from here until EndUpdate, so clearing and reloading are drawn
      ' once.
      m_frm.treeEstructura.BeginUpdate()
      m_frm.treeEstructura.Nodes.Clear()
      ' Repopulates the cleared tree.
      OnLoad(False)
      ' In normal mode expansion starts at the root, when the tree has one. In thematic mode it
      ' stops at Directorio nodes.
      If Not m_frm.bModoVistatematica Then
        If m_frm.treeEstructura.Nodes.Count > 0 Then
          ExpandirNodos(m_frm.treeEstructura.Nodes(0))
        End If
      Else
        ExpandirNodosRecursivamenteHastaTipoNodo(m_frm.treeEstructura.Nodes(0), TipoNodo.Directorio)
      End If

      ' EndUpdate is skipped when the form's Tag is "Closed".
      If Not m_frm.Tag = "Closed" Then
        m_frm.treeEstructura.EndUpdate()
      End If
    Catch ex As LogSavedException
      Throw ex
    Catch e As Exception
      LogClient.SaveErrorInRemoteLogFile(e)
      Throw New LogSavedException
    Finally
      m_frm.m_bRefrescando = False
    End Try
  End Sub


  ''' <summary>
  ''' Rebuilds the document node that holds the current selection. The method climbs from the
  ''' selection to its Documento ancestor, so the selection must be a Documento node or lie below
  ''' one. With bComprobarTitulo True, nothing is changed when the node text already equals the
  ''' freshly formatted title.
  ''' </summary>
  Private Sub RefrescarDocumento(Optional ByVal bComprobarTitulo As Boolean = False)
    Dim tNode As TreeNode
    Dim dv As DataView
    Dim iIdDocumento As Integer
    Dim sTituloDoc As String
    Dim bAplicarCambio As Boolean = True

    Try
      m_frm.Refresh()
      m_frm.Cursor = Cursors.WaitCursor

      tNode = m_frm.treeEstructura.SelectedNode

      'buscar el documento seleccionado
      While Not m_frm.ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoNodo) = TipoNodo.Documento
        tNode = tNode.Parent
      End While

      iIdDocumento = m_frm.ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdDocumento)
      ' Takes the title from the first "documentos" row with this id and formats it with the id
      ' for display.
      sTituloDoc = FormatearTituloDocumentoEnArbol(iIdDocumento, m_dSetExpediente.Tables("documentos").Select("id_documento= " & iIdDocumento.ToString)(0).Item("titulo"))

      If bComprobarTitulo Then
        If tNode.Text = sTituloDoc Then
          bAplicarCambio = False 'Si se pidio controlar el titulo y este es igual, no aplicamos los cambios
        End If
      End If

      If bAplicarCambio Then
        m_frm.treeEstructura.BeginUpdate()
        m_frm.treeEstructura.SuspendLayout()
        ' Moves the selection to the document node, so the later uses of SelectedNode refer to the
        ' document and not to the child that was selected.
        m_frm.treeEstructura.SelectedNode = tNode
        tNode.Text = sTituloDoc
        m_frm.labelElementoExplicativo.Text = tNode.Text
        ' Resetting DocumentoDescargado to False makes ExpandirNodosRecursivamente collapse this
        ' node, unless the flag is set to True again before the expansion further down.
        m_frm.AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "DocumentoDescargado", TipoAtributos.DocumentoDescargado, False, GetType(Boolean), False)

        'Limpiar los ficheros
        m_frm.treeEstructura.SelectedNode.Nodes.Clear()
        'recargar el nodo con los datos recogidos
        dv = New Data.DataView(m_dSetExpediente.Tables("Documentos"))
        ' The filter leaves the single row for this document, and dv(0) passes that row on to
        ' rebuild the node's children.
        dv.RowFilter = "id_documento = " & Database.QueryLiteral.FromNumber(iIdDocumento)
        dv.Sort = "id_Documento"
        Me.AnadirInformaciondeDocumentoANodoDocumento(tNode, iIdDocumento, dv(0), m_dSetExpediente.Tables("estados_Documentos"), m_dSetExpediente.Tables("incidencias"), Nothing)

        ' The download step runs before expansion, so the expansion rules see the
        ' DocumentoDescargado value it leaves behind.
        DescargaDocSiNecesario()
        Me.ExpandirNodos(m_frm.treeEstructura.SelectedNode)
        m_frm.treeEstructura.ResumeLayout()
        m_frm.treeEstructura.EndUpdate()
      End If
      m_frm.Cursor = Cursors.Default

    Catch ex As LogSavedException
      Throw ex
    Catch e As Exception
      LogClient.SaveErrorInRemoteLogFile(e)
      Throw New LogSavedException
    Finally
      ' Resumes drawing if an exception is thrown after BeginUpdate.
      m_frm.treeEstructura.EndUpdate()
    End Try
  End Sub

  ''' <summary>
  ''' Sets a node's image from its TipoNodo and state attributes. The same index goes to ImageIndex
  ''' and SelectedImageIndex. For new-model directory nodes, ImageIndex may afterwards be replaced
  ''' by an image found by key.
  ''' </summary>
  Private Sub PonIconoSegunNodo(ByRef tNode As TreeNode)
    Dim iIndex As Integer
    Try

      Select Case CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoNodo), TipoNodo)
        Case TipoNodo.Expediente
          iIndex = 4
        Case TipoNodo.Carpeta
          iIndex = 0
        Case TipoNodo.Directorio

          ' Three states: -1 when the Verificado attribute is Nothing, 0 when it is False, 1 when
          ' it is True. Each directory kind maps each state to its own icon.
          Dim iVerificadoDoc As Integer

          If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Verificado) IsNot Nothing Then 'Debe tener valor nulo en el atributo, si no tiene verificacion
            If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Verificado) Then
              iVerificadoDoc = 1
            Else
              iVerificadoDoc = 0
            End If
          Else
            iVerificadoDoc = -1
          End If

          Select Case CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdDocumentacion), TiposDocumentosDirectorio)
            ' Memoria uses the literals 8 and 9 for the -1 and 0 states, while Plano and
            ' Presupuesto use named constants.
            Case TiposDocumentosDirectorio.Memoria
              Select Case iVerificadoDoc
                Case -1 : iIndex = 8
                Case 0 : iIndex = 9
                Case 1 : iIndex = MEMORIA_VERIFICADO_OK_INDEX

              End Select
            Case TiposDocumentosDirectorio.Plano
              Select Case iVerificadoDoc
                Case -1 : iIndex = PLANO_INDEX
                Case 0 : iIndex = PLANO_VERIFICADO_KO_INDEX
                Case 1 : iIndex = PLANO_VERIFICADO_OK_INDEX

              End Select
            Case TiposDocumentosDirectorio.Presupuesto
              Select Case iVerificadoDoc
                Case -1 : iIndex = PRESUPUESTO_INDEX
                Case 0 : iIndex = PRESUPUESTO_VERIFICADO_KO_INDEX
                Case 1 : iIndex = PRESUPUESTO_VERIFICADO_OK_INDEX

              End Select
            ' These two directory kinds get a fixed icon whatever their verification state.
            Case TiposDocumentosDirectorio.ZonaTORTAFEN
              iIndex = CARPETA_TORTAFEN
            Case TiposDocumentosDirectorio.PAPELERA
              iIndex = PAPELERA
            Case Else
              iIndex = OTRO_DOCUMENTO_INDEX
          End Select
        Case TipoNodo.Documento
          'Un documento visado aparece con el simbolo de visado
          If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Visado) IsNot Nothing AndAlso ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Visado) Then
            iIndex = 3
            If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.Retirado) Then
              If Not TORNERA Then
                iIndex = DOCUMENTO_RETIRADO_INDEX
              Else
                iIndex = DOCUMENTO_RETIRADO_INDEX
              End If
            Else
              If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PreparadoParaRetirar) Then
                iIndex = DOCUMENTO_PREPARADOPARARETIRAR_INDEX
              End If
            End If
          Else
            ' For a document that is not visado, icons are chosen as follows. A complete send that
            ' is pending a technical change gets DOCUMENTO_RETENIDO_ENVIO_CERRADO. Under TORNERA,
            ' the corrected icon is used if approval is pending, or if nothing is pending and
            ' IdObjetoUnicoWorkflow is above 0. Any other complete send gets
            ' DOCUMENTO_NO_EDITABLE. Example: EnvioCompleto True, both pending flags False,
            ' TORNERA on, workflow id 12 gives DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX.
            Dim oEnvioCompleto As Object = ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EnvioCompleto)
            If oEnvioCompleto IsNot Nothing AndAlso oEnvioCompleto Then
              If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteModificacionTecnica) Then
                iIndex = DOCUMENTO_RETENIDO_ENVIO_CERRADO
              Else
                ' The non-short-circuit And reads PendienteAprobadoTecnico even when TORNERA is
                ' off.
                If TORNERA And ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteAprobadoTecnico) Then
                  iIndex = DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX
                ElseIf TORNERA And Not ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteAprobadoTecnico) And Not _
                  ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteModificacionTecnica) _
                  And ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdObjetoUnicoWorkflow) > 0 Then 'no hay pendiente de aprobar (hay enviado) y no esta pendiente de modif
                  iIndex = DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX
                Else
                  iIndex = DOCUMENTO_NO_EDITABLE
                End If
              End If
            Else
              ' For an incomplete send, a pending technical change gives index 2; otherwise the
              ' node gets DOCUMENTO_EDITABLE.
              If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteModificacionTecnica) Then
                iIndex = 2
              Else
                iIndex = DOCUMENTO_EDITABLE
              End If
            End If
          End If

        Case TipoNodo.Fichero


          Dim dt As DataTable

          ' Files with a verification status, or marked as imported from a source version (value
          ' 1), enter this branch. Either Verificado or the import mark gives index 7; anything
          ' else falls through to the signature rules.
          If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ArchivoEstatusVerificado) IsNot Nothing Or _
            ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ImportadaVersionProcedencia) = 1 Then
            If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ArchivoEstatusVerificado) = TiposEstadoVerificado.Verificado Or ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ImportadaVersionProcedencia) = 1 Then
              iIndex = 7
            ElseIf ObtenerValorAtributoEnNodo(tNode, TipoAtributos.ArchivoEstatusVerificado) = TiposEstadoVerificado.Verificado Then
              iIndex = 6
            Else

              ' PorFuera depends on the current certificate ids and bFicheroFirmadoPorTodos.
              ' PorDentro depends on the DatosFirmasArchivo table and FirmaRequeridaCompletada. In
              ' every case with no signature data the index is 5.
              Select Case CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoFirma), SolteVan.ComponentesDeServidor.Constantes.TiposFirma)
                Case SolteVan.ComponentesDeServidor.Constantes.TiposFirma.PorFuera
                  If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdCertificadosDeFirmaActuales) IsNot Nothing Then
                    If bFicheroFirmadoPorTodos(tNode, False) Then
                      iIndex = FICHERO_FIRMADO_POR_TODOS
                    Else
                      iIndex = FICHERO_FIRMADO
                    End If
                  Else
                    iIndex = 5
                  End If
                Case SolteVan.ComponentesDeServidor.Constantes.TiposFirma.PorDentro

                  If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DatosFirmasArchivo) IsNot Nothing Then
                    dt = CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DatosFirmasArchivo), DataTable)
                    If dt IsNot Nothing Then
                      If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.FirmaRequeridaCompletada) Then
                        iIndex = FICHERO_FIRMADO_POR_TODOS
                      Else
                        ' Example: PorDentro, a DatosFirmasArchivo table with 2 rows and
                        ' FirmaRequeridaCompletada False gives FICHERO_FIRMADO. With 0 rows the
                        ' index is 5.
                        If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DatosFirmasArchivo) IsNot Nothing AndAlso ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DatosFirmasArchivo).rows.count > 0 Then
                          iIndex = FICHERO_FIRMADO
                        Else
                          iIndex = 5
                        End If
                      End If
                    Else
                      iIndex = 5
                    End If

                  Else
                    iIndex = 5
                  End If
                Case SolteVan.ComponentesDeServidor.Constantes.TiposFirma.SinFirma
                  iIndex = 5
                Case Else
                  iIndex = 5
              End Select

            End If
          Else
            ' The same signature rules as above, for files that have no verification status and no
            ' import mark.
            Select Case CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoFirma), SolteVan.ComponentesDeServidor.Constantes.TiposFirma)
              Case SolteVan.ComponentesDeServidor.Constantes.TiposFirma.PorFuera
                If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdCertificadosDeFirmaActuales) IsNot Nothing Then
                  If bFicheroFirmadoPorTodos(tNode, False) Then
                    iIndex = FICHERO_FIRMADO_POR_TODOS
                  Else
                    iIndex = FICHERO_FIRMADO
                  End If
                End If
              Case SolteVan.ComponentesDeServidor.Constantes.TiposFirma.PorDentro

                If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DatosFirmasArchivo) IsNot Nothing Then
                  dt = CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DatosFirmasArchivo), DataTable)
                  If dt IsNot Nothing Then
                    If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.FirmaRequeridaCompletada) Then
                      iIndex = FICHERO_FIRMADO_POR_TODOS
                    Else
                      If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DatosFirmasArchivo) IsNot Nothing AndAlso ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DatosFirmasArchivo).rows.count > 0 Then
                        iIndex = FICHERO_FIRMADO
                      Else
                        iIndex = 5
                      End If
                    End If
                  Else
                    iIndex = 5
                  End If

                Else
                  iIndex = 5
                End If
              Case SolteVan.ComponentesDeServidor.Constantes.TiposFirma.SinFirma
                iIndex = 5
              Case Else
                iIndex = 5
            End Select
          End If
          ' File nodes have their font reset to m_FontNormal each time their icon is set.
          tNode.NodeFont = m_FontNormal

        Case TipoNodo.Version
          iIndex = VERSION
      End Select

      ' Both indices are set, so the icon does not change when the node is selected.
      tNode.ImageIndex = iIndex
      tNode.SelectedImageIndex = iIndex
      ' For new-model directories, the image key comes from the documentation and group ids. The
      ' key replaces only ImageIndex, and only when it is non-empty and present in the ImageList
      ' (IndexOfKey not -1). Otherwise the icon chosen above stays.
      If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DocumentoNuevoModelo) Then
        If ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
          Dim sRecNombre As String = DameRecursoImagenDeDocumentacionCarpeta(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdDocumentacion), _
                                                                        ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdGrupoDocumental))
          If sRecNombre <> "" Then
            iIndex = m_frm.treeEstructura.ImageList.Images.IndexOfKey(sRecNombre)
            If Not iIndex = -1 Then
              tNode.ImageIndex = iIndex
            End If
          End If
        End If
      End If
    Catch ex As LogSavedException
      Throw ex
    Catch e As Exception
      LogClient.SaveErrorInRemoteLogFile(e)
      Throw New LogSavedException
    End Try
  End Sub


  ''' <summary>
  ''' Builds, but does not run, an INSERT into archivos_por_subir on the "DBCache" database. Each
  ''' value is embedded as a literal through QueryLiteral, and the row is stamped with the current
  ''' time and the connected user.
  ''' </summary>
  Friend Function dbCmdInsertarArchivoPorSubir(ByVal iIdEstructura As Integer, _
                                            ByVal sRutaFichero As String, _
                                            ByVal iIdTipoArchivo As Integer) As IDbCommand
    Dim SQL As StringBuilder

    Try

      SQL = New StringBuilder
      SQL.Append("INSERT INTO archivos_por_subir (")
      SQL.Append("id_estructura , ruta , id_tipo_archivo , ")
      SQL.Append("ultima_modificacion_fecha , ultima_modificacion_usuario ) ")
      SQL.Append("VALUES (")
      SQL.Append(Database.Item("DBCache").QueryLiteral.FromNumber(iIdEstructura))
      SQL.Append(" , ")
      SQL.Append(Database.Item("DBCache").QueryLiteral.FromString(sRutaFichero))
      SQL.Append(" , ")
      ' -1 means no file type: it stores SQL null, while 3, for example, is written as the number
      ' 3.
      If iIdTipoArchivo = -1 Then
        SQL.Append("null")
      Else
        SQL.Append(Database.Item("DBCache").QueryLiteral.FromNumber(iIdTipoArchivo))
      End If
      SQL.Append(" , ")
      SQL.Append(Database.Item("DBCache").QueryLiteral.FromDateTime(Now))
      SQL.Append(" , ")
      SQL.Append(Database.Item("DBCache").QueryLiteral.FromString(EstadoDeUsuario.UsuarioConectado))
      SQL.Append(")")

      ' SQL.ToString is evaluated before the Finally block empties the builder, so the returned
      ' command already holds the full text.
      Return Database.Item("DBCache").NewCommand(SQL.ToString)

    Catch ex As LogSavedException
      Throw ex
    Catch e As Exception
      LogClient.SaveErrorInRemoteLogFile(e)
      Throw New LogSavedException
    Finally
      If SQL IsNot Nothing Then
        SQL.Length = 0 'Para liberar memoria
      End If
    End Try
  End Function


  ''' <summary>
  ''' Builds, but does not run, a DELETE of every archivos_por_subir row with the given
  ''' id_estructura, on the "DBCache" database.
  ''' </summary>
  Friend Function dbCmdBorrarArchivoPorSubir(ByVal iIdEstructura As Integer) As IDbCommand
    Dim SQL As StringBuilder

    Try

      SQL = New StringBuilder
      SQL.Append("DELETE FROM archivos_por_subir ")
      SQL.Append(" WHERE id_estructura = ")
      SQL.Append(Database.Item("DBCache").QueryLiteral.FromNumber(iIdEstructura))

      Return Database.Item("DBCache").NewCommand(SQL.ToString)

    Catch ex As LogSavedException
      Throw ex
    Catch e As Exception
      LogClient.SaveErrorInRemoteLogFile(e)
      Throw New LogSavedException
    Finally
      If SQL IsNot Nothing Then
        SQL.Length = 0 'Para liberar memoria
      End If
    End Try
  End Function

  ''' <summary>
  ''' Runs the recursive expansion from the given node, with layout suspended until the whole
  ''' subtree has been handled.
  ''' </summary>
  Friend Sub ExpandirNodos(ByVal tNodeActual As TreeNode)
    Try
      m_frm.treeEstructura.SuspendLayout()
      ExpandirNodosRecursivamente(tNodeActual)
      m_frm.treeEstructura.ResumeLayout(True)
    Catch ex As LogSavedException
      Throw ex
    Catch e As Exception
      LogClient.SaveErrorInRemoteLogFile(e)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Same wrapping as ExpandirNodos, but for the recursive collapse.
  ''' </summary>
  Friend Sub ContraerNodos(ByVal tNodeActual As TreeNode)
    Try
      m_frm.treeEstructura.SuspendLayout()
      ContraerNodosRecursivamente(tNodeActual)
      m_frm.treeEstructura.ResumeLayout(True)
    Catch ex As LogSavedException
      Throw ex
    Catch e As Exception
      LogClient.SaveErrorInRemoteLogFile(e)
      Throw New LogSavedException
    End Try
  End Sub

  ''' <summary>
  ''' Collapses the node without visiting its children in three cases: it is a Documento (or, in
  ''' thematic mode, a Directorio) whose DocumentoDescargado is False; it is marked Contraido; or it
  ''' has EnvioCompleto set. Otherwise it expands the node and applies the same rule to each child.
  ''' Example: a downloaded Documento with both flags False is expanded; the same node with
  ''' EnvioCompleto True is collapsed.
  ''' </summary>
  Friend Sub ExpandirNodosRecursivamente(ByVal tNodeActual As TreeNode)
    Try
      'SOLO PERMITIMOS EXPANDIR NODOS SI SE CUMPLEN LAS CONDICIONES
      If ((m_frm.ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo) = TipoNodo.Documento Or (m_frm.bModoVistatematica AndAlso m_frm.ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo) = TipoNodo.Directorio)) AndAlso _
       m_frm.ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.DocumentoDescargado) = False) OrElse ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.Contraido) Or _
       ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.EnvioCompleto) Then
        ' Descendants of a collapsed node are not visited, so their own expansion state is left
        ' unchanged.
        tNodeActual.Collapse()
      Else
        tNodeActual.Expand()
        Dim iIndex As Integer
        For iIndex = 0 To tNodeActual.Nodes.Count - 1
          ExpandirNodosRecursivamente(tNodeActual.Nodes(iIndex))
        Next
      End If
    Catch ex As LogSavedException
      Throw ex
    Catch e As Exception
      LogClient.SaveErrorInRemoteLogFile(e)
      Throw New LogSavedException
    End Try
  End Sub


End Class
