Option Strict Off
Option Explicit On 

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Arquitectos
Imports Generic
Imports Generic.Resources
Imports Generic.Databases
Imports Gui.Forms
#Region "Comentarios de Gestión del Desarrollo"
' Nombre de la entidad: FormIncidenciasDocumento
' Objetivo de la entidad: Presentación  de las incidencias en un documento.
' Fecha creación entidad: 16/01/2004
#End Region

Partial Public Class FormIncidenciasDocumento
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

    '################################# Declaraciones ##############################################

#Region " Declaraciones "
    ''' <summary>
    ''' Holds the form's behaviour. Every event handler here only forwards to it and turns
    ''' failures into an error message.
    ''' </summary>
    Friend WithEvents m_frmCode As FormIncidenciasDocumentoCode
    ''' <summary>
    ''' Set only by the parameterized constructor. The parameterless one leaves both ids at 0.
    ''' </summary>
    Protected Friend m_iIdDocumento As Integer
    Protected Friend m_iIdExpediente As Integer
    ''' <summary>
    ''' Stores the format type enum as its integer value.
    ''' </summary>
    Friend m_iIdTipoFormato As Integer
#End Region

#Region " PROPIEDADES "

    'Objetivo: Propiedad m_sCodigoDocumento, contiene el código de documento.
    'Entradas: lee el código de documento.
    'Salidas:  cambia el código de documento.
    'Fecha de creación:24/09/2002
    Private m_sCodigoDocumento As String
    Public Property CodigoDocumento() As String
        Get
            Return m_sCodigoDocumento
        End Get
        Set(ByVal Value As String)
            m_sCodigoDocumento = Value
        End Set
    End Property
#End Region

    '#############################INTERFAZ PÚBLICA################################
    'Constructor (Constructor vacío, no puede faltar)
    Public Sub New()
        MyBase.New()
        Try
            'Llamada requerida por el Diseñador de Windows Forms.
            InitializeComponent()
            'Agregamos cualquier inicialización después de la llamada a InitializeComponent()
            Me.m_frmCode = New FormIncidenciasDocumentoCode(Me, -1, -1, 0)
            ' Inicializamos recursos
            SetResourceKeys()
            'WXP menu
            Me.InitWXPContextMenu()


        Catch eSaved As Generic.Log.LogSavedException
            ' Each UI entry point ends with the same two catches. A LogSavedException was
            ' logged where it was raised and only its message is shown. Any other exception is
            ' logged remotely here and the default error text is shown.
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Esta función pública lanza las evento show y hide para los hijos
    'Fecha de creación: 16/01/2004
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmCode.FormShow
        Try
            ' Raised by m_frmCode to show or hide child forms. It is passed on to OnFormShow
            ' unchanged.
            OnFormShow(frm, bTieneHijos)
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Constructor(Cuando se hacen doble click sobre un documento en el visor de documentos 
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iTipoIncidencias As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.TiposIncidencias, ByVal iIdTipoFormato As SolteVan.ComponentesDeServidor.TiposFormatos)
        MyBase.New()
        Try
            'Llamada requerida por el Diseñador de Windows Forms.
            InitializeComponent()
            'Agregamos cualquier inicialización después de la llamada a InitializeComponent()
            CrearControlHtml()
            Me.m_bFormLoadPrimeraVez = True
            Me.m_iIdExpediente = iIdExpediente
            Me.m_iIdDocumento = iIdDocumento
            ' Must be created before SetResourceKeys and ChangeLanguage run, because both
            ' delegate to m_frmCode.
            Me.m_frmCode = New FormIncidenciasDocumentoCode(Me, iIdExpediente, iIdDocumento, iTipoIncidencias)
            ' Inicializamos recursos
            SetResourceKeys()
            'WXP menu
            Me.InitWXPContextMenu()
            ' Assigned last. If any earlier step throws, the exception is shown and the form
            ' is still returned, with m_iIdTipoFormato left at 0.
            Me.m_iIdTipoFormato = CInt(iIdTipoFormato)
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " Implementación WinXPContextMenu de IContextMenuProvider"
    Protected m_WXPContextMenu As Gui.Forms.WinXPContextMenuGroup
    '''<summary>Gets the <see cref="Gui.Forms.WinPanel">WinPanel</see> with the information 
    '''about context menus in this form.</summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            ' Returns Nothing until InitWXPContextMenu has run.
            Return Me.m_WXPContextMenu
        End Get
    End Property
    Protected Overridable Sub InitWXPContextMenu()
        Try
            ' The group is assigned before the menu items are built. If building the items
            ' throws, WinContextMenu returns an empty group rather than Nothing.
            Me.m_WXPContextMenu = New Gui.Forms.WinXPContextMenuGroup
            Dim context As New Gui.Forms.WinXPContextMenu
            context.ResourceKeyForText = "TextIncidencias"
            ' Menu texts are resource keys, not literal captions. Each handler forwards to the
            ' matching method on m_frmCode.
            context.AddMenuItem("TextCrearAvisos", New EventHandler(AddressOf Me.GestionarAvisosManuales))
            context.AddMenuItem("TextIrAExpediente", New EventHandler(AddressOf Me.MenuIrAExpediente))
            context.AddMenuItem("TextIrADocumento", New EventHandler(AddressOf Me.MenuIrADocumento))
            ' The refresh entry is added only when TORNERA is False. In the other
            ' case the menu has three entries.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then


                context.AddMenuItem("Textrefrescar", New EventHandler(AddressOf Me.Menurefrescar))
            End If
            Me.m_WXPContextMenu.AddContextMenu(context)
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Shadows hides the base member by name. A call through a base-class reference does not
    ''' reach this method, while calls through IResourceKeys do.
    ''' </summary>
    Public Shadows Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try
            Me.m_frmCode.SetResourceKeys()
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Objetivo: Cambiar el lenguaje del formulario y sus hijos
    'Entradas: Un objeto de la clase Generic.Resources.ResourcesPool
    'Salidas: Ninguna
    'Fecha de creación:04/08/2004
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The base form's texts are translated first, then m_frmCode translates the
            ' remaining texts.
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.m_frmCode.ChangeLanguage(oMultiLanguage)
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    '---------------------------------------------------------------------------------------
    'Controles Automáticos
    'Todos los eventos  a los que obligatoriamente se asigna la llamada a la entidad de negocio
    '---------------------------------------------------------------------------------------
    '---------------------------------------------------------------------------------------
    'Data Events del Data Control
    '---------------------------------------------------------------------------------------
