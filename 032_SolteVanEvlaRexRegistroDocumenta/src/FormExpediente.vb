' Holds the declarations and public properties of the expediente form, a WinForm that also
' implements IResourceKeys, IContextMenuProvider and ISolapa. The form does not keep the
' expediente and address datasets itself: the two dataset properties read them from the
' FormExpedienteCode helper in m_oMeFormExpedienteCode, so they work only once that helper is
' assigned. The expediente is identified by a numeric id, a code and an archive code, which
' outside code reads and writes through plain properties with no checks. The controls and the
' helper are declared WithEvents so handlers can bind to them with Handles clauses, while the
' context-menu items are not.
Imports Generic.Resources

Imports Generic.Security
Imports Generic.Security.Permissions

Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.RegistroDocumental.Enumerados
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Entidades

Imports System.Data.SqlClient

Imports Generic.Databases
Imports SolteVan.EvlaRex.GestionEconomica

Partial Public Class FormExpediente
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

    Implements ISolapa

#Region "Eventos"

    ''' <summary>
    ''' Indica que hay que navegar hasta un expediente
    ''' El que hace esto es Explorador
    ''' </summary>
    Public Event FormExpedienteAExplorador As FormExpedienteAExploradorEventHandler

    ''' <summary>
    ''' Cuando se hace focus en explorador hay que mostrar el documento
    ''' </summary>
    Public Event FormDocumentoFocusEnExplorador As FormDocumentoFocusEnExploradorEventHandler

    ''' <summary>
    ''' Has no comment of its own; like the two events above, only code inside FormExpediente (any
    ''' partial part of it) can raise it, while other objects subscribe with AddHandler or a Handles
    ''' clause.
    ''' </summary>
    Public Event EliminaExpediente As EliminaExpedienteEventHandler

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Backing field of IdExpediente; because it is Friend, other code in the same assembly can
    ''' write it directly and bypass the property.
    ''' </summary>
    Friend m_iIdExpediente As Int32

    ''' <summary>
    ''' Backing fields of CodigoExpediente and CodigoArchivoExpediente; both stay Nothing until
    ''' assigned, as neither has an initializer.
    ''' </summary>
    Private m_sCodigoExpediente As String
    Private m_sCodigoArchivoExpediente As String

    'Para todo lo de los expedientes ahora sobre DataManager, funcionalidad
    Private WithEvents m_oMeFormExpedienteCode As FormExpedienteCode

    ''' <summary>
    ''' Protected Friend, so derived forms and other code in the assembly can reach the same menu
    ''' group that this form uses for its context menu.
    ''' </summary>
    Protected Friend m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup

    ''' <summary>
    ''' Starts False as a Boolean default; being Friend, code elsewhere in the assembly can read or
    ''' change it.
    ''' </summary>
    Friend m_bYaFormLoad As Boolean
    Protected m_bPermisoGestionYRegistroDeDocumentos As Boolean

    'Nueva variable
    'El grid de atributos se activa desde GestorDocumental
    Protected m_bPermisosGestorDocumental As Boolean


    Protected m_bPermisosAdministracion As Boolean

    Private m_bNuevoModeloTrabajos As Boolean
    ''' <summary>
    ''' Fixed id of -1; Private, but still visible to every partial part of FormExpediente.
    ''' </summary>
    Private Const ID_EXPEDIENTE_NUEVO As Integer = -1

    ''' <summary>
    ''' Backing field of sTituloExped; only this class can assign it.
    ''' </summary>
    Private m_sTitulo As String

#Region "SubMenuesFixed"
    ''' <summary>
    ''' The menu items here are not declared WithEvents, so no Handles clause can bind to their
    ''' events; any handler has to be attached with AddHandler.
    ''' </summary>
    Protected Friend WinMenuEditarDatos As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuEditarDirecciones As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuEditarIncidencias As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuEditarOrdenes As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuExpedientesRelacionados As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuNuevoDocumento As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuNuevaComunicacionEncargo As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuEstructuraDocumental As Gui.Forms.WinXPContextMenuItem

    Protected Friend WinMenuExpedientesSuperficies As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuHistorialColegiados As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuHistorialEncargantes As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuExportarExpediente As Gui.Forms.WinXPContextMenuItem

    Protected Friend WinMenuRefrescar As Gui.Forms.WinXPContextMenuItem

    Protected Friend WinMenuExpedienteAnterior As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuExpedienteSiguiente As Gui.Forms.WinXPContextMenuItem

    Protected Friend WinMenuExpedienteEliminar As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuClonarExpediente As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuIncidenciasAntiguas As Gui.Forms.WinXPContextMenuItem

    Protected Friend WinMenuResumenDatosTecnicos As Gui.Forms.WinXPContextMenuItem

    Friend WinMenuDocumentosTitulares As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuDocumentosResincronizar As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuObrasEncarganteMunicipio As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuAvisosExpedientes As Gui.Forms.WinXPContextMenuItem
    'Para expedientes en almacen
    Friend WinMenuRecuperarArchivo As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuAsesoria As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuDocumentacion As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuDocumentacionFisica As Gui.Forms.WinXPContextMenuItem

#End Region

