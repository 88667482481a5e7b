Imports Generic.Resources
Imports Generic.Log
Imports Gui.Forms
Imports Generic.DataManager
Imports System.ComponentModel
Imports Generic.Log.Client

#Region "INTERFAZ DE USUARIO GUI. FORM DISEÑER"

''' <summary>
''' A thin shell over FormRegistroCode. Every event handler passes its work to the code manager
''' inside the same Try/Catch, so no exception leaves an event handler.
''' </summary>
Public Class FormRegistro
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

    Public Sub New(ByVal sNumeroRegistro As String, ByVal iNumeroRevision As Integer)
        MyBase.New()
        m_sNumeroRegistro = sNumeroRegistro
        m_iNumeroRevision = iNumeroRevision
        ' The register number and revision are stored before the code manager is created.
        ' Assigning this WithEvents field also connects its FormShow event to the handler
        ' below.
        m_oMeFormRegistroCode = New FormRegistroCode(Me)
        DoInit()
    End Sub

    ''' <summary>
    ''' Used for a new entry. The register number takes the placeholder identifier and the
    ''' revision starts at NUMERO_REVISION_INICIAL.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' The Integer constant -1 is converted to the string "-1" when stored in the String
        ' field.
        Me.m_sNumeroRegistro = ID_ENTIDAD_FICTICIA
        Me.m_iNumeroRevision = NUMERO_REVISION_INICIAL
        m_oMeFormRegistroCode = New FormRegistroCode(Me)
        DoInit()
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first because SetResourceKeys and InitWXPContextMenu set
    ''' properties on controls it creates. Calling them earlier would fail with a
    ''' NullReferenceException.
    ''' </summary>
    Private Sub DoInit()
        'Este llamada es exigida por el Diseñador de Windows Forms.
        InitializeComponent()

        'Establecemos las Keys para los recursos a utilizar en el formulario (Controles, textos, formularios, etiquetas)
        SetResourceKeys()

        ' Inicializa el menú contextual del formulario:
        Call InitWXPContextMenu()
    End Sub

    ' Variables de estado del formulario (fichero fuente de Código):
    ' Gestor modal del comportamiento del formulario:
    Friend WithEvents m_oMeFormRegistroCode As FormRegistroCode
    ' Gestor del menú contextual del formulario:
    Private m_WXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' This is read and written by the code manager through NumeroRevision.
    ''' </summary>
    Private m_iNumeroRevision As Integer
    ' Sólo activamos las acciones del formulario si ha finalizado correctamente el código de carga del mismo:
    Private m_bYaFormLoad As Boolean
    ''' <summary>
    ''' This is read and written by the code manager through IdNumeroRegistro.
    ''' </summary>
    Private m_sNumeroRegistro As String
    ''' <summary>
    ''' These constants are Friend so the code manager can compare against them.
    ''' ID_ENTIDAD_FICTICIA is an Integer, while the register number it fills is a String.
    ''' </summary>
    Friend Const ID_ENTIDAD_FICTICIA As Integer = -1
    Friend Const NUMERO_REVISION_INICIAL As Integer = 0

