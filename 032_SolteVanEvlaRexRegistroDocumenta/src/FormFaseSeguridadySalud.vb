' Shows and edits one health-and-safety phase of a document inside a case file, with almost all
' behaviour handed to a FormFaseSeguridadySaludCode helper that each constructor creates with a
' reference to this form. The form keeps the identifying state (case, document, phase type, order
' number, dates, name), and the helper reads and writes it through the public properties. Control
' events and context-menu items only forward to helper methods, each inside the same two-tier
' error handling. Construction must run in this order: set the ids, build FormId, create the
' helper, then DoInit builds the controls, resource keys and context menu. The helper raises
' FormShow, which the form passes on through OnFormShow.
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad

Partial Public Class FormFaseSeguridadySalud
    Inherits WinForm
    Implements IContextMenuProvider
    Implements IResourceKeys

#Region " Constantes Privadas de la clase "
    Friend Const ID_ENTIDAD_FICTICIA As Integer = -1
#End Region

#Region " Variables Globales a la clase "

    'Identificación del formulario 
    Private m_sCodigoExpediente As String
    Private m_sNombreDocumento As String
    ''' <summary>
    ''' Held as a DateTime, while the visa date below is kept as a String, so moving a value between
    ''' the two needs an explicit conversion.
    ''' </summary>
    Private m_sFechaEntrada As DateTime
    Private m_sFechaVisado As String
    ''' <summary>
    ''' Declared WithEvents so that the FormShow handler further down is bound to this helper
    ''' instance when it is assigned in the constructors.
    ''' </summary>
    Private WithEvents m_oFormFasesCode As FormFaseSeguridadySaludCode
    ' Variables para el préstamo de Código entre formularios de la gestión de documentos
    Private m_iIdTipoFase As Integer
    Private m_iIdDocumento As Integer
    Private m_iIdExpediente As Integer
    ''' <summary>
    ''' Set to -1 by the two-argument constructor and to the caller's value by the four-argument
    ''' one.
    ''' </summary>
    Private m_iNumeroOrden As Integer

    ''' <summary>
    ''' Built in InitContextMenu during DoInit; it is Nothing until then.
    ''' </summary>
    Private m_WXPContextMenuGroup As WinXPContextMenuGroup

#End Region
#Region " Propiedades de Acceso "
    Public Property IdFase() As Integer
        Get
            IdFase = m_iIdTipoFase
        End Get
        Set(ByVal Value As Integer)
            m_iIdTipoFase = Value
        End Set
    End Property

    Public Property NombreDocumento() As String
        Get
            NombreDocumento = m_sNombreDocumento
        End Get
        Set(ByVal Value As String)
            m_sNombreDocumento = Value
        End Set
    End Property

    Public Property FechaEntrada() As DateTime
        Get
            FechaEntrada = m_sFechaEntrada
        End Get
        Set(ByVal Value As DateTime)
            m_sFechaEntrada = Value
        End Set
    End Property

    Public Property FechaVisado() As String
        Get
            FechaVisado = m_sFechaVisado
        End Get
        Set(ByVal Value As String)
            m_sFechaVisado = Value
        End Set
    End Property

    Public Property CodigoExpediente() As String
        Get
            Return m_sCodigoExpediente
        End Get
        Set(ByVal Value As String)
            m_sCodigoExpediente = Value
        End Set
    End Property

    Public Property IdDocumento() As Integer
        Get
            Return m_iIdDocumento
        End Get
        Set(ByVal Value As Integer)
            m_iIdDocumento = Value
        End Set
    End Property

    Public Property IdExpediente() As Integer
        Get
            Return m_iIdExpediente
        End Get
        Set(ByVal Value As Integer)
            m_iIdExpediente = Value
        End Set
    End Property

    Public Property NumeroOrden() As Integer
        Get
            Return m_iNumeroOrden
        End Get
        Set(ByVal Value As Integer)
            m_iNumeroOrden = Value
        End Set
    End Property

    ''' <summary>
    ''' Hands out the group built in InitContextMenu as a WinPanel. Before DoInit runs it returns
    ''' Nothing. If menu building fails after the group is created, it returns a group with fewer
    ''' menus than intended.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPContextMenuGroup
        End Get
    End Property

#End Region

#Region " Constructor de clase "

    ''' <summary>
    ''' Opens the form without a phase: NumeroOrden becomes -1 and IdFase keeps the Integer default
    ''' of 0.
    ''' </summary>
    Public Sub New(ByVal iExpediente As Integer, ByVal iDocumento As Integer)
        MyBase.New()
        m_iIdExpediente = iExpediente
        m_iIdDocumento = iDocumento
        m_iNumeroOrden = -1
        ' Establecemos el Id del formulario 
        Me.FormId = "FasesSeguridadSalud " & m_iIdExpediente & "," & m_iIdDocumento.ToString
        ' The helper is created before DoInit, so it already exists when the controls are built
        ' and when Load forwards to it. It is handed the form before InitializeComponent has run,
        ' so the form's controls do not exist yet at that moment.
        m_oFormFasesCode = New FormFaseSeguridadySaludCode(Me)
        DoInit()
    End Sub

    ''' <summary>
    ''' Opens the form for a given phase type and order number, and both are kept as passed.
    ''' </summary>
    Public Sub New(ByVal iExpediente As Integer, ByVal iDocumento As Integer, ByVal iNumOrden As Integer, ByVal iTipoFase As Integer)
        MyBase.New()
        m_iIdTipoFase = iTipoFase
        m_iIdExpediente = iExpediente
        m_iIdDocumento = iDocumento
        m_iNumeroOrden = iNumOrden
        ' Establecemos el Id del formulario 
        Me.FormId = "FasesSeguridadSalud " & m_iIdExpediente & "," & m_iIdDocumento.ToString & "," & m_iIdTipoFase.ToString & "," & m_iNumeroOrden.ToString
        m_oFormFasesCode = New FormFaseSeguridadySaludCode(Me)
        DoInit()

    End Sub

