' A dialog that lists the encargantes and representantes of one document in an expediente and
' removes the one the user selects through the server-side Documento component. The form only
' forwards its events to a FormBajaEncarganteCode helper, which holds the expediente and document
' ids plus a reference back to the form and works directly on its controls. The helper logs any
' unexpected exception remotely and rethrows it as a LogSavedException. The form then shows that
' exception's message, or logs any other exception itself and shows the default error. The Aceptar
' button is kept disabled until an item is selected, which the removal step relies on.
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Windows.Forms

Imports Gui.Forms
Imports Generic.Resources

Partial Public Class FormBajaEncargante
    Implements IResourceKeys

    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer

    Private m_oFrmCode As FormBajaEncarganteCode

    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        MyBase.New()
        'Llamada necesaria para el diseñador.
        InitializeComponent()
        'Agregar cualquier inicialización después de la llamada a InitializeComponent().
        m_iIdExpediente = iIdExpediente
        m_iIdDocumento = iIdDocumento
        ' The helper must exist before SetResourceKeys runs on the next line, because that method
        ' only delegates to it.
        m_oFrmCode = New FormBajaEncarganteCode(Me, m_iIdExpediente, m_iIdDocumento)
        Me.SetResourceKeys()
    End Sub

#Region "FORM"
    ''' <summary>
    ''' The base OnLoad runs first so the normal Load handling happens. The helper then fills the
    ''' list and resets the controls.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' A LogSavedException has already been logged by the helper, so only its message is shown.
        ' Any other exception is logged here before the default error is shown.
        Try
            m_oFrmCode.OnLoad()
        Catch _logex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, _logex.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            m_oFrmCode.SetResourceKeys()
        Catch _logex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, _logex.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' A double-click does not remove anything. It only re-evaluates whether Aceptar should be
    ''' enabled.
    ''' </summary>
    Private Sub listViewEncargantes_ItemDblClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList) Handles listViewEncargantes.ItemDblClick
        Try
            m_oFrmCode.CheckEverythingSelected()
        Catch _logex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, _logex.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            m_oFrmCode.buttonAceptar_Click()
        Catch _logex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, _logex.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cancelar only closes the dialog, even after a removal has changed its caption to the
    ''' finalize text.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Me.Close()
        Catch _logex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, _logex.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    Private Sub listViewEncargantes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewEncargantes.SelectedIndexChanged
        Try
            m_oFrmCode.CheckEverythingSelected()
        Catch _logex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, _logex.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


End Class

