Imports Generic
Imports System.Windows.Forms
Imports Gui.Forms

Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Entidades

Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class FormDocumentos
    Inherits WinForm
    Implements IContextMenuProvider
    Implements Generic.Resources.IResourceKeys
    Implements ISolapa

    ''' <summary>
    ''' Evento que se lanza cuando el formulario decide eliminar al documento del expediente
    ''' </summary>
    Public Event EliminarDocumento As FormEstructuraDocumental.EliminarDocumentoEventHandler
    ''' <summary>
    ''' With no handler attached, a RaiseEvent of this event does nothing and throws nothing, so
    ''' the form may raise it whether or not a host has subscribed.
    ''' </summary>
    Public Event FormDocumentoAExplorador As FormDocumentoAExploradorEventHandler
    Public Delegate Sub FormDocumentoAExploradorEventHandler(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpCod As String, ByVal sCodExpArchivo As String, ByVal dSetDocumento As DataSet)
    ''' <summary>Document title types the screen treats apart: the certificate of end of works (title 7) and the encargo.</summary>
    Public Const TYPE_CERTIFICADO_FINAL_OBRA As Integer = 7
    Public Const TYPE_DOCUMENTO_ENCARGO As Integer = ComponentesDeServidor.Constantes.TiposDeDocumento.Encargo

#Region " Código generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' Container the designer uses for non-control components. The declarations in this region
    ''' follow the designer's layout, so a hand edit here can be overwritten when the form is
    ''' saved again in the designer.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents labelTitulo As Gui.Forms.WinLabel
    Friend WithEvents labelExpediente As Gui.Forms.WinLabel
    Friend WithEvents labelCarpeta As Gui.Forms.WinLabel
    Friend WithEvents groupBoxSituacion As Gui.Forms.WinGroupBox
    Friend WithEvents labelTipoTramite As Gui.Forms.WinLabel
    Friend WithEvents comboTipoTramite As Gui.Forms.WinComboBox
    Friend WithEvents labelFechaEntrada As Gui.Forms.WinLabel
    Friend WithEvents labelFechaVisado As Gui.Forms.WinLabel
    Friend WithEvents labelMuestraFechaVisado As Gui.Forms.WinLabel
    Friend WithEvents groupBoxCaracteristicas As Gui.Forms.WinGroupBox
    Friend WithEvents labelTipologia As Gui.Forms.WinLabel
    Friend WithEvents labelTratamiento As Gui.Forms.WinLabel
    Friend WithEvents labelTrabajoDe As Gui.Forms.WinLabel
    Friend WithEvents comboTratamiento As Gui.Forms.WinComboBox
    Friend WithEvents pictureColegiados As Gui.Forms.WinPictureBox
    Friend WithEvents pictureEncargantes As Gui.Forms.WinPictureBox
    Friend WithEvents labelColegiados As Gui.Forms.WinLabel
    Friend WithEvents labelCaracteristicas As Gui.Forms.WinLabel
    Friend WithEvents listViewDatosTecnicos As Gui.Forms.WinListView
    Friend WithEvents textBoxObservaciones As Gui.Forms.WinTextBox
    Friend WithEvents treeTipologia As Gui.Forms.WinTreeView
    Friend WithEvents progressCaracteristicas As Gui.Forms.WinProgressBar
    Friend WithEvents comboCarpeta As Gui.Forms.WinComboBox
    Friend WithEvents labelObservaciones As Gui.Forms.WinLabel
    Friend WithEvents gridAtributos As Gui.Forms.WinDataGrid
    Friend WithEvents dtFechaVisado As Gui.Forms.WinDateTimePicker
    ''' <summary>
    ''' This is the standard Windows Forms PrintPreviewDialog, not a Gui.Forms wrapper, so it
    ''' has none of the extra members the Win* controls add.
    ''' </summary>
    Friend WithEvents PrintPreviewDialogDocumento As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents CheckBoxITE As Gui.Forms.WinCheckBox
    Friend WithEvents ButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents panelbotones As PanelRedondo
    Friend WithEvents labelEncargantes As WinLabel
    Friend WithEvents GroupboxColegiadosEncargantes As WinGroupBox
#End Region

#Region "Código de los miembros públicos"

    'MENU
    'Menú contextual Lista de Solapas (siempre visible)
    Public m_WXPContextMenuGroup As WinXPContextMenuGroup

    ''' <summary>
    ''' False by default. The form treats the document as already filed until this is set to
    ''' True.
    ''' </summary>
    Public bEsDocumentoNuevo As Boolean
    'Sobre la visibilidad de componentes
    Public bPermisoGestionYRegistroDeDocumentos As Boolean 'Visible la ventana de Gestion y Registro de Documentos
    ''' <summary>
    ''' These permission flags all start False, so each window counts as not permitted until the
    ''' caller grants it.
    ''' </summary>
    Public bPermisosGestorDocumental As Boolean 'Visible la ventana de Documentos de Gestión Documental
    Public bPermisosAdministrador As Boolean 'Visible la ventana de Administración
    Public bPermisosVisado As Boolean 'Visible la ventana de Visado
    Public bPermisosVisadoAdm As Boolean 'Visible la ventana de Visado Administrativo

    ''' <summary>
    ''' One flag per section of a new document being edited. Each starts False and is
    ''' independent of the others, so several sections can be marked as in edit at once.
    ''' </summary>
    Public bEditandoEncargantesNuevoDocumento As Boolean
    Public bEditandoColegiadosNuevoDocumento As Boolean
    Public bEditandoDatosTecnicosNuevoDocumento As Boolean
    Public bEditandoDatosEconomicosNuevoDocumento As Boolean
    Public bEditandoEstDocNuevoDocumento As Boolean
    Public bEditandoProfesionalesNuevoDocumento As Boolean

    'Substitumos el boton aceptar por el guardar
    Public bResultadoGuardar As Boolean

#End Region

#Region "Código de los miembros internos"

    'Titulo de la cabecera de la solpa
    Friend m_sTitulo As String

#End Region


#Region "Gestion menu"



    'MENÚS DE ESS

    'MENÚS DE Renuncias

    'MENÚS DE Certificado de Frabajo Ordinario

    'MENÚS DE LIBROS
#End Region
End Class
