' Exposes the form's XML, data-set and database-command operations to other code, and handles its
' window events. Almost every member forwards to m_oFrmCode inside the same handler. A
' LogSavedException, already logged, shows the default error with its message. Any other exception
' is first logged remotely and then shown as the default error. Me.Tag is the shared state between
' the handlers: closing sets it to "Closed", which stops both refresh entry points from reloading.
' DesactivarGuardar and OperacionesSiError keep the save, cancel and context-menu controls in step
' with file add and delete work.
Option Strict Off
Option Explicit On
Imports Gui.FormsC
Imports Gui.Forms
Imports System.Windows.Forms
Imports SolteVan.EvlaRex.Seguridad
Imports System.Xml
Imports SolteVan.EvlaRex.Entidades.Datasets
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.DataManager
Imports Generic.ServiceComponents
Imports Syvodex
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Arquitectos


Partial Public Class FormEstructuraDocumental
    Inherits WinForm
    Implements IContextMenuProvider
    Implements Generic.Resources.IResourceKeys
    Implements ISolapa

    ''' <summary>
    ''' Returns the structure data set that m_oFrmCode builds for the given document id. When an
    ''' error is caught, the getter exits without a Return, so the caller receives Nothing after the
    ''' message box closes.
    ''' </summary>
    Default Public ReadOnly Property DataSetEstructura(ByVal iIdDocumento As Integer) As DataSet
        Get
            Try
                Return m_oFrmCode.DataSetEstructura(iIdDocumento)
            Catch exGen As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the delivery XML text from m_oFrmCode. After a handled error it returns Nothing, so
    ''' callers must allow for a missing string.
    ''' </summary>
    Public Function GenerarXMLEntrega() As String
        Try
            Return m_oFrmCode.GenerarXMLEntrega()
        Catch exGen As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Passes on the list of deleted nodes that m_oFrmCode keeps. After a handled error it returns
    ''' Nothing instead of an empty list.
    ''' </summary>
    Public ReadOnly Property ArrayNodosBorrados() As ArrayList
        Get
            Try
                Return m_oFrmCode.ArrayNodosBorrados
            Catch exGen As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Writes directory ids from the delivery XML back through m_oFrmCode. If that fails, the
    ''' pending-change flag is reset, the form reloads and the controls are unlocked.
    ''' </summary>
    Public Sub ActualizarIdDirectorios(ByVal xmlDocEntrega As XmlDocument)
        Try
            m_oFrmCode.ActualizarIdDirectorios(xmlDocEntrega)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            ' Runs inside the Catch block, so any exception raised by the recovery refresh goes up
            ' to this method's caller.
            OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            OperacionesSiError()
        End Try
    End Sub

    ''' <summary>
    ''' Has the same error recovery as ActualizarIdDirectorios but updates the ids of signed
    ''' elements. On failure, the pending changes are discarded through OperacionesSiError.
    ''' </summary>
    Public Sub ActualizarIdElementosFirmados(ByVal xmlDocEntrega As XmlDocument)
        Try
            m_oFrmCode.ActualizarIdElementosFirmados(xmlDocEntrega)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            OperacionesSiError()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
            OperacionesSiError()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the details list through m_oFrmCode. Unlike the id updates, a failure here only
    ''' shows a message and leaves the form state untouched.
    ''' </summary>
    Public Sub ActualizarListView()
        Try
            m_oFrmCode.ActualizarListView()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the command that m_oFrmCode prepares to record a file waiting to be uploaded for a
    ''' structure. This wrapper does not execute the command, and after a handled error it returns
    ''' Nothing.
    ''' </summary>
    Public Function dbCmdInsertarArchivoPorSubir(ByVal iIdEstructura As Integer, _
                                                 ByVal sRutaFichero As String, _
                                                 ByVal iIdTipoArchivo As Integer) As IDbCommand
        Try
            Return m_oFrmCode.dbCmdInsertarArchivoPorSubir(iIdEstructura, sRutaFichero, iIdTipoArchivo)
        Catch exGen As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Returns the command that removes the pending-upload entry for a structure id. It returns
    ''' Nothing after a handled error, so callers that add it to a batch must check for Nothing.
    ''' </summary>
    Public Function dbCmdBorrarArchivoPorSubir(ByVal iIdEstructura As Integer) As IDbCommand
        Try
            Return m_oFrmCode.dbCmdBorrarArchivoPorSubir(iIdEstructura)
        Catch exGen As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived form can change how a file node becomes XML. The base version
    ''' forwards the tree node to m_oFrmCode unchanged.
    ''' </summary>
    Public Overridable Function GenerarXMLFichero(ByVal oNodo As TreeNode) As String
        Try
            Return m_oFrmCode.GenerarXMLFichero(oNodo)
        Catch exGen As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Converts a directory tree node to XML through m_oFrmCode. After a handled error it returns
    ''' Nothing.
    ''' </summary>
    Public Overridable Function GenerarXMLDirectorio(ByVal oNodo As TreeNode) As String
        Try
            Return m_oFrmCode.GenerarXMLDirectorio(oNodo)
        Catch exGen As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' Converts the structure below the given node to XML. Like the other XML builders, it returns
    ''' Nothing after a handled error.
    ''' </summary>
    Public Overridable Function GenerarXMLEstructuras(ByVal oNodo As TreeNode) As String
        Try
            Return m_oFrmCode.GenerarXMLEstructuras(oNodo)
        Catch exGen As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