#Region "DataControl Events"

    '---------------------------------------------------------------------------------------
    'Form events
    '---------------------------------------------------------------------------------------
    'Llamada en la carga del formulario
    Private Sub FormIncidenciasDocumento_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try


            Me.m_frmCode.FormIncidenciasDocumento_Load()
            ' Set only when the code object's Load returns without throwing. If it stays
            ' False, Activated never rebuilds the editor.
            m_bFormLoad = True
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    '********************************************************************************
    'Objetivo: Proceso que tiene lugar cuando el usuario elige una Incidencia
    'o su verificador del Combo que las contiene.
    'Entradas: Un código de Incidencia contenido
    'en el combo comboTreeIncidencia.
    'Salidas: Ninguna
    'Observaciones:Todos los combos que contengan códigos de tiempos de trabajo deben ser identicos.
    'Fecha de creación: 18/10/200
    '********************************************************************************
    Private Sub comboTreeIncidencia_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboTreeIncidencia.SelectedValueChanged
        Try
            ' The incident combo change is handled entirely by m_frmCode.
            Me.m_frmCode.comboTreeIncidencia_SelectedValueChanged()
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '********************************************************************************
    'Objetivo: Elimina  la incidencia seleccionada del ListView de incidencias
    '           introducidas y de la estructura de datos mDsDataSet. Y pone el formulario en modo "Añadir".
    'Entradas: Ninguna
    'Salidas: Ninguna
    'Fecha de creación: 17/10/2003
    '********************************************************************************
    Private Sub buttonEliminar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonEliminar.Click
        Try

            ' Removal of the selected incident is done by m_frmCode, per the header above.
            Me.m_frmCode.buttonEliminar_Click()
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '********************************************************************************
    'Objetivo:Damos normalidad al modo de introducción de las incidencias
    'y actualizamos visualmente el listView con los nuevos valores modificados 
    'de la incidencia
    'Entradas: Ninguna
    'Salidas: Ninguna
    'Observaciones: No se permite "actualizar" cuando lo que se ha modificado es el tipo de incidencia.
    'Fecha de creación: 27/10/2003
    '********************************************************************************
    Private Sub buttonActualizar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonActualizar.Click
        Try

            ' Update rules, including the incident-type restriction in the header, are
            ' enforced in m_frmCode.
            Me.m_frmCode.buttonActualizar_Click()
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '********************************************************************************
    'Objetivo:Añade una incidencia a la estruactura DsIncidencias, que viene con las incidencias
    'ya introducidas.
    'Entradas: Ninguna
    'Salidas: Ninguna
    'Observaciones: Si el necesario que la incidencia que añadimos, esta repetida  se 
    'retroceden todos los comboscon el código de Tiempos de Trabajo a su elemento vacío.
    'Fecha de creación: 20/10/2003
    '********************************************************************************
    Private Sub buttonAniadir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonAniadir.Click
        Try
            ' The duplicate check described in the header runs in m_frmCode.
            Me.m_frmCode.buttonAniadir_Click()
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    '---------------------------------------------------------------------------------------
    'Funciones privadas  del formulario
    '---------------------------------------------------------------------------------------
