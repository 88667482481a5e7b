' Code-behind logic for a form that removes one colegiado from a document in an expediente. OnLoad
' fills the type combo from a language-specific cached table and binds the document's colegiados
' to the list view, tagging each item with its id. CheckEverythingSelected and PasarHistorico keep
' the accept button in step with the selection, the history checkbox and the combo.
' buttonAceptar_Click sends the removal to the server component, then updates the list locally.
' Every method logs unexpected exceptions remotely and rethrows them as LogSavedException, letting
' an existing LogSavedException pass unchanged so each error is logged once.
Option Strict On
Option Explicit On

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources

Public Class FormBajaColegiadoCode
    Private m_frm As FormBajaColegiado
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer

    Private Enum ColumnasColegiados
        id_colegiado
        Nombre
        Funcionalidad
        Porcentaje
    End Enum

    ''' <summary>
    ''' Stores the form and the expediente and document ids that every later server call uses.
    ''' </summary>
    Friend Sub New(ByVal frm As FormBajaColegiado, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        MyBase.New()

        Try
            m_frm = frm
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Only assigns resource keys; the visible texts are resolved from these keys by the form
    ''' controls.
    ''' </summary>
    Friend Sub SetResourceKeys()
        Try
            m_frm.labelSeleccioneColegiado.ResourceKeyForText = "TextSeleccioneColegiadoBaja"
            m_frm.labelTipoBaja.ResourceKeyForText = "TextTipoBaja"
            m_frm.buttonAceptar.ResourceKeyForText = "TextBaja"
            m_frm.buttonCancelar.ResourceKeyForText = "TextCancelar"
            m_frm.ResourceKeyForText = "TextBajaColegiado"
            m_frm.WinCheckBoxPasarAlHistorico.ResourceKeyForText = "TextPasarHistorico"
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Also run by the cancel button to rebuild both controls; accept starts disabled because the
    ''' freshly bound list has no selection.
    ''' </summary>
    Friend Sub OnLoad()
        Try
            CargarComboTipoBaja()
            RellenaListViewColegiados()
            m_frm.buttonAceptar.Enabled = False

        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    Private Sub CargarComboTipoBaja()
        Try
            Dim ds = New DataSet
            Dim oT As New CacheBDCliente

            ' Fills the DataSet with the removal types translated into the current language.
            oT.DameTablaEnIdioma(ds, "tipos_documentos_colegiados_baja", "id_tipo_baja", ResourcesPool.ActualLanguage)

            m_frm.comboTipoBaja.DataSource = ds.Tables("tipos_documentos_colegiados_baja")
            m_frm.comboTipoBaja.DisplayMember = "nombre"
            m_frm.comboTipoBaja.ValueMember = "tipos_documentos_colegiados_baja.id_tipo_baja"

        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    Private Sub RellenaListViewColegiados()
        Try
            Dim oD As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Dim ds As DataSet = oD.DameColegiadosDeDocumento(m_iIdExpediente, m_iIdDocumento)
            ' The list view is bound to a copy, while the tags below are read from the original
            ' table by row index, so Bind must produce one item per row in the same order.
            Dim dt As DataTable = ds.Tables("Colegiados").Copy
            Dim i As Integer
            m_frm.listViewColegiados.Bind(dt)
            For i = 0 To ds.Tables("Colegiados").Rows.Count - 1
                ' The tag keeps id_colegiado_actual so the accept handler can send it without
                ' reading the list columns.
                m_frm.listViewColegiados.Items.Item(i).Tag = ds.Tables("Colegiados").Rows(i).Item("id_colegiado_actual")
            Next

            ' Hides every column from index 2 upward, then the next two lines set widths again:
            ' with four columns, column 2 stays hidden, column 3 shows at 50 and column 0 at 60.
            For i = 2 To m_frm.listViewColegiados.Columns.Count - 1
                m_frm.listViewColegiados.Columns(i).Width = 0
            Next
            m_frm.listViewColegiados.Columns(3).Width = 50
            m_frm.listViewColegiados.Columns(0).Width = 60

        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    Friend Sub buttonAceptar_Click()

        Try
            Dim iColegiado As Integer
            Dim iTipoBaja As Integer
            ' Needs a selected item; CheckEverythingSelected only enables accept when one exists.
            iColegiado = CInt(m_frm.listViewColegiados.SelectedItems(0).Tag)
            If m_frm.WinCheckBoxPasarAlHistorico.Checked Then
                iTipoBaja = CInt(m_frm.comboTipoBaja.SelectedValue)
            Else
                ' -1 is sent as the type when the colegiado is not moved to the history, since no
                ' combo value is needed then.
                iTipoBaja = -1
            End If

            Dim oD As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            oD.DarDeBajaColegiadoDeDocumento(m_iIdExpediente, m_iIdDocumento, iColegiado, m_frm.WinCheckBoxPasarAlHistorico.Checked, iTipoBaja, New Object() {EstadoDeUsuario.UsuarioConectado})
            ' Removes the item locally instead of reloading the list from the server.
            m_frm.listViewColegiados.Items.RemoveAt(m_frm.listViewColegiados.SelectedIndices.Item(0))
            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextBajaArquitectosOK"))
            ' The cancel button is relabelled as finish once a removal has succeeded.
            m_frm.buttonCancelar.Text = ResourcesPool.GetString("TextFinalizar")
            m_frm.buttonAceptar.Enabled = False
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reruns OnLoad, which reloads the combo and the list from the server and disables accept
    ''' again.
    ''' </summary>
    Friend Sub buttonCancelar_Click()
        Try
            OnLoad()
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Accept is enabled when an item is selected and either the history box is unticked or the
    ''' combo has a value; otherwise it is disabled.
    ''' </summary>
    Friend Sub CheckEverythingSelected()
        Try

            If m_frm.listViewColegiados.SelectedIndices.Count > 0 Then
                If m_frm.WinCheckBoxPasarAlHistorico.Checked Then
                    If m_frm.comboTipoBaja.SelectedValue IsNot Nothing Then
                        m_frm.buttonAceptar.Enabled = True
                    Else
                        m_frm.buttonAceptar.Enabled = False
                    End If

                Else
                    m_frm.buttonAceptar.Enabled = True
                End If
            Else
                m_frm.buttonAceptar.Enabled = False
            End If

        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Switches the combo's edition mode with the checkbox, then rechecks accept because its rule
    ''' depends on the checkbox.
    ''' </summary>
    Friend Sub PasarHistorico()
        Try
            If m_frm.WinCheckBoxPasarAlHistorico.Checked Then
                m_frm.comboTipoBaja.CurrentEditionMode = Gui.EditionModes.NotMandatory
            Else
                m_frm.comboTipoBaja.CurrentEditionMode = Gui.EditionModes.None
            End If
            CheckEverythingSelected()

        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


End Class
