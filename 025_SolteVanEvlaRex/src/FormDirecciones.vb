' Address-editing window for one entity, built as a thin shell whose handlers each forward the
' event to a FormDireccionesCode object created at the end of the constructor. That object
' receives this form, so it can read and change the controls directly, and it raises FormShow back
' here to open child windows. Every handler follows the same error pattern: a LogSavedException
' shows its message, and any other exception is first written to the remote log and then shown as
' the default error. No exception leaves a handler.
Imports Gui
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources.ResourcesPool
Imports Generic.UtilityForms
Imports Gui.Forms
Imports System.Windows.Forms
Imports SolteVan.ComponentesDeServidor.Constantes

Public Class FormDirecciones
    Implements IResourceKeys

    ''' <summary>
    ''' Holds the language index that was active when the window was built.
    ''' </summary>
    Private m_iCurrentLanguage As Integer
    ''' <summary>
    ''' Declared WithEvents so that FormShow raised by the logic object reaches the handler below.
    ''' It stays Nothing until the last line of the constructor, so events fired before then cannot
    ''' be forwarded.
    ''' </summary>
    Private WithEvents m_frmDireccionesCode As FormDireccionesCode
    ''' <summary>
    ''' The order matters. Controls must exist before SetResourceKeys assigns their keys. The flag
    ''' is set before the logic object is created, so text changes raised inside InitializeComponent
    ''' are ignored. FormId includes the entity id, so entity 42 gets "Direcciones_42". The optional
    ''' flag defaults to False and is passed on unchanged.
    ''' </summary>
    Sub New(ByVal iIdEntidad As Integer, ByVal iTipoDireccion As AgrupadoresTipos, Optional ByVal bExpedienteNuevo As Boolean = False)
        ' Llamada necesaria para el Diseñador.
        InitializeComponent()
        SetResourceKeys()
        Me.FormId = "Direcciones_" & iIdEntidad
        Me.Text = ResourcesPool.GetString("TextDirecciones")
        m_iCurrentLanguage = ResourcesPool.ActualLanguage
        m_bComponentesCargados = True
        m_frmDireccionesCode = New FormDireccionesCode(Me, iIdEntidad, iTipoDireccion, bExpedienteNuevo)
    End Sub

