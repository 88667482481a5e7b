' Holds the fields, controls and constructors of an edit form for a record identified by an
' integer id, where -1 marks a record not yet saved. Every constructor sets the id first, then
' runs InitializeComponent and then CommonInit. CommonInit builds the companion FormGCEdicionCode
' object around this form, loads permissions, builds the context menu and derives FormId from the
' id. The two-string constructor also keeps two text values, and Dispose releases the designer
' container before calling the base form.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports Generic
Imports Generic.Log

Partial Public Class FormGCEdicion
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' Id of the record being edited; it stays ID_GC_NUEVO (-1) unless a stored id is passed in,
    ''' and CommonInit reads it to build FormId.
    ''' </summary>
    Friend m_iIdGC As Integer
    ''' <summary>
    ''' Companion object created in CommonInit with a reference to this form; WithEvents lets this
    ''' form handle the events it raises.
    ''' </summary>
    Private WithEvents m_frmCode As FormGCEdicionCode
    Protected Friend m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup
    Friend WinMenuRefrescar As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuNuevo As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuNuevaAccion As Gui.Forms.WinXPContextMenuItem
    Friend WinMenueditarAcciones As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuNuevoUsuario As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuEditarUsuarios As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuAnterior As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuSiguiente As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuEditar As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuCerrar As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuEliminar As Gui.Forms.WinXPContextMenuItem
    Friend m_sExpediente As String
    Friend m_sIdDocumento As String

    ''' <summary>
    ''' Reads and writes m_iIdGC directly; assigning it does not itself recompute FormId, which is
    ''' built from the id during construction.
    ''' </summary>
    Public Overloads Property IdGC() As Integer
        Get
            IdGC = m_iIdGC
        End Get
        Set(ByVal Value As Integer)
            m_iIdGC = Value
        End Set
    End Property
    Friend Const ID_GC_NUEVO As Integer = -1

    Private m_sTitulo As String

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents winButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents labelUsuarioCreador As Gui.Forms.WinLabel
    Friend WithEvents labelAmbito As Gui.Forms.WinLabel
    Friend WithEvents textboxDescripcion As Gui.Forms.WinTextBox
    Friend WithEvents WinDateTimePickerFCierre As Gui.Forms.WinDateTimePicker
    Friend WithEvents comboProcesos As Gui.Forms.WinComboBox
    Friend WithEvents comboEstadoResolucion As Gui.Forms.WinComboBox
    Friend WithEvents comboEstado As Gui.Forms.WinComboBox
    Friend WithEvents comboPrioridad As Gui.Forms.WinComboBox
    Friend WithEvents labelPrioridad As Gui.Forms.WinLabel
    Friend WithEvents comboUsuarioApertura As Gui.Forms.WinComboBox
    Friend WithEvents comboUsuarioCierre As Gui.Forms.WinComboBox
    Friend WithEvents comboUsuarioActual As Gui.Forms.WinComboBox
    Friend WithEvents LabelUsuariorevisor As Gui.Forms.WinLabel
    Friend WithEvents comboUsuarioRevisor As Gui.Forms.WinComboBox
    Friend WithEvents comboTipoDeteccion As Gui.Forms.WinComboBox
    Friend WithEvents textBoxCausas As Gui.Forms.WinTextBox
    Friend WithEvents textboxSolucion As Gui.Forms.WinTextBox
    Friend WithEvents TextBoxObservaciones As Gui.Forms.WinTextBox
    Protected Friend WithEvents TextBoxCodigoIncidencia As Gui.Forms.WinTextBox
    Friend WithEvents textboxNCRelacionada As Gui.Forms.WinTextBox
    Friend WithEvents labelNcRelacionada As Gui.Forms.WinLabel
    Friend WithEvents CheckBoxEficaz As Gui.Forms.WinCheckBox
    Friend WithEvents labelCodigo As Gui.Forms.WinLabel
    Friend WithEvents GridUsuariosResponsables As Gui.Forms.WinDataGrid
    Public WithEvents GridAcciones As Gui.Forms.WinDataGrid
    Friend WithEvents comboAmbito As Gui.Forms.WinComboBox
    Friend WithEvents textboxcolegiado As Gui.Forms.WinTextBox

    Public Sub New()
        MyBase.New()
        m_iIdGC = ID_GC_NUEVO
        'llamada al diseñador de windows Forms
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponents()
        CommonInit()
    End Sub
    Public Sub New(ByVal sExpediente As String, ByVal sIdDocumento As String)
        MyBase.New()
        m_iIdGC = ID_GC_NUEVO
        'llamada al diseñador de windows Forms
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponents()
        CommonInit()
        ' These two values are stored after CommonInit returns, so the setup it performs runs
        ' while both fields are still Nothing.
        m_sExpediente = sExpediente
        m_sIdDocumento = sIdDocumento

    End Sub
    Public Sub New(ByVal iIdGG As Integer)
        MyBase.New()
        m_iIdGC = iIdGG
        ' FormId is set here before the designer runs, and CommonInit sets it again to the same
        ' value; for iIdGG = 42 both give "SGC42".
        FormId = "SGC" & iIdGG
        'llamada al diseñador de windows Forms
        InitializeComponent()

        CommonInit()

    End Sub


    ''' <summary>
    ''' Runs after InitializeComponent and after m_iIdGC has been set, so FormId reflects the chosen
    ''' id; a new form gets "SGC-1".
    ''' </summary>
    Private Sub CommonInit()
        SetResourceKeys()
        ' The code object receives this form, and it is created after the designer controls exist.
        m_frmCode = New FormGCEdicionCode(Me)
        CargarPermisos()
        InitWXPContextMenu()
        FormId = "SGC" & m_iIdGC.ToString

    End Sub


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' The designer components are released only on an explicit dispose, while the base class
        ' is called in both cases.
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If

        End If

        MyBase.Dispose(disposing)

    End Sub
End Class
