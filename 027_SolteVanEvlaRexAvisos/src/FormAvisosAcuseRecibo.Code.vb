' Backs a dialog that records the acknowledgement-of-receipt state of one notice and can attach a
' PDF for it. Form_Load fills the state combo and calls CargarArchivo, which looks up any stored
' attachment and switches the form between an attachment mode (read-only path, view and delete
' buttons) and an empty mode. CargarArchivo sets m_iIdArchivo and m_bModoHayArchivo, and the
' accept, view and delete handlers rely on those values. Accept checks the path and state, uploads
' a newly chosen PDF, saves the state, and can also generate a follow-up notice. Every method
' wraps its errors in the same way.
#Region "Imports"

Imports SolteVan.ComponentesDeServidor.Avisos
Imports Generic.UtilityForms
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports System.IO
Imports Generic.Log
Imports Generic.ServiceComponents
Imports Gui.Forms

#End Region

Public Class FormAvisosAcuseReciboCode


#Region "Declaraciones"

    ''' <summary>
    ''' The form whose controls and identifiers (notice, file, document) every handler reads and
    ''' writes.
    ''' </summary>
    Private m_oFrm As FormAvisosAcuseRecibo
    ''' <summary>
    ''' Bytes of the PDF read during the last accept that attached a file.
    ''' </summary>
    Private m_oArchivo() As Byte
    ''' <summary>
    ''' Identifier of the stored attachment, or -1 when CargarArchivo found none; VerArchivo and
    ''' buttonEliminar_Click pass it to the server.
    ''' </summary>
    Private m_iIdArchivo As Int32
    ''' <summary>
    ''' True while a stored attachment is shown; in that mode accept skips all path checks and
    ''' uploads nothing.
    ''' </summary>
    Private m_bModoHayArchivo As Boolean

#End Region

#Region "Constantes"

    ''' <summary>
    ''' Configuration key that IOUtils resolves to the folder where VerArchivo writes attachments
    ''' before opening them.
    ''' </summary>
    Private Const KEY_CARPETA_DESCARGADOS As String = "CarpetaDocumentosDescargados"

#End Region

#Region "- Constructors - "
    ''' <summary>
    ''' Only stores the form reference; Form_Load must run before the other handlers so the combo
    ''' and attachment state are filled.
    ''' </summary>
    Friend Sub New(ByRef mForm As FormAvisosAcuseRecibo)
        MyBase.New()
        Try
            m_oFrm = mForm
        Catch lse As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown as is; any other
            ' exception is sent to the remote log and replaced by a LogSavedException, so callers
            ' only catch that type.
            Throw lse
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
#End Region

#Region "Servicio de Aceptar"

    ''' <summary>
    ''' Validates the chosen state against the attachment, saves it on the server and closes the
    ''' dialog with OK only when every check passed.
    ''' </summary>
    Friend Sub buttonAceptar_Click()
        Dim oGestorAviso As New GestorAvisos
        Dim blnDejamos As Boolean
        Dim bHemosAdjuntado As Boolean
        Dim oDoc As New Documento
        Try
            ' Starts true; each failed check sets it false, so all messages are shown before the
            ' save is skipped.
            blnDejamos = True

            ' With no selected state the whole save is skipped and only the missing-data message
            ' appears.
            If Not m_oFrm.WinComboBoxTipoAcuse.SelectedValue Is Nothing Then
                m_oFrm.Cursor = Cursors.WaitCursor
                If m_oFrm.WinTextBoxRuta.Text <> "" Then

                    ' A new file is only read and attached when no stored attachment is shown; in
                    ' attachment mode the path text is the stored value, not a local file.
                    If Not m_bModoHayArchivo Then

                        If File.Exists(m_oFrm.WinTextBoxRuta.Text) Then
                            ' Reads the whole local PDF into memory and sends it with the file
                            ' name taken from the path, linked to the notice's file and document
                            ' under the acknowledgement category.
                            m_oArchivo = GetBytesFromPdf(m_oFrm.WinTextBoxRuta.Text)

                            If Not m_oArchivo Is Nothing Then
                                oDoc = New Documento()
                                oDoc.AsociarArchivoCategoria(Nothing, CType(m_oFrm.iIdExpediente, Integer), CType(m_oFrm.iIdDocumento, Integer), ComponentesDeServidor.Constantes.TiposCategoriasArchivos.AcusesRecibo, 1, m_oFrm.iIdAviso, _
                                                                   m_oArchivo, IOUtils.GetFileNameFromPath(m_oFrm.WinTextBoxRuta.Text), EstadoDeUsuario.UsuarioConectado, 0, 0)
                            End If

                            bHemosAdjuntado = True
                        Else
                            WinMsgForm.ShowError("Ruta inexistente")
                            ' Leaves before any state is saved; the Finally block still restores
                            ' the cursor.
                            Exit Sub
                        End If

                        If Not bHemosAdjuntado Then
                            If m_oFrm.WinComboBoxTipoAcuse.SelectedValue = ComponentesDeServidor.Constantes.TiposEstadoAvisosConAcusesRecibo.Negativo Or m_oFrm.WinComboBoxTipoAcuse.SelectedValue = ComponentesDeServidor.Constantes.TiposEstadoAvisosConAcusesRecibo.Positivo Then
                                WinMsgForm.ShowError("Indique ruta acuse recibo")
                                blnDejamos = False
                            End If
                        End If
                        ' An attached acknowledgement needs a positive or negative state, not the
                        ' no-acknowledgement value.
                        If bHemosAdjuntado AndAlso m_oFrm.WinComboBoxTipoAcuse.SelectedValue = ComponentesDeServidor.Constantes.TiposEstadoAvisosConAcusesRecibo.NoAcuse Then
                            WinMsgForm.ShowError("Indique positivo-negativo")
                            blnDejamos = False
                        End If
                    End If
                End If
                ' Generating the follow-up notice also requires a positive or negative state,
                ' whether or not a file is involved.
                If CType(m_oFrm.WinCheckBoxGenerarAvisoAlColegiado, CheckBox).Checked = True Then
                    If m_oFrm.WinComboBoxTipoAcuse.SelectedValue = ComponentesDeServidor.Constantes.TiposEstadoAvisosConAcusesRecibo.NoAcuse Then
                        WinMsgForm.ShowError("Indique positivo-negativo")
                        blnDejamos = False
                    End If
                End If
                If blnDejamos Then
                    ' The combo value is cast to the state enum, so the row ids 0, 1 and 2 from
                    ' Form_Load are the numbers saved.
                    oGestorAviso.CambiarEstadoAcuseReciboAviso(m_oFrm.iIdAviso, CType(m_oFrm.WinComboBoxTipoAcuse.SelectedValue, ComponentesDeServidor.Constantes.TiposEstadoAvisosConAcusesRecibo), New Object() {EstadoDeUsuario.UsuarioConectado})
                    ' Copies the chosen value back to the form so the caller can read the new
                    ' state after the dialog closes.
                    m_oFrm.sEstadoAcuseRecibo = m_oFrm.WinComboBoxTipoAcuse.SelectedValue
                    If CType(m_oFrm.WinCheckBoxGenerarAvisoAlColegiado, CheckBox).Checked Then
                        GenerarAviso()
                    End If

                    ' Setting DialogResult on a modal form closes it and returns OK to the caller.
                    m_oFrm.DialogResult = DialogResult.OK
                End If
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextFaltanDatos"))
            End If

        Catch lse As LogSavedException
            Throw lse
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_oFrm.Cursor = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' Only puts the chosen path in the text box; the file is read and uploaded later, in
    ''' buttonAceptar_Click.
    ''' </summary>
    Friend Sub btnSubirArchivo_Click()
        Try
            Dim objDialogo As New OpenFileDialog
            objDialogo.Multiselect = False
            objDialogo.RestoreDirectory = True
            ' Lets the user pick only .pdf files, one at a time.
            objDialogo.Filter = "Ficheros pdf (*.pdf)|*.pdf"

            If objDialogo.ShowDialog() = DialogResult.OK Then
                m_oFrm.Cursor = Cursors.WaitCursor
                m_oFrm.WinTextBoxRuta.Text = objDialogo.FileName
            End If

            m_oFrm.Cursor = Cursors.Default

        Catch lse As LogSavedException
            m_oFrm.Cursor = Cursors.Default
            Throw lse
        Catch ex As System.Exception
            m_oFrm.Cursor = Cursors.Default
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Servicio de Cancelar"

    Friend Sub buttonCancelar_Click()
        Try
            m_oFrm.DialogResult = DialogResult.Cancel
        Catch lse As LogSavedException
            Throw lse
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

#End Region

#Region "Servicio para ver el archivo seleccionado"

    ''' <summary>
    ''' Downloads the stored attachment into the configured folder, keeping the stored relative
    ''' path, and opens it with the program Windows associates with it.
    ''' </summary>
    Friend Sub VerArchivo()
        Dim objEntidad As New Entidad
        Dim oDoc As New Documento()
        Try
            ' For a stored path such as sub\a.pdf, the file goes to <folder>\sub\a.pdf.
            Dim sRuta As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_CARPETA_DESCARGADOS) & "\" + m_oFrm.WinTextBoxRuta.Text
            ' Creates the parent folder of the target file (<folder>\sub in that example) so
            ' writing the file cannot fail for lack of a directory.
            Directory.CreateDirectory(sRuta.Substring(0, sRuta.LastIndexOf("\")))
            IOUtils.CreateFile(oDoc.GetBytesArchivosCategoria(m_iIdArchivo), sRuta)
            IOUtils.StartFile(sRuta)
        Catch lse As LogSavedException
            Throw lse
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region

#Region "Servicio para Eliminar el archivo seleccionado"

    ''' <summary>
    ''' Deletes the stored attachment only when no notice still refers to its path, then reloads the
    ''' form into empty mode.
    ''' </summary>
    Friend Sub buttonEliminar_Click()
        Dim oDoc As New Documento()
        Dim oGestorAvisos As New GestorAvisos

        Try
            Dim iCountAvisos As Integer = oGestorAvisos.iCountAvisosConFicheroAdjunto(m_oFrm.WinTextBoxRuta.Text)

            ' A count above zero means other notices use the same file, so it is kept and a
            ' message is shown instead.
            If iCountAvisos = 0 Then
                oDoc.EliminarArchivoCategoria(Nothing, CType(m_iIdArchivo, Integer), ComponentesDeServidor.Constantes.TiposCategoriasArchivos.AcusesRecibo, m_oFrm.iIdAviso.ToString, _
                                              EstadoDeUsuario.UsuarioConectado)
                ' Reloading sets m_iIdArchivo to -1 and m_bModoHayArchivo to false, so the path
                ' box is editable again.
                CargarArchivo()
                Me.m_oFrm.btnSubirArchivos.Focus()
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageFicheroAsociadoaAviso"))
                Me.m_oFrm.btnVerArchivo.Focus()
            End If

        Catch lse As LogSavedException
            Throw lse
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oGestorAvisos = Nothing
            oDoc = Nothing
        End Try
    End Sub

#End Region

#Region "Funciones Privadas"

    ''' <summary>
    ''' Queries the attachments for this file, document and notice; only the first row is used.
    ''' </summary>
    Private Function CargarArchivo()

        Dim oDoc As New Documento()
        Dim objDstArchivos As New DataSet()

        Try

            objDstArchivos = oDoc.GetArchivosCategoria(Nothing, CInt(m_oFrm.iIdExpediente), CInt(m_oFrm.iIdDocumento), ComponentesDeServidor.Constantes.TiposCategoriasArchivos.AcusesRecibo, m_oFrm.iIdAviso.ToString, 0)

            ' A row puts the form in attachment mode with the stored path and id. With no rows,
            ' the form clears the path and returns to empty mode.
            If objDstArchivos.Tables(0).Rows.Count > 0 Then
                m_oFrm.WinTextBoxRuta.Text = objDstArchivos.Tables(0).Rows(0).Item("ruta")
                m_oFrm.WinTextBoxRuta.ReadOnly = True
                m_oFrm.btnEliminar.Visible = True
                m_oFrm.btnVerArchivo.Visible = True
                m_iIdArchivo = objDstArchivos.Tables(0).Rows(0).Item("id_archivo")
                m_bModoHayArchivo = True
            Else
                m_oFrm.btnEliminar.Visible = False
                m_oFrm.btnVerArchivo.Visible = False
                m_iIdArchivo = -1
                m_oFrm.WinTextBoxRuta.Text = ""
                m_oFrm.WinTextBoxRuta.ReadOnly = False
                m_bModoHayArchivo = False
            End If

        Catch lse As LogSavedException
            Throw lse
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns the full file contents, or Nothing when the path does not exist.
    ''' </summary>
    Private Function GetBytesFromPdf(ByVal sRutaArchivo As String) As Byte()
        Try
            If File.Exists(sRutaArchivo) Then
                Dim Flujo As FileStream = New FileStream(sRutaArchivo, FileMode.Open)
                ' The upper bound is Length - 1, so the array holds exactly Length bytes, for
                ' example indexes 0 to 9 for a 10-byte file.
                Dim Lector As System.Byte() = New Byte(Flujo.Length - 1) {}
                Flujo.Read(Lector, 0, Flujo.Length)
                Flujo.Close()
                Return Lector
            Else
                Return Nothing
            End If
        Catch lse As LogSavedException
            Throw lse
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Asks the server to generate the acknowledgement notices for this file, document and notice
    ''' in the correspondence series.
    ''' </summary>
    Private Function GenerarAviso()
        Dim GestorAviso As New GestorAvisos

        Try
            GestorAviso.GenerarAvisosAcuseRecibo(CType(m_oFrm.iIdExpediente, Integer), CType(m_oFrm.iIdDocumento, Integer), ComponentesDeServidor.Constantes.ETipoSerie.Correspondencia, CType(m_oFrm.iIdAviso, Integer), EstadoDeUsuario.UsuarioConectado)
        Catch lse As LogSavedException
            Throw lse
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Fills the state combo, then loads the attachment, then selects the state the caller passed
    ''' in.
    ''' </summary>
    Friend Sub Form_Load()
        Dim dtTipos As New DataTable("TiposAcuse")
        Try
            ' The columns have no type, so the ids are stored as strings and SelectedValue returns
            ' a string.
            dtTipos.Columns.Add("Id_Tipo_Acuse")
            dtTipos.Columns.Add("Descripcion")

            ' Row ids 0, 1 and 2 are the values buttonAceptar_Click casts to the state enum; the
            ' enum names are what the user sees.
            dtTipos.Rows.Add(0, ComponentesDeServidor.Constantes.TiposEstadoAvisosConAcusesRecibo.NoAcuse.ToString)
            dtTipos.Rows.Add(1, ComponentesDeServidor.Constantes.TiposEstadoAvisosConAcusesRecibo.Negativo.ToString)
            dtTipos.Rows.Add(2, ComponentesDeServidor.Constantes.TiposEstadoAvisosConAcusesRecibo.Positivo.ToString)

            m_oFrm.WinComboBoxTipoAcuse.DataSource = dtTipos
            m_oFrm.WinComboBoxTipoAcuse.DisplayMember = "Descripcion"
            m_oFrm.WinComboBoxTipoAcuse.ValueMember = "Id_Tipo_Acuse"

            CargarArchivo()

            ' An empty state leaves the combo on its first row.
            If m_oFrm.sEstadoAcuseRecibo <> "" Then
                m_oFrm.WinComboBoxTipoAcuse.SelectedValue = m_oFrm.sEstadoAcuseRecibo
            End If
        Catch lse As LogSavedException
            Throw lse
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

#End Region

End Class
