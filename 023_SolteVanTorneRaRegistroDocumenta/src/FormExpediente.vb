' Specializes the base expediente form for this application, opening either an unsaved expediente
' or an existing one by id, and hands most menu and grid actions to a FormExpedienteCode helper
' built with this form. Each constructor creates that helper before DoInit runs, and DoInit relies
' on m_bEsperandoImportacion already being set. Menu handlers call the helper and, where it
' reports success, raise LaunchMDIAccion with ids read back from the helper's fields. Every
' handler catches its own exceptions: a LogSavedException is shown with its message, and any other
' exception goes to the remote log and shows the default error.
Imports SolteVan.Arquitectura
Imports SolteVan.ComponentesDeServidor
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex.RegistroDocumental.Utilidades

Namespace SolteVan.TorneRa.RegistroDocumental
Public Class FormExpediente
    Inherits EvlaRex.RegistroDocumental.FormExpediente

    Dim m_bIdExpedienteNegativo As Boolean ' Indica si el identificador de expediente es negativo o no. Se usa como mecanismo para identificar si un expediente creado ahora o todavía sin guardar.
    ''' <summary>
    ''' Set only by the id constructor from the server check; it keeps its False default when
    ''' opening a new expediente or when that check throws.
    ''' </summary>
    Friend m_bEsperandoImportacion As Boolean = False


    ''' <summary>
    ''' Sentinel id for an expediente not yet saved; MenuEstructuraDocumental and
    ''' MenuEditarDirecciones compare against this exact value.
    ''' </summary>
    Private Const ID_EXPEDIENTE_NUEVO As Integer = -1
    Private Const CONST_BORRADO_EXPEDIENTE_OK As Integer = 1
    Private Const KEY_TEXT_EXPEDIENTE_ESPERANDO_IMPORTACION As String = "TextExpedienteEsperandoImportacion"

    ''' <summary>
    ''' Raised after a successful new document or new commission action, carrying the professional
    ''' work id and last client trace version id read from the helper.
    ''' </summary>
    Public Event LaunchMDIAccion(ByVal iIdTrabajoProfesional As Integer, ByVal iIdVersion As Integer)
    ''' <summary>
    ''' Declared WithEvents so that m_frmMeCode_FormShow receives the helper's FormShow event; it is
    ''' assigned in both constructors before DoInit.
    ''' </summary>
    Private WithEvents m_frmMeCode As FormExpedienteCode

    Public Event ActualizarExpedientesEnHome()

    Dim m_bNuevoModeloTrabajos As Boolean

    ''' <summary>
    ''' Exposes the flag that DoInit reads through bEntradaEnVigorNuevoCalculoComplejidad; it stays
    ''' False if DoInit fails before reaching that step.
    ''' </summary>
    Public ReadOnly Property bNuevoModeloTrabajos As Boolean
        Get
            Return m_bNuevoModeloTrabajos
        End Get
    End Property

    ''' <summary>
    ''' Opens a blank expediente, so no server import check is made here and m_bEsperandoImportacion
    ''' stays False.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try
            ' Es un nuevo expediente con lo cual su identificador es -1
            Me.IdExpediente = ID_EXPEDIENTE_NUEVO
            ' Indico que el identificador es negativo es un expediente recién creado.
            m_bIdExpedienteNegativo = True

            ' The helper is created before DoInit, so that any handler DoInit triggers already
            ' finds m_frmMeCode assigned.
            Me.m_frmMeCode = New FormExpedienteCode(Me)

            'Se habilita en los expedientes de estudio la edición del código
            Me.WinTextBoxCodigo.Enabled = True
            ' The eight character limit is set only in this constructor; expedientes opened by id
            ' keep whatever limit the base form gives.
            Me.WinTextBoxCodigo.MaxLength = 8


            Me.DoInit()
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Opens an expediente by id, for example 120 for a saved one or -3 for one created in this
    ''' session but not yet saved.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer)
        MyBase.New(iIdExpediente)

        Try
            ' Si el identificador es negativo es un expediente recién creado.
            If iIdExpediente < 0 Then m_bIdExpedienteNegativo = True

            Dim objExpediente As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()

            '   Si el expediente está en espera de importación
            '   No se puede editar, ni intervenir en él.
            '   Se considera como un Expediente PADRE al que solo se le pueden crear nuevos trabajos profesionales
            '   IMPORTAR EXPEDIENTE
            Try
                ' The result must be stored before DoInit, because HabilitaMenu reads this field
                ' during initialization.
                m_bEsperandoImportacion = objExpediente.ExpedienteEsperandoImportacion(iIdExpediente)
                If m_bEsperandoImportacion = True Then
                    ' Only informs the user; opening continues whether the expediente is waiting
                    ' for import or not.
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(KEY_TEXT_EXPEDIENTE_ESPERANDO_IMPORTACION))
                End If
            Catch ue As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try

            Me.m_frmMeCode = New FormExpedienteCode(Me)
            Me.DoInit()
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Shared initialization for both constructors; an exception at any step stops the remaining
    ''' steps, but it is reported here and never reaches the constructor.
    ''' </summary>
    Private Sub DoInit()
        Try
            ' Both permission flags are set to True with no check, whatever the user or the
            ' expediente.
            Me.m_bPermisoGestionYRegistroDeDocumentos = True
            Me.m_bPermisosGestorDocumental = True

            ' Puts the study code box in edit mode, which pairs with m_winTextBoxCodigo_Leave
            ' copying the expediente code into it.
            Me.WinTextBoxCodigoEstudio.ChangeDisplayMode(Gui.DisplayModes.Edit)

            HabilitaMenu()

            m_bNuevoModeloTrabajos = EvlaRex.RegistroDocumental.Utilidades.bEntradaEnVigorNuevoCalculoComplejidad()

        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the form's context menu as three groups added in this order: the documentary
    ''' structure link, the expediente actions, and navigation with refresh.
    ''' </summary>
    Protected Overrides Sub InitWXPContextMenu()
        Try
            Me.m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup
            Dim tmpcontextMenu As Gui.Forms.WinXPContextMenu

            ' Menu para Estructura Documental
            tmpcontextMenu = New Gui.Forms.WinXPContextMenu
            tmpcontextMenu.ResourceKeyForText = "TextVacio"
            ' Bound to this class's MenuEstructuraDocumental override, which ignores the click
            ' while the expediente id is still -1.
            WinMenuEstructuraDocumental = tmpcontextMenu.AddMenuItem("TextIraEstructuraDocumental", AddressOf Me.MenuEstructuraDocumental)
            WinMenuEstructuraDocumental.ResourceKeyForPicture = "imgPequeEstructuraParaMenu"

            WinMenuEstructuraDocumental.PictureVisible = True
            Me.m_WXPcontextMenu.AddContextMenu(tmpcontextMenu)

            ' Menu para el Expediente
            tmpcontextMenu = New Gui.Forms.WinXPContextMenu
            tmpcontextMenu.ResourceKeyForText = "TextExpediente"
            ' Edit data and delete are bound to the base class implementations through MyBase, so
            ' overrides in this or any derived class are not used for these two items.
            WinMenuEditarDatos = tmpcontextMenu.AddMenuItem("TextEditarDatos", AddressOf MyBase.MenuEditarDatos)
            WinMenuEditarDatos.ResourceKeyForPicture = "icomenueditar"
            ' Bound with Me to the Overridable MenuEditarDirecciones, so a derived form that
            ' overrides it changes what this item runs.
            WinMenuEditarDirecciones = tmpcontextMenu.AddMenuItem("TextEmplazamiento", AddressOf Me.MenuEditarDirecciones)
            WinMenuEditarDirecciones.ResourceKeyForPicture = "imgMenuEmplazamiento"

            WinMenuExpedienteEliminar = tmpcontextMenu.AddMenuItem("TextExpedienteEliminar", AddressOf MyBase.MenuExpedienteEliminar)
            Me.m_WXPcontextMenu.AddContextMenu(tmpcontextMenu)

            WinMenuExpedienteEliminar.ResourceKeyForPicture = "iconobotoneliminar"

            WinMenuEditarDatos.PictureVisible = True
            WinMenuEditarDirecciones.PictureVisible = True
            WinMenuExpedienteEliminar.PictureVisible = True

            'Creo elementos del menú para navegar por los expedientes
            tmpcontextMenu = New Gui.Forms.WinXPContextMenu
            tmpcontextMenu.ResourceKeyForText = "TextVacio"
            ' Next and previous also go straight to the base class navigation methods through
            ' MyBase.
            Me.WinMenuExpedienteSiguiente = tmpcontextMenu.AddMenuItem("TextExpedienteSiguiente", AddressOf MyBase.MenuNextExpediente)
            WinMenuExpedienteSiguiente.ResourceKeyForPicture = "imgFlechaIzquierdaPeque"
            WinMenuExpedienteSiguiente.PictureVisible = True
            Me.WinMenuExpedienteAnterior = tmpcontextMenu.AddMenuItem("TextExpedienteAnterior", AddressOf MyBase.MenuPreviousExpediente)
            WinMenuExpedienteAnterior.ResourceKeyForPicture = "imgFlechaDerechaPeque"
            WinMenuExpedienteAnterior.PictureVisible = True
            ' Refresh is bound through Me, so it uses the most derived Refrescar.
            WinMenuRefrescar = tmpcontextMenu.AddMenuItem("TextRefrescar", AddressOf Me.Refrescar)
            WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
            WinMenuRefrescar.PictureVisible = True
            Me.m_WXPcontextMenu.AddContextMenu(tmpcontextMenu)

        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Runs from DoInit after the import flag has been set by the id constructor.
    ''' </summary>
    Private Sub HabilitaMenu()
        Try

            If m_bEsperandoImportacion Then

            End If
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub



    ''' <summary>
    ''' Incidents and orders are delegated to the helper without a return value, so this form takes
    ''' no follow-up action.
    ''' </summary>
    Protected Overrides Sub MenuVerEditarIncidencias(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmMeCode.MenuVerEditarIncidencias()
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overrides Sub MenuVerEditarOrdenes(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmMeCode.MenuVerEditarOrdenes()
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The helper returns 1 when the document action completes; any other value raises no event.
    ''' </summary>
    Protected Overrides Sub MenuNuevoDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'se asigna la actividad
            Dim iResultUnActionMenuNuevoDocumento As Integer = Me.m_frmMeCode.MenuNuevoDocumento()
            If iResultUnActionMenuNuevoDocumento = 1 Then 'Menu Ejecutado con exito.
                ' The ids are read from the helper's fields after the call, so they hold the
                ' values left by that same MenuNuevoDocumento call.
                RaiseEvent LaunchMDIAccion(Me.m_frmMeCode.m_iIdTrabajoProfesional, Me.m_frmMeCode.m_iIdUltimaVersionTrazaCliente)
            End If
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as MenuNuevoDocumento: only a result of 1 raises LaunchMDIAccion with the helper's
    ''' work and version ids.
    ''' </summary>
    Protected Overrides Sub MenuNuevaComunicacionEncargo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim iResultUnActionMenuNuevoComunicacionEncomenda As Integer = Me.m_frmMeCode.MenuNuevoComunicacionEncomenda()

            If iResultUnActionMenuNuevoComunicacionEncomenda = 1 Then 'Menu Ejecutado con exito.
                'se asigna la actividad
                RaiseEvent LaunchMDIAccion(Me.m_frmMeCode.m_iIdTrabajoProfesional, Me.m_frmMeCode.m_iIdUltimaVersionTrazaCliente)
            End If

        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The test is on -1 exactly, so other ids, negative ones included, go on to the helper; for -1
    ''' the click does nothing and shows no message.
    ''' </summary>
    Protected Overrides Sub MenuEstructuraDocumental(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.IdExpediente <> ID_EXPEDIENTE_NUEVO Then Me.m_frmMeCode.MostrarEstructuraDocumental()
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Opens the document with the given id through the helper, which receives only that id.
    ''' </summary>
    Protected Overrides Sub MostrarDocumento(ByVal iIdDocumento As Integer)
        Try
            Me.m_frmMeCode.MostrarDocumentoDeExpediente(iIdDocumento)
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The clicked row list is not passed on; the helper is called with no arguments.
    ''' </summary>
    Protected Overrides Sub WinListViewDocumentos_ItemDblClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList)
        Try
            Me.m_frmMeCode.WinListViewDocumentos_ItemDblClick()
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    '   Llamada de GPC desde METodos_IO
    '   Código para control de la instanciación y activación
    '   de Documentos Nuevos desde el home para la URS
    Public Overrides Sub MostrarDocumentoNuevo()
        ' Uses the same helper call as the new document menu, but discards its result and raises
        ' no LaunchMDIAccion, so the caller gets no ids back.
        Try
            Me.m_frmMeCode.MenuNuevoDocumento()
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards each form the helper wants shown, with its has-children flag, to OnFormShow, so the
    ''' helper needs no direct access to form display.
    ''' </summary>
    Private Sub m_frmMeCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmMeCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Copies on every exit from the code box, so the study code always takes the last edited
    ''' expediente code, for example "EX000123" typed in the code box becomes the study code when
    ''' focus moves away.
    ''' </summary>
    Private Sub m_winTextBoxCodigo_Leave(ByVal sender As Object, ByVal fe As System.EventArgs) Handles WinTextBoxCodigo.Leave
        Try
            'Código del expediente igual al código de estudio.
            WinTextBoxCodigoEstudio.Text = WinTextBoxCodigo.Text
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cloning is done entirely by the helper; this form neither reloads nor raises events
    ''' afterwards.
    ''' </summary>
    Protected Overrides Sub MenuClonarExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmMeCode.MenuClonarExpediente()
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the grid's click arguments through unchanged, so the helper reads the clicked row and
    ''' column from them.
    ''' </summary>
    Protected Overrides Sub dataGridColegiados_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try
            Me.m_frmMeCode.WinDataGridColegiadosDocumento_CellClick(e)
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Declared Overridable, not Overrides, so derived forms can replace it and the context menu
    ''' item still reaches their version.
    ''' </summary>
    Protected Overridable Sub MenuEditarDirecciones(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' For id -1 the user gets the TextCondicionEditar message instead of the editor,
            ' unlike MenuEstructuraDocumental, which stays silent.
            If Me.IdExpediente <> ID_EXPEDIENTE_NUEVO Then
                '   Edita mi expediente seleccionado
                Me.m_frmMeCode.MenuEditarDirecciones()
                '   Se rellena solo el Dataset ( la actualización de G1, será en la modificación )
                Me.CargarDataSetDirecciones()
                '   Se incluyen los valores de las columnas del Dataset en los controles de la ventana.
                Me.CargarDataSetDireccionesEnControles()
                ' The domicile label is made visible only after a successful edit and reload; if
                ' any earlier step throws, the catch blocks below skip this line.
                Me.WinLabelDomicilios.Visible = True
            Else
                '   Opciones de menú deshabilitada. ( Para NO Error Negocio en alerta. ) 
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ue As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ue.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
End Namespace
