' Shows the visado sticker records of one document. The user moves between them with a navigator
' and edits, prints or deletes them from a context menu, while a companion code object handles
' each action. The constructor reads the expediente code from the document data set, builds the
' controls, and creates the companion with the form and both data sets. It then sets the resource
' keys and builds the menu, in that order. Every control event and menu item is forwarded to the
' companion inside the same error handling, so failures are shown to the user and never reach the
' caller. The companion reads the ids and codes back through the Friend properties.
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Log.Client.LogClient

''' <summary>
''' The visado stickers of a document (FormDocumentos' "imprimir pegatinas de visado"): one record per
''' sticker run, browsed with the record navigator, edited, printed or deleted from the context menu.
''' All the work is done by FormEtiquetasDeVisadoCode; this form holds the controls it fills and
''' forwards its events, as the other record screens of the part (FormLibroDeOrdenes) do.
''' </summary>
Public Class FormEtiquetasDeVisado
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys
    Implements IContextMenuProvider

#Region " Miembros "
    ''' <summary>
    ''' These four values are set once in the constructor and exposed read-only below. Nothing in
    ''' this form changes them afterwards.
    ''' </summary>
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    Private m_sCodigoExpediente As String
    Private m_sCodigoDocumento As String
    ''' <summary>
    ''' This group is built by InitWXPContextMenu and returned by both WinContextMenu properties.
    ''' </summary>
    Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup
    Private m_oMeFormEtiquetasDeVisadoCode As FormEtiquetasDeVisadoCode

    ''' <summary>
    ''' The controls are Protected Friend so the companion can fill and read them. The Handles
    ''' clauses in this form keep the event wiring here.
    ''' </summary>
    Protected Friend WithEvents RecordNavigationControlEtiquetas As Syncfusion.Windows.Forms.RecordNavigationControl
    Protected Friend WithEvents WinButtonGuardar As WinButton
    Protected Friend WithEvents WinButtonCancelar As WinButton
    Protected Friend WinDateTimePickerVisado As WinDateTimePicker
    Protected Friend WinTextBoxExpediente As WinTextBox
    Protected Friend WinTextBoxDocumentoNumero As WinTextBox
    Protected Friend WinTextBoxImpresionNumero As WinTextBox
    Protected Friend WinTextBoxNumeroPegatinas As WinTextBox
    Protected Friend WinTextBoxObra As WinTextBox
    Protected Friend WinTextBoxTituloDocumento As WinTextBox
    Protected Friend WinTextBoxSituacion As WinTextBox
    Protected Friend WinTextBoxMunicipio As WinTextBox
    Protected Friend WinTextBoxSuperficie As WinTextBox
    Protected Friend WinTextBoxPEM As WinTextBox
    Protected Friend WinTextBoxColegiados As WinTextBox
    Protected Friend WinTextBoxEncargantes As WinTextBox
#End Region

#Region "Propiedades"
    Friend ReadOnly Property IdExpediente() As Integer
        Get
            Return m_iIdExpediente
        End Get
    End Property
    Friend ReadOnly Property IdDocumento() As Integer
        Get
            Return m_iIdDocumento
        End Get
    End Property
    Friend ReadOnly Property CodigoExpediente() As String
        Get
            Return m_sCodigoExpediente
        End Get
    End Property
    Friend ReadOnly Property CodigoDocumento() As String
        Get
            Return m_sCodigoDocumento
        End Get
    End Property
#End Region

#Region " Constructor "

    ''' <summary>
    ''' sCodigoDocumento is the document's code (expediente code and document number); dSetDocumento is
    ''' the loaded document (Documento, Colegiados, Encargantes, ResumenDatosTecnicos) and dSetDirecciones
    ''' the expediente's addresses.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodigoDocumento As String, _
                   ByVal dSetDocumento As DataSet, ByVal dSetDirecciones As DataSet)
        MyBase.New()
        m_iIdExpediente = iIdExpediente
        m_iIdDocumento = iIdDocumento
        m_sCodigoDocumento = sCodigoDocumento
        ' The constructor needs a Documento table with at least one row whose Expediente_Codigo
        ' converts to a string. An empty table or a DBNull value throws here, before any control
        ' is built.
        m_sCodigoExpediente = CStr(dSetDocumento.Tables("Documento").Rows(0)("Expediente_Codigo"))
        ' For example, a document code of "ABC" gives the FormId "TextEtiquetasVisado ABC".
        Me.FormId = "TextEtiquetasVisado" & " " & sCodigoDocumento

        InitializeComponent()
        ' The companion is created after InitializeComponent, so the controls it reaches through
        ' Me already exist. It is also created before the menu is built, so no menu click can find
        ' the field empty.
        m_oMeFormEtiquetasDeVisadoCode = New FormEtiquetasDeVisadoCode(Me, iIdExpediente, iIdDocumento, dSetDocumento, dSetDirecciones)
        SetResourceKeys()
        InitWXPContextMenu()
    End Sub

    Private Sub InitializeComponent()
        Dim oTextos() As WinTextBox
        Dim iFila As Integer

        Me.RecordNavigationControlEtiquetas = New Syncfusion.Windows.Forms.RecordNavigationControl
        Me.WinButtonGuardar = New WinButton
        Me.WinButtonCancelar = New WinButton
        Me.WinDateTimePickerVisado = New WinDateTimePicker
        Me.WinTextBoxExpediente = New WinTextBox
        Me.WinTextBoxDocumentoNumero = New WinTextBox
        Me.WinTextBoxImpresionNumero = New WinTextBox
        Me.WinTextBoxNumeroPegatinas = New WinTextBox
        Me.WinTextBoxObra = New WinTextBox
        Me.WinTextBoxTituloDocumento = New WinTextBox
        Me.WinTextBoxSituacion = New WinTextBox
        Me.WinTextBoxMunicipio = New WinTextBox
        Me.WinTextBoxSuperficie = New WinTextBox
        Me.WinTextBoxPEM = New WinTextBox
        Me.WinTextBoxColegiados = New WinTextBox
        Me.WinTextBoxEncargantes = New WinTextBox
        Me.SuspendLayout()

        ' One text box a row, in the order the sticker prints them; the date sits beside the numbers.
        oTextos = New WinTextBox() {WinTextBoxExpediente, WinTextBoxDocumentoNumero, WinTextBoxImpresionNumero, WinTextBoxNumeroPegatinas, _
                                    WinTextBoxObra, WinTextBoxTituloDocumento, WinTextBoxSituacion, WinTextBoxMunicipio, _
                                    WinTextBoxSuperficie, WinTextBoxPEM, WinTextBoxColegiados, WinTextBoxEncargantes}
        For iFila = 0 To oTextos.Length - 1
            oTextos(iFila).Location = New Point(12, 12 + iFila * 28)
            oTextos(iFila).Size = New Size(440, 22)
            Me.Controls.Add(oTextos(iFila))
        Next
        Me.WinDateTimePickerVisado.Location = New Point(460, 12)
        Me.WinDateTimePickerVisado.Size = New Size(120, 22)
        Me.RecordNavigationControlEtiquetas.Location = New Point(12, 12 + oTextos.Length * 28)
        Me.RecordNavigationControlEtiquetas.Size = New Size(260, 24)
        Me.WinButtonGuardar.Location = New Point(400, 12 + oTextos.Length * 28)
        Me.WinButtonGuardar.Size = New Size(86, 26)
        Me.WinButtonCancelar.Location = New Point(494, 12 + oTextos.Length * 28)
        Me.WinButtonCancelar.Size = New Size(86, 26)
        Me.Controls.AddRange(New Control() {Me.WinDateTimePickerVisado, Me.RecordNavigationControlEtiquetas, Me.WinButtonGuardar, Me.WinButtonCancelar})
        Me.ClientSize = New Size(592, 52 + oTextos.Length * 28)
        Me.ResumeLayout(False)
    End Sub

#End Region

#Region " Menú Contextual "

    ''' <summary>The context menu group, typed so the code object reaches its menus and items.</summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinXPContextMenuGroup
        Get
            ' This property and the interface property below return the same instance.
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' This member is private and has a different name, so callers going through
    ''' IContextMenuProvider see the menu typed only as WinPanel.
    ''' </summary>
    Private ReadOnly Property ContextMenuProvider_WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>One menu with Editar (0), Imprimir (1) and Eliminar (2), the indexes the code object uses.</summary>
    Private Sub InitWXPContextMenu()
        ' Items keep the order in which they are added, so moving one of the AddMenuItem lines
        ' shifts the position of every item after it. This method sets no Enabled state on any
        ' item.
        Dim oContextMenu As New Gui.Forms.WinXPContextMenu

        ' The group is created new on each run. In this form it runs only once, from the
        ' constructor.
        m_WXPcontextMenu = New WinXPContextMenuGroup
        oContextMenu.ResourceKeyForText = "TextEtiquetasVisado"
        ' Each target takes (sender, e), which lets it be passed here with AddressOf.
        oContextMenu.AddMenuItem("TextEditarDatos", AddressOf EditarDatos)
        oContextMenu.AddMenuItem("TextImpresionPegatinas", AddressOf Imprimir)
        oContextMenu.AddMenuItem("TextEliminar", AddressOf Eliminar)
        m_WXPcontextMenu.AddContextMenu(oContextMenu)
    End Sub

#End Region

#Region "MultiIdioma"

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Only the two buttons get keys here. The text boxes, the picker and the navigator get
        ' none in this form.
        WinButtonGuardar.ResourceKeyForText = "TextAceptar"
        WinButtonCancelar.ResourceKeyForText = "TextCancelar"
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The base translation runs first and the companion's second, so any texts the
            ' companion sets are applied after the base pass.
            MyBase.ChangeLanguage(oMultiLanguage)
            m_oMeFormEtiquetasDeVisadoCode.ChangeLanguage()
        Catch oExcept As Generic.Log.LogSavedException
            ' Errors during a language change are shown to the user, not rethrown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " Eventos "

    ''' <summary>Each handler forwards to the code object and shows any failure.</summary>
    Private Sub FormEtiquetasDeVisado_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormEtiquetasDeVisadoCode.FormEtiquetasDeVisado_Load()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            ' This form sets neither a DialogResult nor Close for either button. What Cancel and
            ' Guardar do to the window is left to the companion.
            m_oMeFormEtiquetasDeVisadoCode.WinButtonCancelar_Click()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonGuardar.Click
        Try
            m_oMeFormEtiquetasDeVisadoCode.WinButtonGuardar_Click()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub RecordNavigationControlEtiquetas_CurrentRecordChanged(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.CurrentRecordEventArgs) Handles RecordNavigationControlEtiquetas.CurrentRecordChanged
        Try
            ' The event args are passed on unchanged, so the companion sees the navigator's new
            ' record position.
            m_oMeFormEtiquetasDeVisadoCode.RecordNavigationControlEtiquetas_CurrentRecordChanged(e)
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This is the target of the menu's first item. Like Imprimir and Eliminar, it is reachable
    ''' only through the context menu, not through a button.
    ''' </summary>
    Private Sub EditarDatos(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oMeFormEtiquetasDeVisadoCode.EditarDatos()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Eliminar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Deletion is forwarded with no confirmation or record check in this form. Any such
            ' check has to happen in the companion.
            m_oMeFormEtiquetasDeVisadoCode.Eliminar()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Imprimir(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Printing is forwarded the same way. Nothing in this form chooses which record or how
            ' many stickers are printed.
            m_oMeFormEtiquetasDeVisadoCode.Imprimir()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
