' Handles adding and replacing files in the document structure tree on the form held in m_frm. The
' add path starts in m_MenuAniadirFichero_Click: it climbs to the Documento node, runs agent
' checks (OperacionesPreviasSiEsCfo or AdvertirFuncionesNoInformadas), opens a file dialog and
' passes the chosen paths to AnhadirFichero_Click, which validates every file against the target
' folder before adding any. The agent checks can open the professionals registration and then copy
' the document's agents into m_dSetExpediente through the Actualizar… methods.
' ReasignarOrdenCarpeta renumbers file order inside a folder. Each method logs a plain exception
' once, rethrows it as LogSavedException, and resets the form cursor on the way out.
Imports SolteVan.ComponentesDeServidor.Comunicaciones

Imports Gui.Forms
Imports System.Web.Services.Protocols
Imports System.Web.Services
Imports System.Runtime.Remoting
Imports SolteVan.ComponentesDeServidor
Imports Generic.Log.Client
Imports Generic.Log

Imports Gui

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text
Imports Generic.ServiceComponents
Imports Generic
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Model
Imports SolteVan.ComponentesDeServidor.Utilidades
Imports Generic.UtilityForms
Imports Generic.Resources
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica
Imports System.Data.SqlTypes
Imports Generic.Ops
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.DataManager
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Arquitectos.Model
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Imports WinControls.ListView
Imports VIBlend.WinForms.Controls
Imports Generic.ServiceComponents.Win.Utils
Imports SolteVan.EvlaRex.Seguridad
Imports System.Data.DataRow

Partial Public Class FormEstructuraDocumentalCode

#Region "Constantes"


#End Region

#Region "variables a nivel de formulario"

#End Region

