' Declares the state of one partial form class that inherits WinForm and implements four
' interfaces, including the IBuscador event it raises. An object declared WithEvents holds
' separate code for the form, so handlers in the class can react to its events. Integer ids,
' permission flags and a required-fields flag sit beside many context menu items and input
' controls. Every flag and id keeps its language default until other parts of the class assign it.
Imports Generic.DataManager
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Databases
Imports Gui.Forms
Imports System.Windows.Forms
Imports SolteVan.EvlaRex.Entidades
Imports Gui

Partial Public Class FormFichaArquitecto
    Inherits Gui.Forms.WinForm
    Implements IResourceKeys, IContextMenuProvider, IBuscador, ISolapa


#Region " Variables privadas a la clase"

    '   Códigos de las distintas pantallas en las que ser visualiza el Arquitecto
    Private WithEvents m_oMeFormFichaArquitectoCode As FormFichaArquitectoCode
    ''' <summary>
    ''' Private Integer, so it reads 0 until the class sets it.
    ''' </summary>
    Private m_iIdColegiado As Integer
    ''' <summary>
    ''' Public field, so any code holding the form can read or overwrite it directly, with no
    ''' validation.
    ''' </summary>
    Public m_iIdEntidad As Integer

    ''' <summary>
    ''' Protected, so forms that inherit from this one can reach the same context menu group.
    ''' </summary>
    Protected m_WXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' Protected Friend makes it visible to derived forms and to the rest of the assembly; it
    ''' starts False.
    ''' </summary>
    Protected Friend m_bAltapropietario As Boolean
    ''' <summary>
    ''' These four permission flags are private Booleans, so each starts False until the class sets
    ''' it.
    ''' </summary>
    Private m_bPermisoGestionArquitecto As Boolean
    Private m_bPermisoGestionAdministradorGlobal As Boolean
    Private m_bPermisoGestionEconomica As Boolean
    Private m_bPermisoGestionRegistroDocs As Boolean

    ''' <summary>
    ''' Private String that stays Nothing until assigned.
    ''' </summary>
    Private m_sTitulo As String

    ''' <summary>
    ''' Compile-time constant visible only inside this class.
    ''' </summary>
    Private Const KEY_EXISTENTE As String = "existente"
#End Region

#Region " Variables Protected friend "

    '   Menu de contexto para gestionar la formación del Arquitecto
    Protected Friend WXPMenuFormacion As WinXPContextMenu

    ''' <summary>
    ''' Starts False, so the required fields count as unfilled until something in the assembly or a
    ''' derived form sets this.
    ''' </summary>
    Protected Friend m_bCamposObligatoriosRellenos As Boolean

#End Region

    '   definimos el evento para que el FormListadoAqruitectos se suscriba a él.
    Public Event ElementosSelecionados As IBuscador.ElementosSelecionadosEventHandler Implements IBuscador.ElementosSelecionados


#Region " Código generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' WithEvents lets Handles clauses in this class bind to each item's events. Protected Friend
    ''' exposes the items to derived forms and to the assembly.
    ''' </summary>
    Protected Friend WithEvents WinMenuEditarDatos As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarDirecciones As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarTelefonos As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarMails As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarAvisos As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuCambioNif As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarEstatusLaboral As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarEstatusColegial As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarSociedades As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuSeguros As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuRegistroSociedad As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarEstatusHabilitado As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarObrasHabilitados As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarTitulos As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarEspecialidades As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarIncompatibilidades As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarSanciones As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarCuentas As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarDescuentosPersonales As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarCargos As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarCobrosPagos As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarEstatusPagos As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuNuevaLiquidacion As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerExpedientes As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerDocumentos As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerFotoMayorTamano As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarDatosPublicos As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarOtrosDatos As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarProtecciondeDatos As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuImprimirSobres As WinXPContextMenuItem
    ''' <summary>
    ''' Only Friend, unlike the items above, so a derived form outside this assembly cannot reach
    ''' this item.
    ''' </summary>
    Friend WithEvents WinMenuVerConsultas As WinXPContextMenuItem

    ''' <summary>
    ''' Container for designer-created components; it is Nothing until assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend WithEvents controls are reachable anywhere in the assembly, and their events can be
    ''' handled with Handles clauses here.
    ''' </summary>
    Friend WithEvents WinComboBoxDelegacion As Gui.Forms.WinComboBox
    Friend WithEvents WinComboBoxEstado As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelDelegacion As Gui.Forms.WinLabel
    Friend WithEvents WinLabelEstado As Gui.Forms.WinLabel
    Friend WithEvents WinLabelAlta As Gui.Forms.WinLabel
#Region "variables a guardar                "
    ''' <summary>
    ''' This group of combo boxes, text boxes and labels is declared like the other controls; the
    ''' region only groups them in the source.
    ''' </summary>
    Friend WithEvents WinComboBoxColOrigen As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelColOrigen As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxNumConSup As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelNumConSuperior As Gui.Forms.WinLabel
    Friend WithEvents WinComboBoxTipoColegiado As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelTipColegiado As Gui.Forms.WinLabel
    Friend WithEvents WinLabelNumColegiado As Gui.Forms.WinLabel
#End Region
    Friend WithEvents WinLabelCodOrigen As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxCodOrigen As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelGestionCobro As Gui.Forms.WinLabel
    Friend WithEvents WinComboBoxGesCobro As Gui.Forms.WinComboBox
    Friend WithEvents WinComboBoxSituacion As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelSituacion As Gui.Forms.WinLabel
    Friend WithEvents WinCheckBoxExtranjero As Gui.Forms.WinCheckBox
    Friend WithEvents WinCheckBoxHabilitado As Gui.Forms.WinCheckBox
    Friend WithEvents WinComboBoxBajas As Gui.Forms.WinComboBox
    Friend WithEvents WinDateTimePickerAlta As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinLabelNColAnteriores As Gui.Forms.WinLabel
    ''' <summary>
    ''' Standard Windows Forms dialog that shows an on-screen preview of a print document before it
    ''' is printed.
    ''' </summary>
    Friend WithEvents PrintPreviewDialogArquitecto As System.Windows.Forms.PrintPreviewDialog
    ''' <summary>
    ''' Lower-case names here follow the same Friend WithEvents pattern as the other controls.
    ''' </summary>
    Friend WithEvents textNumCol As Gui.Forms.WinTextBox
    Friend WithEvents winComboBoxEstatusPagos As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelColActual As Gui.Forms.WinLabel
    Friend WithEvents textNumColActual As Gui.Forms.WinTextBox
    ''' <summary>
    ''' Label field; whatever it shows depends on how the class sets it.
    ''' </summary>
    Friend WithEvents labelSuspendido As Gui.Forms.WinLabel

#End Region

End Class