#Region "Implements IContextMenuProvider"

    ''' <summary>
    ''' Hands out the same panel that DesactivarGuardar enables and disables, so the menu is locked
    ''' while files are being added or deleted.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_oContextMenu
        End Get
    End Property

#End Region

#Region "Implements IResourceKeys"

    ''' <summary>
    ''' Binds each control to a resource key, so its text or image comes from ResourcesPool. Several
    ''' buttons share a key: all three firmar buttons use the same one, and buttonAsimilar and
    ''' chkLanzarAsimiliacionCarpetas use the same one.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try

            Me.ResourceKeyForText = "TextEstDoc"
            ' Both the form and this progress label are given keys here. The form's key is also
            ' read directly in ActualizarTituloSolapa.
            Me.WinLabelProgressBar.ResourceKeyForText = "TextVacio" 'Label del control Waitprogress

            labelExpediente.ResourceKeyForText = "TextExpedienteLabel"
            Labeltitulo.ResourceKeyForText = "Texttitulo"
            chkExpandir.ResourceKeyForText = "TextExpandir"
            chkHistorico.ResourceKeyForText = "TextHistoricoEnvios"
            buttonGuardar.ResourceKeyForText = "TextGuardar"
            buttonCancelar.ResourceKeyForText = "TextCancelar"
            rbtVistaTematica.ResourceKeyForText = "TextVistaTematica"
            rbtVistaDocumentos.ResourceKeyForText = "TextVistaDocumentos"
            chkVerEntregas.ResourceKeyForText = "TextMostrarEntregas"

            treeEstructura.ResourceKeyForText = "TextVacio"
            listViewDetalles.ResourceKeyForToolTip = "TextVacio"

            pictureUpToolTip.ResourceKeyForImage = "ImageCollapseArrowForm"
            picturedownTooltip.ResourceKeyForImage = "ImageExpandArrowForm"

            LabelFechaIncorporacion.ResourceKeyForText = "TextFechaIncorporacion"
            labelFechaEliminado.ResourceKeyForText = "TextEliminado"
            labelFechaIncorporacionValor.ResourceKeyForText = "TextVacio"
            labelFechaEliminadoValor.ResourceKeyForText = "TextVacio"

            labelAcciones.ResourceKeyForText = "TextAcciones"
            LabelFirmas.ResourceKeyForText = "TextFirmas"
            labelVista.ResourceKeyForText = "TextDocumentos"
            WinLabelAccionesrapidas.ResourceKeyForText = "TextAccionesrapidas"

            LabelMensajeInfoDirectorio.ResourceKeyForText = "TextVacio"
            labelMensajeInfoDocumento.ResourceKeyForText = "TextVacio"
            LabelMessageInfoArchivo.ResourceKeyForText = "TextVacio"

            buttonInfoDocPrepararParaEnviar.ResourceKeyForText = "TExtbuttonEnvioCompleto"
            buttonInfoDocComunicacionesVisado.ResourceKeyForText = "TextComunicacionesVisado"
            buttonInfoDocFirmar.ResourceKeyForText = "textfirmar"
            buttonInfoFicheroFirmar.ResourceKeyForText = "textfirmar"
            buttonInfoFicheroSustituir.ResourceKeyForText = "TExtsustituirfichero"
            buttonInfoFicheroExcluir.ResourceKeyForText = "TextBorrarfichero"
            buttonInfoDirectorioBorrarArchivos.ResourceKeyForText = "TextBorrarArchivosCarpetas"
            buttonInfoDirectoriofirmar.ResourceKeyForText = "textfirmar"
            buttonInfoDirectorioAnadirfichero.ResourceKeyForText = "TextAñadirFichero"
            labelInfoDocumentoEstado.ResourceKeyForText = "TExtvacio"

            WinLinkLabeInfo.ResourceKeyForText = "TextVacio"

            pictureElemento.ResourceKeyForImage = "imgIconoVacio"
            LabelContenido.ResourceKeyForText = "TextTipoEncargo"
            labelFechaEntrada.ResourceKeyForText = "TextFEchaentrada"
            labelFechaVisado.ResourceKeyForText = "TextFEchavisado"

            WinLinkLabelTipoEncomenda.ResourceKeyForText = "TextVacio"
            buttonInfoDocAutoRetencion.ResourceKeyForText = "TextRetenerDocumentoTorneRa"

            WinPictureBoxCatastro.ResourceKeyForImage = "imgRefCatastral"
            WinLinkLabelEstado.ResourceKeyForText = "TextVacio"
            buttonInfoDocVisadoUrgente.ResourceKeyForText = "Textvisadourgente"

            buttonAsimilar.ResourceKeyForText = "TextcheckAsimilarcarpetas"
            buttonLimpiar.ResourceKeyForText = "Textlimpiarlista"
            buttonDescartar.ResourceKeyForText = "TextDescartar"


            labelModoInsercionArchivos.ResourceKeyForText = "TextModoAñadirArchivostrabajo"

            buttonIniciarArchivosPorLotes.ResourceKeyForText = "TextbuttonIniciarArchivosPorLotes"
            picHelp.ResourceKeyForImage = "imgHelp16"
            picHelpVideo.ResourceKeyForImage = "imgVideo"

            labelInfoModoArchivosSeleccionarCarpetas.ResourceKeyForText = "TextMensajeInfoModoAñadirArchivosTrabajo1"
            labelInfoModoArchivosAsimilacionCarpetas.ResourceKeyForText = "TextMensajeInfoModoAñadirArchivosTrabajo2"
            labelInfoModoArchivosArrastrarFicheros.ResourceKeyForText = "TextMensajeInfoModoAñadirArchivosTrabajo3"
            chkLanzarAsimiliacionCarpetas.ResourceKeyForText = "TextcheckAsimilarcarpetas"
            buttonFinalizar.ResourceKeyForText = "TextFinalizar"
            buttonInfoAnadirArchivosTraballo.ResourceKeyForText = "TextModoAñadirArchivostrabajo"
            WinLinkLabelInfo1ModoAñadirArchivos.ResourceKeyForText = "TextVacio"
        Catch exGen As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Builds the tab caption and the form id from the same trimmed resource string. The caption
    ''' uses the file number typed in textBoxExpediente, while FormId uses the numeric
    ''' m_iIdExpediente. For example, with id 1523 FormId becomes the trimmed resource text, one
    ''' space, then 1523, whatever the text box shows.
    ''' </summary>
    Friend Sub ActualizarTituloSolapa() Implements ISolapa.ActualizarTituloSolapa
        Try
            Me.Text = ResourcesPool.GetString("TextEstDoc").Trim & " " & textBoxExpediente.Text
            MyBase.FormId = ResourcesPool.GetString("TextEstDoc").Trim & " " & m_iIdExpediente.ToString
        Catch exGen As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Marks the form as closed and drops its icon list reference. Refrescar and
    ''' RefrescarTrasVisado compare Tag with the empty string, so from here on they do nothing.
    ''' </summary>
    Private Sub FormEstructuraDocumental_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        Try
            Me.Tag = "Closed"
            ImageListIconos = Nothing

        Catch exGen As LogSavedException
            ' Unlike the public wrappers, this handler rethrows instead of showing a message.
            ' Other exceptions are logged first and then replaced by a LogSavedException.
            Throw exGen
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Delegates all loading to m_oFrmCode. A BusinessException is caught before the general
    ''' handlers, so the user sees its own MessageForUser instead of the default error.
    ''' </summary>
    Protected Overridable Sub FormEstructuraDocumental_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            m_oFrmCode.FormEstructuraDocumental_Load()
        Catch exGen As BusinessException
            WinMsgForm.ShowError(exGen.MessageForUser)
        Catch exGen As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' The refresh runs only while Tag still equals the empty string, so a refresh event that
    ''' arrives after the form has closed cannot reload data into it.
    ''' </summary>
    Public Overridable Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.Tag = "" Then m_oFrmCode.Refrescar()
        Catch exGen As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same guard as Refrescar, but errors stay silent. A LogSavedException is ignored because it
    ''' is already logged, and any other exception is only logged. No message box appears.
    ''' </summary>
    Friend Sub RefrescarTrasVisado(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.Tag = "" Then m_oFrmCode.Refrescar()
        Catch exGen As LogSavedException

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Passing True locks the save and cancel buttons, both check boxes and the context menu, and
    ''' sets m_bAnadiendoBorrandoFicheros while files are added or deleted. Passing False reverses
    ''' this.
    ''' </summary>
    Private Sub DesactivarGuardar(ByVal bDesactivar As Boolean)
        Try
            If bDesactivar = True Then

                buttonGuardar.Enabled = False
                buttonCancelar.Enabled = False
                chkHistorico.Enabled = False
                chkExpandir.Enabled = False

                m_bAnadiendoBorrandoFicheros = True
                m_oContextMenu.Enabled = False

            Else

                ' Saving is allowed only when the form is in neither historical mode nor thematic
                ' view. For example, if bModoHistorico is True, Cancelar and both check boxes are
                ' re-enabled but Guardar stays disabled.
                If bModoHistorico = False And bModoVistatematica = False Then
                    buttonGuardar.Enabled = True
                Else
                    buttonGuardar.Enabled = False
                End If


                buttonCancelar.Enabled = True
                chkHistorico.Enabled = True
                chkExpandir.Enabled = True


                m_bAnadiendoBorrandoFicheros = False
                m_oContextMenu.Enabled = True

            End If
        Catch exGen As LogSavedException
            ' Errors are rethrown instead of shown, so the caller's handler reports them once.
            Throw exGen
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shared recovery for failed id updates. It clears the pending-change flag, reloads through
    ''' m_oFrmCode and unlocks the controls, in that order. There is no Try block, so a failure here
    ''' reaches the Catch block that called it.
    ''' </summary>
    Private Sub OperacionesSiError()
        m_bCambiosEstructuraDocumental = False
        m_oFrmCode.Refrescar()
        DesactivarGuardar(False)
    End Sub

    '-------- Tecla Función F8 para expandir-contraer fichero
    '----
    ' Evento para el control de las teclas para el formulario
    Private Sub FormEstructuraDocumental_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' The repaint of items marked by the cut option runs after every key press, not only after
        ' F8.
        Try
            ' Control de la tecla pulsada
            If e.KeyCode = Keys.F8 Then

                ' Lanzamos el evento de expandir/contraer
                m_oFrmCode.m_MenuExpandirContraer_Click()

            End If

            'Control pintado ficheros seleccionados con la opcion cortar
            m_oFrmCode.RepintaSeleccionados()

        Catch exGen As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exGen.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    '----

    Private Sub Form_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Dim sRuta As String
        Try
            ' The explorer is notified only once the "expediente" table holds at least one row, so
            ' an empty load sends no event. If the table is missing, the resulting exception is
            ' logged silently, like any other error here.
            If Me.m_oFrmCode.m_dSetExpediente.Tables("expediente").Rows.Count > 0 Then
                RaiseEvent FormEstructuraDocumentalAExplorador(Me.m_iIdExpediente, Me.m_iIdDocumento, Me.textBoxExpediente.Text, Me.textBoxExpedienteArchivo.Text, Me.m_oFrmCode.m_dSetExpediente)
            End If

            ' Runs after the event, so the listener receives the file values as they were before
            ' m_oFrmCode handles activation.
            m_oFrmCode.Form_Activated()

        Catch exGen As LogSavedException

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Moves to the next file through m_oFrmCode, then raises the event with the ids, text box
    ''' values and data set as they are after the move. If the move throws, no event is raised and
    ''' the error is only logged.
    ''' </summary>
    Friend Sub MenuNextExpediente(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oFrmCode.NextExpediente(sender, e)
            RaiseEvent FormEstructuraDocumentalAExplorador(Me.m_iIdExpediente, Me.m_iIdDocumento, Me.textBoxExpediente.Text, Me.textBoxExpedienteArchivo.Text, Me.m_oFrmCode.m_dSetExpediente)
        Catch exGen As LogSavedException

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Mirrors MenuNextExpediente for the previous file, with the same silent handling of errors.
    ''' </summary>
    Friend Sub MenuPreviousExpediente(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oFrmCode.PreviousExpediente(sender, e)
            RaiseEvent FormEstructuraDocumentalAExplorador(Me.m_iIdExpediente, Me.m_iIdDocumento, Me.textBoxExpediente.Text, Me.textBoxExpedienteArchivo.Text, Me.m_oFrmCode.m_dSetExpediente)
        Catch exGen As LogSavedException

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

        End Try
    End Sub

End Class
