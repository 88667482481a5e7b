' Lets the user pick a predefined filter for a searchable entity type and shows the matching rows
' in the grid inherited from FormResults. The constructor stores the entity type and user, creates
' the predefined-filters server object, and builds the filter form; the search button only shows
' that filter form. That form's Busqueda event then drives the query: ordering parameters and
' basic columns are read from the server, a paginated result table is fetched for the received
' query, the filter form is hidden, and the table is bound. Errors that were already logged are
' shown with their own message, while any other error is first sent to the remote log and then
' shown with a generic message.
Option Strict On
Option Explicit On 

Imports Gui.Forms
Imports Generic
Imports Generic.ServiceComponents
Imports System.Data.SqlClient
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents.Utilities
Imports Gui
Imports Gui.Forms.WinForm
Imports SolteVan.ComponentesDeServidor


Partial Public Class FormSobresyEtiquetas
    Inherits Generic.UtilityForms.FormResults

#Region "Atributos"
    Private m_frmCode As FormSobresyEtiquetasCode
    ''' <summary>
    ''' Kept as Object, so every use casts it back to TiposEntidadesBuscables, as the EntidadABuscar
    ''' property and the search handler do.
    ''' </summary>
    Private m_Entidad As Object
    Friend WithEvents m_oFormularioFiltros As FormFiltrosPredefinidos
    Private m_usuario As String
    ''' <summary>
    ''' Objeto que contiene el servidor de filtros predefinidos
    ''' </summary>
    Private m_oFPS As ComponentesDeServidor.FiltrosPredefinidosServidor

    ''' <summary>
    ''' Replaced on every Busqueda event with the real query text sent by the filter form, not the
    ''' text shown to the user.
    ''' </summary>
    Private m_sConsultaReal As String
    Private dTableResultados As DataTable

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor del formulario de Sobres y Etiquetas de impresión
    ''' </summary>
    Public Sub New(ByVal Entidad As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal usuario As String)

        MyBase.New()
        m_Entidad = Entidad
        m_usuario = usuario
        ' Llamada necesaria para diseñador.
        InitializeComponent()
        ' Runs after InitializeComponent so the width and anchoring changes are applied on top of
        ' the designer layout.
        PostInit()

        'Creo el objeto que se conecta al servidor
        m_oFPS = New ComponentesDeServidor.FiltrosPredefinidosServidor()

        ' Agrega cualquier inicialización después de la llamada a InitializeComponent()
        m_frmCode = New FormSobresyEtiquetasCode(Me)

        ' Built with the same entity type and user as this form, and styled and translated here so
        ' it is ready before WBBuscar first shows it.
        m_oFormularioFiltros = New FormFiltrosPredefinidos(Entidad, usuario)
        Me.m_oFormularioFiltros.ApplyStyle(EvlaRex.Constantes.oEstilo)
        Me.m_oFormularioFiltros.ChangeLanguage(Resources.ResourcesPool.Manager)


    End Sub

#End Region

