' Builds the document form in two modes, for a new document or an existing one, and times each
' load with a stopwatch. Both expediente constructors set the new-document flag, create a
' FormDocumentosCode helper bound to this form, and call CommonInit, but in a different order. The
' new-document path builds the helper first and passes False to CommonInit. The existing-document
' path first looks up the document's title id and calls CommonInit before building the helper. The
' public WithEvents fields expose the form's main controls.
Imports System.Data.SqlClient
Imports System.IO.File
Imports Gui.Forms
Imports SolteVan.EvlaRex.Entidades
Imports WinControls
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Arquitectos
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports WinControls.ItemListView
Imports VIBlend.WinForms.Controls.vListView
Imports Syncfusion.Styles
Imports VIBlend.WinForms.Controls
Imports VIBlend.WinForms.Controls.vTreeView
Imports Syncfusion.Shared
Imports System.threading
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.InformesEImpresion
Imports System.Drawing.Printing

Partial Public Class FormDocumentos
    Inherits WinForm
    Implements IContextMenuProvider, Generic.Resources.IResourceKeys, ISolapa

#Region "Control Ventana"

    ''' <summary>
    ''' Runs only the designer setup, so no flag, helper or CommonInit call is made on this path.
    ''' </summary>
    Public Sub New()
        ' Llamada requerida por el diseñador.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal iExpediente As Integer)
        ' Timing spans designer setup and helper creation and is logged under the given label when
        ' stopped.
        Dim oSW As New Generic.ServiceComponents.Stopwatch
        oSW.Start()

        ' Llamada requerida por el diseñador.
        InitializeComponent()

        bEsDocumentoNuevo = True

        ' The helper gets only the expediente, so it has no document id to load.
        m_oFormDocumentosCode = New FormDocumentosCode(Me, iExpediente)

        CommonInit(False)
        oSW.Stop("FormDocumentos.Carga de la pantalla")
    End Sub
    Public Sub New(ByVal iExpediente As Integer, ByVal iDocumento As Integer)
        Dim oSW As New Generic.ServiceComponents.Stopwatch
        oSW.Start()

        ' Llamada requerida por el diseñador.
        InitializeComponent()

        bEsDocumentoNuevo = False

        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        ' CommonInit receives True only when the stored title id equals 219. This lookup runs
        ' before the helper exists.
        CommonInit(oDocumento.iDameIdTituloDocumento(iExpediente, iDocumento) = 219)

        m_oFormDocumentosCode = New FormDocumentosCode(Me, iExpediente, iDocumento)

        oSW.Stop("FormDocumentos.Carga de la pantalla")
    End Sub

    ''' <summary>
    ''' Limpia los recursos que está utilizando la ventana.
    ''' </summary>
    ''' <param name="disposing">True si los recursos administrados deben eliminarse; false en caso contrario.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are released only on an explicit dispose, while the base class is
        ' always called.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


#End Region

#Region "Controles Pantalla"

#Region "Propiedades en Todos"

    ''' <summary>
    ''' WithEvents lets handlers attach to these controls through Handles clauses.
    ''' </summary>
    Public WithEvents textBoxExpediente As WinTextBox
    Public WithEvents comboTrabajoDe As WinComboBox
    Public WithEvents dtPickerFechaEntrada As WinDateTimePicker
    Public WithEvents progressProcesos As WinProgressBar
    Public WithEvents dataGridColegiadosDocumento As WinDataGrid
    Public WithEvents winDataGridEncargantesDocumento As WinDataGrid
    Public WithEvents labelProcesos As WinLabel
    Public WithEvents comboTitulo As WinComboBox
    Public WithEvents TextoBoxTituloComplementario As WinTextBox
    Public WithEvents ComboEstados As WinComboBox
    Public WithEvents TextBoxUsuarioVisador As WinTextBox
    Public WithEvents ButtonGuardar As WinButton
#End Region


#End Region

#Region "Events"

#End Region

End Class
