' Runs the dialog for cloning a document inside an expediente. The constructors store the
' expediente id, the document id and optionally an archive code in Friend fields. They then build
' a FormClonadoDocumentoCode that receives this form and carries out every event's logic. Each
' handler here hands its event to that helper inside the same two-level catch: a LogSavedException
' shows its own message, and any other exception is sent to the remote log before a generic error
' is shown. Only the CambiosEdif, CambiosNonEdif and Adicional checkbox rules are coded directly
' in this class.
Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Partial Public Class FormClonadoDocumento
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys


#Region "Declaraciones"

    ''' <summary>
    ''' Helper that does the form's work. The parameterised constructors create it last and pass it
    ''' this form, so it can read the Friend fields and the controls. The parameterless constructor
    ''' never assigns it.
    ''' </summary>
    Dim m_FormClonadoDocumentoCode As FormClonadoDocumentoCode
    ''' <summary>
    ''' Friend, so the helper and other types in the assembly can read it directly as well as
    ''' through IdExpediente.
    ''' </summary>
    Friend m_IdExpediente As Integer
    ''' <summary>
    ''' List of cloned document ids, exposed through IdDocumentoClonado. The parameterised
    ''' constructors start it as an empty ArrayList; with the parameterless constructor it stays
    ''' Nothing.
    ''' </summary>
    Dim m_iDocumentoClonado As ArrayList
    Friend m_IdDocumento As Integer
    ''' <summary>
    ''' Only the three-argument constructor assigns this, so after the two-argument or parameterless
    ''' constructor it is Nothing.
    ''' </summary>
    Friend m_sCodigoArchivo As String

#End Region

