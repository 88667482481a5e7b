' Drives a form that clones an existing expediente into a new one. On load it reads the source id
' from the form and fills in the codes: they are generated from the entry date when TORNERA is
' off, and typed by the user when it is on. It then lists the source's documents as unchecked
' items. On save it validates the fields and entry date, checks the code for duplicates, asks for
' confirmation, then parses the ids of the ticked documents from their item text and calls
' ClonarExpediente. Most handlers pass LogSavedException through unchanged and turn any other
' exception into a remote log entry plus a new LogSavedException.
Imports Gui
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.ServiceComponents
Imports Generic.Exceptions
Imports System.Windows.Forms
Imports System.Text
Imports Generic.Log
Imports Generic.DataManager
Imports Generic.Resources
Imports SolteVan.EvlaRex.Entidades
Imports Generic.Security
Imports Generic.Databases
Imports Generic.Common
Imports Gui.FormsC
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental


Public Class FormClonadoExpedienteCode

#Region "Atributos"

    ''' <summary>
    ''' ExisteCodigoExpediente treats any id other than this -1 returned by
    ''' ExisteExpedienteFromCodigo as the code already being in use.
    ''' </summary>
    Const ID_NUEVO_EXPEDIENTE As Integer = -1

    Const CAMPO_ID_EXPEDIENTE As String = "Id_Expediente"

    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"

    ''' <summary>
    ''' Source expediente id, read once on load and reused for code generation, the document query
    ''' and the clone call.
    ''' </summary>
    Private m_iIdExpediente As Integer
    Private m_frmFormClonado As FormClonadoExpediente
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Rows are added to the checked list in table order, so row y matches list item y during
    ''' loading.
    ''' </summary>
    Private m_dTableDocumentos As DataTable
    Private m_bLanzarEvento As Boolean
    ''' <summary>
    ''' Together with m_bLenguajeCargado this lets ChangeLanguage tell a real language switch from a
    ''' repeat call.
    ''' </summary>
    Private m_iCurrentLanguage As LanguagesClass.Languages
    Private m_bLenguajeCargado As Boolean


#End Region
#Region "Constructor"
    ''' <summary>
    ''' Keeps the form reference and records the current language as the baseline ChangeLanguage
    ''' compares against.
    ''' </summary>
    Public Sub New(ByRef frm As FormClonadoExpediente)

        Try


            m_frmFormClonado = frm

            m_iCurrentLanguage = ResourcesPool.ActualLanguage

        Catch oEx As Generic.Log.LogSavedException

            ' Already-logged exceptions are rethrown as they are, so they are not logged twice;
            ' only unexpected ones are logged and wrapped below.
            Throw oEx

        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