#Region "Eventos del formulario"

    ''' <summary>
    ''' Cambia el aspecto del formulario y se dimensiona correctamente
    ''' </summary>
    Private Sub PostInit()

        'Redimensionados pertinentes, por defecto
        panelFill.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
        ' The form is narrowed by the right panel's width while panelFill is anchored only left
        ' and bottom, so the panel is not shrunk with the form. Full anchoring is then restored so
        ' it follows later resizes.
        Me.Width -= Me.RightPanelWidth
        panelFill.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Top Or AnchorStyles.Right
    End Sub

#End Region

#Region "Propiedades"
    Public Property EntidadABuscar() As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables
        Get
            Return CType(m_Entidad, SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables)
        End Get
        Set(ByVal Value As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables)
            m_Entidad = Value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Respuesta cuando en el panel de filtros predefinidos se pulsa sobre Búsqueda
    ''' </summary>
    Private Sub m_oFormularioFiltros_Busqueda(ByVal sConsultaReal As String, ByVal sConsultaMostradaAlUsuario As String) Handles m_oFormularioFiltros.Busqueda

        Dim oOrdenacion As DataOrdering = Nothing
        Dim i As Integer
        ' Starts at -1 and is passed with oOrdenacion to ObtenerParametrosOrdenacion. The same
        ' pair is then given to ObtenerResultadosPaginados so the results follow the entity's
        ' ordering.
        Dim iColumnaOrdenacion As Integer = -1

        Try
            'Leo y filtro las columnas que quiero visualizar
            m_sConsultaReal = sConsultaReal

            m_oFPS.ObtenerParametrosOrdenacion(CType(Me.m_Entidad, ComponentesDeServidor.Constantes.TiposEntidadesBuscables), iColumnaOrdenacion, oOrdenacion)
            Dim ColumnasLista As ArrayList = m_oFPS.ObtenerColumnasBasicas(CType(Me.m_Entidad, ComponentesDeServidor.Constantes.TiposEntidadesBuscables))
            dTableResultados = m_oFPS.ObtenerResultadosPaginados(CType(Me.m_Entidad, ComponentesDeServidor.Constantes.TiposEntidadesBuscables), m_sConsultaReal, 1, 1, Resources.ResourcesPool.ActualLanguage, iColumnaOrdenacion, oOrdenacion, -1)

            If Not ColumnasLista Is Nothing Then
                Dim nombrecolumna As String
                Dim listacolumnasvisibles As New ArrayList
                Dim index As Integer
                Dim nombreCampo As String

                For i = 0 To ColumnasLista.Count - 1
                    nombrecolumna = ColumnasLista(i).ToString

                    ' The field name is the text after the last dot; for example, "Tabla.Nombre"
                    ' gives "Nombre". A name without a dot gives -1 here, so Substring(0) keeps
                    ' the whole name.
                    index = nombrecolumna.LastIndexOf(".")
                    nombreCampo = nombrecolumna.Substring(index + 1)
                    listacolumnasvisibles.Add(dTableResultados.Columns(nombreCampo))
                Next
            End If
            ' The filter form is hidden before binding, so the grid with the new table is what
            ' remains visible.
            Me.m_oFormularioFiltros.Hide()

            'Carga de datos en el grid
            Me.Bind(dTableResultados)

        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it is only shown to the user
            ' together with its message.
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub m_oFormularioFiltros_Cerrar() Handles m_oFormularioFiltros.Cerrar
        ' Hides and then disposes the filter form when it raises Cerrar.
        If Not m_oFormularioFiltros Is Nothing Then
            Me.m_oFormularioFiltros.Hide()
            Me.m_oFormularioFiltros.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Se deshabilitan los botones que se hereda de la clase FormResults pues no los vamos a usar.
    ''' </summary>
    Private Sub FormSobresyEtiquetas_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These inherited FormResults buttons are hidden when the form loads.
        Me.buttonPrint.Visible = False
        Me.buttonPrintPreview.Visible = False
        Me.buttonSearch.Visible = False
        Me.buttonSelect.Visible = False
    End Sub

    Private Sub WBBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WBBuscar.Click
        Try
            m_oFormularioFiltros.Show()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub m_oFormularioResultados_DataSelected(ByVal DataRowsCollection As System.Collections.ArrayList) Handles MyBase.DataSelected
        ' Only the first entry of the selection is shown, so at least one selected entry is
        ' expected.
        MessageBox.Show(DataRowsCollection(0).ToString)
        Return
    End Sub
End Class

''' <summary>
''' Created by the FormSobresyEtiquetas constructor with Me. It keeps a reference to that form and
''' nothing else.
''' </summary>
Public Class FormSobresyEtiquetasCode
    ''' <summary>
    ''' Formulario al que se extenderá el código
    ''' </summary>
    Private m_frmMe As FormSobresyEtiquetas

    Public Sub New(ByVal form As FormSobresyEtiquetas)
        'Formulario que recibimos
        m_frmMe = form
    End Sub

End Class
