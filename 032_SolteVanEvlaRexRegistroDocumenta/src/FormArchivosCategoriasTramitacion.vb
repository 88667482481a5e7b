' A Windows Forms shell for attaching and saving files of one category for a given record and
' document. It keeps only the ids, the title and the context menus, and passes every load,
' activation, button, list and menu event to a FormArchivosCategoriasTramitacionCode instance made
' in the constructor, which receives this form as its last argument. That object can raise
' FormShow back to this form, which hands the shown form to the base OnFormShow. Every handler
' uses the same two catches: a LogSavedException shows its own message, and any other exception is
' first written to the remote log and then reported with the generic default error. Order matters
' in construction: controls exist before captions, ids and the code object, and menus come last.
Option Strict On
Option Explicit On

#Region " Imports "

Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Avisos
Imports Generic.Resources

#End Region

Public Class FormArchivosCategoriasTramitacion
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' The ids are Friend rather than Private, so other types in the same assembly can read them.
    ''' They are set once in the constructor, and nothing in this form changes them afterwards.
    ''' </summary>
    Friend m_iIdExpediente As Integer
    Friend m_iIdDocumento As Integer
    Friend m_iIdDelegacionTramite As Integer
    ''' <summary>
    ''' Stored as a plain Integer through CInt of the TiposFormatos value. Unlike the other ids, it
    ''' is not passed to the code object in the constructor.
    ''' </summary>
    Friend m_iIdTipoFormato As Integer
    Friend m_iIdTipoDocumentoTitulo As Integer

    ''' <summary>
    ''' Kept only so ChangeLanguage can rebuild the window title. The constructor builds the title
    ''' from its own parameter instead.
    ''' </summary>
    Private m_sCodExpediente As String

    Friend WithEvents GroupBoxVisado As Gui.Forms.WinGroupBox
    Friend WithEvents ListViewVisado As Gui.Forms.WinListView
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' The file category this form handles. ChangeLanguage checks it, and the value
    ''' RenunciasFunciones replaces the caption of GroupBoxTramite.
    ''' </summary>
    Friend m_iIdTipoTramitacion As ComponentesDeServidor.Constantes.TiposCategoriasArchivos


#Region "Constructor y Load"

    ''' <summary>
    ''' InitializeComponent must run first, because SetResourceKeys, the title and the menus all
    ''' touch designer controls. iIdObjetoAvisable is not stored on the form; it is only handed to
    ''' the code object.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                   ByVal sCodExpediente As String, ByVal iIdObjetoAvisable As Integer, _
                   ByVal iTipoTramitacion As SolteVan.ComponentesDeServidor.Constantes.TiposCategoriasArchivos, _
                   ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer, _
                   ByVal iIdTipoTratamientoFormato As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' The fields are filled before the code object is created, and that object is built from
        ' these same values.
        m_iIdTipoTramitacion = iTipoTramitacion
        m_iIdExpediente = iIdExpediente
        m_iIdDocumento = iIdDocumento
        m_iIdTipoDocumentoTitulo = iIdTipoDocumentoTitulo
        m_iIdDelegacionTramite = iIdDelegacionTramite
        m_iIdTipoFormato = CInt(iIdTipoTratamientoFormato)
        m_sCodExpediente = sCodExpediente

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        SetResourceKeys()

        ' FormId and the title share one format: the text for TextDocumentacion, a space, the text
        ' for TextRenuncias, a space, then code and document id joined by a comma. With resolved
        ' texts D and R, code "X1" and document 7, the result is "D R X1,7". Only Text is rebuilt
        ' on a language change; FormId keeps the first language.
        FormId = ResourcesPool.GetString("TextDocumentacion") & " " & _
                 ResourcesPool.GetString("TextRenuncias") & " " & _
                 sCodExpediente & "," & iIdDocumento
        Me.Text = ResourcesPool.GetString("TextDocumentacion") & " " & _
                  ResourcesPool.GetString("TextRenuncias") & " " & _
                  sCodExpediente & "," & iIdDocumento

        ' Created after the fields and captions are set, and declared WithEvents so its FormShow
        ' event reaches m_frmFormCode_FormShow. Every handler below calls into this object, so it
        ' must not be Nothing once the form is shown.
        Me.m_frmFormCode = New FormArchivosCategoriasTramitacionCode(m_iIdExpediente, m_iIdDocumento, _
                           sCodExpediente, iIdObjetoAvisable, m_iIdTipoTramitacion, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite, Me)
        ' Built after the code object exists, because each menu item's handler forwards straight
        ' to m_frmFormCode.
        Me.InitWXPContextMenu()

    End Sub

    ''' <summary>
    ''' WithEvents is what lets the Handles m_frmFormCode.FormShow clause bind. The handler is
    ''' attached when the constructor assigns the field.
    ''' </summary>
    Friend WithEvents m_frmFormCode As FormArchivosCategoriasTramitacionCode