#End Region

#Region "Controles y Menues de la Ventana"

    ''' <summary>
    ''' Builds the single context menu of the form with five items, each bound to a handler in this
    ''' class that forwards to the helper.
    ''' </summary>
    Private Sub InitContextMenu()
        ' A LogSavedException shows its own message and makes no remote log call. Any other
        ' exception is first written to the remote log file and then reported only with the
        ' default error text. Every handler in this form repeats this pattern.
        Try

            'Creamos un nuevo WinContextMenuGroup.
            m_WXPContextMenuGroup = New WinXPContextMenuGroup

            'Creamos un nuevo WinContextMenu para el TextBox.
            Dim oContextMenu1 As WinXPContextMenu
            oContextMenu1 = New WinXPContextMenu

            'Le damos un nombre a este ContextMenu.
            oContextMenu1.Name = "TextFaseESS"

            ' Le decimos que el texto del menu es un resourcekey
            oContextMenu1.ResourceKeyForText = "TextFaseESS"

            'Añadimos los MenuItem al ContextMenu
            oContextMenu1.AddMenuItem("TextEditar", AddressOf EditarFase)

            oContextMenu1.AddMenuItem("TextAltaColegiado", AddressOf MostrarWizardColegiadosESS)

            oContextMenu1.AddMenuItem("TextMenuFasesESSAgregarAutor", AddressOf MenuFasesESSAgregarAutor)

            oContextMenu1.AddMenuItem("TextEliminar", AddressOf MenuFasesESSeliminar)

            oContextMenu1.AddMenuItem("TextRefrescar", AddressOf Menurefrescar)
            ' Index 4 is the fifth item added, Refrescar. Adding or reordering items before it
            ' would move the picture to a different entry.
            oContextMenu1(4).ResourceKeyForPicture = "imgRefrescar"
            oContextMenu1(4).PictureVisible = True

            'Agregamos nuestro ContextMenu al WinContextMenuGroup.
            m_WXPContextMenuGroup.AddContextMenu(oContextMenu1)


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Funciones Públicas"

    ''' <summary>
    ''' Establece todos los resourcekeys de los campos que implementen estos resourcekeys.
    ''' Este método se define en el Implements de IResourceKeys.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        ' Only resource keys are assigned here and no text is set directly. DoInit calls this
        ' after InitializeComponent, because every control named here must already exist.
        Try

            Me.ResourceKeyForText = "TextFaseESS"
            labelColegiados.ResourceKeyForText = "TextColegiados"
            labelExpediente.ResourceKeyForText = "TextExpediente"
            labelFechaEntrada.ResourceKeyForText = "TextFechaEntrada"
            labelFechaVisado.ResourceKeyForText = "TextFechaVisado"
            labelResponsable.ResourceKeyForText = "TextResponsable"
            labelTextoDescriptivo.ResourceKeyForText = "TextTextoDescriptivo"
            labelDocumento.ResourceKeyForText = "TextDocumento"
            buttonGuardar.ResourceKeyForText = "TextAceptar"
            labelTipoESS.ResourceKeyForText = "TextTipoESS"
            labelOtrosAutores.ResourceKeyForText = "TextOtrosAutores"

            ' Here, and for ButtonCancelar below, the identifiers start with a capital letter,
            ' unlike the other controls, and must match the declarations exactly as written.
            LabelOrden.ResourceKeyForText = "TextOrden"

            ButtonCancelar.ResourceKeyForText = "TextCancelar"


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Este evento salta cuando cambia el resourcepool y se establecen los textos del formulario en el idioma correcto.
    ''' </summary>
    ''' <param name="oMultiLanguage">resourcepool </param>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        ' The base call runs first, and the title is set after it, so the composed title replaces
        ' whatever text the base applies to the form.
        Try
            'Obtenemos los valores del ResoruceManager.
            MyBase.ChangeLanguage(oMultiLanguage)

            ' The title joins the translated text and the case code. If CodigoExpediente is still
            ' Nothing, & treats it as empty and the title ends with a trailing space.
            Me.Text = ResourcesPool.GetString("TextFaseESS") & " " & Me.CodigoExpediente

            ' The two grids receive the new resource pool explicitly so that their own texts are
            ' translated too.
            gridColegiados.ChangeLanguage(oMultiLanguage)
            gridOtrosAutores.ChangeLanguage(oMultiLanguage)


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Evento click de los botones"


    ''' <summary>
    ''' Saving is done entirely by the helper. Its errors stop here and do not reach the caller.
    ''' </summary>
    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click

        Try
            m_oFormFasesCode.buttonGuardar_Click()


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try


    End Sub

