' Holds the event wiring and the context menu for a Windows form that edits professional societies
' and their members, while all of its work is done by a FormSociedadesProfesionalesCode object.
' The four-argument constructor stores the member id, member type, name and NIF, builds that
' object with them, then creates the controls, resource keys and context menu in that order. Every
' grid, button, checkbox, menu and search-panel handler forwards to a method on the code object
' inside the same try/catch, so no exception escapes to WinForms. A LogSavedException shows its
' own message; any other exception is first written to the remote log and then shown as the
' default error. The code object's FormShow event comes back through OnFormShow, and IBuscador
' selections are passed on by raising ElementosSelecionados.
Imports System.Xml.Serialization
Imports System
Imports System.Windows.Forms
Imports System.Data

Imports Generic
Imports SolteVan.ComponentesDeServidor.Servidores
Imports SolteVan.ComponentesDeServidor.Constantes

Imports Generic.Log
Imports Generic.Log.Client.LogClient
Imports Generic.UtilityForms

Imports Gui
Imports Gui.Forms
Imports Gui.Forms.WinMsgForm

Imports System.Drawing

Partial Public Class FormSociedadesProfesionales
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, IContextMenuProvider, IBuscador

    ''' <summary>
    ''' Friend, so other code in the assembly can reach these items. Both stay Nothing when TORNERA
    ''' is True, and m_WinMenuItemNuevoSocio is also Nothing unless the member type is 3 or 4.
    ''' </summary>
    Friend m_WinMenuItemNuevoSocioCol As WinXPContextMenuItem
    Friend m_WinMenuItemNuevoSocio As WinXPContextMenuItem
    Private m_WXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' Read by InitWXPContextMenu during construction, so changing Id_Tipo_Colegiado later does not
    ''' add or remove the professional menu item.
    ''' </summary>
    Private m_Id_Tipo_Colegiado As Integer
    Private m_iIdColegiadoSeleccionado As Integer
    Private m_IdColegiado As Integer
    ''' <summary>
    ''' WithEvents, so the Handles clause on m_oMeFormFichaBancoCode_FormShow attaches as soon as
    ''' the constructor assigns this field.
    ''' </summary>
    Friend WithEvents m_oFormSociedadesCode As FormSociedadesProfesionalesCode
    ''' <summary>
    ''' Raised only from LevantarElementosSeleccionados, with the searched entity type and the
    ''' selected rows unchanged.
    ''' </summary>
    Event ElementosSelecionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As Collections.ArrayList) Implements IBuscador.ElementosSelecionados
    Private m_sDenominacion As String
    Private m_sNIF As String
    ''' <summary>
    ''' Returned by FormTitle and set only through EstablecerTitulo, so the title is Nothing until
    ''' the code object calls that method.
    ''' </summary>
    Private m_sTitulo As String
    ''' <summary>
    ''' Stays False until the code object's load step returns without throwing. The two radio-button
    ''' handlers check it, so checked-state changes made before or during load do not reach the code
    ''' object.
    ''' </summary>
    Private m_bLanzarevento As Boolean

    ''' <summary>
    ''' Friend so code elsewhere in the assembly can size the form. The two heights differ by 592 -
    ''' 350 = 242.
    ''' </summary>
    Friend Const ANCHO As Integer = 872
    Friend Const ALTOCONTRAIDO As Integer = 350
    Friend Const ALTOEXTENDIDO As Integer = 592

    ''' <summary>
    ''' Builds only the controls. The code object, resource keys and context menu are left unset, so
    ''' WinContextMenu returns Nothing and every forwarding handler would hit a null code object.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Base-class override. It gives back whatever EstablecerTitulo last stored, or Nothing before
    ''' that.
    ''' </summary>
    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Return m_sTitulo
        End Get
    End Property

    Public Property Id_Tipo_Colegiado() As Integer
        Get
            Return m_Id_Tipo_Colegiado
        End Get
        Set(ByVal Value As Integer)
            m_Id_Tipo_Colegiado = Value
        End Set
    End Property

    ''' <summary>
    ''' The code object received this id by value at construction, so setting the property
    ''' afterwards changes only this field.
    ''' </summary>
    Public Property Id_Colegiado() As Integer
        Get
            Return m_IdColegiado
        End Get
        Set(ByVal Value As Integer)
            m_IdColegiado = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs its steps in a fixed order. The fields are assigned first because the code object and
    ''' InitWXPContextMenu both read them.
    ''' </summary>
    Public Sub New(ByVal Id_Colegiado As Integer, ByVal Id_Tipo_Colegiado As Integer, ByVal sDenominacion As String, ByVal sNIF As String)

        MyBase.New()

        m_IdColegiado = Id_Colegiado
        m_Id_Tipo_Colegiado = Id_Tipo_Colegiado
        m_sNIF = sNIF
        m_sDenominacion = sDenominacion

        ' Assigning the WithEvents field here hooks FormShow. At this point InitializeComponent
        ' has not run yet, so the form's controls do not exist while the code object is being
        ' built.
        m_oFormSociedadesCode = New FormSociedadesProfesionalesCode(Me, m_IdColegiado, m_sDenominacion, m_sNIF)
        InitializeComponent()

        ' Writes resource keys onto controls that InitializeComponent creates, so it must come
        ' after that call.
        Me.SetResourceKeys()
        ' Must follow the assignment of m_Id_Tipo_Colegiado, because the menu's item list depends
        ' on it.
        Me.InitWXPContextMenu()

    End Sub

    ''' <summary>
    ''' The group is returned as a WinPanel, which the IContextMenuProvider host displays.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds a group of up to two menus. The first holds the member actions and the second holds
    ''' refresh.
    ''' </summary>
    Private Sub InitWXPContextMenu()

        m_WXPcontextMenu = New WinXPContextMenuGroup
        Dim winMenu As New WinXPContextMenu

        ' When TORNERA is True, winMenu gets no items but is still added to the group
        ' below, and no refresh menu is added.
        If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then
            winMenu.ResourceKeyForText = "TextSocios"
            winMenu.AddMenuItem("TextIrAFicha", AddressOf MenuAbrirFichaArquitecto)
            m_WinMenuItemNuevoSocioCol = winMenu.AddMenuItem("TextAgregarColegiado", AddressOf MenuAgregarColegiado_Click)
            ' Or evaluates both comparisons. For example, type 4 gives four items in the first
            ' menu (open record, add member, add professional, view administrator), while type 2
            ' gives three.
            If Id_Tipo_Colegiado = 3 Or Id_Tipo_Colegiado = 4 Then
                m_WinMenuItemNuevoSocio = winMenu.AddMenuItem("TextAgregarProfesional", AddressOf MenuAgregarprofesional_Click)
            End If
            winMenu.AddMenuItem("TextVerDatosAdministrador", AddressOf MenuVerdatosAdministrador_Click)
        End If

        m_WXPcontextMenu.AddContextMenu(winMenu)

        ' Tested again because winMenu is added to the group whatever the flag is. When TORNERA is
        ' True, the group ends up with one empty menu and no refresh entry.
        If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then
            Dim MenuVacio As New WinXPContextMenu
            MenuVacio.ResourceKeyForText = "TextVacio"
            MenuVacio.AddMenuItem("Textrefrescar", AddressOf MenuRefrescar)
            m_WXPcontextMenu.AddContextMenu(MenuVacio)
        End If

    End Sub