#Region " Creación Windows Form Designer "

    Friend Property IdExpediente() As Integer
        Get
            Return Me.m_IdExpediente
        End Get
        Set(ByVal value As Integer)
            Me.m_IdExpediente = value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the stored ArrayList reference itself, so a caller that adds to it
    ''' changes the form's list. The setter replaces that reference.
    ''' </summary>
    Public Property IdDocumentoClonado() As ArrayList
        Get
            Return Me.m_iDocumentoClonado
        End Get
        Set(ByVal value As ArrayList)
            Me.m_iDocumentoClonado = value
        End Set
    End Property
    Friend Property IdDocumento() As Integer
        Get
            Return Me.m_IdDocumento
        End Get
        Set(ByVal value As Integer)
            m_IdDocumento = value
        End Set
    End Property
    Friend Property CodigoArchivo() As String
        Get
            Return Me.m_sCodigoArchivo
        End Get
        Set(ByVal value As String)
            Me.m_sCodigoArchivo = value
        End Set
    End Property

    ''' <summary>
    ''' The ids are stored before InitializeComponent, and the helper is created after
    ''' SetResourceKeys. As a result, the helper's constructor finds the ids set, the controls built
    ''' and the resource keys assigned. If any step throws, the error is shown and construction
    ''' still completes, with m_FormClonadoDocumentoCode left unassigned when the failure came
    ''' before its creation.
    ''' </summary>
    Public Sub New(ByVal Id_Expediente As Integer, ByVal Id_Documento As Integer)
        MyBase.New()
        Try
            m_IdExpediente = Id_Expediente
            m_IdDocumento = Id_Documento
            Me.m_iDocumentoClonado = New ArrayList
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            'Add any initialization after the InitializeComponent() call
            'Traducir formulario
            SetResourceKeys()
            'Campos pasados por parámetro
            m_FormClonadoDocumentoCode = New FormClonadoDocumentoCode(Me)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Same sequence as the two-argument constructor, except that the archive code is also stored
    ''' before InitializeComponent, so the helper can read CodigoArchivo.
    ''' </summary>
    Public Sub New(ByVal Id_Expediente As Integer, ByVal Id_Documento As Integer, ByVal sCodigoArchivo As String)
        MyBase.New()
        Try
            m_IdExpediente = Id_Expediente
            m_IdDocumento = Id_Documento
            Me.m_iDocumentoClonado = New ArrayList
            Me.m_sCodigoArchivo = sCodigoArchivo
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            'Add any initialization after the InitializeComponent() call
            'Traducir formulario
            SetResourceKeys()
            'Campos pasados por parámetro
            m_FormClonadoDocumentoCode = New FormClonadoDocumentoCode(Me)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only InitializeComponent. It sets no ids or resource keys and creates neither the list
    ''' nor the helper.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region " Tratamiento de eventos "



    ''' <summary>
    ''' The title combo is made editable with autocomplete before the helper's own load logic runs.
    ''' Any settings the helper applies to the combo therefore come after these two.
    ''' </summary>
    Private Sub FormClonadoDocumento_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.comboTitulo.DropDownStyle = ComboBoxStyle.DropDown
            Me.comboTitulo.AutoComplete = True
            m_FormClonadoDocumentoCode.FormClonadoDocumento_Load(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Fires when the editing control of the grid's current cell loses focus; the event arguments
    ''' are not passed on.
    ''' </summary>
    Private Sub GridFases_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles gridfases.CurrentCellControlLostFocus

        Try
            m_FormClonadoDocumentoCode.GridFases_CurrentCellControlLostFocus()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region " Tratamiento de Metodos "
    ''' <summary>
    ''' Accept is handled entirely by the helper, including whatever it does with the form
    ''' afterwards.
    ''' </summary>
    Private Sub buttonGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            m_FormClonadoDocumentoCode.buttonGuardar_Click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonanadir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonAnadir.Click
        Try
            m_FormClonadoDocumentoCode.buttonAnadir_Click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Assigns resource keys that the WinForm base uses to look up each control's translated text.
    ''' GroupBoxSustanciales and CheckBoxITE are given the same key, TextVacio. Exceptions are
    ''' reported here and are not rethrown to the constructor.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            Me.ResourceKeyForText = "TextPantallaClonacionDocumento"
            labelFechaEntrada.ResourceKeyForText = "TextFechaEntrada"
            checkSuperficies.ResourceKeyForText = "TextClonarSuperficies"
            buttonAnadir.ResourceKeyForText = "TextAnadir"
            buttonGuardar.ResourceKeyForText = "TextAceptar"
            buttonCancelar.ResourceKeyForText = "TextCancelar"
            labelTitulo.ResourceKeyForText = "TextTitulo"
            groupFasesGrupos.ResourceKeyForText = "TextAnadirFases"
            CheckBoxAdicional.ResourceKeyForText = "TextDocumentacionAdicional"
            CheckBoxCambiosEdif.ResourceKeyForText = "TextModificacionesAfectanEdificacion"
            CheckBoxCambiosNonEdif.ResourceKeyForText = "TextModificacionesNoAfectanEdificacion"
            CheckBoxNuevoDocumento.ResourceKeyForText = "TextTipoNuevoDocumento"
            CheckBoxModificacions.ResourceKeyForText = "TextModificacionesDocumentacionVisada"
            rbtModificacionesSustanciales.ResourceKeyForText = "TextSustanciales"
            rbtModificacionesNoSustanciales.ResourceKeyForText = "TextNoSustanciales"
            GroupBoxSustanciales.ResourceKeyForText = "TextVacio"
            CheckBoxITE.ResourceKeyForText = "TextVacio"
            labelDelegacionEntrega.ResourceKeyForText = "TextEntregadoEn"
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' The base retranslates the resource-keyed controls first, and then the helper updates
    ''' whatever it manages itself. A failure in either step stops the rest and is only reported.
    ''' </summary>
    Public Overloads Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try

            MyBase.ChangeLanguage(oMultiLanguage)
            m_FormClonadoDocumentoCode.ChangeLanguage(oMultiLanguage)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click

        Try
            m_FormClonadoDocumentoCode.buttonCancelar_click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    Private Sub comboTrabajoDe_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboTitulo.SelectedValueChanged
        Try
            m_FormClonadoDocumentoCode.comboTrabajoDe_SelectedValueChanged(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Only the base colour change runs; nothing is passed to the helper.
    ''' </summary>
    Public Overloads Sub ChangeColor()
        Try
            MyBase.ChangeColor()

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the form has closed, so the helper's Closed cannot cancel the close; its errors
    ''' are only reported.
    ''' </summary>
    Private Sub FormClonadoDocumento_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            m_FormClonadoDocumentoCode.Closed()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub CheckBoxITE_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxITE.CheckedChanged
        Try
            m_FormClonadoDocumentoCode.checkboxITE_CheckedChanged(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The outer Try has an empty Finally, so it behaves like the single inner Try. The checkbox
    ''' state is read by the helper, not passed in.
    ''' </summary>
    Private Sub CheckBoxNuevoDocumento_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxNuevoDocumento.CheckedChanged

        Try
            Try
                m_FormClonadoDocumentoCode.CompruebaCheckNuevoDocumento()
            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch sysex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(sysex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        Finally
        End Try

    End Sub

    Private Sub CheckBoxModificacions_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxModificacions.CheckedChanged
        Try
            Try
                m_FormClonadoDocumentoCode.CompruebaCheckModificaciones()
            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch sysex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(sysex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The m_bLanzarEvento flag gates only the exclusivity and fallback rules. When the flag is
    ''' false, only the group visibility update below runs. Example: checking CambiosEdif while
    ''' CambiosNonEdif is checked clears CambiosNonEdif. That raises its handler, which sees
    ''' CambiosEdif still checked, so Adicional is left alone.
    ''' </summary>
    Private Sub CheckBoxCambiosEdif_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxCambiosEdif.CheckedChanged
        Try
            Try
                If m_FormClonadoDocumentoCode.m_bLanzarEvento Then
                    If CheckBoxCambiosEdif.Checked Then
                        Me.CheckBoxCambiosNonEdif.Checked = False
                    Else
                        ' Unchecking CambiosEdif while CambiosNonEdif is also clear falls back to
                        ' checking Adicional, but only if Adicional is visible.
                        If Not Me.CheckBoxCambiosEdif.Checked And Not Me.CheckBoxCambiosNonEdif.Checked And Me.CheckBoxAdicional.Visible Then Me.CheckBoxAdicional.Checked = True
                    End If
                End If
                ' The substantial-changes group always follows the CambiosEdif state, whether or
                ' not the flag allowed the rules above.
                m_FormClonadoDocumentoCode.OcultarMostrarGroupBoxSustancial(Me.CheckBoxCambiosEdif.Checked)
            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch sysex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(sysex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the CambiosEdif handler, so at most one of the two change boxes ends up checked
    ''' while the flag is set.
    ''' </summary>
    Private Sub CheckBoxCambiosNonEdif_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxCambiosNonEdif.CheckedChanged
        Try
            Try
                If m_FormClonadoDocumentoCode.m_bLanzarEvento Then
                    If CheckBoxCambiosNonEdif.Checked Then
                        Me.CheckBoxCambiosEdif.Checked = False
                    Else
                        If Not Me.CheckBoxCambiosEdif.Checked And Not Me.CheckBoxCambiosNonEdif.Checked And Me.CheckBoxAdicional.Visible Then Me.CheckBoxAdicional.Checked = True
                    End If
                End If
                ' This passes CambiosEdif's state, not this box's. Checking CambiosNonEdif clears
                ' CambiosEdif, so the helper receives False.
                m_FormClonadoDocumentoCode.OcultarMostrarGroupBoxSustancial(Me.CheckBoxCambiosEdif.Checked)
            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch sysex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(sysex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' This handler is not gated by m_bLanzarEvento. Example: with only Adicional checked and
    ''' CambiosEdif visible, unchecking Adicional checks CambiosEdif. That raises its handler, which
    ''' clears CambiosNonEdif (already clear) and shows the substantial group. Combined with the
    ''' fallbacks above, clearing the last checked box of the three rechecks another when that box
    ''' is visible.
    ''' </summary>
    Private Sub CheckBoxAdicional_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxAdicional.CheckedChanged
        Try
            Try
                If Not Me.CheckBoxAdicional.Checked Then   'Si la documentación adicional se desmarca
                    If Not Me.CheckBoxCambiosNonEdif.Checked And Not Me.CheckBoxCambiosEdif.Checked And Me.CheckBoxCambiosEdif.Visible Then Me.CheckBoxCambiosEdif.Checked = True
                End If
            Catch exLog As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
            Catch sysex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(sysex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves the hover of all seven listed checkboxes and radio buttons. Each hover
    ''' asks the helper to reactivate the tooltip, whichever control raised it.
    ''' </summary>
    Private Sub chk_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxModificacions.MouseHover, CheckBoxNuevoDocumento.MouseHover, CheckBoxCambiosEdif.MouseHover, CheckBoxCambiosNonEdif.MouseHover, CheckBoxAdicional.MouseHover, rbtModificacionesSustanciales.MouseHover, rbtModificacionesNoSustanciales.MouseHover
        Try
            m_FormClonadoDocumentoCode.ReactivarToolTip()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this handler is bound to CheckBoxNuevoCalculoModificaciones, not
    ''' CheckBoxModificacions. The helper reads the checkbox state itself.
    ''' </summary>
    Private Sub CheckBoxModificaciones_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxNuevoCalculoModificaciones.CheckedChanged
        Try
            m_FormClonadoDocumentoCode.CheckBoxNuevoCalculoModificaciones_CheckedChanged()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch sysex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(sysex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
