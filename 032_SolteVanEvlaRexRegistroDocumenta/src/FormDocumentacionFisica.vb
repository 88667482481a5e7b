' Shows and edits a record's physical documentation by passing nearly all of its work to a
' FormDocumentacionFisicaCode instance. The constructor stores the title document type, sets the
' resource keys and then builds that object, so the Load event and every button handler depend on
' it existing. Each handler forwards to a matching method and uses one error pattern:
' LogSavedException keeps its own message, and any other exception is sent to the remote log
' first. The only logic kept here is the single-selection rule of the document type checklist,
' which reads this form's title type and the code object's m_bCargandoDatos flag.
#Region " Imports "

Imports System.Windows.Forms
Imports Generic
Imports Gui.Forms
Imports Generic.Resources

#End Region 'Imports

Public Class FormDocumentacionFisica
    Inherits WinForm
    Implements IResourceKeys

#Region " Propiedades "


    ''' <summary>
    ''' Created in the constructor and used by every forwarded event. If building it fails, the
    ''' constructor throws and the form is never used.
    ''' </summary>
    Private m_oMeFormCode As FormDocumentacionFisicaCode

    ''' <summary>
    ''' Read by the checklist ItemCheck handler: a value of -1 freezes the checklist except while
    ''' the code object reports that it is loading data.
    ''' </summary>
    Private m_iIdTipoDocumentoTitulo As Integer

#End Region 'Propiedades

#Region " Constructor "

    ''' <summary>
    ''' InitializeComponent must run before SetResourceKeys, because that method sets properties on
    ''' the controls the designer creates.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoDocumentoTitulo As Integer, ByVal sElementoDocumentacion As String)
        MyBase.New()

        'Llamada necesaria para el diseñador.
        Me.InitializeComponent()

        Try
            ' Assigned before the code object is built, so the ItemCheck rule already has the
            ' value if checks are set during construction.
            m_iIdTipoDocumentoTitulo = iIdTipoDocumentoTitulo
            SetResourceKeys()
            Me.m_oMeFormCode = New FormDocumentacionFisicaCode(Me, iIdExpediente, iIdDocumento, iIdTipoDocumentoTitulo, sElementoDocumentacion)
        Catch oLogSaved As Generic.Log.LogSavedException
            ' This exception is only raised after an error has been saved, so it is passed on
            ' unchanged rather than logged a second time.
            Throw oLogSaved
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Once an unexpected error has been logged, it is replaced by LogSavedException so
            ' callers higher up do not log it again.
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Asignación de los recursos multiidioma
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            ' The caption is read as a ready string now, while the controls below only get keys.
            ' ChangeLanguage therefore has to set the caption again itself.
            Me.Text = ResourcesPool.GetString("TextDocFisicaTramitada")
            btnNuevo.ResourceKeyForText = "TextNuevaDocumentacion"
            btnEditar.ResourceKeyForText = "TextEditar"
            btnEliminar.ResourceKeyForText = "TextEliminar"
            btnAceptar.ResourceKeyForText = "TextAceptar"
            btnCancelar.ResourceKeyForText = "TextCancelar"
            labelFecha.ResourceKeyForText = "TextFechaDeEntrada"
            labelDelegacion.ResourceKeyForText = "TextDelegacionDoc"
            labelObservaciones.ResourceKeyForText = "TextObservacionesDoc"
            grpDatosDocumentacion.ResourceKeyForText = "TextDatos"
            labelArchivos.ResourceKeyForText = "TextArchivosCFO"
            btnArchivo.ResourceKeyForText = "TextSubirArchivo"
            btnEliminarArchivo.ResourceKeyForText = "TextBorrarFichero"

        Catch oLogSaved As Generic.Log.LogSavedException
            Throw oLogSaved
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Cuando se cambia el idioma, hay recursos que no puedo cambiar de manera automática, y tengo que cambiarlos de manera
    ''' explícita.
    ''' </summary>
    ''' <param name="oMultiLanguage"></param>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' The base class refreshes its resources first, and then the caption string set in
            ' SetResourceKeys is read again for the new language.
            MyBase.ChangeLanguage(oMultiLanguage)

            Me.Text = ResourcesPool.GetString("TextDocFisicaTramitada")

        Catch oLogSaved As Generic.Log.LogSavedException
            ' Errors here are shown to the user instead of propagating out of the language change.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region 'Constructor

