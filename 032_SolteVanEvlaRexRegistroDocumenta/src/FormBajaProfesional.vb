' Shows a dialog that lists the professionals attached to one document of a case file and removes
' the selected one on the server. FormBajaProfesional holds the controls and passes each event to
' a FormBajaProfesionalCode instance, which is built with the same case and document ids and does
' the work. Each form handler catches errors. A LogSavedException is shown with its message, and
' any other exception is first sent to the remote log and then reported with the default error
' text. The code class logs unexpected exceptions itself and rethrows them as LogSavedException,
' so the form only displays them. The Accept button starts disabled and follows the list
' selection.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Security
Imports Generic.Security.Client
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Arquitectos.Seguridad
Imports Generic.Databases
Imports SolteVan.EvlaRex.Entidades
Imports Gui.FormsC
Imports SolteVan.ComponentesDeServidor.Seguridad
Public Class FormBajaProfesional
    Implements IResourceKeys

    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer

    Private m_oFrmCode As FormBajaProfesionalCode

    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        Me.m_iIdExpediente = iIdExpediente
        Me.m_iIdDocumento = iIdDocumento

        ' The code object has to exist before SetResourceKeys runs, because that method delegates
        ' to it. Otherwise the null reference would be caught and reported as a generic error, and
        ' no captions would be set.
        Me.m_oFrmCode = New FormBajaProfesionalCode(Me, Me.m_iIdExpediente, Me.m_iIdDocumento)

        SetResourceKeys()

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' The base OnLoad runs first, then the list is filled and the initial control state is
        ' applied.
        MyBase.OnLoad(e)

        Try
            Me.m_oFrmCode.OnLoad()
        Catch exLog As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        Try
            Me.m_oFrmCode.SetResourceKeys()
        Catch exLog As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Double-click and selection change both only re-evaluate whether Accept may be enabled.
    ''' Neither one removes anything.
    ''' </summary>
    Private Sub listViewProfesionales_ItemDblClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList) Handles listViewProfesionales.ItemDblClick
        Try
            Me.m_oFrmCode.CheckEverythingSelected()
        Catch exLog As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            Me.m_oFrmCode.buttonAceptar_Click()
        Catch exLog As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel just closes the dialog. After a successful removal its caption is replaced with the
    ''' TextFinalizar resource, but the behaviour stays the same.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Me.Close()
        Catch exLog As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub listViewProfesionales_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listViewProfesionales.SelectedIndexChanged
        Try
            Me.m_oFrmCode.CheckEverythingSelected()
        Catch exLog As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class

Public Class FormBajaProfesionalCode
    Private m_frm As FormBajaProfesional
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer

    ''' <summary>
    ''' These are column positions in the table bound to the list view, stored as Byte and used
    ''' directly as column indexes. Columns 0 and 1 carry ids and are hidden.
    ''' </summary>
    Public Enum iColumns As Byte
        idProfesional = 0
        idRepresentante = 1
        Nif = 2
        Colegiado = 3
        Nombre = 4
        Porcentaje = 5
    End Enum

    Public Sub New(ByVal frm As FormBajaProfesional, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Try
            m_frm = frm
            Me.m_iIdExpediente = iIdExpediente
            Me.m_iIdDocumento = iIdDocumento
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub SetResourceKeys()
        Try
            ' The strings are resource keys that resolve to localized captions, not the displayed
            ' text itself.
            Me.m_frm.ResourceKeyForText = "TextBajaProfesional"
            Me.m_frm.labelSeleccioneProfesional.ResourceKeyForText = "TextSeleccioneProfesionalEliminar"
            Me.m_frm.buttonAceptar.ResourceKeyForText = "TextBaja"
            Me.m_frm.buttonCancelar.ResourceKeyForText = "TextCancelar"
            Me.m_frm.WinCheckBoxPasarAlHistorico.ResourceKeyForText = "TextPasarHistorico"
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub OnLoad()
        Try
            Me.RellenaListViewProfesionales()
            ' Accept stays disabled until a row is selected, because buttonAceptar_Click relies on
            ' a selection existing.
            Me.m_frm.WinCheckBoxPasarAlHistorico.Checked = False
            Me.m_frm.buttonAceptar.Enabled = False
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the professionals for the case/document pair and binds a copy of the table named
    ''' Profesionales to the list view. If that table is absent, the resulting error is logged and
    ''' rethrown.
    ''' </summary>
    Private Sub RellenaListViewProfesionales()
        Try
            Dim oDoc As New ComponentesDeServidor.RegistroDocumental.Documento()

            Dim ds As DataSet = oDoc.DameProfesionalesDeDocumento(Me.m_iIdExpediente, Me.m_iIdDocumento)
            Dim dt As DataTable = ds.Tables("Profesionales").Copy

            Me.m_frm.listViewProfesionales.Bind(dt)

            ' Width 0 hides a column while keeping its text readable. buttonAceptar_Click reads
            ' the professional id from the hidden column 0.
            Me.m_frm.listViewProfesionales.Columns(iColumns.idProfesional).Width = 0
            Me.m_frm.listViewProfesionales.Columns(iColumns.idRepresentante).Width = 0
            Me.m_frm.listViewProfesionales.Columns(iColumns.Porcentaje).Width = 50
            ' Hides every column after Porcentaje. With 8 columns, indexes 6 and 7 get width 0.
            ' With exactly 6, the loop runs from 6 to 5 and does nothing.
            For i As Integer = iColumns.Porcentaje + 1 To Me.m_frm.listViewProfesionales.Columns.Count - 1
                Me.m_frm.listViewProfesionales.Columns(i).Width = 0
            Next

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Removes the first selected professional from the document on the server, then from the list.
    ''' The Count check only guards an empty list, so the method also needs a selection, which the
    ''' Accept button's enabling rule provides.
    ''' </summary>
    Friend Sub buttonAceptar_Click()
        Dim oDoc As Documento
        Try
            oDoc = New Documento

            If m_frm.listViewProfesionales.Items.Count > 0 Then
                ' The Text of the hidden id column is implicitly converted to Integer. A
                ' non-numeric value throws, and it is logged and rethrown like any other error.
                Dim iIdProfesional As Integer = m_frm.listViewProfesionales.Items(m_frm.listViewProfesionales.SelectedItems(0).Index).SubItems(iColumns.idProfesional).Text

                ' The connected-user state goes to the server call as an extra argument array.
                oDoc.DarDeBajaProfesionalDeDocumento(m_iIdExpediente, m_iIdDocumento, iIdProfesional, New Object() {EstadoDeUsuario.UsuarioConectado})
                ' The row is removed locally only after the server call returns without error. If
                ' the call throws, the list is left unchanged.
                m_frm.listViewProfesionales.Items.RemoveAt(m_frm.listViewProfesionales.SelectedIndices.Item(0))
                Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextBajaProfesionalesOK"))
                m_frm.buttonCancelar.Text = ResourcesPool.GetString("TextFinalizar")
            End If


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Releases the reference whether the removal succeeded or failed.
            oDoc = Nothing
        End Try


    End Sub


    ''' <summary>
    ''' Enables Accept exactly when at least one row is selected and disables it otherwise. It is
    ''' called on every selection change and double-click.
    ''' </summary>
    Friend Sub CheckEverythingSelected()

        Try
            If m_frm.listViewProfesionales.SelectedIndices.Count > 0 Then
                m_frm.buttonAceptar.Enabled = True
            Else
                m_frm.buttonAceptar.Enabled = False
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

End Class