#End Region

#Region " Manejo de recursos multilenguaje "

    ''' <summary>
    ''' Da valor a todas las propiedades del tipo ResourceKeysXXXX.
    ''' </summary>
    ''' <remarks>
    ''' Este método será invocado desde Sub New() y desde ChangeLanguage()
    ''' </remarks>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        ' Most controls get a resource key and not a text. The three lines for Archivo, Tipo and
        ' Fecha_Alta instead receive text resolved right now. Those three show the language
        ' current at the call, and they refresh only because ChangeLanguage calls this method
        ' again.
        Try
            '                   PROPIEDAD DEL OBJETO                                 VALOR
            '                             |                                            |
            Me.labelEntidadTramitacion.ResourceKeyForText = "TextColegiado"
            Me.btnSubirArchivos.ResourceKeyForText = "TextAnexarArchivos"
            Me.GroupBoxSubidaArchivos.ResourceKeyForText = "TextSubirArchivos"
            Me.GroupBoxTramite.ResourceKeyForText = "TextTramiteCFO"


            Archivo.Text = ResourcesPool.GetString("TextMenuArchivo")
            Tipo.Text = ResourcesPool.GetString("TextColumnId_Tipo")
            Fecha_Alta.Text = ResourcesPool.GetString("CAMPO.ARQ_Colegiados.Fecha_Primera_Alta")

            ' Declaro labels para cada tipo de trámite
            Me.labelTipoRenunciaFuncion.ResourceKeyForText = "TextTipoRenunciaFuncion"
            Me.labelArchivos.ResourceKeyForText = "TextArchivos"
            Me.CheckBoxEstrDoc.ResourceKeyForText = "TextDeEstructuraDocumental"
            Me.buttonGuardar.ResourceKeyForText = "TextGuardar"
            Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
            Me.checkboxAviso.ResourceKeyForText = "TextNotificarRenuncia"
            Me.WinLabelObservaciones.ResourceKeyForText = "TextDescripcionTrabajo"

            Me.WinLabelDatosDeColegiadoPorWeb.ResourceKeyForText = "TextDatosIntroducidosPorCol"
            Me.LabelTipoDocumentacion.ResourceKeyForText = "TextTipoDocumentacionRenunciasEntregada"

        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException is not sent to the remote log again here; only its message is
            ' shown. Any other exception is logged remotely first, then the generic error is shown
            ' without detail.
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The base method runs first, then the keys are reapplied. After that come the texts that are
    ''' built from several parts or set directly, so they are written last and are not left with a
    ''' single-key caption.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.SetResourceKeys()

            ' Rebuilt from the stored code and document id with the same format as the
            ' constructor. FormId is not updated here.
            Me.Text = ResourcesPool.GetString("TextDocumentacion") & " " & _
                      ResourcesPool.GetString("TextRenuncias") & " " & _
                      Me.m_sCodExpediente & "," & m_iIdDocumento

            ' Assigned after SetResourceKeys has set the button's key, so this two-part caption is
            ' the last value written to its Text.
            Me.buttonGuardar.Text = ResourcesPool.GetString("Textguardar") & " " & _
                                    ResourcesPool.GetString("TextTipoRenunciaFuncion")

            ' Only for the RenunciasFunciones category, the group box gets a fixed literal caption
            ' rather than a resource text, so it does not change with the language. Other
            ' categories keep the TextTramiteCFO key set in SetResourceKeys.
            If Me.m_iIdTipoTramitacion = ComponentesDeServidor.Constantes.TiposCategoriasArchivos.RenunciasFunciones Then Me.GroupBoxTramite.text = "Tipo de Cese"


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Manejo del Menu contextual"

    ''' <summary>
    ''' The group that holds all the context menus. It is Nothing until InitWXPContextMenu runs in
    ''' the constructor.
    ''' </summary>
    Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup

    ''' <summary>
    ''' Exposes the menu group through IContextMenuProvider as a WinPanel, so the host can show this
    ''' form's menus.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds six menus in turn and adds each one to the group in the order shown: navigation,
    ''' items in progress, administrative review, documentation, notices and refresh. One local
    ''' variable is reused, but it gets a new WinXPContextMenu after each AddContextMenu, so no two
    ''' sections share an instance.
    ''' </summary>
    Private Sub InitWXPContextMenu()

        m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup

        '_____________________________________________________
        '   Menu contextual estandar de navegación
        Dim oWXPCtxtMenuGestEcon As Gui.Forms.WinXPContextMenu = New Gui.Forms.WinXPContextMenu
        ' Both navigation sections use the TextVacio key as their header, while the other sections
        ' have titled headers.
        oWXPCtxtMenuGestEcon.ResourceKeyForText = "TextVacio"

        ' AddMenuItem returns the created item, which is kept in a form field. Later code can then
        ' change it, as checkboxAviso_CheckedChanged does with WinMenuAvisos.
        Me.WinMenuIrAExpediente = oWXPCtxtMenuGestEcon.AddMenuItem("TextIrAExpediente", AddressOf MenuIrAExpediente)
        Me.WinMenuIrADocumento = oWXPCtxtMenuGestEcon.AddMenuItem("TextIrADocumento", AddressOf MenuIrADocumento)
        Me.WinMenuIrADocumento.ResourceKeyForPicture = "imgPequeDocumento"
        Me.WinMenuIrADocumento.PictureVisible = True
        Me.WinMenuIrAExpediente.ResourceKeyForPicture = "imgPequeExpediente"
        Me.WinMenuIrAExpediente.PictureVisible = True
        ' The incidents item gets no picture key, unlike the two navigation items above it.
        Me.WinMenuIrAIncidencias = oWXPCtxtMenuGestEcon.AddMenuItem("TextSituacionesIncidencias", AddressOf MenuMuestraIncidencias)

        Me.m_WXPcontextMenu.AddContextMenu(oWXPCtxtMenuGestEcon)
        '_________________________________________________
        '   Menu contextual elementos en trámite.
        oWXPCtxtMenuGestEcon = New Gui.Forms.WinXPContextMenu
        oWXPCtxtMenuGestEcon.ResourceKeyForText = "TextMenuTramitacion"
        ' Edit and delete act on items in progress. Both forward to the code object, which decides
        ' which file they apply to.
        Me.WinMenuEditar = oWXPCtxtMenuGestEcon.AddMenuItem("Texteditar", AddressOf MenuEditar)
        Me.WinMenuEliminarArchivoTramite = oWXPCtxtMenuGestEcon.AddMenuItem("TextEliminarArchivo", AddressOf MenuEliminarArchivo)

        Me.m_WXPcontextMenu.AddContextMenu(oWXPCtxtMenuGestEcon)
        '_________________________________________________
        '   Menu contextual revisión administrativa.
        oWXPCtxtMenuGestEcon = New Gui.Forms.WinXPContextMenu
        oWXPCtxtMenuGestEcon.ResourceKeyForText = "TextMenuRevisionAdm"
        Me.WinMenuRevisionAdm = oWXPCtxtMenuGestEcon.AddMenuItem("TextRevisionAdm", AddressOf MenuConfirmarRevAdm)
        Me.WinMenuRevisionAdm.ResourceKeyForPicture = "Imgcorrectomenu"
        ' A picture key is assigned, but the picture starts hidden, so the item shows no image
        ' until some code sets PictureVisible.
        Me.WinMenuRevisionAdm.PictureVisible = False

        Me.m_WXPcontextMenu.AddContextMenu(oWXPCtxtMenuGestEcon)

        '_________________________________________________
        '   Menu Documentacion
        oWXPCtxtMenuGestEcon = New Gui.Forms.WinXPContextMenu
        ' This is the only menu given a Name, so it is the one that can be looked up by name.
        oWXPCtxtMenuGestEcon.Name = "WXPCtxtMenuDocumentacion"
        oWXPCtxtMenuGestEcon.ResourceKeyForText = "TextDocumentacion"
        Me.WinMenuDocumentacion = oWXPCtxtMenuGestEcon.AddMenuItem("TextDocumentacion", AddressOf MenuDocumentacion)
        Me.WinMenuDocumentacion.ResourceKeyForPicture = "imgIconoFichero"

        Me.m_WXPcontextMenu.AddContextMenu(oWXPCtxtMenuGestEcon)

        '_________________________________________________
        '   Menu Avisos
        oWXPCtxtMenuGestEcon = New Gui.Forms.WinXPContextMenu
        oWXPCtxtMenuGestEcon.ResourceKeyForText = "TextAvisos"
        ' This item's Enabled state follows checkboxAviso once that box raises CheckedChanged.
        ' This method does not set an initial value for it.
        Me.WinMenuAvisos = oWXPCtxtMenuGestEcon.AddMenuItem("TextAvisos", AddressOf MenuAvisosColegiado)

        Me.m_WXPcontextMenu.AddContextMenu(oWXPCtxtMenuGestEcon)


        '---------------------------------------------------------------------
        '   Menu de Refrescar contextual estandar de navegación
        oWXPCtxtMenuGestEcon = New Gui.Forms.WinXPContextMenu
        oWXPCtxtMenuGestEcon.ResourceKeyForText = "TextVacio"
        '---------------------------------------------------------------------
        '       Menu refrescar los datos mostrados
        Me.WinMenuRefrescar = oWXPCtxtMenuGestEcon.AddMenuItem("TextRefrescar", AddressOf MenuRefrescar)
        Me.WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
        Me.WinMenuRefrescar.PictureVisible = True

        Me.m_WXPcontextMenu.AddContextMenu(oWXPCtxtMenuGestEcon)

    End Sub

#End Region

#Region "Eventos de ventana"

    ''' <summary>
    ''' Runs on every activation, not only the first one, so the code object's activation logic can
    ''' run many times over the form's life.
    ''' </summary>
    Private Sub FormArchivosCategoriasTramitacion_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            Me.m_frmFormCode.FormArchivosCategoriasTramitacion_Activated()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once, when the form is first loaded. By then the constructor has already built the code
    ''' object and the menus.
    ''' </summary>
    Private Sub FormCFOTramitacion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_frmFormCode.FormArchivosCategoriasTramitacion_Load()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Eventos Controles"

    ' Boton subir archivos 
    Private Sub btnSubrArchivos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubirArchivos.Click
        Try
            ' The upload button forwards with no arguments; the code object reads whatever
            ' selection or state it needs itself.
            Me.m_frmFormCode.btnSubrArchivo_Click()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ListViewArchivos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewArchivos.DoubleClick
        Try
            ' A double click on the file list forwards with no arguments, leaving the code object
            ' to work out the clicked row.
            Me.m_frmFormCode.ListView_DoubleClick()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Eventos Menus"
    Protected Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Manual refresh from the context menu, the same reload that Cancel performs.
            Me.m_frmFormCode.Refrescar()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuIrAExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmFormCode.MenuIrAExpediente()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuIrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmFormCode.MenuIrADocumento()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEliminarArchivo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmFormCode.MenuEliminarArchivo()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEditar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmFormCode.MenuEditar()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuConfirmarRevAdm(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The administrative review item forwards to ConfirmarRevAdm, a name that differs from
            ' the menu handler's own name.
            Me.m_frmFormCode.ConfirmarRevAdm()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuAvisosColegiado(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmFormCode.MenuAvisos()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The code object raises this with a form to show and a flag named bTieneHijos. Both are
    ''' passed unchanged to the base OnFormShow.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmFormCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuMuestraIncidencias(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The incidents menu item calls MuestraIncidenciasNuevo on the code object.
            Me.m_frmFormCode.MuestraIncidenciasNuevo()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            ' Saving is done entirely by the code object; this form only catches and reports any
            ' failure.
            Me.m_frmFormCode.buttonGuardar()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ComboBoxEntidadTramite_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxEntidadTramite.SelectedIndexChanged
        Try
            ' Changing the selected entity forwards with no arguments, so the code object reads
            ' the combo's new value itself.
            Me.m_frmFormCode.ComboBoxEntidadTramite_SelectedIndexChanged()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub checkboxAviso_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles checkboxAviso.CheckedChanged
        Try
            ' The guard covers CheckedChanged firing before InitWXPContextMenu has created
            ' WinMenuAvisos, for example while the constructor is still running. The notices item
            ' is enabled only while the box is checked.
            If Me.WinMenuAvisos IsNot Nothing Then
                Me.WinMenuAvisos.Enabled = Me.checkboxAviso.Checked
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub CheckedListBoxTiposRenuncia_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckedListBoxTiposRenuncia.SelectedIndexChanged
        Try
            ' This is the only forwarded handler that passes sender and e on to the code object.
            Me.m_frmFormCode.CheckedListBoxTiposRenuncia_SelectedIndexChanged(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' Cancel throws away unsaved changes by reloading through Refrescar, then disables
            ' itself. No code in this form turns it back on. If Refrescar throws, the button stays
            ' enabled, because the disable line is skipped.
            Me.m_frmFormCode.Refrescar()
            Me.buttonCancelar.Enabled = False
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuDocumentacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The documentation menu has a single item, and it forwards to the code object's
            ' MenuDocumentacion.
            Me.m_frmFormCode.MenuDocumentacion()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


End Class