#Region "Funciones Privadas"

    Private Sub FormDocumentacionFisica_Load(ByVal sender As Object, _
                                           ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' All loading logic belongs to the code object. A failure is reported in a message box
            ' and the form stays open.
            Me.m_oMeFormCode.FormDocumentacionFisicaCode_Load()
        Catch oLogSaved As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub 'Form_Load

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Try
            ' Each button handler below follows this pattern: it forwards to the method of the
            ' same name on the code object, shows a LogSavedException with its message, and logs
            ' anything else before showing the default error.
            Me.m_oMeFormCode.btnNuevo_Click()
        Catch oLogSaved As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            Me.m_oMeFormCode.btnEditar_Click()
        Catch oLogSaved As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        Try
            Me.m_oMeFormCode.btnEliminar_Click()
        Catch oLogSaved As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            Me.m_oMeFormCode.btnAceptar_Click()
        Catch oLogSaved As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Try
            Me.m_oMeFormCode.btnCancelar_Click()
        Catch oLogSaved As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Al activar un tipo, desactiva el resto 
    ''' </summary>
    Friend Sub chkListTiposDocumentacion_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkListTiposDocumentacion.ItemCheck
        ' Enforces that at most one document type is checked at a time, and locks the list when
        ' the title type is -1.
        Dim posicion As Integer
        Try
            ' SetItemCheckState raises ItemCheck again, so the handler is detached while it
            ' changes states, to avoid re-entering itself. It is attached again at the end.
            RemoveHandler chkListTiposDocumentacion.ItemCheck, AddressOf chkListTiposDocumentacion_ItemCheck
            ' AndAlso binds tighter than Or, so the list is frozen when the item is Indeterminate,
            ' or when the title type is -1 and no data is loading. Example: with a type of -1
            ' outside loading, clicking an unchecked item resets NewValue to Unchecked, so nothing
            ' changes.
            If e.CurrentValue = CheckState.Indeterminate Or _
               m_iIdTipoDocumentoTitulo = -1 AndAlso Not m_oMeFormCode.m_bCargandoDatos Then
                e.NewValue = e.CurrentValue
            Else
                If e.NewValue = CheckState.Checked Then
                    If chkListTiposDocumentacion.CheckedItems.Count > 0 Then
                        ' CheckedIndices also lists Indeterminate items, so the state is checked
                        ' below and only fully Checked items are cleared.
                        For Each posicion In chkListTiposDocumentacion.CheckedIndices
                            If chkListTiposDocumentacion.GetItemCheckState(posicion) = CheckState.Checked Then
                                chkListTiposDocumentacion.SetItemCheckState(posicion, CheckState.Unchecked)
                            End If
                        Next
                    End If
                    ' Example: if item 1 is checked and the user checks item 3, the loop unchecks
                    ' 1 and then 3 is set Checked, which agrees with the NewValue the control
                    ' applies afterwards.
                    chkListTiposDocumentacion.SetItemCheckState(e.Index, CheckState.Checked)
                Else
                    ' Unchecking is always allowed, so the list may end up with no type selected.
                    chkListTiposDocumentacion.SetItemCheckState(e.Index, CheckState.Unchecked)
                End If
            End If
            AddHandler chkListTiposDocumentacion.ItemCheck, AddressOf chkListTiposDocumentacion_ItemCheck
        Catch oLogSaved As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btnArchivo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArchivo.Click
        Try
            Me.m_oMeFormCode.btnArchivo_Click()
        Catch oLogSaved As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btnEliminarArchivo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminarArchivo.Click
        Try
            Me.m_oMeFormCode.btnEliminarArchivo_Click()
        Catch oLogSaved As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This handler is attached to the grid's DataError event despite its name. Its body is empty,
    ''' so grid data errors are received here and ignored.
    ''' </summary>
    Private Sub grpDatosDocumentacion_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridDocumentacion.DataError
        Try
        Catch oLogSaved As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub listViewArchivos_ItemDblClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listViewArchivos.DoubleClick
        Try
            ' Double-clicking the file list forwards to the code object's document list handler.
            ' The click does not depend on which item was hit.
            Me.m_oMeFormCode.WinListViewDocumentos_ItemDblClick()
        Catch oLogSaved As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormDocumentacionFisica_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            ' Pressing Delete removes a file exactly as the delete-file button does. The form only
            ' gets keys pressed in focused child controls when KeyPreview is enabled.
            If e.KeyCode = Keys.Delete Then
                Me.m_oMeFormCode.btnEliminarArchivo_Click()
            End If
        Catch oLogSaved As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region 'Funciones Privadas

End Class
