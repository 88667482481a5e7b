' A Windows Forms screen for the CFO documentation of one expediente document, with its
' tramitación, diligencia and visado/sellado file lists, a price, and related actions. The form
' keeps almost no logic of its own. The constructor stores the identifiers, localizes the
' controls, creates a FormCFOTramitacionCode helper with those values and a reference to the form,
' and then builds the context menu. Every control event and menu item forwards to one helper
' method inside the same try/catch pattern, so errors are shown in a message box rather than
' leaving the event. The helper raises FormShow, which the form relays to OnFormShow, and language
' changes pass through ChangeLanguage to both the form and the helper.
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Estructura
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.ConstantesArquitectos

Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client

Imports Generic.Resources

''' <summary>
''' Implements IResourceKeys through the private SetResourceKeys and IContextMenuProvider through
''' the read-only WinContextMenu property.
''' </summary>
Public Class FormCFOTramitacion
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

#Region " Variables privadas "
    ''' <summary>
    ''' Group that holds every popup built by InitWXPContextMenu; it is Nothing until the
    ''' constructor reaches that call, and WinContextMenu hands out this same instance.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup
#End Region

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''' MENU ''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public WithEvents WinMenuSolicitarDiligencia As Gui.Forms.WinXPContextMenuItem
    ''' <summary>
    ''' These item fields are assigned only in InitWXPContextMenu from the value AddMenuItem
    ''' returns. Items added under a condition (VerCompendio, VerObservaciones, Pegatina,
    ''' DenegarDiligencia, CopiarArchivosCfodeEstructura) stay Nothing when the condition fails, so
    ''' any code that touches them must test for Nothing. Their handlers are attached through
    ''' AddressOf, not through Handles clauses.
    ''' </summary>
    Public WithEvents WinMenuRevisionTortafen As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuQuitarRevisionTortafen As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuRefrescar As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuPegatina As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuIrAExpediente As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuIrADocumento As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuIrAIncidencias As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuEliminarArchivoTramite As Gui.Forms.WinXPContextMenuItem
    ''' <summary>
    ''' This item is not declared WithEvents, unlike its neighbours; its click still reaches
    ''' MenuAvisosColegiado because that handler is passed to AddMenuItem.
    ''' </summary>
    Protected Friend WinMenuAvisos As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuPonerEnTramite As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuVerCompendio As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuSubirArchivoVisado As Gui.Forms.WinXPContextMenuItem
    ''' <summary>
    ''' Holds the whole visado/sellado popup rather than a single item, so the popup stays reachable
    ''' after it has been added to the group.
    ''' </summary>
    Public WithEvents WinMenuVisado As Gui.Forms.WinXPContextMenu
    Public WithEvents WinMenuEliminarArchivoVisado As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuVerObservaciones As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuDenegarDiligencia As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuEliminarSolicitud As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuDocumentacion As Gui.Forms.WinXPContextMenuItem
    Public WithEvents WinMenuCopiarArchivosCfodeEstructura As Gui.Forms.WinXPContextMenuItem

#Region " Variables internas "

    ''' <summary>
    ''' Helper that carries the screen's behaviour. It is created once in the constructor with this
    ''' form as its last argument. It is declared WithEvents so its FormShow event reaches
    ''' m_oMeFormCFOTramitacionCode_FormShow.
    ''' </summary>
    Friend WithEvents m_oMeFormCFOTramitacionCode As FormCFOTramitacionCode

    ''' <summary>
    ''' Identifiers copied from the constructor arguments. They are Friend, so other code in the
    ''' assembly can read them, and ChangeLanguage uses the expediente code and the document id to
    ''' rebuild the caption.
    ''' </summary>
    Friend m_iIdExpediente As Integer
    Friend m_iIdDocumento As Integer
    Friend m_sCodExpediente As String
    Friend m_iIdTipoDocumentoTitulo As Integer

#End Region

    ''' <summary>
    ''' Kind of tramitación the form is opened for; the constructor only passes it on to the helper.
    ''' With no explicit values, Tramite is 0 and Diligencia is 1.
    ''' </summary>
    Enum TiposTramitacionCFO
        Tramite
        Diligencia
    End Enum

    ''' <summary>
    ''' Builds the form for one document of one expediente, and the order of steps matters. The
    ''' format must be stored before InitWXPContextMenu reads it. The helper must exist before Load
    ''' fires, because FormCFOTramitacion_Load calls it. iIdObjetoAvisable, iTipoTramitacion and
    ''' iIdDelegacionTramite are not kept on the form; only the helper receives them.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodExpediente As String, _
    ByVal iIdObjetoAvisable As Integer, ByVal iTipoTramitacion As TiposTramitacionCFO, _
    ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer, _
    ByVal iTipoFormato As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos)