#End Region
#Region "Formulario "

    Friend Sub FormClonadoExpediente_Load()
        Dim oExpediente As Expediente

        Try

            oExpediente = New Expediente

            ' The id must be read first, because the code generation and the document list below
            ' both depend on it.
            m_iIdExpediente = m_frmFormClonado.IdExpediente
            m_frmFormClonado.ChangeDisplayMode(DisplayModes.EditSelection)

            ' The entry date must be set before the codes are built, since both generators take
            ' dtPickerFechaEntrada.Value.
            If Not ComponentesDeServidor.Constantes.TORNERA Then SeleccionarValoresTrabajoUsuario()

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                m_frmFormClonado.TextBoxCodigo.Enabled = False
                m_frmFormClonado.textBoxCodigoArchivo.Enabled = False
                ' Both codes come from the entry date plus the source expediente's delegation, and
                ' the boxes are disabled so the generated values are sent unchanged.
                m_frmFormClonado.TextBoxCodigo.Text = oExpediente.GetCodigoGeneralNuevoExpediente(m_frmFormClonado.dtPickerFechaEntrada.Value, CInt(oExpediente.DameiIdDelegacionExpediente(m_iIdExpediente)))
                m_frmFormClonado.textBoxCodigoArchivo.Text = oExpediente.GetCodigoArchivoNuevoExpediente(m_frmFormClonado.dtPickerFechaEntrada.Value, CInt(oExpediente.DameiIdDelegacionExpediente(m_iIdExpediente)))
            Else
                ' Here the user types the code, and ExisteCodigoExpediente checks it for
                ' duplicates on save.
                m_frmFormClonado.TextBoxCodigo.Enabled = True
                m_frmFormClonado.textBoxCodigoArchivo.Visible = False
                m_frmFormClonado.labelCodigoArchivo.Visible = False

            End If

            m_dTableDocumentos = oExpediente.GetDocumentosDeExpediente(m_iIdExpediente)
            For y As Integer = 0 To m_dTableDocumentos.Rows.Count - 1
                ' Item text has the form "id. Titulo", and buttonGuardar_Click reads the id back
                ' from it. For example, id 42 with title "Plano v1.2" gives "42. Plano v1.2",
                ' which parses back to 42, so this format must stay as it is.
                m_frmFormClonado.checkedListDocumentos.Items.Add(m_dTableDocumentos.Rows(y).Item("id_documento").ToString + ". " & m_dTableDocumentos.Rows(y).Item("Titulo"))
                ' Every document starts unchecked, so only the ones the user ticks are copied.
                m_frmFormClonado.checkedListDocumentos.SetItemChecked(y, False)

            Next
            m_frmFormClonado.SetResourceKeys()

            m_bLanzarEvento = True

        Catch oEx As Generic.Log.LogSavedException

            Throw oEx

        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally
            oExpediente = Nothing
        End Try

    End Sub

    Friend Sub buttonGuardar_Click()
        Dim oExpediente As Expediente
        Dim iId As Integer
        Dim oListaDoc As ArrayList
        Dim sCadena As String
        Dim iId_Doc As Integer

        Try

            oExpediente = New Expediente

            ' Checks run in order: required fields, then duplicate code, then confirmation. Any
            ' failure leaves the form open with its data intact.
            If ComprobarCamposObligatorios() Then

                If Not ExisteCodigoExpediente() Then

                    Dim sMessage As String = ResourcesPool.GetString("TextMessageClonarExpediente")
                    If WinMsgForm.ShowQuestion(sMessage, MessageBoxButtons.YesNo) = DialogResult.Yes Then

                        m_frmFormClonado.Refresh()
                        m_frmFormClonado.Cursor = System.Windows.Forms.Cursors.WaitCursor


                        '-----------------ClonacionExpediente---------------------

                        oListaDoc = New ArrayList

                        ' CheckedItems holds only the ticked items. With none ticked, an empty
                        ' list is passed and no documents are selected for copying.
                        For d As Integer = 0 To m_frmFormClonado.checkedListDocumentos.CheckedItems.Count - 1
                            sCadena = m_frmFormClonado.checkedListDocumentos.CheckedItems.Item(d).ToString
                            ' The id is the text before the first dot, so dots inside the
                            ' title do no harm. The id is read as a full Integer.
                            iId_Doc = CInt(sCadena.Substring(0, sCadena.IndexOf(".")))
                            oListaDoc.Add(iId_Doc)
                        Next

                        ' All text fields are trimmed. The new id is stored on the form for its
                        ' caller, and the user's delegation and connected user are sent along.
                        m_frmFormClonado.IdExpedienteClonado = oExpediente.ClonarExpediente(m_iIdExpediente, ResourcesPool.ActualLanguage, m_frmFormClonado.TextBoxCodigo.Text.Trim, m_frmFormClonado.textBoxCodigoArchivo.Text.Trim, _
                                                                                            m_frmFormClonado.TextBoxTitulo.Text.Trim, m_frmFormClonado.dtPickerFechaEntrada.Value, oListaDoc, EstadoDeUsuario.CodigoDelegacion, m_frmFormClonado.checkSuperficies.Checked, New Object() {EstadoDeUsuario.UsuarioConectado})

                        m_frmFormClonado.Cursor = System.Windows.Forms.Cursors.Default

                        ' The form closes only after ClonarExpediente returns without throwing.
                        m_frmFormClonado.Close()
                    Else
                        'Salir sin hacer nada
                    End If
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCodigoExpedienteExistente"))
                End If

            End If

        Catch oEx As Generic.Log.LogSavedException

            ' The wait cursor is restored on every error path, because the success path resets it
            ' only after the clone.
            m_frmFormClonado.Cursor = System.Windows.Forms.Cursors.Default
            Throw oEx

        Catch ex As Exception

            m_frmFormClonado.Cursor = System.Windows.Forms.Cursors.Default
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oListaDoc = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Drops the DataSet reference and sets DialogResult to OK, the same value Closed sets.
    ''' </summary>
    Friend Sub buttonCancelar_click()

        Try
            If Not m_dSetTipos Is Nothing Then
                m_dSetTipos = Nothing
            End If

            m_frmFormClonado.DialogResult = DialogResult.OK

        Catch oEx As Generic.Log.LogSavedException

            Throw oEx

        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException

        End Try
    End Sub


    Friend Sub Closed()

        Try

            m_frmFormClonado.DialogResult = DialogResult.OK
        Catch oEx As Generic.Log.LogSavedException

            Throw oEx

        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException

        End Try
    End Sub
#End Region
#Region "Cambiar Idioma"
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try

            ' Runs on the first call, and afterwards only when the active language differs from
            ' the recorded one.
            If Not m_iCurrentLanguage = ResourcesPool.ActualLanguage OrElse Not m_bLenguajeCargado Then

                m_bLenguajeCargado = True

                m_iCurrentLanguage = ResourcesPool.ActualLanguage

            End If

        Catch oEx As Generic.Log.LogSavedException

            Throw oEx

        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException

        End Try

    End Sub


#End Region
#Region "Metodos Privados"
    Private Sub SeleccionarValoresTrabajoUsuario()
        Try
            ' A failure here is only logged and not rethrown, so loading continues with the
            ' picker's current date.
            m_frmFormClonado.dtPickerFechaEntrada.Value = ValoresTrabajoUsuario.FechaTrabajoAltas

        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A missing title, or a missing code when TORNERA is on, produces one TextFaltanDatos error. A
    ''' future date adds a separate message, so the user may see both.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        Dim bCorrecto As Boolean

        Try

            bCorrecto = True

            'Titulo
            If m_frmFormClonado.TextBoxTitulo.Text = "" Then
                bCorrecto = False
            End If
            'Codigo
            If ComponentesDeServidor.Constantes.TORNERA Then
                If m_frmFormClonado.TextBoxCodigo.Text = "" Then
                    bCorrecto = False
                End If
            End If

            If Not bCorrecto Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            End If

            'comprobamos la fecha de entrada
            If CDate(m_frmFormClonado.dtPickerFechaEntrada.Value.ToShortDateString) > CDate(Now.ToShortDateString) Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFechaEntradaPosteriorFechaActual"))
                bCorrecto = False
            End If

            Return bCorrecto

        Catch oEx As Generic.Log.LogSavedException

            Throw oEx

        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    Private Function ExisteCodigoExpediente() As Boolean
        Try
            ' Without TORNERA the code is generated, so no duplicate lookup is made and False is
            ' returned.
            If ComponentesDeServidor.Constantes.TORNERA Then
                Dim oExp As Expediente
                Dim iId As Integer

                oExp = New Expediente

                iId = oExp.ExisteExpedienteFromCodigo(m_frmFormClonado.TextBoxCodigo.Text.Trim)

                ' For example, a lookup returning 57 means another expediente already uses the
                ' code, and saving is refused.
                If iId <> ID_NUEVO_EXPEDIENTE Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If

        Catch oEx As Generic.Log.LogSavedException

            Throw oEx

        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

#End Region

End Class
