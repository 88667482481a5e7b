' Builds the start panel that lists recent documents and link labels, and hands the loading work
' to a PanelInicioCode helper that receives this panel in its constructor. A reload clears the
' link and picture controls, and only when owner data has been entered does it rebuild the links,
' create the list view if needed, fill it, and add the manual link and the legend.
' HabilitarExpedientesRecientes stores an enable flag that gates both list-view handlers.
' Top-level methods log unexpected errors remotely and show the default error, while the Friend
' helpers log and rethrow LogSavedException so their caller shows the message.
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.TorneRa.Seguridad
Imports Gui
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.EvlaRex
Imports Generic.ServiceComponents

Partial Public Class PanelInicio
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' Created lazily by InicializarListaDocumentosRecientes. Because the field is WithEvents, that
    ''' assignment also hooks the KeyDown handler declared with Handles, while ItemDblClick is
    ''' attached with AddHandler.
    ''' </summary>
    Friend WithEvents WinListViewDocumentos As WinListView
    ''' <summary>
    ''' Raised only through OnFormShow, so the helper can ask the host to show a form.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
    Dim m_pnlCode As PanelInicioCode
    ''' <summary>
    ''' Until this is True, a reload only removes controls, and the panel stays empty apart from its
    ''' designer controls.
    ''' </summary>
    Friend bDatosPropietarioIntroducidos As Boolean
    ''' <summary>
    ''' Starts False, so double-click and key presses on the list do nothing until
    ''' HabilitarExpedientesRecientes(True) runs.
    ''' </summary>
    Private m_bTipoDeHabilitacion As Boolean

    Public Sub New()
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        ' One helper per panel, shared by every reload, and created after InitializeComponent.
        m_pnlCode = New PanelInicioCode(Me)
        SetResourceKeys()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
    End Sub

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.labelTexto.ResourceKeyForText = "TextUltimosDocumentos"
        Me.imgFondo.ResourceKeyForImage = "imgRellenoDerechaEstudio"
        LabelExplicacion.ResourceKeyForText = "TextVacio"
        labelNota.ResourceKeyForText = "TextNotasPanelInicio"
        Labeliconos.ResourceKeyForText = "TextVacio"
    End Sub

    ''' <summary>
    ''' Passes False, so InicializarDatosListView receives True. A language-change reload passes
    ''' True and the helper gets False.
    ''' </summary>
    Public Sub RecargarExpedientesRecientes()
        Try
            RecargarExpedientesRecientes(False)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Sub RecargarExpedientesRecientes(ByVal bChangeLanguage As Boolean)
        Try
            Me.SuspendLayout()
            Me.imgFondo.Visible = False
            ' Runs whatever the flag is, so old links never remain after a reload.
            m_pnlCode.EliminarControlesWinLinkLabelWinPictureBox()
            If bDatosPropietarioIntroducidos Then
                m_pnlCode.CargarLinkLabels()
                ' Must run before InicializarDatosListView so the list view exists when the helper
                ' fills it.
                InicializarListaDocumentosRecientes()
                m_pnlCode.InicializarDatosListView(Not bChangeLanguage)
                m_pnlCode.CargarLinkLabelManual()
                m_pnlCode.CargarLeyenda()
            End If
            Me.ResumeLayout()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Friend Sub OnFormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
        Try
            RaiseEvent FormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The loop starts at index 1, so the first control in the collection is never changed. With
    ''' four controls, only indices 1 to 3 are set. The list view is skipped by name and is disabled
    ''' only through the stored flag.
    ''' </summary>
    Friend Sub HabilitarExpedientesRecientes(ByVal bTipoDeHabilitacion As Boolean)
        Try
            Dim iContador As Integer
            m_bTipoDeHabilitacion = bTipoDeHabilitacion
            For iContador = 1 To Me.Controls.Count - 1
                If Me.Controls(iContador).Name <> "WinListViewDocumentos" Then
                    Me.Controls(iContador).Enabled = bTipoDeHabilitacion
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Disposing a WinForms control removes it from its parent's Controls, so walking backwards
    ''' keeps the remaining indices valid. Only exact type name matches are removed, and index 0 is
    ''' never checked.
    ''' </summary>
    Friend Sub EliminarLinkLabels()
        Try
            Dim iContador As Integer
            For iContador = Me.Controls.Count - 1 To 1 Step -1
                If Me.Controls(iContador).GetType().Name = "WinLinkLabel" Then
                    CType(Me.Controls(iContador), System.ComponentModel.Component).Dispose()
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub InicializarListaDocumentosRecientes()
        Try
            Try
                Me.labelTexto.Left = 14
                Me.labelTexto.Top = 70
                Me.labelTexto.Visible = True
                ' The colour comes from the user's colour settings, converted from its string
                ' form.
                Me.labelTexto.ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)

                ' The list view is built only once. Later reloads reuse it, so its handlers
                ' are attached a single time.
                If WinListViewDocumentos Is Nothing Then
                    WinListViewDocumentos = New WinListView
                    WinListViewDocumentos.AllowColumnReorder = True
                    WinListViewDocumentos.AutoArrange = False
                    WinListViewDocumentos.Cursor = System.Windows.Forms.Cursors.Default
                    WinListViewDocumentos.FullRowSelect = True
                    WinListViewDocumentos.HoverSelection = True
                    WinListViewDocumentos.Location = New System.Drawing.Point(10, 90)
                    WinListViewDocumentos.Name = "WinListViewDocumentos"
                    WinListViewDocumentos.ResourceKeyForToolTip = Nothing
                    WinListViewDocumentos.ShowHandCursor = True
                    WinListViewDocumentos.Size = New System.Drawing.Size(805, 200)
                    WinListViewDocumentos.View = System.Windows.Forms.View.Details
                    WinListViewDocumentos.Font = New System.Drawing.Font("Tahoma", 8.0!)
                    WinListViewDocumentos.TabIndex = 0
                    WinListViewDocumentos.Visible = False
                    ' Controls.Add appends, so the list view takes the highest index and is
                    ' reached by the loops above.
                    Me.Controls.Add(WinListViewDocumentos)
                    AddHandler WinListViewDocumentos.ItemDblClick, AddressOf WinListViewDocumentos_ItemDblClick
                End If
            Catch ex As Exception
            End Try
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' The row argument is not passed on. The helper acts on the list's current state, and only
    ''' when enabled.
    ''' </summary>
    Private Sub WinListViewDocumentos_ItemDblClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList)
        Try
            If m_bTipoDeHabilitacion Then m_pnlCode.WinListViewDocumentos_ItemDblClick()
        Catch ex As LogSavedException
            ' Unlike the other handlers here, this one shows the logged exception's message as
            ' detail.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Wired through the Handles clause on the WithEvents field, so it only fires after the list
    ''' view exists.
    ''' </summary>
    Private Sub WinListViewDocumentos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles WinListViewDocumentos.KeyDown
        Try
            If m_bTipoDeHabilitacion Then m_pnlCode.WinListViewDocumentos_KeyDown(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