#Region "Declaraciones de variables"

        ' Base construction and InitializeComponent run first so that the controls SetResourceKeys
        ' touches already exist.
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Inicializamos variables
        Me.m_iIdExpediente = iIdExpediente
        Me.m_iIdDocumento = iIdDocumento
        Me.m_iIdTipoDocumentoTitulo = iIdTipoDocumentoTitulo
        Me.m_sCodExpediente = sCodExpediente
        ' m_IdTipoFormato is declared further down the class. Setting it here, before
        ' InitWXPContextMenu, decides whether the Ver compendio item is created, which happens
        ' only for PDF.
        Me.m_IdTipoFormato = iTipoFormato
#End Region

        ' Resource keys are applied before the caption is built. Any exception in that step is
        ' caught inside SetResourceKeys, so construction carries on.
        SetResourceKeys()

        ' FormId and Text share one format: the resource text, a space, the expediente code, a
        ' comma and the document id. For code E-12 and document 305 the part after the resource
        ' text is " E-12,305".
        Me.FormId = Generic.Resources.ResourcesPool.GetString("TextDocumentacionCFO") & " " & sCodExpediente & "," & CType(iIdDocumento, String)
        Me.Text = Generic.Resources.ResourcesPool.GetString("TextDocumentacionCFO") & " " & sCodExpediente & "," & CType(iIdDocumento, String)

        ' The helper receives the stored ids, the format, the three values the form does not keep,
        ' and Me. No menu handler can call it before this line, because the menu is built only
        ' afterwards.
        Me.m_oMeFormCFOTramitacionCode = _
            New SolteVan.EvlaRex.RegistroDocumental.FormCFOTramitacionCode(Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_sCodExpediente, _
            iIdObjetoAvisable, iTipoTramitacion, iIdTipoDocumentoTitulo, iIdDelegacionTramite, Me.m_IdTipoFormato, Me)

        ' Built last so the format and document-type fields are already set. Permissions are read
        ' here once, so permission-dependent items reflect the user's rights at the moment the
        ' form is created.
        InitWXPContextMenu()

    End Sub