#End Region
    Protected Friend WinMenuExpedienteAnteriorEnArchivo As Gui.Forms.WinXPContextMenuItem
    ''' <summary>
    ''' Unlike the menu items, these controls are WithEvents, so methods in any partial part of the
    ''' form can handle their events with Handles clauses.
    ''' </summary>
    Friend WithEvents ImageListDirecciones As System.Windows.Forms.ImageList
    Friend WithEvents GroupBoxObservaciones As Gui.Forms.WinGroupBox
    Friend WithEvents WinLabelTipoObraAutorizacionMunicipal As Gui.Forms.WinLabel
    Friend WithEvents groupgridatributos As Gui.Forms.WinGroupBox
    Friend WithEvents WinLinkLabeInfoExpurgo As Gui.Forms.WinLinkLabel
    Protected Friend WinMenuExpedienteSiguienteEnArchivo As Gui.Forms.WinXPContextMenuItem

    ''' <summary>
    ''' Container for components that need disposal, as in the usual Windows Forms designer layout.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents WinLabelTitulo As Gui.Forms.WinLabel
    Friend WithEvents WinLabelEstado As Gui.Forms.WinLabel
    Friend WithEvents WinComboBoxEstado As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelFEntrada As Gui.Forms.WinLabel
    Friend WithEvents WinDateTimePickerEntrada As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinLabelFCierre As Gui.Forms.WinLabel
    Friend WithEvents WinDateTimePickerCierre As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinGroupBoxTipologias As Gui.Forms.WinGroupBox
    Friend WithEvents WinLabelClaseEncargo As Gui.Forms.WinLabel
    Friend WithEvents WinComboBoxClaseEncargo As Gui.Forms.WinComboBox
    Friend WithEvents WinComboBoxTipoTrabajo As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelTipoTrabajo As Gui.Forms.WinLabel
    Friend WithEvents WinLabelTipologia As Gui.Forms.WinLabel
    Friend WithEvents WinLabelTarifa As Gui.Forms.WinLabel
    Friend WithEvents WinComboBoxTarifas As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelTipoEncargante As Gui.Forms.WinLabel
    Friend WithEvents WinComboTreeTipologia As Gui.Forms.WinComboTree
    Friend WithEvents WinComboTreeTipoEncargante As Gui.Forms.WinComboTree
    Friend WithEvents WinLabelCodigo As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxObservaciones As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelObservaciones As Gui.Forms.WinLabel
    Friend WithEvents WinProgressBarFases As Gui.Forms.WinProgressBar
    Friend WithEvents WinLabelCodigoEstudio As Gui.Forms.WinLabel
    Friend WithEvents pictureColegiados As Gui.Forms.WinPictureBox
    Friend WithEvents pictureEncargantes As Gui.Forms.WinPictureBox
    Friend WithEvents WinToolTipExpediente As Gui.Forms.WinToolTip
    Friend WithEvents pictureDocumentos As Gui.Forms.WinPictureBox
    Friend WithEvents ImageListDocumentos As System.Windows.Forms.ImageList
    Friend WithEvents dataGridEncargantes As Gui.Forms.WinDataGrid
    Friend WithEvents LabelAntecedente As Gui.Forms.WinLabel
    Friend WithEvents ComboBoxAlmacen As Gui.Forms.WinComboBox
    Friend WithEvents labelAlmacen As Gui.Forms.WinLabel
    Friend WithEvents WinPictureExp As Gui.Forms.WinPictureBox

    Friend WithEvents winButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton

    Friend WithEvents labeldocumentos As Gui.Forms.WinLabel
    Friend WithEvents LabelEncargantes As Gui.Forms.WinLabel
    Friend WithEvents LabelColegiados As Gui.Forms.WinLabel

    Friend WithEvents labelCodigoArchivo As Gui.Forms.WinLabel
    Friend WithEvents WinGroupboxArchivo As Gui.Forms.WinGroupBox

    ''' <summary>
    ''' Returns the helper's m_dSetExpediente rather than a field of the form, so reading it while
    ''' m_oMeFormExpedienteCode is Nothing throws NullReferenceException; the caller gets the same
    ''' DataSet object the helper holds, so changes made through it are visible to the helper.
    ''' </summary>
    Public ReadOnly Property dSetExpediente() As System.Data.DataSet
        Get
            Return m_oMeFormExpedienteCode.m_dSetExpediente
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as dSetExpediente, reading the helper's m_dSetDirecciones, with the same
    ''' dependence on the helper being assigned first.
    ''' </summary>
    Public ReadOnly Property dSetDirecciones() As System.Data.DataSet
        Get
            Return m_oMeFormExpedienteCode.m_dSetDirecciones
        End Get
    End Property

    ''' <summary>
    ''' Read-only from outside; the value is Nothing until code in this class sets m_sTitulo.
    ''' </summary>
    Public ReadOnly Property sTituloExped() As String
        Get
            Return m_sTitulo
        End Get
    End Property

    ''' <summary>
    ''' The setter stores any Int32 as given, including ID_EXPEDIENTE_NUEVO or negative values, with
    ''' no validation and no refresh of the form.
    ''' </summary>
    Public Property IdExpediente() As Int32
        Get
            Return m_iIdExpediente
        End Get
        Set(ByVal value As Int32)
            m_iIdExpediente = value
        End Set
    End Property

    ''' <summary>
    ''' Plain wrapper over m_sCodigoExpediente; Nothing and empty strings are accepted without
    ''' checks.
    ''' </summary>
    Public Property CodigoExpediente() As String
        Get
            Return m_sCodigoExpediente
        End Get
        Set(ByVal value As String)
            m_sCodigoExpediente = value
        End Set
    End Property

    ''' <summary>
    ''' Plain wrapper over m_sCodigoArchivoExpediente with no validation, so setting it does not by
    ''' itself touch any control.
    ''' </summary>
    Public Property CodigoArchivoExpediente() As String
        Get
            Return m_sCodigoArchivoExpediente
        End Get
        Set(ByVal value As String)
            m_sCodigoArchivoExpediente = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only because the backing field is private; it reads False until code in this class
    ''' assigns it.
    ''' </summary>
    Public ReadOnly Property bNuevoModeloTrabajos() As Boolean
        Get
            Return m_bNuevoModeloTrabajos
        End Get
    End Property
End Class
