' Runs the checks for a complete send ("envío completo") of the document selected in the tree, and
' handles deleting a folder, deleting a delivery, and undoing a retention. The complete send is
' one chain of nested checks: obsolescence, visado communications, files, registered members,
' owners, commissioners, stamping, signing conditions, surfaces and earlier commissions. Any
' failed check puts the send menu item back into a retryable state and stops. Only when every
' check passes is the node marked, its descendants walked and m_bCambiosEstructuraDocumental set.
' The delete and retention handlers ask the server component first, and only touch the tree on
' success, through node removal or Refrescar.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports System.Configuration
Imports Gui
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.Resources
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Entidades


Partial Public Class FormEstructuraDocumentalCode

#Region "Variables privadas"

#End Region

#Region "Eventos MenuControl"


#End Region

#Region "Eventos de los formularios"

    ''' <summary>
    ''' Funcion que controla el envio Completo 
    ''' </summary>
    ''' <returns>Código de resultado del envío completo</returns>
    ''' <remarks>Fecha: 01/03/2011</remarks>
    Friend Function m_MenuEnvioCompleto_Click() As Byte

        Dim oDocumento As Documento
        Dim oDatosTecnico As DatosTecnicos
        Dim atnDocumento As TreeNode
        Dim tNodo As TipoNodo
        Dim bEncontrada As Boolean = True
        Dim arrList As ArrayList
        Dim dtFecha As DateTime
        ' Result returned to the caller: 1 when the node was marked for complete send, 2 when
        ' showing the visado communications failed, 3 when surfaces are missing, 4 for obsolete
        ' data, and otherwise whatever the obsolescence check left or 0.
        Dim iRetorno As Byte = 0
        Dim bCambiosPrevios As Boolean

        Try
            bCambiosPrevios = m_frm.m_bCambiosEstructuraDocumental

            oDocumento = New Documento
            ' Answering No skips every check and returns 0, though the Finally block still
            ' repaints the selection and restores the cursor.
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString(KEY_TEXTO_PREGUNTA_ENVIO_COMPLETO), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                m_frm.Cursor = Cursors.WaitCursor
                atnDocumento = m_frm.treeEstructura.SelectedNode

                ' Both ids are read once here and reused only by the branches for title type 219,
                ' which load and update the document's agents.
                Dim iIdExpedienteEnvioCompleto As Integer = CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdExpediente))
                Dim iIdDocumentoEnvioCompleto As Integer = CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdDocumento))

                ' Only final-certificate documents get the warning about uninformed functions; if
                ' that warning reports nothing found, bEncontrada is False and no other check
                ' runs, so the function returns 0.
                If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdTipoTituloDocumento))) = True Then
                    Dim iIdGrupoDocumental As Integer = DameIdGrupoDocumentalDeNodosCarpetasEnNodoDocumento(m_frm.treeEstructura.SelectedNode)
                    bEncontrada = AdvertirFuncionesNoInformadas(atnDocumento, iIdGrupoDocumental, TOP_MINIMO_LISTVIEWDETALLES)
                End If
                m_frm.Refresh()
                ' A selected node that is not a document node passes through with nothing done and
                ' the function returns 0.
                tNodo = CType(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.TipoNodo), TipoNodo)
                If bEncontrada = True Then
                    If tNodo = TipoNodo.Documento Then
                        'Comprobamos si el documento es obsoleto 
                        iRetorno = iCompruebaDocumentoODatosTecnicosObsoletosAlCerrarEnvio(atnDocumento)

                        ' Results 1 and 2 block the send; any other value falls through to the
                        ' remaining checks and stays in iRetorno unless a later branch overwrites
                        ' it.
                        If iRetorno = 1 Or iRetorno = 2 Then
                            oDatosTecnico = New DatosTecnicos
                            ' Every failing check repeats this triple of Checkable False, Checked
                            ' False and Enabled True, so the item shows unchecked and can be
                            ' clicked again after the user fixes the problem.
                            m_frm.m_MenuEnvioCompleto.Checkable = False
                            m_frm.m_MenuEnvioCompleto.Checked = False
                            m_frm.m_MenuEnvioCompleto.Enabled = True
                            Select Case iRetorno
                                Case 1
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDatosTecnicosObsoletos"))


                                Case 2
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoObsoleto"))
                            End Select


                            ' The stored scoring for this expedient and document is deleted on
                            ' both obsolescence results, before the node is left unmarked.
                            oDatosTecnico.EliminaBaremacion(CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdExpediente)), CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdDocumento)), EstadoDeUsuario.UsuarioConectado)
                            'Se devuelve 4 para que no añada el nodo a la lista de cambio de encargo. 
                            iRetorno = 4
                            m_frm.Refresh()

                        Else


                            ' The visado communication is checked only when the document needs
                            ' one; if it already exists, control goes to the file checks.
                            If bNecesitaComunicacionVisado(atnDocumento) AndAlso Not bExisteComunicacionVisado(atnDocumento) Then
                                m_frm.m_MenuEnvioCompleto.Checkable = False
                                m_frm.m_MenuEnvioCompleto.Checked = False
                                m_frm.m_MenuEnvioCompleto.Enabled = True
                                Dim frmInfo As New FormInformacion(ResourcesPool.GetString("TextComunicacionesVisado").Replace("&", ""), ResourcesPool.GetString("TextIntroducirComunicacionVisado"))
                                frmInfo.Height = 250
                                frmInfo.ShowCheck = False
                                frmInfo.ChangeLanguage(ResourcesPool.Manager)
                                frmInfo.ShowDialog()
                                m_frm.Refresh()
                                frmInfo.Dispose()
                                ' For the user entity id 438978 the flag is forced so that the
                                ' visado communications screen below is not opened.
                                If CDbl(EstadoDeUsuario.IdEntidadUsuario) = 438978 Then
                                    m_bErrorMostrandoComunicacionesVisado = True
                                End If
                                ' iRetorno becomes 2 only when the screen is opened and reports
                                ' False; when it is skipped or succeeds, iRetorno keeps the
                                ' obsolescence result.
                                If m_bErrorMostrandoComunicacionesVisado = False Then
                                    If MuestraComunicacionesVisado(Nothing, Nothing) = False Then
                                        iRetorno = 2
                                    End If
                                End If




                            Else

                                '***********************************************************************************************'
                                'Fecha: 20/10/2009
                                'Descripción: Se comprueba que existen ficheros en los proyectos de documentación,
                                'sólo si el proyecto es visable por el cliente.
                                '***********************************************************************************************'
                                If Not CBool(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdTipoTituloDocumento) = 219) AndAlso (Not HayNodosArchivosHijo(atnDocumento) And oDocumento.ObtenerVisabilidadDelDocumento(CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdExpediente)), CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdDocumento)))) Then
                                    m_frm.m_MenuEnvioCompleto.Checkable = False
                                    m_frm.m_MenuEnvioCompleto.Checked = False
                                    m_frm.m_MenuEnvioCompleto.Enabled = True
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_TEXTO_DEBEN_EXISTIR_FICHEROS))
                                    m_frm.Refresh()
                                Else
                                    'Fecha: 10/03/2010
                                    'Descripción: Comprobación para la aparición del nuevo aviso de no existir ficheros en las carpetas de presentación. 
                                    '===================================================================================================================================
                                    ' Lista que contendrá las carpetas donde la última entrega estará vacía.
                                    arrList = New ArrayList
                                    ' A True result means the user was warned about folders whose
                                    ' last delivery is empty; unlike the other failures, Checkable
                                    ' is left as it was.
                                    If bComprobarMostrarSinFicherosRequeridosEnCarpetasDeDocumento(atnDocumento) Then
                                        m_frm.m_MenuEnvioCompleto.Checked = False
                                        m_frm.m_MenuEnvioCompleto.Enabled = True
                                        m_frm.Refresh()
                                    Else
                                        m_frm.Cursor = Cursors.WaitCursor

                                        '*********************************************************************************************************************************'
                                        'Fecha:  12/03/2010
                                        'Descripción: Caso 12033.Que para realizar "envio completo" de un TC/rectificacion era obligatorio que tenga colegiados.
                                        '*********************************************************************************************************************************'
                                        If CompruebaColegiadosDocumento(atnDocumento) = False Then
                                            m_frm.m_MenuEnvioCompleto.Checkable = False
                                            m_frm.m_MenuEnvioCompleto.Checked = False
                                            m_frm.m_MenuEnvioCompleto.Enabled = True
                                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoHayColegiadosEnDocumento"))
                                            ' The selected node is the same node captured in
                                            ' atnDocumento at the start, so this type test applies
                                            ' to the document being checked.
                                            If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento) = 219 Then
                                                Dim ListaAgentes As New DataSet
                                                oDocumento.DameAgentesDocumento(Nothing, ListaAgentes, iIdExpedienteEnvioCompleto, iIdDocumentoEnvioCompleto)
                                                MostrarAltaarquitectos(iIdExpedienteEnvioCompleto, iIdDocumentoEnvioCompleto, ListaAgentes)
                                                ActualizarColegiadosDeDocumentoEnDatasetExpedientes(ListaAgentes, iIdDocumentoEnvioCompleto)
                                                ' Agentes
                                                AnadirInformacionDeFirmaANodoDocumentoSobreAgentes(m_frm.treeEstructura.SelectedNode, iIdExpedienteEnvioCompleto, iIdDocumentoEnvioCompleto, 219)
                                            End If
                                            m_frm.Refresh()

                                        Else

                                            '*********************************************************************************************************************************'
                                            'Fecha:  17/11/2010
                                            'Descripción: Colegiados propietarios
                                            '*********************************************************************************************************************************'
                                            If CompruebaColegiadosPropietariosEnDocumento(atnDocumento) = False Then
                                                ' Reached only once registered members exist; the
                                                ' document must also have owning members.
                                                m_frm.m_MenuEnvioCompleto.Checkable = False
                                                m_frm.m_MenuEnvioCompleto.Checked = False
                                                m_frm.m_MenuEnvioCompleto.Enabled = True
                                                WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_TEXTO_DOC_DEBE_TENER_COLEGIADOS_PROPIETARIOS))
                                                m_frm.Refresh()
                                            Else

                                                '*********************************************************************************************************************************'
                                                'Fecha:  30/11/2010
                                                'Descripción: Encargantes
                                                '*********************************************************************************************************************************'
                                                If CompruebaEncargantesDocumento(atnDocumento) = False Then
                                                    m_frm.m_MenuEnvioCompleto.Checkable = False
                                                    m_frm.m_MenuEnvioCompleto.Checked = False
                                                    m_frm.m_MenuEnvioCompleto.Enabled = True
                                                    ' For title type 219 the commissioner form is shown
                                                    ' right after this message, so the missing
                                                    ' commissioner can be added before a new attempt.
                                                    WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_TEXTO_DOC_DEBE_TENER_ENCARGANTES))

                                                    If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento) = 219 Then
                                                        Dim ListaAgentes As New DataSet
                                                        oDocumento.DameAgentesDocumento(Nothing, ListaAgentes, iIdExpedienteEnvioCompleto, iIdDocumentoEnvioCompleto)
                                                        MostrarAltaEncargante(iIdExpedienteEnvioCompleto, iIdDocumentoEnvioCompleto, m_frm.labelExpediente.Text)
                                                    End If
                                                    m_frm.Refresh()
                                                Else
                                                    m_frm.Cursor = Cursors.WaitCursor

                                                    '***********************************************************************************************
                                                    'Fecha: 30/10/2009
                                                    'Selección automática de los ficheros sellables para estampación
                                                    '***********************************************************************************************

                                                    'CASO 13.693
                                                    If bComprobacionEstampacionFicherosSellables(atnDocumento) = False Then
                                                        ' The stamping check selects sealable files
                                                        ' automatically; a False result stops the send with
                                                        ' no message here.
                                                        m_frm.m_MenuEnvioCompleto.Checkable = False
                                                        m_frm.m_MenuEnvioCompleto.Checked = False
                                                        m_frm.m_MenuEnvioCompleto.Enabled = True
                                                        m_frm.Refresh()
                                                    Else

                                                        '***********************************************************************************************
                                                        'Fecha: 08/02/2008
                                                        'Versión: 3.2
                                                        'Descripción:  DOC-REG-COV.- Comprobaciones para solicitar visado
                                                        '***********************************************************************************************

                                                        If Not ComprobarCondicionesFirmaDocumento(atnDocumento, True) Then
                                                            ' The signing conditions are checked with True as
                                                            ' the second argument, which is what this
                                                            ' complete-send path passes for the visado request
                                                            ' checks.
                                                            m_frm.m_MenuEnvioCompleto.Checkable = False
                                                            m_frm.m_MenuEnvioCompleto.Checked = False
                                                            m_frm.m_MenuEnvioCompleto.Enabled = True
                                                            m_frm.Refresh()
                                                        Else

                                                            '**********************************************************************************************'
                                                            ' FECHA : 30/06/2008
                                                            ' VERSIÓN: 3.3
                                                            ' Descripción: Nueva hoja de cálculo base año 2008.
                                                            '**********************************************************************************************'

                                                            oDatosTecnico = New DatosTecnicos

                                                            ' The cut-off date comes from the
                                                            ' FechaEntradaNuevoCalculo application setting. It
                                                            ' decides which documents must already have a base
                                                            ' calculation.
                                                            Try
                                                                dtFecha = CDate(ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculo"))
                                                            Catch exFecha As Exception
                                                                ' If reading or converting the setting throws, a
                                                                ' fixed literal is used instead; CDate parses it
                                                                ' with the current culture.
                                                                dtFecha = CDate("01/03/2010")
                                                            End Try


                                                            '***********************************************************************************************
                                                            'Descripción:Es obligatorio meter datos parciales en los documentos de proyecto básico y de ejecución 
                                                            ' no obstante no se contemplaba el mensaje de 'NO EXISTEN DATOS PARCIALES'. 
                                                            '***********************************************************************************************

                                                            '***********************************************************************************************
                                                            'Descripción:Comprobamos la obligatoriedad de superficies por campo.
                                                            '***********************************************************************************************
                                                            If (CBool(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.FechaEntrada) >= dtFecha) AndAlso CBool(Not oDatosTecnico.bExisteCalculoBase(CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdExpediente)), CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdDocumento))))) And ((CBool(Not ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.DocumentoNuevoModelo)) AndAlso Not oDocumento.bCompruebaSuperficies(CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdExpediente)), CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdDocumento)))) OrElse (CBool(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.DocumentoNuevoModelo)) AndAlso Not oDocumento.bCompruebaTrabajoDatosTecnicos(CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdExpediente)), CInt(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdDocumento))))) Then
                                                                m_frm.m_MenuEnvioCompleto.Checkable = False
                                                                m_frm.m_MenuEnvioCompleto.Checked = False
                                                                m_frm.m_MenuEnvioCompleto.Enabled = True
                                                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextDocumentoRequiereSuperficies"))
                                                                ' Result 3 lets the caller know the send stopped
                                                                ' because the scoring and surface data are required.
                                                                iRetorno = 3
                                                                'CASO 20885	
                                                                'Obrigatorio cubrir a baremación para deixar o proxecto en rexistro documental 
                                                                m_frm.Refresh()
                                                            Else

                                                                '30/08/2012
                                                                If ComprobarAvisoEscritoCSSParaCfoParciales(atnDocumento) = False Then
                                                                    ' Reached when a title type 215 document lacks the
                                                                    ' file that check looks for and the user did not
                                                                    ' press OK in the warning.
                                                                    m_frm.m_MenuEnvioCompleto.Checkable = False
                                                                    m_frm.m_MenuEnvioCompleto.Checked = False
                                                                    m_frm.m_MenuEnvioCompleto.Enabled = True
                                                                    ' Exit Function returns the function's own default
                                                                    ' value, 0, not iRetorno. The Finally block still
                                                                    ' runs, and no layout was suspended yet.
                                                                    Exit Function
                                                                End If

                                                                '******************************************************************************************************************************************************************'
                                                                '	Fecha : 14/12/2010
                                                                'Descripción: si se detecta que alguna encomenda anterior no fue preparada para su envio, el encargo no se podrá tramitar.
                                                                '********************************************************************************************************************************************************************'
                                                                If CBool(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.DocumentoNuevoModelo)) AndAlso CompruebaEncomendasAnterioresSinPreparar(atnDocumento) Then
                                                                    ' Only new-model documents are checked for earlier
                                                                    ' commissions that were never prepared for sending.
                                                                    ' Any such commission blocks this one.
                                                                    m_frm.m_MenuEnvioCompleto.Checkable = False
                                                                    m_frm.m_MenuEnvioCompleto.Checked = False
                                                                    m_frm.m_MenuEnvioCompleto.Enabled = True
                                                                    m_frm.Refresh()
                                                                    WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_TEXTO_DOC_DEBE_PREPARAR_ENVIO_COMUNICACION_ENCARGO))
                                                                    ' Leaves with 0 like the other early exits, after
                                                                    ' the message has told the user to prepare the
                                                                    ' earlier commission.
                                                                    Exit Function

                                                                Else

                                                                    'Nombre Funcion: MostrarMensajeCarpetaSinFicheros
                                                                    'Descripción : Comprobacion de existencia de ficheros en los nodosCarpetaSi del Nodo Documento de trabajo,Modelización o Encargo.
                                                                    'Fecha: 19/03/2010 
                                                                    'Versión: 6.3

                                                                    'Fecha: 02/07/2008. 
                                                                    ' Versión: 3.3
                                                                    ' Descripción: cambiamos la propiedad para ver si el documento ha activado el control de modificación de proyecto.

                                                                    If ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada) <> "1" Then
                                                                        ' Folders without files are checked only when the
                                                                        ' document is not flagged with the value "1" for
                                                                        ' modifications of previously visaed documentation.
                                                                        ' A False answer, the user declining, stops the
                                                                        ' send.
                                                                        If Not MostrarMensajeCarpetaSinFicheros(atnDocumento) Then
                                                                            m_frm.m_MenuEnvioCompleto.Checkable = False
                                                                            m_frm.m_MenuEnvioCompleto.Checked = False
                                                                            m_frm.m_MenuEnvioCompleto.Enabled = True
                                                                            Exit Function
                                                                        End If
                                                                    End If

                                                                    ' Layout is suspended only from here on. It is
                                                                    ' resumed after the nested checks, on every path
                                                                    ' that does not leave early.
                                                                    m_frm.treeEstructura.SuspendLayout()
                                                                    ' Marcamos el nodo
                                                                    AsignarAtributoANodo(atnDocumento, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Boolean), True)
                                                                    ' Recorremos los nodos hijos -> Pulsamos Menú envio 
                                                                    Dim nContadorEnviocompleto As Integer = 0
                                                                    ' The file count gathered here sizes the progress
                                                                    ' bar before the tree walk starts.
                                                                    DameFicherosEnNodo(atnDocumento, nContadorEnviocompleto)
                                                                    InicializaLaBarra(nContadorEnviocompleto, ResourcesPool.GetString("TextComprobando"), True)
                                                                    ' The document node itself already carries the
                                                                    ' EnvioCompleto attribute. This walk marks its
                                                                    ' descendants and uses the same count for progress.
                                                                    MarcarEnvioCompletoEnArbol(atnDocumento, nContadorEnviocompleto)
                                                                    ' The success state is the reverse of the failure
                                                                    ' triple: the item stays checked and disabled, so
                                                                    ' the same document cannot be sent twice from the
                                                                    ' menu.
                                                                    m_frm.m_MenuEnvioCompleto.Checkable = True
                                                                    m_frm.m_MenuEnvioCompleto.Checked = True
                                                                    m_frm.m_MenuEnvioCompleto.Enabled = False
                                                                    ' The pending-changes flag is set only on success.
                                                                    ' The BusinessException handler restores the earlier
                                                                    ' value if a later step throws one.
                                                                    m_frm.m_bCambiosEstructuraDocumental = True
                                                                    iRetorno = 1
                                                                    DesplegarInfoEstadoyAccionesDeDocumentoODirectorioOFichero(True)
                                                                    ' The document is painted with the complete-send
                                                                    ' colour last, after the status and action panel has
                                                                    ' been refreshed.
                                                                    AsignarAtributoANodo(atnDocumento, "forecolor", TipoAtributos.ForeColor, True, GetType(Color()), m_colorNodoEnvioCompleto)
                                                                    m_frm.Cursor = Cursors.Default

                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                End If

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Resumes the layout suspended before marking. With no suspension pending it only
                ' forces a layout pass.
                m_frm.treeEstructura.ResumeLayout(True)
            End If
        Catch ex As BusinessException
            ' A business rule failure restores the pending-changes flag to its value before this
            ' attempt, so this attempt is not counted as a structure change.
            m_frm.m_MenuEnvioCompleto.Checkable = False
            m_frm.m_MenuEnvioCompleto.Checked = False
            m_frm.m_MenuEnvioCompleto.Enabled = True
            m_frm.m_bCambiosEstructuraDocumental = bCambiosPrevios
            Throw ex
        Catch exGL As LogSavedException
            ' An error that was already logged is rethrown as is, and the pending-changes flag is
            ' not restored here.
            m_frm.m_MenuEnvioCompleto.Checkable = False
            m_frm.m_MenuEnvioCompleto.Checked = False
            m_frm.m_MenuEnvioCompleto.Enabled = True
            Throw exGL
        Catch ex As Exception
            ' Unlike the other handlers, unexpected errors leave the item checkable. The error is
            ' logged remotely and replaced by LogSavedException, so callers handle one exception
            ' type.
            m_frm.m_MenuEnvioCompleto.Checkable = True
            m_frm.m_MenuEnvioCompleto.Checked = False
            m_frm.m_MenuEnvioCompleto.Enabled = True
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on every exit, including the early Exit Function paths, so selected nodes are
            ' repainted and the wait cursor set by the checks is cleared.
            Me.RepintaSeleccionados()

            m_frm.Cursor = Cursors.Default
            If oDocumento IsNot Nothing Then
                oDocumento = Nothing
            End If
            oDatosTecnico = Nothing
        End Try
        ' Reached only when no early exit ran. Early exits return 0 through the function's
        ' implicit return value.
        Return iRetorno
    End Function

#End Region


    ''' <summary>
    ''' Depth-first search. It returns True as soon as a folder node with the given documentation id
    ''' has at least one child, and it does not descend into folders.
    ''' </summary>
    Private Function bComprobarExisteArchivoEnCarpetaConIdDocumentacionEnDocumentoActual(ByVal tNodeSeleccionado As TreeNode, ByVal iIdDocumentacion As Integer) As Boolean
        Dim bResultado As Boolean
        Dim tNodoHijo As TreeNode
        Try
            Dim iTipoNodo As Integer = CInt(ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo))
            ' A folder is a leaf of the search. Its own children are only counted, so a matching
            ' folder nested inside another folder is never reached.
            If iTipoNodo = TipoNodo.Carpeta Then
                If CBool(ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.EstructuraIdDocumentacion) = iIdDocumentacion) Then
                    ' Any child counts as content. For example, a folder with the matching id and
                    ' two file nodes gives True, and an empty one gives False.
                    If tNodeSeleccionado.Nodes.Count > 0 Then
                        bResultado = True
                    End If
                End If
            Else
                ' Non-folder nodes, such as the document node, are searched child by child through
                ' FirstNode and NextNode.
                tNodoHijo = tNodeSeleccionado.FirstNode
                ' The loop stops at the first subtree that returns True or after the last sibling.
                ' A node with no children yields False.
                Do Until bResultado = True OrElse tNodoHijo Is Nothing
                    bResultado = bComprobarExisteArchivoEnCarpetaConIdDocumentacionEnDocumentoActual(tNodoHijo, iIdDocumentacion)
                    tNodoHijo = tNodoHijo.NextNode
                Loop

            End If
        Catch exGL As LogSavedException
            Throw exGL
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bResultado
    End Function

    ''' <summary>
    ''' Returns False only when the user declines the warning, and the caller then stops the
    ''' complete send. Every other case returns True.
    ''' </summary>
    Private Function ComprobarAvisoEscritoCSSParaCfoParciales(ByVal oNodoSeleccionado As TreeNode) As Boolean

        Dim forminfo As FormInformacion
        Dim blResultado As Boolean = True
        Try
            ' Only documents with title type 215 are checked. Any other type returns True without
            ' touching the tree.
            If CBool(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdTipoTituloDocumento) = 215) Then

                ' The dialog appears only when no folder under the document with the given
                ' documentation id contains a file.
                If bComprobarExisteArchivoEnCarpetaConIdDocumentacionEnDocumentoActual(oNodoSeleccionado, CONST_ANCHO5_COLUMNA_LISTVIEW) = False Then
                    forminfo = New FormInformacion("Autorización CSS", ResourcesPool.GetString("TextMensajeCfoParcialultimo") + " <br><br>  ¿Continuar? ")
                    forminfo.Height = 350
                    forminfo.ShowCheck = False
                    forminfo.ShowCancel = True


                    forminfo.ChangeLanguage(ResourcesPool.Manager)
                    ' The dialog has a Cancel button, so any result other than OK, including
                    ' closing it, counts as declining.
                    If forminfo.ShowDialog <> DialogResult.OK Then
                        blResultado = False
                    End If
                    m_frm.Refresh()
                    forminfo.Dispose()
                End If
            End If
        Catch exGL As LogSavedException
            Throw exGL
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return blResultado
    End Function
#Region "Borrar Carpeta"

    ''' <summary>
    ''' The server deletion runs before the tree node is removed. If the server call throws, the
    ''' node stays in the tree and the change flag is not set.
    ''' </summary>
    Friend Sub m_MenuBorrarCarpeta_Click()

        Dim atnCarpeta As TreeNode
        Dim ecEstructuraDocumental As EstructuraDocumental

        Try
            atnCarpeta = m_frm.treeEstructura.SelectedNode

            If Not atnCarpeta Is Nothing Then
                ecEstructuraDocumental = New EstructuraDocumental
                ecEstructuraDocumental.BorrarCarpeta(m_frm.m_iIdExpediente, CInt(ObtenerValorAtributoEnNodo(atnCarpeta, TipoAtributos.IdCarpeta)))
                If Not atnCarpeta Is Nothing Then m_frm.treeEstructura.Nodes.Remove(atnCarpeta)
                ActualizarListView()
                ' The flag is set only after the server deletion and the list view refresh have
                ' both finished.
                m_frm.m_bCambiosEstructuraDocumental = True
            End If

        Catch exGL As LogSavedException
            Throw exGL
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Borrar entrega"

    ''' <summary>
    ''' Borrado de la entrega seleccionada
    ''' </summary>
    ''' <remarks>Fecha: 04/08/2011</remarks>
    Friend Sub m_MenuBorrarEntrega_Click()
        Dim atnCarpeta As TreeNode
        Dim ecEstructuraDocumental As EstructuraDocumental
        Dim docDocumental As Documento
        Dim respuesta As Windows.Forms.DialogResult
        Dim diaSeguir As Boolean = True

        Try
            atnCarpeta = m_frm.treeEstructura.SelectedNode
            ' With no selected node nothing happens and no message is shown.
            If atnCarpeta Is Nothing = False Then
                ' A delivery can be deleted only when its parent holds more than one delivery, so
                ' the last remaining delivery is never deleted.
                If m_frm.treeEstructura.SelectedNode.Parent.Nodes.Count > 1 Then
                    respuesta = WinMsgForm.ShowQuestion("¿Está seguro de eliminar entrega: " + m_frm.treeEstructura.SelectedNode.Text + "?", MessageBoxButtons.YesNo)
                    If respuesta = Windows.Forms.DialogResult.Yes Then
                        docDocumental = New Documento
                        ' A delivery whose document is already in the signed-file state needs a
                        ' second confirmation before it is deleted.
                        If docDocumental.ComprobarEstados(m_frm.m_iIdExpediente, CInt(ObtenerValorAtributoEnNodo(atnCarpeta, TipoAtributos.IdDocumento)), CType(FICHERO_FIRMADO, Global.SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento)) = True Then
                            respuesta = WinMsgForm.ShowQuestion("Traballo tramitado. ¿Está seguro de continuar?", MessageBoxButtons.YesNo)
                            If respuesta = Windows.Forms.DialogResult.No Then
                                diaSeguir = False
                            End If
                        End If
                        ' diaSeguir stays True unless the user answered No to the signed-file
                        ' question.
                        If diaSeguir = True Then

                            ecEstructuraDocumental = New EstructuraDocumental


                            m_frm.Cursor = Cursors.WaitCursor
                            ' The server reports the rows affected by the delete. A count above
                            ' zero rebuilds the tree with Refrescar, and zero or less shows the
                            ' default error and leaves the tree unchanged.
                            If ecEstructuraDocumental.BorrarEntrega(m_frm.m_iIdExpediente, CInt(ObtenerValorAtributoEnNodo(atnCarpeta, TipoAtributos.IdDocumento)), CStr(ObtenerValorAtributoEnNodo(atnCarpeta, TipoAtributos.EstructuraTitulo)), EstadoDeUsuario.UsuarioConectado) > 0 Then
                                m_frm.Cursor = Cursors.Default
                                Refrescar()

                            Else
                                WinMsgForm.ShowError(ResourcesPool.DefaultError)
                            End If

                        End If

                    End If
                Else
                    ' Shown when the selected delivery is its parent's only child.
                    WinMsgForm.ShowError("Única entrega. Eliminación prohibida")
                End If
            End If

        Catch exGL As LogSavedException
            Throw exGL
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Undoes a retention by closing the document lock on the server, but only after confirming
    ''' that the document is in the Retenido state.
    ''' </summary>
    Friend Sub m_MenuDeshacerRetencion_Click()
        Dim atnDocumento As TreeNode
        Dim docDocumento As New Documento
        Dim bCandado As Boolean

        Try
            atnDocumento = m_frm.treeEstructura.SelectedNode
            ' The confirmation question and the node check must both hold; either one failing
            ' leaves the handler without a server call.
            If Not atnDocumento Is Nothing And WinMsgForm.ShowQuestion("¿Está seguro de anular retención?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                ' The state is queried on the server, so the decision does not depend on what the
                ' tree node shows.
                bCandado = docDocumento.ComprobarEstados(m_frm.m_iIdExpediente, CType(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdDocumento), Integer), Global.SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Retenido)
                If bCandado Then
                    m_frm.Cursor = Cursors.WaitCursor
                    ' The wait cursor covers only the server call. Refrescar then reloads the tree
                    ' so the node reflects the removed retention.
                    docDocumento.CerrarCandado(m_frm.m_iIdExpediente, CType(ObtenerValorAtributoEnNodo(atnDocumento, TipoAtributos.IdDocumento), Integer), EstadoDeUsuario.UsuarioConectado)
                    m_frm.Cursor = Cursors.Default
                    Refrescar()
                Else
                    ' Shown when the document is not retained, so no lock is closed.
                    WinMsgForm.ShowError("Retención inexistente")
                End If
            End If

        Catch exGL As LogSavedException
            Throw exGL
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            docDocumento = Nothing
            m_frm.Cursor = Cursors.Default
        End Try

    End Sub

End Class
