' A Windows form lists certificates for renewal in two grids and hands almost all of its work to a
' companion code object that is created with the form. The constructor runs InitializeComponent
' and then CommonInit. CommonInit builds the context menu through the companion and then sets the
' resource keys, the form id and the title. Events, grid styling, cell clicks, Enter in the member
' box and screen refreshes are each forwarded to the companion. When the companion raises
' FormShow, the form relays it to OnFormShow. Every forwarded call uses the same catch pattern: a
' LogSavedException shows its message, and any other exception is logged remotely before a generic
' error is shown.
Imports Gui.Forms

Imports Generic
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui
Imports Syncfusion.Grid
Public Class FormGestionCertificadosRenovacion
    Inherits WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider

    ''' <summary>
    ''' The field initializer runs before the constructor body, so the companion already exists when
    ''' CommonInit calls InitWXPContextMenu. WithEvents lets the FormShow handler below attach to
    ''' it.
    ''' </summary>
    Private WithEvents m_frmGestionCertificadosRenovacionCode As New FormGestionCertificadosRenovacioncode(Me)

    ''' <summary>
    ''' WinContextMenu returns this group.
    ''' </summary>
    Protected Friend WXPcontextMenuGroup As WinXPContextMenuGroup
    Protected Friend WithEvents WinMenuVerLogSincros As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerErroresComprobandoTortafen As WinXPContextMenuItem

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent().
        CommonInit()

    End Sub
    
    ''' <summary>
    ''' The parameterless constructor passes nothing here, so iIdColegiado is 0 and the member
    ''' textbox keeps its designer text. Because every exception is caught, a failure during setup
    ''' shows an error instead of making the constructor throw.
    ''' </summary>
    Private Sub CommonInit(Optional ByVal iIdColegiado As Integer = 0)

        Try
            ' The menu is built before the resource keys and the title are set.
            Me.InitWXPContextMenu()

            ' Set resource keys for changing language
            Me.SetResourceKeys()

            Me.FormId = "GestionCertificadosRenovar"

            Me.Text = ResourcesPool.GetString("TextCertificadosRenovar")

            ' Zero means no member is preset. For example, a value of 1234 puts "1234" in the
            ' textbox.
            If Not iIdColegiado = 0 Then
                Me.textboxColegiado.Text = iIdColegiado.ToString
            End If

        Catch gex As LogSavedException

            ' A LogSavedException has already been logged, so only its message is shown. The same
            ' two catch branches repeat in every handler below.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)

        Catch ex As Exception
            ' Any other exception is sent to the remote log first, and then the generic default
            ' error is shown without any details.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' These keys let the form's texts follow a language change. Two controls share the "TextVacio"
    ''' key, and ChangeLanguage later assigns fixed texts to three of these controls after the base
    ''' call.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ResourceKeyForText = "TextCertificadosRenovar"
        Me.LabelColegiado.ResourceKeyForText = "CAMPO.ARQ_Colegiados.Id_Colegiado_Actual"
        Me.Labelregistros.ResourceKeyForText = "WebNumeroRegistrosEncontrados"
        Me.WinLabelCertificados.ResourceKeyForText = "TextDatosCertificados"
        Me.Labelregistrosrev.ResourceKeyForText = "WebNumeroRegistrosEncontrados"
        Me.Labelcarpeta.ResourceKeyForText = "TextVacio"
        Me.WinLabelRenovados.ResourceKeyForText = "TextFecha"
        Me.CheckBoxsolovisados.ResourceKeyForText = "TextVacio"
        Me.WinLabelDias.ResourceKeyForText = "TextDias"

    End Sub
    ''' <summary>
    ''' If an exception occurs, the error is shown and the getter falls through, so it returns
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Try


                Return Me.WXPcontextMenuGroup

            Catch gex As LogSavedException

                WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)

            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try

        End Get
    End Property
    ''' <summary>
    ''' This method is overridable and runs from CommonInit during construction. An override
    ''' therefore executes before the constructor has finished.
    ''' </summary>
    Protected Overridable Sub InitWXPContextMenu()

        Try
            m_frmGestionCertificadosRenovacionCode.InitWXPContextMenu()

        Catch gex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' The companion is notified on every activation, not only on the first.
    ''' </summary>
    Private Sub FormGestionCertificadosRenovar_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        Try
            m_frmGestionCertificadosRenovacionCode.Activated()
        Catch gex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Load handling is forwarded to the companion unchanged.
    ''' </summary>
    Private Sub FormGestionCertificadosRenovar_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        Try
            m_frmGestionCertificadosRenovacionCode.FormGestionCertificadosRenovacion_Load()
        Catch gex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    
    ''' <summary>
    ''' The companion raises FormShow with a form and a flag, and the form passes both to its own
    ''' OnFormShow.
    ''' </summary>
    Private Sub m_frmGestionCertificadosRenovarCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmGestionCertificadosRenovacionCode.FormShow
        Try

            Me.OnFormShow(frm, bTieneHijos)

        Catch gex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The base language change runs first. The fixed texts assigned afterwards then replace
    ''' whatever the base call set on these three controls.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

            Me.WinLabelCertificados.Text = ("Certificados pendentes renovación Entidade Exemplo")


            Me.WinLabelRenovados.Text = ("Alta renovación")


            Me.CheckBoxsolovisados.Text = ("Solo visando en último ano")


         
        Catch gex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub Grid_PrepareViewStyleInfo1(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles WinDataGridCertificados.PrepareViewStyleInfo

        Try
            ' When TORNERA is true, per-cell styling is skipped and the grid keeps its
            ' table style.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' The event args are passed through unchanged, so the companion can change the
                ' cell style in place.
                Me.m_frmGestionCertificadosRenovacionCode.WinDataGridCertificados_PrepareViewStyleInfo(sender, e)
            End If


        Catch gex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub Grid_PrepareViewStyleInfo2(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles WinDataGridCertificadosRenovacion.PrepareViewStyleInfo

        Try
            ' This follows the same rule as the first grid. When TORNERA is true, the
            ' renewal grid is not restyled.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                Me.m_frmGestionCertificadosRenovacionCode.WinDataGridCertificadosRenovacion_PrepareViewStyleInfo(sender, e)
            End If


        Catch gex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' Only the Enter key triggers Refrescar, and every other key is ignored.
    ''' </summary>
    Friend Sub textboxColegiado_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles textboxColegiado.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then


                m_frmGestionCertificadosRenovacionCode.Refrescar()
            End If


        Catch gex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub WinDataGridCertificados_CellClick(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles WinDataGridCertificados.CellClick
        Try
            ' This guard skips forwarding when the companion reference is Nothing.
            If Not Me.m_frmGestionCertificadosRenovacionCode Is Nothing Then
                ' Column 0 is the grid's row header, so clicks there are ignored. A single click
                ' in any other column calls the companion's double-click handler.
                If e.ColIndex > 0 Then
                    Me.m_frmGestionCertificadosRenovacionCode.WinDataGridCertificados_CelldoubleClick(sender, e)
                End If
            End If

        Catch gex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub WinDataGridCertificadosrenovacion_CellClick(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles WinDataGridCertificadosRenovacion.CellClick
        Try

            ' This guard and the column check match the first grid's click handler.
            If Not Me.m_frmGestionCertificadosRenovacionCode Is Nothing Then
                If e.ColIndex > 0 Then
                    ' As with the first grid, a single click on the renewal grid runs the
                    ' companion's double-click handler.
                    Me.m_frmGestionCertificadosRenovacionCode.WinDataGridCertificadosrenovacion_CelldoubleClick(sender, e)
                End If
            End If

        Catch gex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Public Overrides Sub RefrescarPantalla(sender As Object, e As EventArgs)
        Try
            ' The wait cursor is shown before the reload. The Finally block resets it even when
            ' the reload throws.
            Me.Cursor = Cursors.WaitCursor

            ' A refresh of the screen calls the companion's MenuVerCertificadosVigentes with the
            ' same sender and args.
            m_frmGestionCertificadosRenovacionCode.MenuVerCertificadosVigentes(sender, e)

        Catch gex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, gex.Message)
        Catch ex As Exception


            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