#Region " Generic.Resources.IResourceKeys "
    ''' <summary>
    ''' Assigns the resource key that each control's caption is looked up under when the language
    ''' changes. WinGroupDirecciones is assigned the same key twice. All five link labels share the
    ''' "Textvacio" key.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextEmplazamiento"

        Me.WinGroupDirecciones.ResourceKeyForText = "TextIntroducirRefCatastral"
        Me.WinLabelCalle.ResourceKeyForText = "TextColumnCalle"
        Me.WinLabelNumero.ResourceKeyForText = "TextNumero"
        Me.WinLabelPiso.ResourceKeyForText = "TextColumnPiso"

        Me.WinLabelProvincia.ResourceKeyForText = "TextColumnProvincia"
        Me.WinLabelMunicipio.ResourceKeyForText = "TextColumnMunicipio"
        Me.WinLabelCodPostal.ResourceKeyForText = "TextColumnCodigo_Postal"
        Me.WinLabelTipoDomicilio.ResourceKeyForText = "TextColumnTipoDomicilio"
        Me.WinLabelRegion.ResourceKeyForText = "TextColumnId_Region"
        Me.WinLabelPais.ResourceKeyForText = "TextColumnPais"
        Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"

        Me.WinRbtVigentes.ResourceKeyForText = "TextVigentes"
        Me.WinRbtEliminados.ResourceKeyForText = "TextEliminados"

        Me.btnNuevo.ResourceKeyForText = "TextNuevo"
        Me.btnEditar.ResourceKeyForText = "TextEditar"
        Me.btnEliminar.ResourceKeyForText = "TextEliminar"
        Me.btnRestaurar.ResourceKeyForText = "TextRestaurar"

        Me.CheckBoxEnvios.ResourceKeyForText = "TextEnvioNotificaciones"

        Me.LinkLabel1.ResourceKeyForText = "Textvacio"
        Me.LinkLabel2.ResourceKeyForText = "Textvacio"
        Me.LinkLabel3.ResourceKeyForText = "Textvacio"
        Me.LinkLabel4.ResourceKeyForText = "Textvacio"
        Me.LinkLabel5.ResourceKeyForText = "Textvacio"

        Me.WinGroupDirecciones.ResourceKeyForText = "TextIntroducirRefCatastral"
        Me.lbRreferenciaCatastral.ResourceKeyForText = "TextRefCatastral"
        Me.btnValidarReferencia.ResourceKeyForText = "TextValidarRefCatastral"
    End Sub

    ''' <summary>
    ''' Sets the Cancelar key again before calling the base method, so the base retranslation uses
    ''' it. Any failure is reported and not rethrown.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"

            MyBase.ChangeLanguage(oMultiLanguage)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
#End Region

#Region "Eventos generales del formulario"
    ''' <summary>
    ''' Initial loading is delegated entirely to the logic object. It runs after the constructor has
    ''' created that object.
    ''' </summary>
    Private Sub FormDirecciones_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_frmDireccionesCode.FormDirecciones_Load()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the logic object when it wants another window shown. The base OnFormShow receives
    ''' the form and whether it has children.
    ''' </summary>
    Private Sub m_frmDireccionesCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmDireccionesCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Selecting a country is forwarded with the original sender and arguments, so the logic object
    ''' can repopulate the dependent lists.
    ''' </summary>
    Private Sub WinComboPais_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinComboPais.SelectedIndexChanged
        Try
            m_frmDireccionesCode.WinComboPais_SelectedIndexChanged(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Selecting a region is forwarded in the same way as the country selection.
    ''' </summary>
    Private Sub WinComboRegion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinComboRegion.SelectedIndexChanged
        Try
            m_frmDireccionesCode.WinComboRegion_SelectedIndexChanged(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other handlers, this one also writes the sender and event arguments as text into
    ''' the remote log entry.
    ''' </summary>
    Private Sub WinComboProvincia_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinComboProvincia.SelectedIndexChanged
        Try
            m_frmDireccionesCode.WinComboProvincia_SelectedIndexChanged(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString, e.ToString)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only this handler checks for Nothing, because CheckedChanged can fire while
    ''' InitializeComponent sets up the radio buttons, before the logic object exists.
    ''' </summary>
    Private Sub WinRbtVigentes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinRbtVigentes.CheckedChanged
        Try
            If Not m_frmDireccionesCode Is Nothing Then
                m_frmDireccionesCode.WinRbtVigentes_CheckedChanged()
            End If
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Grid clicks are forwarded with the Syncfusion cell arguments, which carry the clicked row
    ''' and column.
    ''' </summary>
    Private Sub GridDirecciones_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridDirecciones.CellClick
        Try
            m_frmDireccionesCode.GridDirecciones_CellClick(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Accepting is handled entirely by the logic object. Closing and saving are not done here.
    ''' </summary>
    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            m_frmDireccionesCode.WinButtonAceptar_Click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling is likewise left to the logic object.
    ''' </summary>
    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_frmDireccionesCode.WinButtonCancelar_Click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Starts creation of a new address through the logic object.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Try
            m_frmDireccionesCode.menuNuevo()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Starts editing of the selected address through the logic object.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            m_frmDireccionesCode.menuEditar()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Delete and restore share menuActualizar. True is passed here for delete, and False for
    ''' restore below.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        Try
            m_frmDireccionesCode.menuActualizar(True)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same call as delete, with False selecting restore.
    ''' </summary>
    Private Sub btnRestaurar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestaurar.Click
        Try
            m_frmDireccionesCode.menuActualizar(False)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' List view clicks are forwarded with sender and arguments.
    ''' </summary>
    Private Sub WinListViewDomicilios_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinListViewDomicilios.Click
        Try
            m_frmDireccionesCode.WinListViewDomicilios_Click(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Declared Overloads, so it hides the base ChangeColor instead of overriding it. It only calls
    ''' the base version.
    ''' </summary>
    Overloads Sub ChangeColor()
        Try
            'aqui no hay colores que cambiar en la ventana Form
            MyBase.ChangeColor()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs each time the window becomes active again, not only the first time, so the logic
    ''' object's Activated is called repeatedly.
    ''' </summary>
    Private Sub FormDirecciones_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            m_frmDireccionesCode.Activated()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Protected Overridable, so a derived form can replace the validation click. It still gets the
    ''' same error reporting if it calls this version.
    ''' </summary>
    Protected Overridable Sub btnValidarReferencia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnValidarReferencia.Click
        Try
            m_frmDireccionesCode.btnValidarReferencia_Click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' A single handler serves all five link labels. The sender tells the logic object which link
    ''' was clicked.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked, LinkLabel2.LinkClicked, LinkLabel3.LinkClicked, LinkLabel4.LinkClicked, LinkLabel5.LinkClicked
        Try
            m_frmDireccionesCode.LinkLabel_LinkClicked(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Edits fire on every keystroke and are forwarded only once the flag is True. The flag is set
    ''' in the constructor before the logic object exists, so any change raised during
    ''' InitializeComponent is skipped.
    ''' </summary>
    Private Sub txtReferenciaCatastral_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReferenciaCatastral.TextChanged
        Try
            If m_bComponentesCargados Then
                m_frmDireccionesCode.txtReferenciaCatastral_TextChanged()
            End If
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Forwards changes to the group box's checked state, which the group exposes as its own event.
    ''' </summary>
    Private Sub WinGroupDirecciones_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinGroupDirecciones.CheckedChanged
        Try
            m_frmDireccionesCode.WinGroupDirecciones_CheckedChanged()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' False until the constructor body sets it. It gates forwarding from
    ''' txtReferenciaCatastral_TextChanged.
    ''' </summary>
    Private m_bComponentesCargados As Boolean = False

    ''' <summary>
    ''' Entry point for other code to load land-registry data into this window. sError is passed
    ''' ByRef, so text set by the logic object reaches the caller. On an exception the caller gets
    ''' no exception, and sError keeps whatever value it held when the failure happened.
    ''' </summary>
    Protected Friend Sub CargarDatosCatastro(dSetDatosCatastro As System.Data.DataSet, ByRef sError As String)
        Try
            m_frmDireccionesCode.CargarDatosCatastro(dSetDatosCatastro, sError)

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
End Class