#Region "RESOURCE KEYS"
    ''' <summary>
    ''' Establece las propiedades ResourceKeyForText/Title/Tooltip de los controles a modificar
    ''' utilizados en el Interfaz de Usuario.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextFormSecreRegistro"

        'Resource Keys para los titulos de las agrupaciones.
        Me.labelGruposDocumentales.ResourceKeyForText = "TextGrpsDocumentales"

        ' ResourceKeyForText para los labels de los componentes más externos:
        Me.labelClaseDocReg.ResourceKeyForText = "TextTipoDocumentoReg"             '"Tipo docum.:"
        ' The labels come in pairs that share a spot in the designer layout: Contestado a and
        ' Contestado por, Destino and Procedencia, Destinatario and Remitente, and Destino
        ' interno and Procedencia interna. Visibility decides which label of each pair is
        ' seen.
        Me.labelContestadoa.ResourceKeyForText = "TextContestadoA"
        Me.labelContestadoPor.ResourceKeyForText = "TextContestadoPor"
        Me.labelDeptReg.ResourceKeyForText = "TextTipoDepartamento"
        Me.labelDestinatario.ResourceKeyForText = "TextDestinatario"                    '"Destinatario:"
        Me.labelDestino.ResourceKeyForText = "TextDestino"                         '"Destino:"
        Me.labelDestInt.ResourceKeyForText = "TextDestinoInterno"
        Me.labelExtracto.ResourceKeyForText = "TextExtracto"                '"Extracto:"
        Me.labelFecha.ResourceKeyForText = "TextFecha"
        Me.labelNumero.ResourceKeyForText = "TextNumero"
        Me.labelNumeroReg.ResourceKeyForText = "TextNumeroReg"
        Me.labelProcedencia.ResourceKeyForText = "TextProcedencia"
        Me.labelProcInt.ResourceKeyForText = "TextProcedenciaInterna"
        Me.labelRemitente.ResourceKeyForText = "TextRemitente"
        Me.labelRevision.ResourceKeyForText = "TextRevision"
        Me.checkEsUltimaRevision.ResourceKeyForText = "TextEsUltimaRevision"


        ' ResourceKeyForText para los botones Aceptar y Cancelar:
        Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"

    End Sub

#End Region

#Region "INICIALIZACION DEL FORMULARIO"
    ' ----------------------------------------------------------------------------------------------------------------------
    ' INTERFAZ DE USUARIO (FORM DISEÑER). CONFIGURACION Y ASOCIACION INICIAL DE CONTROLES QUE USA EL FORMULARIO:
    ' En este apartado se configuran los controles del formulario cargados manualmente mediante programación.
    ' (En nuestro caso no existe ninguno programado manualmente a los que habría que dar valor.)
    ' En caso de hacerlo, tener presentes los eventos que se pueden cumplir a la hora de dar formato a los 
    ' controles del formulario, por ejemplo la entrada o salida de Foco, o la selección de elemento en un ListBox, 
    ' ya que pueden provocar respectivamente los eventos GotFocus, LostFocus, SelectedIndexChanged,
    ' que no queremos que se produzcan en esta primera carga del formulario.
    ' ------------------------
    ' Para el control de comportamiento al hacer click con el botón derecho del mouse sobre el formulario:
    ' ------------------------

    ' Devuelve el menú contextual del formulario:
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            ' This is Nothing if InitWXPContextMenu failed before the group was created.
            Return Me.m_WXPcontextMenu
        End Get
    End Property

    ' Inicializa el menú contextual de WinXP:
    Private Sub InitWXPContextMenu()
        ' Errors here are shown to the user and not rethrown, so the form still opens. If the
        ' failure comes before or during the creation of the group, the context menu is
        ' missing or incomplete.
        Try
            m_WXPcontextMenu = New WinXPContextMenuGroup

            'Creación de menús
            Dim oMenu As WinXPContextMenu

            'Menú de editar opciones.
            oMenu = New WinXPContextMenu
            oMenu.ResourceKeyForText = "TextMenuEdicionOpciones"
            oMenu.AddMenuItem("TextGruposDocumentales", AddressOf MenuEditarGrupos)
            oMenu.AddMenuItem("TextRemitesDestinos", AddressOf MenuEditarRemitentesDestinos)
            oMenu.AddMenuItem("TextTiposDocumentos", AddressOf MenuEditarDocumentos)
            oMenu.AddMenuItem("TextDepartamentos", AddressOf MenuEditarDepartamentos)
            ' The first menu opens the maintenance of the tables that fill this form's combos.
            ' The second menu switches the form between new and edit modes.
            m_WXPcontextMenu.AddContextMenu(oMenu)

            ' Menú para ejecutar los distintos modos del formulario (nuevo, edición).
            oMenu = New WinXPContextMenu
            oMenu.ResourceKeyForText = "TextEditarDatos"
            oMenu.AddMenuItem("TextNuevo", AddressOf MenuNuevo)
            oMenu.AddMenuItem("TextEditar", AddressOf MenuEditarDatos)
            m_WXPcontextMenu.AddContextMenu(oMenu)
        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so only its message is shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception is first written to the remote log and then reported with
            ' the generic error text.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'permitir que el código acceder las variables de la forma.
    Friend Property IdNumeroRegistro() As String
        Get
            Return Me.m_sNumeroRegistro
        End Get
        Set(ByVal Value As String)
            Me.m_sNumeroRegistro = Value
        End Set
    End Property
    'permitir que el código acceder las variables de la forma.
    Friend Property NumeroRevision() As Integer
        Get
            Return Me.m_iNumeroRevision
        End Get
        Set(ByVal Value As Integer)
            ' This accepts any Integer. The revision up-down in the designer has a maximum of
            ' 1000.
            Me.m_iNumeroRevision = Value
        End Set
    End Property


    ' A continuación se ejecuta para inicializar esta pantalla
    Private Sub FormFRegistro_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormRegistroCode.FormRegistro_Load()
            ' This is set only after the load code returns without an exception. If load
            ' fails, the flag stays False for the life of the form, and group changes and
            ' language changes never reach the code manager.
            m_bYaFormLoad = True
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ' ----------------------------------------------------------------------------------------------------------------------
#End Region

#Region "FUNCIONALIDAD"

#Region "MENU: Acciones del Menu Contextual ( menú accesible mediante click derecho del mouse)"

    ' Menú que activa todos los elementos del formulario en modo edición:
    Private Sub MenuEditarDatos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormRegistroCode.MenuEditarDatos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ' Menú para abrir el formulario de gestión de grupos
    Private Sub MenuEditarGrupos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormRegistroCode.MenuEditarGrupos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ' Menú para abrir el formulario de gestión de remitentes y destinos
    Private Sub MenuEditarRemitentesDestinos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormRegistroCode.MenuEditarRemitentesDestinos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ' Menú para abrir el formulario de gestión de tipos de documentos
    Private Sub MenuEditarDocumentos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormRegistroCode.MenuEditarDocumentos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the form for maintaining departments.
    ''' </summary>
    Private Sub MenuEditarDepartamentos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormRegistroCode.MenuEditarDepartamentos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ' Muestra el formulario solicitado por el gestor del formulario.
    Private Sub m_oMeFormFichaBancoCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormRegistroCode.FormShow
        Try
            OnFormShow(frm, True)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ' Menú para entrar datos nuevos
    Private Sub MenuNuevo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormRegistroCode.MenuNuevo()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "BOTONES"

    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            m_oMeFormRegistroCode.WinButtonAceptar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_oMeFormRegistroCode.WinButtonCancelar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ' Acción que controla cuando se selecciona el grupo:
    Private Sub comboGrupoReg_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboGrupoReg.SelectedValueChanged
        Try
            ' Changes are ignored until the load code has finished, so a SelectedValueChanged
            ' raised while the combo is being filled during load does nothing. A selection of
            ' Nothing is also ignored. And does not short-circuit, but neither operand has
            ' side effects.
            If Not comboGrupoReg.SelectedValue Is Nothing And m_bYaFormLoad Then
                m_oMeFormRegistroCode.comboGrupoReg_SelectedValueChanged()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#End Region

#Region "Cambio de idioma"

    ''' <summary>
    ''' The base class relabels the controls first, and the code manager is updated after that.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            'Llamada al método base.
            MyBase.ChangeLanguage(oMultiLanguage)

            ' The base call relabels the controls on every language change. The code manager
            ' is refreshed only once the form has loaded, because before then it has nothing
            ' loaded to translate.
            If m_bYaFormLoad Then m_oMeFormRegistroCode.ChangeLanguage()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region


End Class

#End Region