#End Region

#Region "Funciones Públicas"

    ''' <summary>
    ''' Este método permite cambiar el modo de visualizacion de un formulario. Si el usuario tiene permisos, el
    ''' formulario se pondrá en modo edición, en caso contrario estará en modo vista
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)

        Try

            ' After the base form switches mode, the other-authors grid and the general-data group
            ' are switched explicitly with the same mode. The colegiados grid is not passed the
            ' mode here.
            Call MyBase.ChangeDisplayMode(iMode)
            gridOtrosAutores.ChangeDisplayMode(iMode)
            groupDatosGeneralesESS.ChangeDisplayMode(iMode)


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Menues de la ventana"

    Private Sub MenuFasesESSeliminar(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' The whole deletion is done by the helper, including any confirmation it may ask for.
            m_oFormFasesCode.MenueliminarFaseESS()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub Menurefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' Refreshing is done by the helper. Any failure is shown to the user and the form
            ' stays open.
            m_oFormFasesCode.Refrescar()


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Load fires after the constructor, so the helper already exists when the phase's general data
    ''' are loaded into the controls.
    ''' </summary>
    Private Sub FormFaseSeguridadySalud_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Mostrar los datos generales de la Fase de ESS.
            m_oFormFasesCode.FormFaseSeguridadySalud_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub EditarFase(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' Editing the current phase is decided and done by the helper.
            m_oFormFasesCode.EditarFaseActual()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Deleting rows in the other-authors grid makes the helper re-evaluate which buttons are
    ''' enabled. Starting to edit a row in either grid, or deleting rows in the colegiados grid,
    ''' does the same.
    ''' </summary>
    Private Sub gridControlOtrosAutores_RowsDeleted(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles gridOtrosAutores.RowsDeleted
        Try
            m_oFormFasesCode.HabilitarBotones()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub gridControlOtrosAutores_RowEditing(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles gridOtrosAutores.RowEditing
        Try
            m_oFormFasesCode.HabilitarBotones()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub gridColegiados_RowEditing(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles gridColegiados.RowEditing
        Try
            m_oFormFasesCode.HabilitarBotones()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub gridColegiados_RowsDeleted(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles gridColegiados.RowsDeleted
        Try
            m_oFormFasesCode.HabilitarBotones()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The event args are passed on so that the helper can change the style of the cell being
    ''' drawn. This runs for each cell that is painted.
    ''' </summary>
    Private Sub gridColegiados_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles gridColegiados.PrepareViewStyleInfo
        Try
            m_oFormFasesCode.gridColegiados_PrepareViewStyleInfo(e)


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' When the editing control of the current colegiados cell loses focus, the helper handles the
    ''' value that was typed.
    ''' </summary>
    Private Sub gridColegiados_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles gridColegiados.CurrentCellControlLostFocus
        Try
            m_oFormFasesCode.gridColegiados_CurrentCellControlLostFocus()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this handler is bound to the phases helper's FormShow event. It passes the
    ''' form to show and the has-children flag on to the base OnFormShow.
    ''' </summary>
    Private Sub m_oFormDocumentosCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oFormFasesCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub MostrarWizardColegiadosESS(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The original menu sender and args are passed on unchanged to the helper's colegiados
            ' wizard.
            m_oFormFasesCode.MostrarWizardColegiadosESS(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub MenuFasesESSAgregarAutor(ByVal sender As Object, ByVal e As System.EventArgs)

        Try


            ' The menu item for adding an author opens the helper's other-authors wizard, again
            ' with the original sender and args.
            m_oFormFasesCode.MostrarWizardOtrosAutoresESS(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try


    End Sub
    Private Sub ButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancelar.Click
        Try
            ' Cancelling is done by the helper, which decides what happens to unsaved changes and
            ' to the form.
            m_oFormFasesCode.ButtonCancelar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Funciones Privadas de la Clase"
    ''' <summary>
    ''' Called from both constructors after the helper exists. InitializeComponent must come first
    ''' because SetResourceKeys assigns to the controls it creates. The context menu is built last,
    ''' so WinContextMenu returns Nothing until this point.
    ''' </summary>
    Private Sub DoInit()
        Me.InitializeComponent()
        Me.SetResourceKeys()
        InitContextMenu()

    End Sub
#End Region

End Class