#Region " Eventos Formulario "

    ''' <summary>
    ''' Sets the pattern that every handler below repeats. The call goes to the code object, a
    ''' LogSavedException shows its message, and any other exception is logged remotely before the
    ''' generic error is shown.
    ''' </summary>
    Private Sub gridSociedades_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridSociedades.PrepareViewStyleInfo
        Try
            m_oFormSociedadesCode.gridSociedades_PrepareViewStyleInfo(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSociedades_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridSociedades.CurrentCellChanged
        Try
            m_oFormSociedadesCode.GridSociedades_CurrentCellChanged()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Delegates the whole load to the code object. Only if that returns normally are the
    ''' radio-button handlers allowed to forward.
    ''' </summary>
    Private Sub FormSociedades_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oFormSociedadesCode.FormSociedades_Load()
            ' Placed after the load call, so a load that throws leaves the flag False and the
            ' radio buttons stay inert for the life of the form.
            m_bLanzarevento = True
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the grid's sender and row arguments through as they are, so the code object can act
    ''' on the row before it is inserted.
    ''' </summary>
    Private Sub gridSociedades_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridSociedades.RowInserting
        Try
            m_oFormSociedadesCode.gridSociedades_RowInserting(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " Manejador Menu"

    ''' <summary>
    ''' Attached by AddressOf to the TextAgregarColegiado menu item in InitWXPContextMenu, not
    ''' through a Handles clause.
    ''' </summary>
    Private Sub MenuAgregarColegiado_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormSociedadesCode.MenuAgregarColegiado_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Reachable only through the menu item that exists for member types 3 and 4.
    ''' </summary>
    Private Sub MenuAgregarprofesional_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormSociedadesCode.MenuAgregarProfesional_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuVerdatosAdministrador_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormSociedadesCode.MenuVerDatosAdministrador()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Me.m_oFormSociedadesCode.butonCancelar_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Calls the same code-object method as the add-member menu item and has no Handles clause of
    ''' its own.
    ''' </summary>
    Private Sub butonAgregarSociedad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormSociedadesCode.MenuAgregarColegiado_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the form and its flag, as raised by the code object, to the base OnFormShow, so that
    ''' the base form displays child forms.
    ''' </summary>
    Private Sub m_oMeFormFichaBancoCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oFormSociedadesCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' btSave carries the TextConfirmar caption and maps to butonAceptar_Click.
    ''' </summary>
    Private Sub btSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSave.Click
        Try
            Me.m_oFormSociedadesCode.butonAceptar_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' btCancel, captioned TextCancelar, maps to butonSalir_Click. buttonCancelar, captioned
    ''' TextFinalizar, maps to butonCancelar_Click instead, so do not swap them by caption.
    ''' </summary>
    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Try
            Me.m_oFormSociedadesCode.butonSalir_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Called by the code object to set the text that FormTitle returns.
    ''' </summary>
    Friend Sub EstablecerTitulo(ByVal sTitulo As String)
        Try
            m_sTitulo = sTitulo
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Attached to the TextIrAFicha item of the member menu.
    ''' </summary>
    Friend Sub MenuAbrirFichaArquitecto(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFormSociedadesCode.MenuAbrirFicha()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub MenuVerDatosSociedad(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFormSociedadesCode.MenuVerDatosSociedad()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Attached to the Textrefrescar menu item and also called by RefrescarPantalla, so both
    ''' refresh paths end in Refrescar on the code object.
    ''' </summary>
    Friend Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFormSociedadesCode.Refrescar()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Shares its target with checkboxHistorico_CheckedChanged.
    ''' </summary>
    Friend Sub MenuHistorialSociedad(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFormSociedadesCode.VerHistorialSociedadesCaracteristicas()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub MenuHistorialMiembros(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the society's record through the code object. It is not attached to either menu built
    ''' in InitWXPContextMenu.
    ''' </summary>
    Friend Sub MenuAbrirFichaSociedad(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFormSociedadesCode.MenuAbrirFichaSociedad()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' buttonAceptarProfesional is captioned TextAniadir. It adds the member entered in the
    ''' member-data group through the code object.
    ''' </summary>
    Private Sub ButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptarProfesional.Click
        Try
            Me.m_oFormSociedadesCode.buttonAceptarProfesional_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes all six search results through unchanged, including the filter and the ordering
    ''' column and direction, so the code object can redisplay or reorder them.
    ''' </summary>
    Private Sub PanelBusquedaSencilla_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering) Handles PanelBusquedaSencilla.ResultadosDisponibles
        Try
            m_oFormSociedadesCode.PanelBusquedaSencilla_ResultadosDisponibles(dTablaResultados, iCuentaResultados, dColumnasBasicas, sFiltro, iOrderingColumn, iOrderingDirection)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub PanelBusquedaSencilla_MostrarBusquedaAvanzada(ByVal iEntidad As Integer) Handles PanelBusquedaSencilla.MostrarBusquedaAvanzada
        Try
            ' CType of an Integer to an enum does no range check, so any integer the panel sends
            ' arrives as a TiposEntidadesBuscables value, even one that is not defined.
            m_oFormSociedadesCode.PanelBusquedaSencilla_MostrarBusquedaAvanzada(CType(iEntidad, SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables))
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' IBuscador entry point. RaiseEvent calls subscribers synchronously, so an exception thrown in
    ''' a subscriber is caught and reported here.
    ''' </summary>
    Friend Sub LevantarElementosSeleccionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As Collections.ArrayList) Implements IBuscador.LevantarElementosSeleccionados
        Try
            RaiseEvent ElementosSelecionados(iEntidadBuscada, DataRowsCollection)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub textboxpatrimonio_TextIsNotNumberException(ByVal sMessage As String) Handles TextBoxPatrimonio.TextIsNotNumberException
        Try
            ' Passes the text box itself along with the message, so the code object knows which
            ' control rejected the input.
            m_oFormSociedadesCode.TextIsNotNumberException(Me.TextBoxPatrimonio, sMessage)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " Metodos Generados "

    ''' <summary>
    ''' Assigns keys only; the text shown comes from the resource pool. TextFechaInicial,
    ''' TextFechaFinal, TextCancelar and TextHistorico are each reused on more than one control.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            btSave.ResourceKeyForText = "TextConfirmar"
            btRejectChanges.ResourceKeyForText = "TextRejectChanges"
            Me.ResourceKeyForText = "TextColSociedades"
            btCancel.ResourceKeyForText = "TextCancelar"
            labelColegio.ResourceKeyForText = "TextColegio"
            labelNumCol.ResourceKeyForText = "TextNumColegiado"
            Labelprofesion.ResourceKeyForText = "TextProfesion"
            labelPorcentaje.ResourceKeyForText = "TextPorcentaje"
            labelFechaInicial.ResourceKeyForText = "TextFechaInicial"
            checkBoxAdmin.ResourceKeyForText = "TextAdministrador"
            buttonAceptarProfesional.ResourceKeyForText = "TextAniadir"
            checkBoxProfesional.ResourceKeyForText = "Textprofesional"
            checkboxArquitecto.ResourceKeyForText = "TextArquitecto"
            buttonCancelar.ResourceKeyForText = "TextFinalizar"
            groupboxdatosmiembro.ResourceKeyForText = "TextDatosSocio"
            groupboxSociedades.ResourceKeyForText = "TextCaracteristicas"
            labelPatrimonio.ResourceKeyForText = "TextPatrimonio"
            LabelActividad.ResourceKeyForText = "TextActividad"
            labelDuracionRepresentacion.ResourceKeyForText = "TextDuracionRepresentacion"
            LabelDuracionSociedad.ResourceKeyForText = "TextDuracionSociedad"
            labelFechaFinalRepresentacion.ResourceKeyForText = "TextFechaFinal"
            labelFechaInicialRepresentacion.ResourceKeyForText = "TextFechaInicial"
            labelFechaFinalSociedad.ResourceKeyForText = "TextFechaFinal"
            labelFechaInicialSociedad.ResourceKeyForText = "TextFechaInicial"
            buttonCancelDatosSociedad.ResourceKeyForText = "TextCancelar"
            buttonAceptarDatosSociedad.ResourceKeyForText = "TextGuardar"
            labelMotivo.ResourceKeyForText = "TextTipoModificacion"
            rbtVigentes.ResourceKeyForText = "TextVigentes"
            rbtEliminados.ResourceKeyForText = "TextHistorico"
            checkboxHistorico.ResourceKeyForText = "TextHistorico"
            lblEuros.ResourceKeyForText = "TextLabelEuros"
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Calls the base first, so the controls whose keys were set above get their new text, then
    ''' lets the code object update what it manages itself.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            m_oFormSociedadesCode.ChangeLanguage()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Cancels edits to the society characteristics group through the code object.
    ''' </summary>
    Private Sub buttonCancelDatosSociedad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelDatosSociedad.Click
        Try
            m_oFormSociedadesCode.buttonCancelDatosSociedad_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the society characteristics through the code object. Validation, such as for
    ''' patrimonio, happens there.
    ''' </summary>
    Private Sub buttonAceptarDatosSociedad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptarDatosSociedad.Click
        Try
            m_oFormSociedadesCode.buttonAceptarDatosSociedad_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Handled here rather than in the code object. A ticked box sets the profession field to None,
    ''' and a clear box makes it Mandatory.
    ''' </summary>
    Private Sub checkBoxProfesional_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkBoxProfesional.CheckedChanged
        Try
            If checkBoxProfesional.Checked Then
                TextBoxProfesion.CurrentEditionMode = EditionModes.None
            Else
                TextBoxProfesion.CurrentEditionMode = EditionModes.Mandatory
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards with no arguments, so the code object reads the checkbox state itself.
    ''' </summary>
    Private Sub checkboxArquitecto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkboxArquitecto.CheckedChanged
        Try
            m_oFormSociedadesCode.checkboxArquitecto_CheckedChanged()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards with no arguments, so the code object reads the checkbox state itself, as it does
    ''' for the architect box.
    ''' </summary>
    Private Sub checkBoxAdmin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkBoxAdmin.CheckedChanged
        Try
            m_oFormSociedadesCode.checkboxAdministrador_CheckedChanged()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both when the radio becomes checked and when it becomes unchecked. Once
    ''' loaded, each switch can therefore reach the code object from both radio handlers.
    ''' </summary>
    Private Sub rbtVigentes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtVigentes.CheckedChanged
        Try
            If m_bLanzarevento Then
                m_oFormSociedadesCode.rbtvigentes_CheckedChanged()
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Guarded by the same load flag as rbtVigentes_CheckedChanged.
    ''' </summary>
    Private Sub rbtEliminados_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtEliminados.CheckedChanged
        Try
            If m_bLanzarevento Then
                m_oFormSociedadesCode.rbteliminados_CheckedChanged()
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on both ticking and clearing the box, with the same call as the society history menu
    ''' handler.
    ''' </summary>
    Private Sub checkboxHistorico_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkboxHistorico.CheckedChanged
        Try
            m_oFormSociedadesCode.VerHistorialSociedadesCaracteristicas()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " Override de metodos generados de Gui "

    ''' <summary>
    ''' Overrides the base refresh and shows the wait cursor while the refresh runs.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            ' MenuRefrescar catches its own exceptions, so a failing refresh is reported there and
            ' the catches below do not see it.
            MenuRefrescar(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region


End Class