''' <summary>
''' Holds the dialog's logic and state. The form creates it once and calls it from its event
''' handlers, so it always acts on that form's controls.
''' </summary>
Public Class FormBajaEncarganteCode
    Private m_frm As FormBajaEncargante
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer

    Public Sub New(ByVal frm As FormBajaEncargante, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Try
            m_frm = frm
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento

        Catch _logex As Generic.Log.LogSavedException
            ' An exception that is already logged is passed on unchanged. Below, any other
            ' exception is logged once and then replaced by a LogSavedException so the caller does
            ' not log it again.
            Throw _logex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Column positions in the bound Encargantes table. The list view's subitems are read by these
    ''' indexes, so they must match that table's column order.
    ''' </summary>
    Public Enum iColumns As Byte
        idEncargante = 0
        idRepresentante = 1
        Nif = 2
        Nombre = 3
        Porcentaje = 4
    End Enum


    Friend Sub SetResourceKeys()
        Try
            m_frm.ResourceKeyForText = "TextBajaEncargante"
            m_frm.labelSeleccioneEncargante.ResourceKeyForText = "TextSeleccioneEncarganteEliminar"
            m_frm.buttonAceptar.ResourceKeyForText = "TextBaja"
            m_frm.buttonCancelar.ResourceKeyForText = "TextCancelar"
            m_frm.WinCheckBoxPasarAlHistorico.ResourceKeyForText = "TextPasarHistorico"
        Catch _logex As Generic.Log.LogSavedException
            Throw _logex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub OnLoad()
        Try
            ' After the list is filled, the historico checkbox starts unchecked and Aceptar stays
            ' off until CheckEverythingSelected sees a selection.
            RellenaListViewEncargantes()
            m_frm.WinCheckBoxPasarAlHistorico.Checked = False
            m_frm.buttonAceptar.Enabled = False
        Catch _logex As Generic.Log.LogSavedException
            Throw _logex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub RellenaListViewEncargantes()
        Try
            Dim oDocs As New ComponentesDeServidor.RegistroDocumental.Documento
            Dim dsEncargantes As DataSet = oDocs.DameEncargantesDeDocumento(m_iIdExpediente, m_iIdDocumento)
            ' The table is copied out of the returned DataSet before it is bound to the list.
            Dim dt As DataTable = dsEncargantes.Tables("Encargantes").Copy
            m_frm.listViewEncargantes.Bind(dt)
            ' The id columns are hidden with a width of 0 but stay in each row, so
            ' buttonAceptar_Click can still read them from the subitems.
            m_frm.listViewEncargantes.Columns(iColumns.idEncargante).Width = 0
            m_frm.listViewEncargantes.Columns(iColumns.idRepresentante).Width = 0
            m_frm.listViewEncargantes.Columns(iColumns.Porcentaje).Width = 50
            Dim i As Integer
            ' Every column after Porcentaje (index 4) is hidden. If the table has five or fewer
            ' columns, the loop does not run.
            For i = 5 To m_frm.listViewEncargantes.Columns.Count - 1
                m_frm.listViewEncargantes.Columns(i).Width = 0
            Next

        Catch _logex As Generic.Log.LogSavedException
            Throw _logex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
    Friend Sub buttonAceptar_Click()
        Dim oDocs As ComponentesDeServidor.RegistroDocumental.Documento
        Try
            oDocs = New ComponentesDeServidor.RegistroDocumental.Documento()
            ' An empty list does nothing. Reading SelectedItems(0) below depends on Aceptar being
            ' enabled only while an item is selected.
            If m_frm.listViewEncargantes.Items.Count > 0 Then
                Dim iIdEncargante As Integer
                Dim iIdRepresentante As Integer
                ' A row whose idRepresentante text parses to 0 is treated as an encargante. For
                ' example, "0" removes the encargante in the idEncargante column and passes the
                ' historico checkbox value. "17" removes representante 17, and the checkbox is
                ' ignored.
                If CType(m_frm.listViewEncargantes.Items(m_frm.listViewEncargantes.SelectedItems.Item(0).Index).SubItems(iColumns.idRepresentante).Text(), Double) = 0 Then
                    iIdEncargante = CType(m_frm.listViewEncargantes.Items(m_frm.listViewEncargantes.SelectedItems.Item(0).Index).SubItems(iColumns.idEncargante).Text(), Integer)
                    oDocs.DarDeBajaEncarganteDeDocumento(m_iIdExpediente, m_iIdDocumento, iIdEncargante, m_frm.WinCheckBoxPasarAlHistorico.Checked, New Object() {EstadoDeUsuario.UsuarioConectado})
                Else
                    iIdRepresentante = CType(m_frm.listViewEncargantes.Items(m_frm.listViewEncargantes.SelectedItems.Item(0).Index).SubItems(iColumns.idRepresentante).Text(), Integer)
                    oDocs.DarDeBajaRepresentanteDeDocumento(m_iIdExpediente, m_iIdDocumento, iIdRepresentante, New Object() {EstadoDeUsuario.UsuarioConectado})
                End If

                ' The row is removed locally instead of reloading from the server.
                ' SelectedIndices(0) refers to the same row as SelectedItems(0) used above.
                m_frm.listViewEncargantes.Items.RemoveAt(m_frm.listViewEncargantes.SelectedIndices.Item(0))
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextBajaEncargantesOK"))
                ' Changing the Cancelar caption tells the user the dialog can now be finished.
                ' Further removals are still possible.
                m_frm.buttonCancelar.Text = ResourcesPool.GetString("TextFinalizar")
            End If
        Catch _logex As Generic.Log.LogSavedException
            Throw _logex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs on success and on failure.
            oDocs = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Keeps Aceptar enabled only while at least one list item is selected. It is called on every
    ''' selection change and on double-click.
    ''' </summary>
    Friend Sub CheckEverythingSelected()
        Try
            If m_frm.listViewEncargantes.SelectedIndices.Count > 0 Then
                m_frm.buttonAceptar.Enabled = True
            Else
                m_frm.buttonAceptar.Enabled = False
            End If
        Catch _logex As Generic.Log.LogSavedException
            Throw _logex
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
End Class