#Region "Form functions"

    '********************************************************************************
    'Objetivo: Gestionar los avisos 
    'Entradas: Ninguna
    'Salidas: Ninguna
    'Fecha de creación: 29/01/2004
    '********************************************************************************
    Private Sub GestionarAvisosManuales(ByVal sender As Object, ByVal e As EventArgs)
        Try

            Me.m_frmCode.GestionarAvisosManuales()

        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '********************************************************************************
    'Objetivo:Esta función abre el formulario que muestra los datos completos del expediente.
    'Entradas: Ninguna
    'Salidas: Ninguna
    'Fecha de creación: 02/02/04
    '********************************************************************************
    Protected Overridable Sub MenuIrAExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmCode.MenuIrAExpediente()
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    '********************************************************************************
    'Objetivo:Esta función cierra el formulario de documento desde el cual se ha accedido a esta inidencia
    '  y luego carga y visualiza el documento indicado por la incidencia
    'Entradas: Ninguna
    'Salidas: Ninguna
    'Fecha de creación: 02/02/04
    '********************************************************************************
    Protected Overridable Sub MenuIrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmCode.MenuIrADocumento()
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Menurefrescar(ByVal sender As Object, ByVal e As EventArgs)
        Try
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    Private Sub listViewIncidencias_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewIncidencias.SelectedIndexChanged
        Try
            ' Selecting in the list view is handled by m_frmCode. Clearing the selection in
            ' Activated also ends up here.
            Me.m_frmCode.listViewIncidencias_SelectedIndexChanged()
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            Me.m_frmCode.buttonAceptar_Click()
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Me.m_frmCode.buttonCancelar_Click()
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub butonActivar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butonActivar.Click
        Try

            ' The form's control is named butonActivar, and it forwards to buttonActivar_Click
            ' on m_frmCode.
            Me.m_frmCode.buttonActivar_Click()
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub butonDesactivar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butonDesactivar.Click
        Try
            ' The form's control is named butonDesactivar, and it forwards to
            ' buttonDesactivar_Click on m_frmCode.
            Me.m_frmCode.buttonDesactivar_Click()
        Catch eSaved As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, eSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '===============================================================================================
    '############## Opción de mostrar el control Html si hay combo de rejilla o no #################
    '===============================================================================================

    Friend Sub InicializarHtmlEdit()
        Try

            ' A new instance replaces any reference still held. CrearControlHtml disposes the
            ' old one before calling here.
            Me.UCHtmlEditTextoIncidencia = New Generic.UtilityForms.UCHtmlEditor
            Me.UCHtmlEditTextoIncidencia.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            ' Same background colour as the form's labels.
            Me.UCHtmlEditTextoIncidencia.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
            Me.UCHtmlEditTextoIncidencia.Location = New System.Drawing.Point(96, 104)
            Me.UCHtmlEditTextoIncidencia.Name = "UCHtmlEditTextoIncidencia"
            Me.UCHtmlEditTextoIncidencia.Size = New System.Drawing.Size(688, 256)
            Me.UCHtmlEditTextoIncidencia.TabIndex = 8
            ' Starts hidden. CrearControlHtml decides visibility after the control is added.
            Me.UCHtmlEditTextoIncidencia.Visible = False
            ' No toolbar and no drag-and-drop: the editor is sized to fill the same area as
            ' the rich text viewer.
            Me.UCHtmlEditTextoIncidencia.ShowToolbar = False
            Me.UCHtmlEditTextoIncidencia.AllowDrop = False
        Catch eSaved As Generic.Log.LogSavedException
            ' The exception has already been logged, so it passes through unchanged. The
            ' caller's handler only shows its message and does not log it again.
            Throw eSaved
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Logs the original exception remotely, then throws a LogSavedException so the
            ' caller's handler shows the default error without logging a second time.
            Throw New Generic.Log.LogSavedException
        End Try


    End Sub
    'Función que agrega en control de Htmledit
    Friend Sub AniadirFormHtmlEdit()
        Try
            Me.Controls.Add(Me.UCHtmlEditTextoIncidencia)

            ' Child index 0 puts the editor at the front of the z-order, above
            ' RichTextVisualizador, whose bounds it shares.
            Me.Controls.SetChildIndex(Me.UCHtmlEditTextoIncidencia, 0)
        Catch eSaved As Generic.Log.LogSavedException
            Throw eSaved
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Copies the editor's HTML into Tag each time the form loses focus. CrearControlHtml reads
    ''' Tag to refill the new editor, so text typed before switching away survives the rebuild
    ''' on the next activation.
    ''' </summary>
    Private Sub FormIncidenciasDocumento_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Try
            If Not UCHtmlEditTextoIncidencia Is Nothing Then
                ' A Nothing document leaves the previous Tag in place rather than clearing it,
                ' so the last saved text is still restored.
                If Not UCHtmlEditTextoIncidencia.DocumentHTML Is Nothing Then
                    Me.Tag = UCHtmlEditTextoIncidencia.DocumentHTML()
                End If

            End If

        Catch eSaved As Generic.Log.LogSavedException
            Throw eSaved
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Private m_bFormLoad As Boolean
    Private m_bFormLoadPrimeraVez As Boolean
    ''' <summary>
    ''' On the first activation after the parameterized constructor, m_bFormLoadPrimeraVez is
    ''' True, so the editor that constructor built is kept. On every later activation after a
    ''' successful Load, the editor is disposed and rebuilt. With the parameterless constructor
    ''' the flag starts False, so the first activation already builds the editor.
    ''' </summary>
    Private Sub FormIncidenciasDocumento_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try
            If m_bFormLoad And Not m_bFormLoadPrimeraVez Then
                CrearControlHtml()
                ' Clearing the selection drops whatever item was picked before the editor was
                ' rebuilt. Column widths are then recalculated for the current form size.
                Me.listViewIncidencias.SelectedItems.Clear()
                m_frmCode.AnchoColumnasListView()


            End If
            m_bFormLoadPrimeraVez = False

        Catch eSaved As Generic.Log.LogSavedException
            Throw eSaved
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the HTML editor from scratch. Any existing instance is disposed first, so only
    ''' one editor is ever in Controls. Then it is created, added, shown or hidden, and refilled
    ''' from Tag, in that order.
    ''' </summary>
    Private Sub CrearControlHtml()
        Try
            If Not UCHtmlEditTextoIncidencia Is Nothing Then
                UCHtmlEditTextoIncidencia.Dispose()
                UCHtmlEditTextoIncidencia = Nothing


            End If
            InicializarHtmlEdit()
            AniadirFormHtmlEdit()

            ' The editor and RichTextVisualizador occupy the same rectangle, 688x256 at
            ' (96,104). Only one of them is shown: the editor stays hidden while the rich text
            ' viewer is visible.
            If RichTextVisualizador.Visible Then
                UCHtmlEditTextoIncidencia.Visible = False

            Else
                UCHtmlEditTextoIncidencia.Visible = True
            End If

            If Not Me.Tag Is Nothing And Not UCHtmlEditTextoIncidencia Is Nothing Then
                ' Only the &lt; and &gt; entities are turned back into angle brackets. Any
                ' other entity, such as &amp;, is passed to the editor unchanged.
                UCHtmlEditTextoIncidencia.DocumentHTML() = Me.Tag.ToString.Replace("&lt;", "<").Replace("&gt;", ">")

            End If


        Catch eSaved As Generic.Log.LogSavedException
            Throw eSaved
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub FormIncidenciasDocumento_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' Clearing the flag keeps any Activated raised while closing from rebuilding the
            ' editor that is disposed just below.
            m_bFormLoad = False
            If Not UCHtmlEditTextoIncidencia Is Nothing Then
                ' Disposed here because the editor is added to Controls at run time rather
                ' than in InitializeComponent, and it is rebuilt on each activation.
                UCHtmlEditTextoIncidencia.Dispose()
                UCHtmlEditTextoIncidencia = Nothing
            End If

        Catch eSaved As Generic.Log.LogSavedException
            Throw eSaved
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub


End Class