#Region "Funciones Publicas"

    ''' <summary>
    ''' Labels, group boxes and buttons receive resource keys. The column headers (Archivo, Tipo,
    ''' ColumnHeader1, ColumnHeader2, Fecha_Alta) instead receive text already looked up with
    ''' GetString, and that fixed text does not follow a language switch by itself. This is why
    ''' ChangeLanguage calls this method again. Errors are shown in a message box and not rethrown.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        Try
            Me.labelEntidadDiligencia.ResourceKeyForText = "TextEntidadDiligencia"
            Me.labelEntidadTramitacion.ResourceKeyForText = "TextEntidadTramitacion"
            Me.LabelEstadoDiligencia.ResourceKeyForText = "TextEstado"
            Me.btnSubirArchivos.ResourceKeyForText = "TextSubirArchivos"
            Me.GroupBoxSubidaArchivos.ResourceKeyForText = "TextArchivosCFO"
            Me.GroupBoxDiligencia.ResourceKeyForText = "TextDiligenciaCFO"
            Me.GroupBoxTramite.ResourceKeyForText = "TextTramiteCFO"
            Archivo.Text = Generic.Resources.ResourcesPool.GetString("TextMenuArchivo")
            Tipo.Text = Generic.Resources.ResourcesPool.GetString("TextColumnId_Tipo")

            ' ColumnHeader1 and ColumnHeader2 reuse the same two keys as Tipo and Archivo, in
            ' reverse order.
            ColumnHeader1.Text = Generic.Resources.ResourcesPool.GetString("TextColumnId_Tipo")
            ColumnHeader2.Text = Generic.Resources.ResourcesPool.GetString("TextMenuArchivo")
            ' The date column borrows the caption key of a field of the colegiados table.
            Fecha_Alta.Text = Generic.Resources.ResourcesPool.GetString("CAMPO.ARQ_Colegiados.Fecha_Primera_Alta")
            ' The confirmation picture is set through an image resource key, the same way the
            ' texts around it are set.
            Me.pictureConfirmacion.ResourceKeyForImage = "ImgConfirmado"
            Me.labelConfirmacion.ResourceKeyForText = "TextRevisionTORTAFEN"

            Me.labelPrecio.ResourceKeyForText = "TextPrecio"
            Me.btnGuardarPrecio.ResourceKeyForText = "TextGuardar"
            Me.labelFechaSolicitud.ResourceKeyForText = "TextFechaSolicitud"
            Me.labelFechaEmision.ResourceKeyForText = "TextFechaEmision"
            Me.chkUtilizada.ResourceKeyForText = "TextUtilizada"
            Me.chkDelegada.ResourceKeyForText = "TextAprobacionDelegada"
            Me.WinLabelModifica.ResourceKeyForText = "TextWizardDocAModificar"
            Me.GroupBoxVisado.ResourceKeyForText = "TextCFOVisadoSellado"
            Me.buttonAceptar.ResourceKeyForText = "TextAceptar"
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Reapplies localization in this order: the base form, then this form's keys and column texts,
    ''' then the caption, then the helper. Only Text is rebuilt; FormId keeps the string set in the
    ''' constructor.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            SetResourceKeys()
            Me.Text = Generic.Resources.ResourcesPool.GetString("TextDocumentacionCFO") & " " & m_sCodExpediente & "," & CType(m_iIdDocumento, String)

            ' The helper's ChangeLanguage runs inside the same Try, so a failure there is reported
            ' with the same messages as the form's own steps.
            Me.m_oMeFormCFOTramitacionCode.ChangeLanguage(oMultiLanguage)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Ayuntamientos"

#Region "Menu"
    ''' <summary>
    ''' Returns the group built in the constructor. It is the same instance on every read and is
    ''' Nothing only if read before InitWXPContextMenu has run.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return Me.m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds the popups one at a time in a single local variable and adds each to m_WXPcontextMenu
    ''' as soon as it is filled. They are added in this order: navigation, files, diligencia,
    ''' visado, avisos, documentation and refresh, then the two permission-dependent groups. Several
    ''' popups use the caption key TextVacio.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        Dim m_WXPPopup As WinXPContextMenu

        ' A new group is created on every call, so calling this method again would replace the
        ' whole menu and reassign every item field.
        Me.m_WXPcontextMenu = New WinXPContextMenuGroup

        'Menu Seleccionar Expediente
        m_WXPPopup = New WinXPContextMenu
        m_WXPPopup.ResourceKeyForText = "TextVacio"
        ' AddMenuItem takes the caption's resource key and the handler to call. Its return value
        ' is kept in the field so the item can be configured afterwards, as with the pictures set
        ' below.
        Me.WinMenuIrAExpediente = m_WXPPopup.AddMenuItem("TextIrAExpediente", AddressOf MenuIrAExpediente)
        Me.WinMenuIrADocumento = m_WXPPopup.AddMenuItem("TextIrADocumento", AddressOf MenuIrADocumento)

        Me.WinMenuIrADocumento.ResourceKeyForPicture = "imgPequeDocumento"
        Me.WinMenuIrADocumento.PictureVisible = True


        Me.WinMenuIrAExpediente.ResourceKeyForPicture = "imgPequeExpediente"
        Me.WinMenuIrAExpediente.PictureVisible = True

        ' The incidents item shares the navigation popup with the expediente and document items.
        Me.WinMenuIrAIncidencias = m_WXPPopup.AddMenuItem("TextSituacionesIncidencias", AddressOf MenuMuestraIncidencias)
        Me.WinMenuIrAIncidencias.ResourceKeyForPicture = "imageSelectedItem"
        'Add Menu
        Me.m_WXPcontextMenu.AddContextMenu(m_WXPPopup)

        'Menu para elimnar archivos
        m_WXPPopup = New WinXPContextMenu
        m_WXPPopup.ResourceKeyForText = "TextVacio"

        ' Ver compendio exists only for the PDF format. Otherwise WinMenuVerCompendio stays
        ' Nothing and the files popup holds only the delete item.
        If Me.m_IdTipoFormato = SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.PDF Then
            Me.WinMenuVerCompendio = m_WXPPopup.AddMenuItem("TextVerCompendio", AddressOf MenuVerCompendio)
        End If

        Me.WinMenuEliminarArchivoTramite = m_WXPPopup.AddMenuItem("TextEliminarArchivo", AddressOf MenuEliminarArchivo)

        'Add Menu
        Me.m_WXPcontextMenu.AddContextMenu(m_WXPPopup)

        'Menu para Diligencia Tramite
        m_WXPPopup = New WinXPContextMenu
        ' Unlike the untitled popups, this one carries a caption key, the same one used by
        ' GroupBoxDiligencia.
        m_WXPPopup.ResourceKeyForText = "TextDiligenciaCFO"
        Me.WinMenuSolicitarDiligencia = m_WXPPopup.AddMenuItem("TextSolicitarDiligencia", AddressOf MenuSolicitarDiligencia)
        Me.WinMenuRevisionTortafen = m_WXPPopup.AddMenuItem("TextRevisionTORTAFEN", AddressOf MenuRevisionTORTAFEN)

        ' Si es un Certificado Final de Obra añadimos un botón ver observaciones. 
        If SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(Me.m_iIdTipoDocumentoTitulo) = True Then
            ' Added only when the utility reports that the title document type is a Certificado
            ' Final de Obra. Otherwise WinMenuVerObservaciones stays Nothing and
            ' MenuVerObservaciones cannot be reached from the menu.
            Me.WinMenuVerObservaciones = m_WXPPopup.AddMenuItem("TextVerObservaciones", AddressOf MenuVerObservaciones)
        End If

        ' These two items come after the optional observations item, so their position in the
        ' popup shifts by one depending on the document type.
        Me.WinMenuEliminarSolicitud = m_WXPPopup.AddMenuItem("TextEliminarSolicitudDiligencia", AddressOf MenuEliminarSolicitud)
        Me.WinMenuPonerEnTramite = m_WXPPopup.AddMenuItem("TextDiligenciaTORTAFEN", AddressOf MenuPonerEnTramite)

        'Add Menu
        Me.m_WXPcontextMenu.AddContextMenu(m_WXPPopup)

        'MenuArchivos Visado y sellado
        Me.WinMenuVisado = New WinXPContextMenu
        ' This popup reuses the caption key of GroupBoxVisado. Its delete item shares the
        ' TextEliminarArchivo key with the tramitación delete item but calls
        ' MenuEliminarArchivoVisado.
        Me.WinMenuVisado.ResourceKeyForText = "TextCFOVisadoSellado"
        Me.WinMenuSubirArchivoVisado = Me.WinMenuVisado.AddMenuItem("TextSubirArchivo", AddressOf MenuSubirArchivoVisado)
        Me.WinMenuEliminarArchivoVisado = Me.WinMenuVisado.AddMenuItem("TextEliminarArchivo", AddressOf MenuEliminarArchivoVisado)

        'Add Menu
        Me.m_WXPcontextMenu.AddContextMenu(Me.WinMenuVisado)

        'Menu Avisos
        m_WXPPopup = New WinXPContextMenu
        m_WXPPopup.ResourceKeyForText = "TextAvisos"
        ' WinMenuAvisos is the only item in its popup, and both the popup and the item use the key
        ' TextAvisos.
        Me.WinMenuAvisos = m_WXPPopup.AddMenuItem("TextAvisos", AddressOf MenuAvisosColegiado)

        'Add Menu
        Me.m_WXPcontextMenu.AddContextMenu(m_WXPPopup)

        'Menú Pegatinas
        m_WXPPopup = New WinXPContextMenu
        m_WXPPopup.ResourceKeyForText = "TextVacio"

        ' The sticker item is created only for one title document type id; for any other id
        ' WinMenuPegatina stays Nothing. The documentation and refresh items below are added to
        ' this popup either way.
        If Me.m_iIdTipoDocumentoTitulo = 97 Then
            Me.WinMenuPegatina = m_WXPPopup.AddMenuItem("TextImpresionPegatinas", AddressOf MenuPegatina)
        End If

        ' Menu Documentacion
        Me.WinMenuDocumentacion = m_WXPPopup.AddMenuItem("TextDocumentacion", AddressOf MenuDocumentacion)
        Me.WinMenuDocumentacion.ResourceKeyForPicture = "imgIconoFichero"
        ' Refresh goes through the helper's Refrescar, on the same helper instance the Load
        ' handler uses.
        Me.WinMenuRefrescar = m_WXPPopup.AddMenuItem("TextRefrescar", AddressOf MenuRefrescar)
        Me.WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
        Me.WinMenuRefrescar.PictureVisible = True

        'Add Menu
        Me.m_WXPcontextMenu.AddContextMenu(m_WXPPopup)


        ' Checked once, at construction. Without the GestionYRegistroDeDocumentos right the whole
        ' denial popup is skipped and WinMenuDenegarDiligencia stays Nothing.
        If (SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara( _
            SolteVan.EvlaRex.Seguridad.Permisos.Funcionalidades.GestionYRegistroDeDocumentos)) Then

            'Menu Denegar diligencia
            m_WXPPopup = New WinXPContextMenu
            m_WXPPopup.ResourceKeyForText = "TextVacio"
            Me.WinMenuDenegarDiligencia = m_WXPPopup.AddMenuItem("TextDenegarDiligencia", AddressOf MenuDenegarDiligencia)


            'Add Menu
            Me.m_WXPcontextMenu.AddContextMenu(m_WXPPopup)
        End If

        ' Either of the two rights is enough for the copy item. Or, unlike OrElse, evaluates both
        ' permission calls even when the first returns True.
        If SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara( _
        SolteVan.EvlaRex.Seguridad.Permisos.Funcionalidades.GestorDocumental) Or _
        SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara( _
        SolteVan.EvlaRex.Seguridad.Permisos.Funcionalidades.GestionYRegistroDeDocumentos) Then

            m_WXPPopup = New WinXPContextMenu
            m_WXPPopup.ResourceKeyForText = "TextVacio"
            ' The handler is named after the helper method it calls, and it is the only one passed
            ' with an explicit Me.
            Me.WinMenuCopiarArchivosCfodeEstructura = m_WXPPopup.AddMenuItem("TextCopiar", AddressOf Me.CopiarArchivosDeCfoDeEstructuraDocumentalADocumentacion)

            'Add Menu
            Me.m_WXPcontextMenu.AddContextMenu(m_WXPPopup)

        End If

    End Sub

#End Region


    'Formulario en estado activo
    Private Sub FormCFOTramitacion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Load is where the helper first fills the form and enables or disables the buttons. An
        ' exception here is shown to the user but is handled inside the event, so it does not
        ' propagate out of Load.
        Try

            'Refrescamos y habilitamos/deshabilitamos los botones 
            Me.m_oMeFormCFOTramitacionCode.FormCFOTramitacion_Load()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''Eventos de los componentes''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

#Region "Componentes"

    'Subir archivo nuevo
    Private Sub btnSubrArchivos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubirArchivos.Click

        Try

            ' The handler's name differs from the control's name (btnSubrArchivos_Click handles
            ' btnSubirArchivos.Click); the Handles clause, not the name, does the wiring.
            Me.m_oMeFormCFOTramitacionCode.btnSubrArchivo_Click()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    'Doble click sobre los archivos de tramitación
    Private Sub ListViewArchivos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewArchivos.DoubleClick

        Try
            ' The integer tells the helper which list was double-clicked: 0 here for the
            ' tramitación files, 1 in ListViewDiligencia_DoubleClick.
            Me.m_oMeFormCFOTramitacionCode.ListView_DoubleClick(0)

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    'Doble click sobre los archivos de diligencia
    Private Sub ListViewDiligencia_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewDiligencia.DoubleClick

        Try
            Me.m_oMeFormCFOTramitacionCode.ListView_DoubleClick(1)

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub


#End Region

#Region "Menu Solicitud diligencia"

    ''' <summary>
    ''' sender and e are ignored, as in every menu handler here; the request itself is made entirely
    ''' by the helper's MenuSolicitarDiligencia.
    ''' </summary>
    Protected Sub MenuSolicitarDiligencia(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Only this handler, MenuRevisionTORTAFEN and MenuVerObservaciones catch
        ' BusinessException and show its message. In the other handlers such an exception
        ' falls into the generic Exception branch, is logged remotely and is shown with the
        ' default text only.
        Try
            Me.m_oMeFormCFOTramitacionCode.MenuSolicitarDiligencia()

        Catch ex As Generic.ServiceComponents.BusinessException

            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Shows business-rule failures from the TORTAFEN revision with their own message, as
    ''' MenuSolicitarDiligencia does.
    ''' </summary>
    Protected Sub MenuRevisionTORTAFEN(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Me.m_oMeFormCFOTramitacionCode.MenuRevisionTORTAFEN()

        Catch ex As Generic.ServiceComponents.BusinessException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Protected Sub MenuQuitarRevisionTORTAFEN(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Me.m_oMeFormCFOTramitacionCode.MenuRevisionTORTAFEN()

        Catch ex As Generic.ServiceComponents.BusinessException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Private rather than Protected, so only this class reaches it, through the AddressOf given to
    ''' the documentation item.
    ''' </summary>
    Private Sub MenuDocumentacion(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Me.m_oMeFormCFOTramitacionCode.MenuDocumentacion()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Handler of the refresh item; the reload itself is done by the helper's Refrescar.
    ''' </summary>
    Protected Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Me.m_oMeFormCFOTramitacionCode.Refrescar()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    'Metodo que envia muestra las pegatinas
    Protected Sub MenuPegatina(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Reached only when the sticker item exists, which is only for the one document type
        ' checked in InitWXPContextMenu.
        Try
            Me.m_oMeFormCFOTramitacionCode.Pegatina()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#Region "Menu Diligencia Tramite"

    ''' <summary>
    ''' Bound to the item with key TextDiligenciaTORTAFEN and calls the helper's PonerEnTramite, so
    ''' the menu caption and the method name differ.
    ''' </summary>
    Protected Sub MenuPonerEnTramite(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Me.m_oMeFormCFOTramitacionCode.PonerEnTramite()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region

#Region "Menu Expediente "

    ''' <summary>
    ''' Overridable, like the other navigation and file handlers, so a derived form can replace the
    ''' action while keeping the menu item built here.
    ''' </summary>
    Protected Overridable Sub MenuIrAExpediente(ByVal sender As Object, ByVal e As System.EventArgs)

        Try


            Me.m_oMeFormCFOTramitacionCode.MenuIrAExpediente()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region "Menu Documento "

    ''' <summary>
    ''' Opens the document through the helper's MenuIrADocumento, with the shared error handling.
    ''' </summary>
    Protected Overridable Sub MenuIrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Me.m_oMeFormCFOTramitacionCode.MenuIrADocumento()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

    'Metodo que enviar el archivo seleccionado a la papelera del tramite
    Protected Overridable Sub MenuEliminarArchivo(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Acts on the tramitación files. The visado files have their own delete handler below,
        ' even though both items use the same caption key.
        Try

            Me.m_oMeFormCFOTramitacionCode.MenuEliminarArchivo()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    'Metodo que enviar el archivo seleccionado a la papelera del tramite
    Protected Overridable Sub MenuEliminarArchivoVisado(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Visado counterpart of MenuEliminarArchivo, attached to the delete item of the
        ' WinMenuVisado popup.
        Try

            Me.m_oMeFormCFOTramitacionCode.MenuEliminarArchivoVisado()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    'Visualiza el archivo seleccionado
    Protected Overridable Sub MenuVerCompendio(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Reachable only for the PDF format, because the item is created only in that case.
        Try

            Me.m_oMeFormCFOTramitacionCode.MenuVerCompendio()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#Region "Avisos"
    'Metodo para muetran los avisos del destinatario
    Private Sub MenuAvisosColegiado(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Bound to WinMenuAvisos; the helper's MenuAvisos does the work.
        Try
            Me.m_oMeFormCFOTramitacionCode.MenuAvisos()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Relays the helper's FormShow event to this form's OnFormShow, passing the form to show and
    ''' the bTieneHijos flag unchanged. It runs whenever the helper raises the event, because the
    ''' field is declared WithEvents.
    ''' </summary>
    Protected Overridable Sub m_oMeFormCFOTramitacionCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) _
    Handles m_oMeFormCFOTramitacionCode.FormShow

        Try

            Me.OnFormShow(frm, bTieneHijos)

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Handler of the incidents item in the navigation popup; it calls the helper's
    ''' MuestraIncidenciasNuevo.
    ''' </summary>
    Protected Overridable Sub MenuMuestraIncidencias(ByVal sender As Object, ByVal e As System.EventArgs)

        Try


            Me.m_oMeFormCFOTramitacionCode.MuestraIncidenciasNuevo()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    'Metodo que guarda el precio
    Private Sub btnGuardarPrecio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardarPrecio.Click

        ' The price is saved by the helper; this handler adds only the shared error handling.
        Try
            Me.m_oMeFormCFOTramitacionCode.btnGuardarPrecio_Click()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#Region "Menu Subir Archivos Visado y sellado"

    ''' <summary>
    ''' Attached to the upload item of the visado popup. The separate btnSubirArchivos button goes
    ''' through btnSubrArchivo_Click instead.
    ''' </summary>
    Protected Overridable Sub MenuSubirArchivoVisado(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Me.m_oMeFormCFOTramitacionCode.SubirArchivoVisado()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
    'Visualizamos el archivo al hacer doble click
    Private Sub ListViewVisado_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewVisado.DoubleClick

        Try

            ' Passes no list index, unlike ListView_DoubleClick, because the visado list has its
            ' own helper method.
            Me.m_oMeFormCFOTramitacionCode.ListViewVisado_DoubleClick()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

    'Metodo para visualizar las observaciones
    Protected Sub MenuVerObservaciones(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Catches BusinessException like the diligencia request handler, so rule failures in the
        ' observations view show their own message.
        Try
            Me.m_oMeFormCFOTramitacionCode.MenuVerObservaciones()

        Catch ex As Generic.ServiceComponents.BusinessException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ' Denegar una solicitud de diligencia
    Protected Sub MenuDenegarDiligencia(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Only reachable by users with GestionYRegistroDeDocumentos, since the item is created
        ' only under that check.
        Try
            Me.m_oMeFormCFOTramitacionCode.MenuDenegarDiligencia()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try


    End Sub

    ' Eliminar una solicitud de diligencia
    Protected Sub MenuEliminarSolicitud(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Bound to TextEliminarSolicitudDiligencia in the diligencia popup, which every user gets
        ' regardless of permissions.
        Try
            Me.m_oMeFormCFOTramitacionCode.MenuEliminarSolicitud()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try


    End Sub

    ''' <summary>
    ''' Reachable with either GestorDocumental or GestionYRegistroDeDocumentos; the copy itself is
    ''' done by the helper method of the same name.
    ''' </summary>
    Protected Sub CopiarArchivosDeCfoDeEstructuraDocumentalADocumentacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormCFOTramitacionCode.CopiarArchivosDeCfoDeEstructuraDocumentalADocumentacion()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

#Region " Variables internas "

    ''' <summary>
    ''' Declared here but assigned in the constructor before the menu is built. InitWXPContextMenu
    ''' reads it to decide whether Ver compendio exists.
    ''' </summary>
    Friend m_IdTipoFormato As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos

#End Region


#Region " Declaraciones del formalario "

    ''' <summary>
    ''' Accept button: saves changes through the helper's GuardarModificado. The form is not closed
    ''' by this handler.
    ''' </summary>
    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click

        Try
            Me.m_oMeFormCFOTramitacionCode.GuardarModificado()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region


End Class