#Region "funciones privadas"

    ''' <summary>
    ''' Makes the Orden attribute of each file child of a folder equal to its 1-based position among
    ''' the folder's nodes. A folder whose EnvioCompleto attribute is 1 is left untouched, and a
    ''' Nothing folder does nothing.
    ''' </summary>
    Private Sub ReasignarOrdenCarpeta(ByVal oNodoCarpeta As TreeNode)

        Dim oNodo As TreeNode

        Try
            If oNodoCarpeta IsNot Nothing AndAlso Not Me.m_frm.ObtenerValorAtributoEnNodo(oNodoCarpeta, TipoAtributos.EnvioCompleto) = 1 Then
                For Each oNodo In oNodoCarpeta.Nodes
                    If Me.ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                        ' Only a mismatch is written. For example, a file at Index 2 whose Orden
                        ' is 5 gets Orden 3, while a file at Index 0 with Orden 1 is left alone.
                        ' Non-file siblings still count toward the Index.
                        If oNodo.Index + 1 <> Me.ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.Orden) Then
                            AsignarAtributoANodo(oNodo, "Orden", TipoAtributos.Orden, False, GetType(Integer), oNodo.Index + 1)
                        End If
                    End If
                Next
            End If
        Catch ex As LogSavedException
            ' An exception that is already a LogSavedException has been logged, so it is rethrown
            ' unchanged. Any other exception is logged remotely once and replaced by a
            ' LogSavedException, so callers up the chain do not log it again.
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "funciones 'internas'"
    ''' <summary>
    ''' Returns True only when the user accepts the dialog and AnhadirFichero_Click reports that
    ''' files were added. Cancelling the dialog returns False.
    ''' </summary>
    Friend Function m_MenuAniadirFichero_Click() As Boolean

        ' Antiguo Evento Click del menu Añadir Fichero
        Dim bAnhadido As Boolean
        Dim oDlgAbrirFichero As OpenFileDialog
        Dim iNumFicheros As Integer
        Dim oNodoSeleccionado As TreeNode

        Try
            oDlgAbrirFichero = New OpenFileDialog
            oDlgAbrirFichero.Multiselect = True

            ' Climbs from the selected node to the nearest node of type Documento, possibly the
            ' node itself. A Documento node must exist on that path for the loop to end.
            oNodoSeleccionado = Me.m_frm.treeEstructura.SelectedNode
            While Me.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo) <> TipoNodo.Documento
                oNodoSeleccionado = oNodoSeleccionado.Parent
            End While

            ' Old-model documents run the certificate-of-completion pre-checks only for that
            ' document type. New-model documents always get the missing-function warning. In both
            ' cases a certificate of completion accepts a single file only.
            If Not Me.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DocumentoNuevoModelo) Then

                If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(Me.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdTipoTituloDocumento)) Then
                    oDlgAbrirFichero.Multiselect = False

                    OperacionesPreviasSiEsCfo(oNodoSeleccionado)
                End If

            Else

                If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(Me.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdTipoTituloDocumento)) Then
                    oDlgAbrirFichero.Multiselect = False
                End If
                AdvertirFuncionesNoInformadas(oNodoSeleccionado)
            End If

            oDlgAbrirFichero.RestoreDirectory = True
            oDlgAbrirFichero.Filter = sConstruirFiltroFicheros()

            If oDlgAbrirFichero.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' Repaints the form after the dialog closes and before the slower add work begins.
                Me.m_frm.Refresh()

                Me.m_frm.Cursor = Cursors.WaitCursor
                iNumFicheros = oDlgAbrirFichero.FileNames.Length

                ' Passes the tree's selected node rather than the Documento ancestor found above,
                ' because AnhadirFichero_Click does its own walk up to the target folder.
                bAnhadido = AnhadirFichero_Click(iNumFicheros, oDlgAbrirFichero.FileNames, Me.m_frm.treeEstructura.SelectedNode)
                ' The delete-files button stays enabled only while the details list has items.
                Me.m_frm.buttonInfoDirectorioBorrarArchivos.Enabled = (Me.m_frm.listViewDetalles.Items.Count > 0)
            End If

            Return bAnhadido

        Catch ex As LogSavedException
            Me.m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            Me.m_frm.Cursor = Cursors.Default
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on every path, success included, so the wait cursor set above never outlives
            ' the call.
            Me.m_frm.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Reads the expediente, document, title type, documentation and group ids from the tree's
    ''' selected node; oNodoDocumento is used only to refresh signature info. It loads the
    ''' document's agents and the folder's functions, then flags each function that needs signatures
    ''' but has no professional with a non-empty nifs. Flagged functions are split into
    ''' architect-exclusive and other, and a dialog is shown for each group. Returns False when any
    ''' function was flagged, otherwise True.
    ''' </summary>
    Private Function AdvertirFuncionesNoInformadas(ByVal oNodoDocumento As TreeNode, Optional ByVal iGrupoDocumentalAComprobar As Int32 = 0, Optional ByVal iFuncionAComprobar As Int32 = 0) As Boolean
        Dim iExpediente As Integer
        Dim iDocumento As Integer
        Dim iTipoTituloDocumento As Integer
        Dim DocumentoCorrespondiente As New Documento
        Dim dsetAgentesDocumento As New DataSet
        Dim bColAgentesVacio As Boolean
        Dim dtblProfDocumento As DataTable
        Dim bHayUnoExclusivoArqui As Boolean = False
        Dim bHayUnoVacioColegiados As Boolean = False
        Dim sNombresFuncionesArqui As String = ""
        Dim sNombresFunciones As String = ""
        Dim bPuedeAnadirDocumentos As Boolean = True

        Dim iGrupoDocumentalDocInexistente As Int32
        Dim dfncns As DataTable
        Dim rwFuncion As DataRow

        Dim iIdDocumentacion, iEstadoDocumentoModificacionDeDocumentacionPrevia As Int32
        Dim sFltr As String

        Try

            iExpediente = Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdExpediente)
            iDocumento = Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento)
            iTipoTituloDocumento = Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento)

            DocumentoCorrespondiente.DameAgentesDocumento(Nothing, dsetAgentesDocumento, iExpediente, iDocumento)

            iIdDocumentacion = Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdDocumentacion)
            iEstadoDocumentoModificacionDeDocumentacionPrevia = Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada)

            ' The group id is taken only when the node carries that attribute; otherwise it stays
            ' 0.
            If Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdGrupoDocumental) IsNot Nothing Then
                iGrupoDocumentalDocInexistente = Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.EstructuraIdGrupoDocumental).value
            End If

            ' When both optional arguments are positive they override the node's group. The
            ' documentation id is then looked up in the TIPOS table. For example, function 5 and
            ' group 3 give the filter "id_funcion= 5 And id_grupo_documental = 3". If no row
            ' matches, the node's documentation id is kept.
            If iFuncionAComprobar > 0 And iGrupoDocumentalAComprobar > 0 Then
                iGrupoDocumentalDocInexistente = iGrupoDocumentalAComprobar
                sFltr = "id_funcion= " & iFuncionAComprobar.ToString & " And id_grupo_documental = " & iGrupoDocumentalDocInexistente
                If Me.m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion_funciones").Select(sFltr).Length > 0 Then
                    sFltr = "id_funcion= " & iFuncionAComprobar.ToString & " And id_grupo_documental = " & iGrupoDocumentalDocInexistente
                    iIdDocumentacion = CInt(Me.m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion_funciones").Select(sFltr)(0)("id_documentacion"))
                End If
            End If

            ' The modification flag is read again from the node and converted with CBool for this
            ' call.
            dfncns = GetFuncionesCarpeta(iGrupoDocumentalDocInexistente, iIdDocumentacion, CBool(Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada)))

            GetFuncionesCarpetaExcepciones(dfncns, dsetAgentesDocumento.Tables("colegiados"), Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdVisadoTramite))

            ' dtblProfDocumento is declared without an instance, so the Select in the loop below
            ' relies on this call filling it. A group id of 0 is passed as a Number built from
            ' Nothing. The selected node's direct child count is passed as well.
            GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirma(iIdDocumentacion, New Number(IIf(iGrupoDocumentalDocInexistente = 0, Nothing, iGrupoDocumentalDocInexistente)), iEstadoDocumentoModificacionDeDocumentacionPrevia, Me.m_frm.treeEstructura.SelectedNode.GetNodeCount(False), dsetAgentesDocumento, dtblProfDocumento, False, bColAgentesVacio)

            ' The extra exceptions pass runs only for procedures of type Visado.
            If Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdVisadoTramite) = ComponentesDeServidor.Constantes.tiposTramite.Visado Then
                GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirmaExcepciones(iIdDocumentacion, New Number(iGrupoDocumentalDocInexistente), iEstadoDocumentoModificacionDeDocumentacionPrevia, dsetAgentesDocumento, dtblProfDocumento)
            End If

            ' A function is flagged when it requires signing at level FirmaRQEnColegioO1Colegiado
            ' or above and no professional row for that function at such a level has a non-empty
            ' nifs.
            For Each rwFuncion In dfncns.Rows
                If rwFuncion.Item("firma") >= TiposRequerimientosFirmaAchivosFuncion.FirmaRQEnColegioO1Colegiado Then
                    If dtblProfDocumento.Select("firma >= " & TiposRequerimientosFirmaAchivosFuncion.FirmaRQEnColegioO1Colegiado _
                                                        & " And " & "id_funcion = " & rwFuncion.Item("id_funcion") _
                                                        & " And nifs<>''" & "").GetLength(0) = 0 Then

                        ' Assumes the functions table has a row for each flagged function. A
                        ' DBNull exclusivo_arquitecto is treated as not exclusive, so that
                        ' function goes into the general list.
                        If (Me.m_frm.m_dSetTipos.Tables("Tipos_Documentos_Funciones_Colegiados").Select("Tipos_Documentos_Funciones_Colegiados.Id_Funcion = " & rwFuncion.Item("id_funcion"))(0)("exclusivo_arquitecto") IsNot System.DBNull.Value) _
                                    AndAlso (Me.m_frm.m_dSetTipos.Tables("Tipos_Documentos_Funciones_Colegiados").Select("Tipos_Documentos_Funciones_Colegiados.Id_Funcion = " & rwFuncion.Item("id_funcion"))(0)("exclusivo_arquitecto") = 1) Then
                            bHayUnoExclusivoArqui = True
                            ' Names are joined with a trailing comma, which is trimmed after the
                            ' loop. For example, "Dirección,Ejecución," becomes
                            ' "Dirección,Ejecución".
                            sNombresFuncionesArqui &= (rwFuncion.Item("Nombre") & ",")

                        Else
                            bHayUnoVacioColegiados = True
                            sNombresFunciones &= (rwFuncion.Item("Nombre") & ",")
                        End If
                    End If

                ElseIf rwFuncion.Item("firma") = TiposRequerimientosFirmaAchivosFuncion.FirmaRQEnColegioO1Colegiado Then
                    bHayUnoExclusivoArqui = False
                    bHayUnoVacioColegiados = False
                    sNombresFunciones = ""
                    sNombresFuncionesArqui = ""
                    Exit For
                End If
            Next

            ' Removes only the last character, the trailing comma, and does so only when at least
            ' one name was collected.
            If sNombresFunciones <> "" Then
                sNombresFunciones = sNombresFunciones.Substring(0, sNombresFunciones.Length - 1)
            End If
            If sNombresFuncionesArqui <> "" Then
                sNombresFuncionesArqui = sNombresFuncionesArqui.Substring(0, sNombresFuncionesArqui.Length - 1)
            End If

            ' The first dialog offers Cancel. On OK it opens the professionals registration,
            ' mirrors the resulting agents into m_dSetExpediente and refreshes the node's
            ' signature info. Adding is reported as not allowed whichever button is pressed.
            If bHayUnoVacioColegiados Then
                Dim wInf As New FormInformacion("Información", ResourcesPool.GetString("TextFuncionAgenteInexistente") & " " & sNombresFunciones & "<br></br>" & ResourcesPool.GetString("TextDeberasEditarEncargoOLanzarAgentes"))

                wInf.ChangeLanguage(ResourcesPool.Manager)
                wInf.ChangeColor()
                wInf.Height = 300
                wInf.ShowCheck = False
                wInf.ShowCancel = True
                bPuedeAnadirDocumentos = False
                If wInf.ShowDialog() = DialogResult.OK Then

                    MostrarAltaProfesionales(iExpediente, iDocumento, dsetAgentesDocumento)

                    ActualizarProfesionalesDeDocumentoEnDatasetExpedientes(dsetAgentesDocumento, iDocumento)

                    AnadirInformacionDeFirmaANodoDocumentoSobreAgentes(oNodoDocumento, iExpediente, iDocumento, iTipoTituloDocumento)
                End If
            End If

            ' The architect-only dialog is informative only: it has no follow-up action and always
            ' blocks adding.
            If bHayUnoExclusivoArqui Then
                Dim wInf As New FormInformacion("Información", ResourcesPool.GetString("TextFuncionArquitectoInexistente") & " " & sNombresFuncionesArqui & " <br></br> " & ResourcesPool.GetString("TextDeberasEditarEncargo"))
                wInf.ChangeLanguage(ResourcesPool.Manager)
                wInf.ChangeColor()
                wInf.Height = 300
                wInf.ShowCheck = False
                wInf.ShowDialog()
                bPuedeAnadirDocumentos = False
            End If

            Return bPuedeAnadirDocumentos

        Catch ex As LogSavedException
            Me.m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            Me.m_frm.Cursor = Cursors.Default
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_frm.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Runs only for old-model certificate-of-completion documents, using ids from the selected
    ''' node. When the document has no Profesionales rows and no colegiado with function 32 in
    ''' ids_funciones, it shows an error, opens the registration and mirrors the new agents.
    ''' </summary>
    Private Function OperacionesPreviasSiEsCfo(ByVal oNodoDocumento As TreeNode) As Boolean
        Dim iExpediente As Integer
        Dim iDocumento As Integer
        Dim iTipoTituloDocumento As Integer
        Dim DocumentoCorrespondiente As New Documento
        Dim dsetAgentesDocumento As New DataSet

        Try

            iExpediente = Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdExpediente)
            iDocumento = Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento)
            iTipoTituloDocumento = Me.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento)

            DocumentoCorrespondiente.DameAgentesDocumento(Nothing, dsetAgentesDocumento, iExpediente, iDocumento)

            ' The LIKE pattern matches the digits 32 anywhere in the ids_funciones text, not only
            ' as a whole list entry.
            If dsetAgentesDocumento.Tables("Profesionales").Rows.Count = 0 AndAlso dsetAgentesDocumento.Tables("colegiados").Select("ids_funciones like '%32%'").Length = 0 Then
                Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoHayAgentes"))
                Me.m_frm.Refresh()

                MostrarAltaProfesionales(iExpediente, iDocumento, dsetAgentesDocumento)

                ActualizarProfesionalesDeDocumentoEnDatasetExpedientes(dsetAgentesDocumento, iDocumento)

                AnadirInformacionDeFirmaANodoDocumentoSobreAgentes(oNodoDocumento, iExpediente, iDocumento, iTipoTituloDocumento)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Replaces every Profesionales row for iDocumento in m_dSetExpediente with the rows of the
    ''' freshly loaded agents dataset. The incoming rows are added without filtering, since they
    ''' were loaded for that single document.
    ''' </summary>
    Private Sub ActualizarProfesionalesDeDocumentoEnDatasetExpedientes(ByVal dSetAgentesDocumento As System.Data.DataSet, ByVal iDocumento As Integer)

        Dim dwAgenteDocumento As DataRow
        Dim rwsProfExp As DataRow()

        Try

            rwsProfExp = m_dSetExpediente.Tables("Profesionales").Select("id_documento=" & iDocumento)
            For Each dwAgenteDocumento In rwsProfExp
                ' Delete only marks the rows. The AcceptChanges below removes them for good and
                ' leaves the added rows Unchanged, so this in-memory copy carries no pending
                ' changes.
                dwAgenteDocumento.Delete()
            Next

            For Each dwAgenteDocumento In dSetAgentesDocumento.Tables("Profesionales").Rows
                ' Copying by ItemArray relies on both Profesionales tables having the same columns
                ' in the same order.
                m_dSetExpediente.Tables("Profesionales").Rows.Add(dwAgenteDocumento.ItemArray)
            Next

            m_dSetExpediente.Tables("Profesionales").AcceptChanges()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Same replace-by-document step as the Profesionales version, applied to the Colegiados table
    ''' of m_dSetExpediente.
    ''' </summary>
    Private Sub ActualizarColegiadosDeDocumentoEnDatasetExpedientes(ByVal dSetAgentesDocumento As System.Data.DataSet, ByVal iDocumento As Integer)

        Dim dwAgenteDocumento As DataRow
        Dim rwsProfExp As DataRow()

        Try

            rwsProfExp = m_dSetExpediente.Tables("Colegiados").Select("id_documento=" & iDocumento)
            For Each dwAgenteDocumento In rwsProfExp
                dwAgenteDocumento.Delete()
            Next

            For Each dwAgenteDocumento In dSetAgentesDocumento.Tables("Colegiados").Rows
                m_dSetExpediente.Tables("Colegiados").Rows.Add(dwAgenteDocumento.ItemArray)
            Next

            m_dSetExpediente.Tables("Colegiados").AcceptChanges()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Opens a file dialog for replacement and hands the chosen paths to SustituirFichero_Click.
    ''' Returns True only when the dialog is accepted and that call reports a replacement.
    ''' </summary>
    Friend Function m_MenuSustituirFichero_Click() As Boolean

        Dim oNodoSeleccionado As TreeNode
        Dim oDlgAbrirFichero As OpenFileDialog
        Dim dTableDatosAccionesEstructura As DataTable
        Dim bSustituido As Boolean

        ' Antiguo Evento Click del menu Sustituir Fichero
        Try

            oNodoSeleccionado = Me.m_frm.treeEstructura.SelectedNode
            dTableDatosAccionesEstructura = Me.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DatosAccionesEstructura)

            oDlgAbrirFichero = New OpenFileDialog
            oDlgAbrirFichero.Multiselect = True

            ' Multiple selection is turned off when several tree nodes are selected or when the
            ' node's structure-action table holds more than one row. For example, two selected
            ' nodes or a table with 2 rows both give a single-file dialog.
            If Me.m_frm.treeEstructura.SelectedNodes.Count > 1 _
                    OrElse (dTableDatosAccionesEstructura IsNot Nothing AndAlso dTableDatosAccionesEstructura.Rows.Count > 1) Then
                oDlgAbrirFichero.Multiselect = False
            End If
            oDlgAbrirFichero.RestoreDirectory = True
            oDlgAbrirFichero.Filter = sConstruirFiltroFicheros()

            If oDlgAbrirFichero.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Me.m_frm.Refresh()

                ' The wait cursor covers the replacement, and the Finally block restores it.
                Me.m_frm.Cursor = Cursors.WaitCursor
                bSustituido = SustituirFichero_Click(oDlgAbrirFichero.FileNames.Length, oDlgAbrirFichero.FileNames)
            End If

            Return bSustituido

        Catch ex As LogSavedException
            Me.m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            Me.m_frm.Cursor = Cursors.Default
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_frm.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Adds files only when every one of them passes bCompruebaEsPosibleAnhadirFichero. The counter
    ''' is incremented for each file the check accepts and compared with iNumFileNames. For example,
    ''' with 3 files of which 2 pass, nothing is added and False is returned. iNumFileNames must
    ''' equal the length of sFileNames.
    ''' </summary>
    Friend Function AnhadirFichero_Click(ByVal iNumFileNames As Integer, ByVal sFileNames() As String, _
                                                 ByVal oNodoSeleccionado As TreeNode) As Boolean
        Dim bComprobacionCarpeta As Boolean = True
        Dim oNodoActual As TreeNode

        Dim sDocument As String

        Dim gestorCache As New CacheBDCliente
        Dim bAdded As Boolean

        Dim sRutasOrdenadas As Array

        Dim iNumArchivosNoInsertados As Int32

        Dim iNumIteraciones As Int32

        Dim sNombreFileCortado As String

        Dim w As FormInformacion

        Try
            ' If sorting fails for any reason, the paths are added in the order given.
            Try
                sRutasOrdenadas = Me.OrdenAscendente(sFileNames)
            Catch ex As Exception
                sRutasOrdenadas = sFileNames
            End Try

            ' Under TORNERA an ordering notice appears until the user ticks "don't show again",
            ' which stores "1" in that attribute so the notice is skipped on later calls.
            If TORNERA AndAlso ComponentesDeServidor.Utilidades.DameValorDeAtributo("MensajeOrdenacionArchivosEstructuradocumentalLeido") <> "1" Then
                w = New FormInformacion("Información", ResourcesPool.GetString("TextMessageOrdenacionArchivosEstructuradocumental"))
                w.ChangeLanguage(ResourcesPool.Manager)
                w.ChangeColor()
                w.Height = 300
                w.ShowCheck = True
                w.ShowCancel = False
                w.ShowDialog()

                If TORNERA AndAlso w.NoVolverAMostrar Then ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("MensajeOrdenacionArchivosEstructuradocumentalLeido", "1")
            End If

            oNodoActual = oNodoSeleccionado
            ' The validation target is the nearest ancestor of type Directorio, possibly the
            ' selected node itself.
            While Not Me.m_frm.ObtenerValorAtributoEnNodo(oNodoActual, TipoAtributos.TipoNodo) = TipoNodo.Directorio

                oNodoActual = oNodoActual.Parent
            End While

            ' Validation uses the original order of sFileNames, while the add loop below uses the
            ' sorted order.
            For Each sDocument In sFileNames
                sNombreFileCortado = Utilidades.RemoveDiacriticsAndOthers(sDocument)

                If bCompruebaEsPosibleAnhadirFichero(oNodoActual, sNombreFileCortado, sDocument, False, "") Then
                    Me.m_frm.Refresh()
                    iNumArchivosNoInsertados += 1
                End If

            Next

            If iNumFileNames = iNumArchivosNoInsertados Then
                If bComprobacionCarpeta Then
                    oNodoActual = oNodoSeleccionado
                    ' This walk also stops at a DirectorioFaseTemporal. It can therefore land on a
                    ' nearer node than the Directorio used for validation when a temporary-phase
                    ' folder lies in between.
                    While Not (Me.m_frm.ObtenerValorAtributoEnNodo(oNodoActual, TipoAtributos.TipoNodo) = TipoNodo.Directorio _
                                    Or Me.m_frm.ObtenerValorAtributoEnNodo(oNodoActual, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal)
                        oNodoActual = oNodoActual.Parent
                    End While
                    ' Suspends tree repainting while the nodes are inserted, and EndUpdate resumes
                    ' it after the loop.
                    Me.m_frm.treeEstructura.BeginUpdate()

                    For Each sDocument In sRutasOrdenadas

                        iNumIteraciones += 1
                        ' Lets the form process pending messages between files, so the UI keeps
                        ' responding during long batches.
                        System.Windows.Forms.Application.DoEvents()

                        'antes de insertar el nodo se calcula el nombre de fichero sin diacriticos
                        sNombreFileCortado = Utilidades.RemoveDiacriticsAndOthers(sDocument)

                        ' AñadirFichero
                        Me.AniadirFichero(oNodoActual, sNombreFileCortado, sDocument, ComponentesDeServidor.Constantes.TiposAcciones.Agregar)

                        bAdded = True
                        ' Outside TORNERA each file is also sent to the server right
                        ' after its node is added. The expediente, document and structure ids
                        ' come from the originally selected node.
                        If Not TORNERA Then
                            Dim oEstDoc As New EstructuraDocumental
                            Me.m_frm.Cursor = Cursors.WaitCursor
                            oEstDoc.InsertarArchivoDesdeOrigen(Nothing, _
                                                               Me.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdExpediente), _
                                                               Me.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdDocumento), _
                                                               Me.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdEstructura), _
                                                               "", IOUtils.GetFileNameFromPath(sDocument), GetBytesFromPdf(sDocument), _
                                                               1, 2, _
                                                               {EstadoDeUsuario.UsuarioConectado}, TiposAplicacionesOrigen.DesdeServidor)
                        End If
                    Next
                    ' Repainting is resumed and forced once after all nodes are in place, instead
                    ' of once per file.
                    Me.m_frm.treeEstructura.EndUpdate()
                    Me.m_frm.treeEstructura.Refresh()

                End If
            End If

            ' True only when the add loop ran at least once. Failed validation or an empty list
            ' returns False.
            Return bAdded


        Catch ex As LogSavedException
            Me.m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            Me.m_frm.Cursor = Cursors.Default
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Releases the local cache helper on every exit path.
            gestorCache = Nothing
        End Try

    End Function

#End Region

End Class
