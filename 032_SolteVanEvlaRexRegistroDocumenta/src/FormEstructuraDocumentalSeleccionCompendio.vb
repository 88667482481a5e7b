' Shows a dialog where the user picks how exported files are grouped on disk, either as individual
' files at one of three levels, as one compendium per document or as compendia per folder.
' Accepting turns the checked radio buttons into a TiposCompendio code, which callers read through
' IdTipoCompendio once the dialog returns OK. The level radio buttons sit in
' GroupBoxTipoEstructura, which is visible only while the individual-files option is checked.
' Captions and tooltips come from ResourcesPool keys.
Option Strict On
Imports Generic.Log
Imports System.Windows.Forms
Imports Generic.Resources
Imports Generic.Log.Client.LogClient
Imports Gui.Forms

Imports System.Text
Imports System.Security.Cryptography
Imports Gui
Imports Generic
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex

Partial Public Class FormEstructuraDocumentalSeleccionCompendio
    Inherits WinForm
    Implements IResourceKeys

    Private m_WXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' Numeric code chosen on accept, holding one of the TiposCompendio values; it keeps its
    ''' previous value if no branch in the accept handler matches.
    ''' </summary>
    Private m_iIdTipoCompendio As Integer
    Friend Enum TiposCompendio
        Ficheros = 1
        CompendioDocumento = 2
        CompendioCarpetas = 3
        FicherosNivelSubCarpeta = 4
        FicherosNivelDocumento = 5

    End Enum


    Public Sub New()

        '
        ' Necesario para el diseñador de Windows Forms
        '
        InitializeComponent()

        ' Runs after InitializeComponent because it assigns resource keys to controls that must
        ' already exist.
        SetResourceKeys()

        ConfigurarToolTip()
    End Sub

    ''' <summary>
    ''' Exposes the stored integer as the enum by a plain cast, so it is only meaningful after the
    ''' user has accepted the dialog.
    ''' </summary>
    Friend ReadOnly Property IdTipoCompendio() As FormEstructuraDocumentalSeleccionCompendio.TiposCompendio
        Get
            IdTipoCompendio = CType(m_iIdTipoCompendio, FormEstructuraDocumentalSeleccionCompendio.TiposCompendio)
        End Get
    End Property
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        winButtonCancelar.ResourceKeyForText = "TextCancel"
        rbtFicheros.ResourceKeyForText = "TextExportaraDiscoArchivosIndividuales"
        rbtCompendioDocumento.ResourceKeyForText = "TextExportaraDiscoCompendioDocumento"
        rbtCompendioCarpetas.ResourceKeyForText = "TextExportaraDiscoCompendioPorCarpeta"

        rbtNivel0.ResourceKeyForText = "TextExportaraDiscoNivel0"
        rbtNivel1.ResourceKeyForText = "TextExportaraDiscoNivel1"
        rbtNivel2.ResourceKeyForText = "TextExportaraDiscoNivel2"

        GroupBoxTipoEstructura.ResourceKeyForText = "TextExportaraDiscoAgrupacionArchivos"

    End Sub

    ''' <summary>
    ''' Any LogSavedException has already been logged, so only its message is shown; any other
    ''' exception is first written to the remote log and then reported with the generic error text.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try

            ' The individual-files option is refined by level. Nivel2 maps to 1 (Ficheros), Nivel1
            ' to 4 (FicherosNivelSubCarpeta) and Nivel0 to 5 (FicherosNivelDocumento), matching
            ' the enum values.
            If Me.rbtFicheros.Checked Then
                If Me.rbtNivel2.Checked = True Then
                    m_iIdTipoCompendio = 1
                ElseIf Me.rbtNivel1.Checked = True Then
                    m_iIdTipoCompendio = 4
                ElseIf Me.rbtNivel0.Checked = True Then
                    m_iIdTipoCompendio = 5
                End If

            ElseIf Me.rbtCompendioCarpetas.Checked Then
                m_iIdTipoCompendio = 3
            ElseIf Me.rbtCompendioDocumento.Checked Then
                m_iIdTipoCompendio = 2
            End If


            ' Setting DialogResult is what tells the caller to read IdTipoCompendio; on a modally
            ' shown form it also closes the dialog.
            Me.DialogResult = DialogResult.OK

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub winButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles winButtonCancelar.Click
        Try
            ' Closes the form without setting DialogResult to OK, so m_iIdTipoCompendio is left as
            ' it was.
            Me.Close()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Reactivates the tooltip and keeps each tip visible for 30 seconds while the pointer rests on
    ''' either compendium option.
    ''' </summary>
    Private Sub rbt_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtCompendioCarpetas.MouseHover, rbtCompendioDocumento.MouseHover
        Try
            ToolTiprbt.Active = True
            ToolTiprbt.AutoPopDelay = 30000
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ConfigurarToolTip()
        ' Each tip text is looked up by key and formatted by Utilidades.FormateoToolTip. Any
        ' exception ends the setup silently, so the tips after the failing one stay unset.
        Try
            Me.ToolTiprbt.SetToolTip(Me.rbtCompendioCarpetas, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipExportaraDiscoCompendioPorCarpeta")))
            Me.ToolTiprbt.SetToolTip(Me.rbtCompendioDocumento, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipExportaraDiscoCompendioCompleto")))
            Me.ToolTiprbt.SetToolTip(Me.rbtFicheros, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextExportaraDiscoArchivosIndividuales")))
            Me.ToolTiprbt.SetToolTip(Me.rbtNivel0, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextExportaraDiscoNivel0Info")))
            Me.ToolTiprbt.SetToolTip(Me.rbtNivel1, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextExportaraDiscoNivel1Info")))
            Me.ToolTiprbt.SetToolTip(Me.rbtNivel2, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextExportaraDiscoNivel2Info")))
            ToolTiprbt.AutoPopDelay = 30000

        Catch ex As Exception

        End Try
    End Sub

    Private Sub rbtFicheros_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtFicheros.CheckedChanged
        Try
            ' Ties the level group's visibility to the individual-files option, so the level
            ' choice is offered only when it affects the result.
            Me.GroupBoxTipoEstructura.Visible = Me.rbtFicheros.Checked
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
