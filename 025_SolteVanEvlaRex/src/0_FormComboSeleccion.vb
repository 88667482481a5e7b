' A small modal dialog that returns either a value picked from a list or a date.
' FormComboSeleccion is the visible form and only wraps each event in error reporting, while
' FormComboSeleccionCode, created at the end of each constructor, holds the logic. Given a
' DataSet, that logic fills the combo from the first table; given only a date, it hides the combo
' and shows the date picker instead. The caller reads the outcome through DialogResult and the
' selection properties. Unexpected errors are logged remotely in the logic class and rethrown as
' LogSavedException, which the form shows without logging again.
Imports SolteVan.ComponentesDeServidor.Constantes

Imports Generic
Imports Gui.Forms
Imports Gui.ts

Public Class FormComboSeleccion
    Implements Resources.IResourceKeys


    Private m_WXPcontextMenu As WinXPContextMenuGroup
    Friend m_ESerieAviso As ComponentesDeServidor.Constantes.ETipoSerie
    Friend m_ECanalAviso As ComponentesDeServidor.Constantes.ETipoCanal
    Friend m_EFormatoAviso As ComponentesDeServidor.Constantes.ETipoFormatoAviso

    ''' <summary>
    ''' Source for the combo, where Nothing selects date mode. It must be assigned before
    ''' FormComboSeleccionCode is built, because that constructor reads it to choose the mode.
    ''' </summary>
    Friend dSetFuente As System.Data.DataSet

    Private m_frmCode As FormComboSeleccionCode

    ' Initializes a new instance of the FormComboSeleccion class.
    '
    Public Sub New(ByVal dSetFuente As System.Data.DataSet)

        ' Add any initialization after the InitializeComponent() call.
        Me.dSetFuente = dSetFuente

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        SetResourceKeys()
        ' Created last, once InitializeComponent has made the controls and dSetFuente is set,
        ' since its constructor uses both. An exception it raises is not caught here and reaches
        ' whoever called New.
        Me.m_frmCode = New FormComboSeleccionCode(Me)
    End Sub

    ''' <summary>
    ''' Date-mode constructor: dSetFuente stays Nothing, so the logic class hides the combo and
    ''' shows the picker starting at dtFecha.
    ''' </summary>
    Public Sub New(ByVal dtFecha As Date)
        ' Add any initialization after the InitializeComponent() call.
        Me.dSetFuente = Nothing
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.dtPickerFecha.Value = dtFecha
        SetResourceKeys()
        Me.m_frmCode = New FormComboSeleccionCode(Me)
    End Sub

#Region " Microsoft Code "

    Private Sub SetResourceKeys() Implements Resources.IResourceKeys.SetResourceKeys
        Try
            Me.ResourceKeyForText = "TextSeleccion"
            Me.labelComboSeleccion.ResourceKeyForText = "TextTipo"
            Me.buttonAceptar.ResourceKeyForText = "TextAceptar"
            Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
        Catch lex As Log.LogSavedException
            ' A LogSavedException has already been logged remotely, so only its message is shown;
            ' any other exception is logged here first and a generic error is shown.
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, lex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    Public Overloads Sub ChangeLanguage(ByVal oMultiLanguage As Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch lex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, lex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    Public Property iValorSeleccionado() As Integer
        Get
            ' In date mode, or when the source table is empty, nothing is selected and
            ' SelectedValue is Nothing, so CInt returns 0.
            Return CInt(Me.ComboSeleccion.SelectedValue)
        End Get
        Set(ByVal Value As Integer)
            Me.ComboSeleccion.SelectedValue = Value
        End Set
    End Property
    Public Property dtValorSeleccionado() As DateTime
        Get
            Return Me.dtPickerFecha.Value
        End Get
        Set(ByVal Value As DateTime)
            Me.dtPickerFecha.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' In list mode this is the DisplayMember column of the selected row, which is the second
    ''' column of the source table.
    ''' </summary>
    Public Property sTextoSeleccionado() As String
        Get
            Return Me.ComboSeleccion.Text
        End Get
        Set(ByVal Value As String)
            Me.ComboSeleccion.Text = Value
        End Set
    End Property
    Public WriteOnly Property TituloForm() As String
        Set(ByVal Value As String)
            Me.Text = Value
        End Set

    End Property
    Public WriteOnly Property TituloLabel() As String
        Set(ByVal Value As String)
            Me.labelComboSeleccion.Text = Value
        End Set

    End Property


    Private Sub FormComboSeleccion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_frmCode.Form_Load()
        Catch lex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, lex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            Me.m_frmCode.buttonAceptar_Click()
        Catch lex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, lex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Me.m_frmCode.buttonCancelar_Click()
        Catch lex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, lex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
Public Class FormComboSeleccionCode


    Private m_frm As FormComboSeleccion
    Private m_dSetAvisosPendientes As DataSet
    Private m_dSetAvisosHistorico As DataSet

    Dim iEntidad As Integer

    ''' <summary>
    ''' Chooses the mode once, from whether the form was given a DataSet.
    ''' </summary>
    Public Sub New(ByRef frmFormComboSeleccion As FormComboSeleccion)
        MyBase.New()
        Try
            Me.m_frm = frmFormComboSeleccion
            If m_frm.dSetFuente IsNot Nothing Then
                CargarCombo(m_frm.dSetFuente)
            Else
                ' Date mode swaps the combo for the picker, captions the label with the TextFecha
                ' resource string after SetResourceKeys assigned TextTipo as its key, and narrows
                ' the form to 240 pixels.
                m_frm.ComboSeleccion.Visible = False
                m_frm.dtPickerFecha.Visible = True
                m_frm.labelComboSeleccion.Text = Generic.Resources.ResourcesPool.GetString("TextFecha")
                m_frm.Width = 240
            End If
        Catch lex As Log.LogSavedException
            ' Rethrown unchanged because it is already logged; any other exception is logged once
            ' and replaced by a new LogSavedException, so the form does not log it again.
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    Friend Sub Form_Load()

        Try
        Catch lex As Log.LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Binds the combo to the first table by position: column 0 is the value and column 1 the
    ''' displayed text. For a table with columns Id and Nombre, the user sees Nombre and
    ''' iValorSeleccionado returns Id. A missing table or a table with fewer than two columns
    ''' throws, and the error is logged and rethrown.
    ''' </summary>
    Private Sub CargarCombo(ByVal dSetMaster As DataSet)
        Try
            With m_frm.ComboSeleccion
                .DataSource = dSetMaster.Tables(0)
                .DisplayMember = dSetMaster.Tables(0).Columns(1).ColumnName
                .ValueMember = dSetMaster.Tables(0).Columns(0).ColumnName
                ' Preselects the first row so that accepting without touching the combo still
                ' returns a value; an empty table leaves no selection.
                If .Items.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End With
        Catch lex As Log.LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    Friend Sub buttonAceptar_Click()
        Try
            ' The caller of ShowDialog tells acceptance from cancellation by this result, and then
            ' reads the selection properties.
            m_frm.DialogResult = DialogResult.OK
            m_frm.Close()
        Catch lex As Log.LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    Friend Sub buttonCancelar_Click()
        Try
            ' Cancel is reported the same way, and the form closes with the selection left as it
            ' was.
            m_frm.DialogResult = DialogResult.Cancel
            m_frm.Close()
        Catch lex As Log.LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

End Class
