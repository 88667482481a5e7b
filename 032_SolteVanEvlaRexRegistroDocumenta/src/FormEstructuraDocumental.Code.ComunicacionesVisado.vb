' Drives the visa-communication and urgent-visa parts of the document structure tree form. On
' activation it either selects a target document node (the first time, or when Tag holds an id) or
' refreshes the two related menu entries for the selected node. The check routines read cached
' values from tree node attributes. When a value is missing, they query the latest delivery's
' observations and write the result back onto the node, so later checks skip the query. The dialog
' routines open FormComunicacionesVisado for the selected node and update those same attributes
' from the dialog result, while errors are logged remotely and rethrown as LogSavedException.
Imports Generic
Imports Generic.Log
Imports Generic.ServiceComponents
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Avisos

Partial Public Class FormEstructuraDocumentalCode

#Region "DataMembers"

#End Region

    ''' <summary>
    ''' Runs on each activation. The first branch is taken on the first activation in TORNERA mode,
    ''' whenever Tag is numeric, or on the first activation outside TORNERA with a positive document
    ''' id. Every other activation takes the Else branch, which only refreshes the two visa menu
    ''' entries. The shared refresh steps after the If run in both cases.
    ''' </summary>
    Friend Sub Form_Activated()
        Dim oNode As TreeNode = Nothing
        Dim bEnvioCompleto As Boolean
        Try
            ' Si estamos en modo TORNERA, desplegamos todo el nodo seleccionado
            ' Comprobamos que solo se ejecute esta parte de codigo una vez.
            If (ComponentesDeServidor.Constantes.TORNERA AndAlso Not m_bFormLoad) Or _
                IsNumeric(m_frm.Tag) Or _
                (Not ComponentesDeServidor.Constantes.TORNERA And Not m_bFormLoad And Not m_frm.m_iIdDocumento <= 0) Then
                ' A numeric Tag overrides the stored document id. For example, Tag "57" makes the
                ' node with IdDocumento 57 the target. The Finally block clears Tag, so this
                ' happens only on the activation right after Tag is set.
                If IsNumeric(m_frm.Tag) Then
                    m_frm.m_iIdDocumento = CType(m_frm.Tag, Integer)
                End If

                If m_frm.m_iIdDocumento > 0 Then
                    ' The search starts at the first root node. The Nothing check below skips
                    ' selection if no node is returned.
                    oNode = m_frm.BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.IdDocumento, m_frm.m_iIdDocumento)
                    ' A fully sent document later gets its Contraido attribute set to False on the
                    ' selected node.
                    bEnvioCompleto = CBool(m_frm.ObtenerValorAtributoEnNodo(oNode, TipoAtributos.EnvioCompleto))
                    Dim bPendienteAprobadoTecnico As Boolean = CBool(m_frm.ObtenerValorAtributoEnNodo(oNode, TipoAtributos.PendienteAprobadoTecnico))
                    Dim bPendienteModificacionTecnica As Boolean = CBool(m_frm.ObtenerValorAtributoEnNodo(oNode, TipoAtributos.PendienteModificacionTecnica))
                Else
                    ' With no positive id, the root node becomes the selection and bEnvioCompleto
                    ' keeps its default False.
                    oNode = m_frm.treeEstructura.Nodes(0)
                End If

                If Not oNode Is Nothing Then
                    m_frm.treeEstructura.SelectedNode = oNode
                    If bEnvioCompleto Then
                        m_frm.AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "Contraido", TipoAtributos.Contraido, False, GetType(Boolean), True)
                    End If
                End If
            Else
                ' The communication entry is refreshed before the urgent-visa entry. Both read the
                ' selected node's attributes and may query the server the first time a node is
                ' checked.
                ComprobarComunicacionesVisado()

                ComprobarVisadoUrgente()

            End If

            RepintaSeleccionados()

            EstablecerRecursoBotonesPanelAcciones()

            ' File info is shown only for a single selection. No selection or a multi-selection
            ' skips it.
            If Not m_frm.treeEstructura.SelectedNodes Is Nothing AndAlso m_frm.treeEstructura.SelectedNodes.Count = 1 Then
                MostrarInfoDeFichero(m_frm.treeEstructura.SelectedNode, False)
            End If

            DesplegarInfoEstadoyAccionesDeDocumentoODirectorioOFichero(True)
            DesplegarInfoEstadoDeDocumentoODirectorioOFichero()

            ' This is set only after every refresh step succeeds. If any step throws, m_bFormLoad
            ' stays False and the next activation can re-enter the first branch.
            m_bFormLoad = True

            ' An expediente id of zero gets the dedicated handling for a missing expediente.
            If m_frm.m_iIdExpediente = 0 Then
                AccionesExpedienteInexistente(False)
            End If

        Catch ex As LogSavedException
            ' Already logged, so it is rethrown unchanged rather than logged a second time.
            Throw
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' salir de form desde contexto controlado cuando no se puede obtener control remoto
            Throw New LogSavedException
        Finally
            ' FormLoadCode crea un nodo al vuelo y lo selecciona. Por seguridad limpiamos el tag para que solo ocurra la 
            ' primera vez que vemos el organigrama 
            ' esta solución parece cutre, inventar un control mas elegante dejando de un evento (ver codigo externo que provoca entrar o saltar esto)
            m_frm.Tag = vbNullString
        End Try
    End Sub

    ''' <summary>
    ''' Visualizamos o formulario de comunicacions de visado
    ''' </summary>
    ''' <param name="sender">obxeto litleral poñer can por meu padre nos forms para saber quen o chamo</param>
    ''' <param name="e">eventos literales poñer can por meu padre nos forms para saber quen o chamo</param>
    ''' <returns>True se se fixo visado urxente</returns>
    ''' <remarks></remarks>
    Friend Function MuestraComunicacionesVisado(ByVal sender As Object, ByVal e As EventArgs) As Boolean
        ' In TORNERA mode any selected node opens the dialog. Otherwise only document or
        ' folder nodes do, and folders also pass their structure id. The result is True only in
        ' TORNERA mode after OK; the other branch leaves it False.
        Dim oFormComVisado As FormComunicacionesVisado
        Try
            If ComponentesDeServidor.Constantes.TORNERA Then
                ' The constructor gets the expediente id, the node's document id, its
                ' EnvioCompleto flag and False. MuestraVisadoUrgente passes True in that last
                ' position.
                oFormComVisado = New FormComunicacionesVisado(m_frm.m_iIdExpediente, CInt(m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento)), CBool(m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto)), False)
                oFormComVisado.ChangeLanguage(Resources.ResourcesPool.Manager)
                oFormComVisado.ChangeColor()
                oFormComVisado.Icon = Resources.ResourcesPool.GetIcon("imgIconoCe")
                oFormComVisado.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle

                Dim oRet As DialogResult = oFormComVisado.ShowDialog()
                If oRet = System.Windows.Forms.DialogResult.OK Then
                    ' Stores 1, the value bExisteComunicacionVisado reads as True. The next menu
                    ' check therefore shows the communication without querying the server.
                    m_frm.AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "TieneComunicacionVisado", TipoAtributos.TieneComunicacionVisado, False, GetType(Integer), 1)
                    MuestraComunicacionesVisado = True
                End If
            Else
                ' Nodes that are neither documents nor folders leave oFormComVisado as Nothing, so
                ' no dialog opens and only the menu update runs.
                If m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                    oFormComVisado = New FormComunicacionesVisado(m_frm.m_iIdExpediente, CInt(m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento)), CBool(m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto)), False)
                ElseIf m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Carpeta Then
                    ' The folder overload adds the structure id between the document id and the
                    ' EnvioCompleto flag.
                    oFormComVisado = New FormComunicacionesVisado(m_frm.m_iIdExpediente, CInt(m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento)), CInt(m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdEstructura)), CBool(m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto)), False)
                End If
                If Not oFormComVisado Is Nothing Then
                    oFormComVisado.ChangeLanguage(Resources.ResourcesPool.Manager)
                    oFormComVisado.ChangeColor()
                    Dim oRet As DialogResult = oFormComVisado.ShowDialog()
                    If oRet = System.Windows.Forms.DialogResult.OK Then
                        m_frm.AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "TieneComunicacionVisado", TipoAtributos.TieneComunicacionVisado, False, GetType(Integer), 1)
                    End If
                End If
            End If
            ActualizarItemsMenuCtxt()

            ActualizarItemsMenuCtxt()

        Catch ex As LogSavedException
            ' Once this flag is set, bNecesitaComunicacionVisado returns False whatever the node
            ' attributes say.
            m_bErrorMostrandoComunicacionesVisado = True
            Throw
        Catch ex As Exception
            m_bErrorMostrandoComunicacionesVisado = True
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The dialog is disposed even when ShowDialog or the attribute update throws.
            If Not oFormComVisado Is Nothing Then oFormComVisado.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Visualizamos o formulario de comunicacions de visado
    ''' </summary>
    ''' <param name="sender">obxeto litleral poñer can por meu padre nos forms para saber quen o chamo</param>
    ''' <param name="e">eventos literales poñer can por meu padre nos forms para saber quen o chamo</param>
    ''' <returns>True se se fixo visado urxente</returns>
    ''' <remarks></remarks>
    Friend Function MuestraVisadoUrgente(ByVal sender As Object, ByVal e As EventArgs) As Boolean
        Dim oFormComVisado As FormComunicacionesVisado
        ' Holds whether the node already had an urgent visa before the dialog opened. It is passed
        ' to CompruebaSiHayQueSincronizarTrasVisadoUrgente after OK.
        Dim bTeniaVisadoUrgente As Boolean
        Try
            ' Any non-zero cached value, positive or negative, counts as an existing urgent visa.
            ' An unset attribute compares as zero in Visual Basic, so it counts as none.
            If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TieneVisadoUrgente) <> 0 Then
                bTeniaVisadoUrgente = True
            End If

            ' Unlike the communications dialog, the third argument is the node's Visado flag
            ' rather than EnvioCompleto, and the last argument is True.
            oFormComVisado = New FormComunicacionesVisado(m_frm.m_iIdExpediente, CInt(m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento)), CBool(m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Visado)), True)
            oFormComVisado.ChangeLanguage(Resources.ResourcesPool.Manager)
            oFormComVisado.ChangeColor()
            oFormComVisado.Icon = Resources.ResourcesPool.GetIcon("imgIconoCe")
            oFormComVisado.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle

            Dim oRet As DialogResult = oFormComVisado.ShowDialog()
            ' Read after the dialog has closed, so it reflects what the dialog reported for this
            ' run.
            Dim nIdComunicacion As Integer = oFormComVisado.IdComunicacion
            ' eliminamos visado urxente
            If oRet = System.Windows.Forms.DialogResult.OK And nIdComunicacion < 0 Then 'OK y no se ha generado carta de visado
                m_frm.AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "TieneVisadoUrgente", TipoAtributos.TieneVisadoUrgente, False, GetType(Integer), IIf(nIdComunicacion <> 0, nIdComunicacion, 0))

                ' OK, marcar visado urxente
                ActualizarItemsMenuCtxt()

                m_frm.CompruebaSiHayQueSincronizarTrasVisadoUrgente(bTeniaVisadoUrgente)

                MuestraVisadoUrgente = True
            ElseIf oRet = System.Windows.Forms.DialogResult.No Then 'Sin visado urgente
                m_frm.AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "TieneVisadoUrgente", TipoAtributos.TieneVisadoUrgente, False, GetType(Integer), 0)

                ' OK, marcar visado urxente
                ActualizarItemsMenuCtxt()
                MuestraVisadoUrgente = False
            End If
            ActualizarItemsMenuCtxt()

            ActualizarItemsMenuCtxt()

        Catch ex As LogSavedException
            ' Same flag as in MuestraComunicacionesVisado. It suppresses
            ' bNecesitaComunicacionVisado after a failure here too.
            m_bErrorMostrandoComunicacionesVisado = True
            Throw
        Catch ex As Exception
            m_bErrorMostrandoComunicacionesVisado = True
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oFormComVisado Is Nothing Then oFormComVisado.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Enables the communications entry for document nodes. Outside TORNERA in history
    ''' mode, it also enables it for a folder whose parent is a document. It turns red when a
    ''' communication exists and Visado is false, and is disabled for every other node.
    ''' </summary>
    Friend Sub ComprobarComunicacionesVisado()
        Dim bNecesitaComunicacionVisado As Boolean
        Dim bExisteComunicacionVisado As Boolean

        Try
            ' The node type decides which of the three branches sets the menu entry.
            Dim eTipoNodo As TipoNodo = CInt(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo))
            If eTipoNodo = TipoNodo.Documento Then
                ' Comprobamos si es necesaria enviar comunicación de visado
                bNecesitaComunicacionVisado = Me.bNecesitaComunicacionVisado(m_frm.treeEstructura.SelectedNode)

                ' Comprobamos si tiene comunicación de visado
                bExisteComunicacionVisado = Me.bExisteComunicacionVisado(m_frm.treeEstructura.SelectedNode)

                ' The default label colour is set first, so red appears only when the cached or
                ' fetched existence flag is True. The first check for a node may query the server.
                m_frm.m_oMenuComunicacionesVisado.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                If bExisteComunicacionVisado And Not ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Visado) Then
                    m_frm.m_oMenuComunicacionesVisado.EnabledLinkColor = Color.Red
                Else
                    m_frm.m_oMenuComunicacionesVisado.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                End If
                m_frm.m_oMenuComunicacionesVisado.Refresh()
                m_frm.m_oMenuComunicacionesVisado.Enabled = True
            ElseIf Not ComponentesDeServidor.Constantes.TORNERA AndAlso m_frm.bModoHistorico AndAlso eTipoNodo = TipoNodo.Carpeta AndAlso ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                ' Comprobamos si es necesaria enviar comunicación de visado
                bNecesitaComunicacionVisado = Me.bNecesitaComunicacionVisado(m_frm.treeEstructura.SelectedNode)

                ' Comprobamos si tiene comunicación de visado
                bExisteComunicacionVisado = Me.bExisteComunicacionVisado(m_frm.treeEstructura.SelectedNode)

                m_frm.m_oMenuComunicacionesVisado.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                ' For a folder, Visado is read from the parent document node, while the existence
                ' check still uses the folder node itself.
                If bExisteComunicacionVisado And Not ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.Visado) Then
                    m_frm.m_oMenuComunicacionesVisado.EnabledLinkColor = Color.Red
                Else
                    m_frm.m_oMenuComunicacionesVisado.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                End If
                m_frm.m_oMenuComunicacionesVisado.Refresh()
                m_frm.m_oMenuComunicacionesVisado.Enabled = True
            Else
                m_frm.m_oMenuComunicacionesVisado.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                m_frm.m_oMenuComunicacionesVisado.Enabled = False
                m_frm.m_oMenuComunicacionesVisado.Refresh()
            End If
            ' The info-panel button copies the menu entry's enabled state, so both change together
            ' in every branch.
            m_frm.buttonInfoDocComunicacionesVisado.Enabled = m_frm.m_oMenuComunicacionesVisado.Enabled

        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets the urgent-visa menu entry and its info button using the same node rules as
    ''' ComprobarComunicacionesVisado. The value from iExisteComunicacionVisadoUrgente drives it. A
    ''' non-zero value with Visado False highlights the entry, and only a positive value also shows
    ''' the picture. Zero, or Visado True, gives the default label colour with no picture.
    ''' </summary>
    Friend Sub ComprobarVisadoUrgente()
        Dim iExisteComunicacionVisado As Integer

        Try
            Dim eTipoNodo As TipoNodo = CInt(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo))
            If eTipoNodo = TipoNodo.Documento Then
                ' Comprobamos si es necesaria enviar comunicación de visado
                iExisteComunicacionVisado = Me.iExisteComunicacionVisadoUrgente(m_frm.treeEstructura.SelectedNode)

                m_frm.m_MenuVisadoUrgente.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                ' Worked cases with Visado False: 12 gives a highlight and the picture; -12 gives
                ' a highlight without the picture; 0 gives the default colour.
                If iExisteComunicacionVisado <> 0 And Not ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Visado) Then
                    ' The highlight is red in TORNERA mode and the fixed RGB colour otherwise.
                    If ComponentesDeServidor.Constantes.TORNERA Then
                        m_frm.m_MenuVisadoUrgente.EnabledLinkColor = Color.Red
                    Else
                        m_frm.m_MenuVisadoUrgente.EnabledLinkColor = Color.FromArgb(234, 165, 36)
                    End If
                    If iExisteComunicacionVisado > 0 Then
                        m_frm.m_MenuVisadoUrgente.PictureVisible = True
                    Else
                        m_frm.m_MenuVisadoUrgente.PictureVisible = False
                    End If
                Else
                    m_frm.m_MenuVisadoUrgente.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                    m_frm.m_MenuVisadoUrgente.PictureVisible = False
                End If
                m_frm.m_MenuVisadoUrgente.Refresh()
                m_frm.m_MenuVisadoUrgente.Enabled = True
            ElseIf Not ComponentesDeServidor.Constantes.TORNERA AndAlso m_frm.bModoHistorico AndAlso eTipoNodo = TipoNodo.Carpeta AndAlso ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                ' Comprobamos si es necesaria enviar comunicación de visado
                iExisteComunicacionVisado = Me.iExisteComunicacionVisadoUrgente(m_frm.treeEstructura.SelectedNode)

                m_frm.m_MenuVisadoUrgente.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                ' As in the folder branch above, Visado comes from the parent document node while
                ' the value comes from the folder node.
                If iExisteComunicacionVisado <> 0 And Not ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode.Parent, TipoAtributos.Visado) Then
                    ' This branch runs only outside TORNERA, so it always uses the RGB
                    ' colour and never red.
                    m_frm.m_MenuVisadoUrgente.EnabledLinkColor = Color.FromArgb(234, 165, 36)
                    If iExisteComunicacionVisado > 0 Then
                        m_frm.m_MenuVisadoUrgente.PictureVisible = True
                    Else
                        m_frm.m_MenuVisadoUrgente.PictureVisible = False
                    End If
                Else
                    m_frm.m_MenuVisadoUrgente.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                    m_frm.m_MenuVisadoUrgente.PictureVisible = False
                End If
                m_frm.m_MenuVisadoUrgente.Refresh()
                m_frm.m_MenuVisadoUrgente.Enabled = True
            Else
                m_frm.m_MenuVisadoUrgente.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                m_frm.m_MenuVisadoUrgente.Enabled = False
                m_frm.m_MenuVisadoUrgente.Refresh()
            End If
            ' The info-panel button mirrors the menu entry's enabled state.
            m_frm.buttonInfoDocVisadoUrgente.Enabled = m_frm.m_MenuVisadoUrgente.Enabled

        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns whether the node's document has observations for its latest delivery, and caches the
    ''' answer as 1 or -1 in TieneComunicacionVisado. A Nothing cache means the node has not been
    ''' checked yet. Any cached value other than 1 reads as False.
    ''' </summary>
    Private Overloads Function bExisteComunicacionVisado(ByVal tNode As TreeNode) As Boolean
        Dim oDS As DataSet
        Dim oDoc As Documento
        Dim oEstructura As EstructuraDocumental
        Dim oIdUltimaEntrega As Number
        Dim nIdDocumento As Integer

        Try
            If m_frm.ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TieneComunicacionVisado) Is Nothing Then
                nIdDocumento = CInt(m_frm.ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdDocumento))
                oEstructura = New EstructuraDocumental()
                ' If no delivery is found, nothing is cached and False is returned. The query
                ' therefore runs again on the next check of this node.
                oIdUltimaEntrega = oEstructura.BuscarUltimaEntrega(Nothing, m_frm.m_iIdExpediente, nIdDocumento)
                If Not oIdUltimaEntrega.IsNothing Then
                    oDS = New DataSet
                    oDoc = New Documento
                    ' The last argument is False here and True in
                    ' iExisteComunicacionVisadoUrgente. That is the only difference between the
                    ' two queries.
                    oDS = oDoc.GetDocumentoObservaciones(m_frm.m_iIdExpediente, nIdDocumento, CInt(oIdUltimaEntrega.Value), False)
                    ' At least one row in the first table counts as an existing communication. A
                    ' Nothing result or an empty table counts as none.
                    If Not oDS Is Nothing AndAlso oDS.Tables.Count > 0 AndAlso oDS.Tables(0).Rows.Count > 0 Then
                        bExisteComunicacionVisado = True
                    Else
                        bExisteComunicacionVisado = False
                    End If
                    m_frm.AsignarAtributoANodo(tNode, "TieneComunicacionVisado", TipoAtributos.TieneComunicacionVisado, False, GetType(Integer), IIf(bExisteComunicacionVisado, 1, -1))
                End If
            Else
                If m_frm.ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TieneComunicacionVisado) = 1 Then
                    bExisteComunicacionVisado = True
                Else
                    bExisteComunicacionVisado = False
                End If
            End If

            Return bExisteComunicacionVisado

        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the id_observacion of the first row returned for the latest delivery, or 0 when
    ''' there are no rows, and caches it in TieneVisadoUrgente. With no delivery, nothing is cached
    ''' and 0 is returned.
    ''' </summary>
    Private Function iExisteComunicacionVisadoUrgente(ByVal tNode As TreeNode) As Integer
        Dim oDS As DataSet
        Dim oDoc As Documento
        Dim oEstructura As EstructuraDocumental
        Dim oIdUltimaEntrega As Number
        Dim nIdDocumento As Integer
        Dim nIdComunicacion As Integer

        Try
            If m_frm.ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TieneVisadoUrgente) Is Nothing Then
                nIdDocumento = CInt(m_frm.ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdDocumento))
                oEstructura = New EstructuraDocumental()
                oIdUltimaEntrega = oEstructura.BuscarUltimaEntrega(Nothing, m_frm.m_iIdExpediente, nIdDocumento)
                If Not oIdUltimaEntrega.IsNothing Then
                    oDS = New DataSet
                    oDoc = New Documento
                    oDS = oDoc.GetDocumentoObservaciones(m_frm.m_iIdExpediente, nIdDocumento, CInt(oIdUltimaEntrega.Value), True)
                    If Not oDS Is Nothing AndAlso oDS.Tables.Count > 0 AndAlso oDS.Tables(0).Rows.Count > 0 Then
                        ' Only the first row's id is kept and any further rows are ignored. If
                        ' there are no rows, nIdComunicacion keeps its default 0.
                        nIdComunicacion = CInt(oDS.Tables(0).Rows(0).Item("id_observacion"))
                    End If
                    m_frm.AsignarAtributoANodo(tNode, "TieneVisadoUrgente", TipoAtributos.TieneVisadoUrgente, False, GetType(Integer), nIdComunicacion)
                    iExisteComunicacionVisadoUrgente = nIdComunicacion
                End If
            Else
                ' Cached values are returned as stored, including negative ids written by
                ' MuestraVisadoUrgente.
                iExisteComunicacionVisadoUrgente = CInt(m_frm.ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TieneVisadoUrgente))
            End If

        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the node is pending a technical modification, or when its previous-visa
    ''' modifications attribute is present and true. The DBNull test comes first because CBool
    ''' cannot convert a database null.
    ''' </summary>
    Private Function bNecesitaComunicacionVisado(ByVal tNode As TreeNode) As Boolean
        Try
            If CBool(m_frm.ObtenerValorAtributoEnNodo(tNode, TipoAtributos.PendienteModificacionTecnica)) OrElse _
               (m_frm.ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada) IsNot DBNull.Value AndAlso _
                 CBool(m_frm.ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada))) Then
                bNecesitaComunicacionVisado = True
            Else
                bNecesitaComunicacionVisado = False
            End If

            ' After an error showing a visa dialog, the result is forced to False.
            If m_bErrorMostrandoComunicacionesVisado Then
                bNecesitaComunicacionVisado = False
            End If

        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#Region "Mostrar emplazamento / catastro"
    ''' <summary>
    ''' Opens a map for a site address. An empty address does nothing. With a cadastral reference,
    ''' it first asks EntidadGenerica for a map URL and falls back to an address search if that URL
    ''' is empty. Without a reference, it goes straight to the address search.
    ''' </summary>
    Friend Sub MostrarEmplazamiento(ByVal sDireccion As String, ByVal sRefCatastral As String)
        Dim entGenerica As EntidadGenerica
        Dim sUrlMapa As String = ""
        Try
            If sDireccion <> "" Then
                m_frm.Cursor = Cursors.WaitCursor
                If sRefCatastral.Trim <> "" Then
                    ' CONSELLERIA ya nos la da formateada preparada para añadir el codigo postal
                    sDireccion = sDireccion + "  Galicia España"
                    entGenerica = New EntidadGenerica
                    sUrlMapa = entGenerica.GetUrlMapaReferenciaCatastral(sRefCatastral, ComponentesDeServidor.Constantes.TiposMapasReferenciaCatastral.GoolZoom)
                    If sUrlMapa = "" Then
                        sUrlMapa = "http://maps.google.es/maps?hl=es&q=" + sDireccion
                    End If
                Else
                    ' The same regional suffix is appended in both branches before the search URL
                    ' is built.
                    sDireccion = sDireccion + "  Galicia España"
                    sUrlMapa = "http://maps.google.es/maps?hl=es&q=" + sDireccion + " "
                End If

                ' Both branches leave a non-empty URL whenever the address is non-empty, so this
                ' test passes on every path that reaches it.
                If sUrlMapa <> "" Then
                    Try
                        Generic.ServiceComponents.IOUtils.StartFile(sUrlMapa)
                    Catch ex As Exception
                        'No control el error y si no es posible visualizar el mapa
                        'se continua con el proceso normal
                    End Try
                End If
            End If

        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The wait cursor set above is restored on every exit, including after a logged
            ' failure.
            m_frm.Cursor = Cursors.Default
        End Try

    End Sub
#End Region
End Class
