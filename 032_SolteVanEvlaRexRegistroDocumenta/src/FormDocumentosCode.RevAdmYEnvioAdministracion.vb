' Handles several parts of the document form: confirming the administrative review, toggling the
' interterritorial flag, showing or printing the registration certificate, and deciding whether
' the send-to-administration check, the delivery delegation combo and the archive code textbox are
' visible and what they hold. Data comes from m_dSetDocumento and from server or cache objects
' (Documento, CacheBDCliente, Arquitecto, EstructuraDocumental) and is written into controls on
' m_frm. Every method rethrows LogSavedException as it is, and logs any other exception remotely
' before replacing it with LogSavedException, so callers handle one exception type that is already
' logged. ComprobarValorDefectoEnvioAdministracion fills m_iAtributoEnvioAdministracion, which
' ComprobarMostrarEnvioAdministracion reads for new documents, so it needs to run first for that
' case to use the attribute.
Option Strict Off
Option Explicit On
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports Generic.Log
Imports Generic.UtilityForms
Imports Generic.Security
Imports Gui
Imports Gui.Controles
Imports Gui.Controles.WinControls
Imports Gui.Forms
Imports Generic
Imports Generic.Databases
Imports Generic.DataManager
Imports Generic.Resources

Partial Public Class FormDocumentosCode

#Region "Declaraciones"

#End Region

#Region "Métodos"


    ''' <summary>
    ''' Looks up a delegation id from its code in the cached delegations table and returns the
    ''' id_entidad_Delegacion of the first matching row; with no match it returns 0, the Integer
    ''' default.
    ''' </summary>
    Private Function DameIdDelegacionDeCodigo(ByVal sCodigoDel As String) As Integer

        Dim iIdDel As Integer
        Dim dsDels As New DataSet
        Dim oCache As New CacheBDCliente

        Try
            oCache.DameTabla(dsDels, "DATOS_ENTIDADES_COLEGIOS_DELEGACIONES")
            ' The code is placed inside quotes in the filter, so "MAD" becomes
            ' codigo_Delegacion='MAD'.
            Dim dr() As DataRow = dsDels.Tables("DATOS_ENTIDADES_COLEGIOS_DELEGACIONES").Select("codigo_Delegacion='" & sCodigoDel & "'")
            If dr.GetLength(0) > 0 Then
                ' If several rows share the code, only the first is used; the object value is
                ' turned into Integer by the implicit conversion that Option Strict Off allows.
                iIdDel = dr(0)("id_entidad_Delegacion")
            End If

        Catch ex As LogSavedException
            ' An exception that is already logged passes up unchanged, so it is not logged twice.
            Throw ex
        Catch ex As Exception
            ' Any other error is logged remotely and replaced by LogSavedException, the one type
            ' callers expect from these methods.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dsDels = Nothing
            oCache = Nothing
        End Try
        Return iIdDel
    End Function

    ''' <summary>
    ''' Confirms the administrative review only while the Documento row says it is not yet
    ''' confirmed. It checks that the document is current, asks the server whether it meets the
    ''' review conditions, and on a result of 1 asks the user, shows each colegiado's active
    ''' warnings, stores the AprobadoAdministrativo state and lights the review menu. Results 0, -1
    ''' and -2 show their own message, and any other value does nothing.
    ''' </summary>
    Friend Sub ConfirmarRevAdm()

        Dim drProcesos As DataRow
        Dim oArqui As Arquitecto
        Dim dr5 As DataRow

        Dim dsAvisos As DataSet
        Dim sMensajeAviso As String
        Dim deDoc As Documento
        Dim iComprobadoAdministrativo As Integer
        Try

            'Si estoy open y no está confirmada la comprobación administrativa:
            If Not m_dSetDocumento.Tables("Documento") Is Nothing AndAlso
               m_dSetDocumento.Tables("Documento").Rows.Count > 0 AndAlso
              Not m_dSetDocumento.Tables("Documento").Rows(0)("Documento_Rev_Adm_confirmada") Then

                deDoc = New Documento
                ' A document that is not current stops the process before any review check is
                ' made.
                If Not deDoc.bComprobarDocumentoVigente(m_iIdExpediente, m_iIdDocumento) Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoNoVigente"))
                    Exit Sub
                End If

                'Se comprueba si está completo el expediente a arquitecto:
                iComprobadoAdministrativo = deDoc.ComprobarAprobadoAdministrativo(m_iIdExpediente, m_iIdDocumento)
                ' ComprobarAprobadoAdministrativo returns 1 when the review can go ahead; 0, -1
                ' and -2 name what is missing and are handled in the branches below.
                If iComprobadoAdministrativo = 1 Then

                    'Se abren menus emergentes de orden creadas y de incidencias creadas
                    If Not m_frm.WinMenuRevisionAdm.PictureVisible AndAlso
                        (m_iIdTituloDocumento = 124 Or m_iIdTituloDocumento = 225) Then
                        ' With the menu unlit, titles 124 or 225 open the orders menu and leave,
                        ' and titles 125 or 224 open the incidents menu and leave. For these four
                        ' titles this method therefore never reaches the confirmation question.
                        MenuVerEditarOrdenes()
                        Exit Sub
                    End If
                    If Not m_frm.WinMenuRevisionAdm.PictureVisible AndAlso
                       (m_iIdTituloDocumento = 125 Or m_iIdTituloDocumento = 224) Then
                        MenuVerEditarincidencias()
                        Exit Sub
                    End If

                    'Si aún estoy closed:
                    If Not m_frm.WinMenuRevisionAdm.PictureVisible AndAlso
                       WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextConfirmarRevisionAdministrativa"), MessageBoxButtons.OKCancel) = DialogResult.OK Then

                        ' Only reached after the user answered OK, so Cancel leaves the document
                        ' untouched.
                        oArqui = New Arquitecto

                        'Proponer avisos:
                        If m_dSetDocumento.Tables("Colegiados") IsNot Nothing Then

                            ' Each colegiado row gives one server call, and each warning it
                            ' returns gives its own message box; a colegiado with no warnings
                            ' shows nothing.
                            For Each drProcesos In m_dSetDocumento.Tables("Colegiados").Rows
                                dsAvisos = New DataSet()
                                dsAvisos = oArqui.GetAvisosColegiado(CInt(drProcesos("id_colegiado_actual")))
                                If Not dsAvisos Is Nothing AndAlso dsAvisos.Tables(0).Rows.Count > 0 Then
                                    For Each dr5 In dsAvisos.Tables(0).Rows
                                        ' For colegiado 57 the text is "Col. 57" followed by the
                                        ' resource text, a line break, "- " and the warning
                                        ' description.
                                        sMensajeAviso = "Col. " & drProcesos("id_colegiado_actual") & ResourcesPool.GetString("TextColObservacionesActivas") & vbCrLf & "- " & dr5("Descripcion")
                                        WinMsgForm.ShowMsg(sMensajeAviso)
                                    Next
                                End If
                            Next
                        End If

                        ' The state is stored only after every warning has been shown. The menu
                        ' picture is lit after the insert, so if the insert throws, the menu stays
                        ' unlit and the confirmation can be tried again.
                        deDoc.InsertarEstadoDocumento(m_iIdDocumento, m_iIdExpediente, EstadosDocumento.AprobadoAdministrativo,
                                                        New Object() {EstadoDeUsuario.UsuarioConectado})
                        m_frm.WinMenuRevisionAdm.PictureVisible = True


                        ' The notices read m_frm.IdTituloDocumento: title 103 gets one notice, and
                        ' titles 140 or 218 get another.
                        If m_frm.IdTituloDocumento = 103 Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSeEnviaraCorreoRenunciaAparejadores"))
                            m_frm.Refresh()
                        End If
                        If m_frm.IdTituloDocumento = 140 Or
                            m_frm.IdTituloDocumento = 218 Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSeEnviaraCorreoCeseArquitectoPorEncargante"))
                            m_frm.Refresh()
                        End If
                    End If
                ElseIf iComprobadoAdministrativo = 0 Then
                    ' A result of 0 asks for technical and economic data, and -1 asks for the
                    ' renunciation papers of other technicians.
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDatosTecnicosEconomicos"))
                ElseIf iComprobadoAdministrativo = -1 Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDocumentacionDeRenunciaOtrosTecnicos"))
                ElseIf iComprobadoAdministrativo = -2 Then
                    ' A result of -2 shows a plain message instead of an error.
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFaltaFuncionesCese"))
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Gets the registration certificate bytes from the server, writes them to a temporary PDF and
    ''' prints it or opens it, depending on bImpresora. The wait cursor is reset in Finally on every
    ''' path.
    ''' </summary>
    Friend Sub VerCertificadoRegistro(ByVal bImpresora As Boolean)

        Try
            m_frm.Cursor = Cursors.WaitCursor

            Dim oEstDoc As EstructuraDocumental
            Dim byDatos As Byte() = Nothing
            Dim sNombreArchivoTemporal As String

            oEstDoc = New EstructuraDocumental
            byDatos = oEstDoc.GetBytesCertificadoRegistro(m_iIdExpediente, m_iIdDocumento)

            If Not byDatos Is Nothing Then
                ' The name joins year, month, day, hour, minute, second and millisecond as
                ' unpadded numbers. Every operand is a string, so + concatenates just as & does.
                sNombreArchivoTemporal = CStr(Now.Year) & CStr(Now.Month) + CStr(Now.Day) + CStr(Now.Hour) + CStr(Now.Minute) + CStr(Now.Second) + CStr(Now.Millisecond) + ".pdf"
                CrearPdfTemporalEImprimir(sNombreArchivoTemporal, byDatos, bImpresora)
            Else
                ' No bytes means no file is written; the user sees only the default error text.
                WinMsgForm.ShowMsg(ResourcesPool.DefaultError)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Flips the interterritorial flag, treating the lit menu picture as the current state, and
    ''' writes the new value straight into the document field.
    ''' </summary>
    Friend Sub Interterritorial()

        Dim deDoc As New Documento

        Try
            m_frm.Cursor = Cursors.WaitCursor

            ' The stored value is the toggled state: off becomes on and writes "1". The menu
            ' shows the toggled state only once it is stored.
            Dim bInterterritorial As Boolean = Not m_frm.WinMenuInterterritorial.PictureVisible

            'Insertar el valor que indica en la tabla de Documento el encargo Interterritorial
            'NO SE GUARDAN ACTUALIZACIÓN, NO SE CONTROLA DIRTY NI TIMESTAMP
            deDoc.UpdateValorCampoEnDocumento(Nothing, m_iIdExpediente, m_iIdDocumento, "Interterritorial",
                                              IIf(bInterterritorial, "1", "0"),
                                              EstadoDeUsuario.UsuarioConectado)
            ' The picture changes only after the update returns, so a failed write leaves the menu
            ' showing the old state.
            m_frm.WinMenuInterterritorial.PictureVisible = bInterterritorial

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Lights the interterritorial menu only when the stored field compares equal to 1; any other
    ''' value unlights it. Nothing happens if the menu control is Nothing.
    ''' </summary>
    Friend Sub ComprobarInterterritorial()
        Dim deDoc As New Documento
        Try

            If Not m_frm.WinMenuInterterritorial Is Nothing Then
                ' The comparison with 1 depends on the implicit conversion that Option Strict Off
                ' allows for whatever value the call returns.
                If deDoc.DameValorCampoEnDocumento(Nothing, m_iIdExpediente, m_iIdDocumento, "Interterritorial") = 1 Then
                    m_frm.WinMenuInterterritorial.PictureVisible = True
                Else
                    m_frm.WinMenuInterterritorial.PictureVisible = False
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Writes the PDF bytes to the temporary folder under the application start path, named by the
    ''' CarpetaTemporales app setting, then sends the file to the printer or opens it.
    ''' </summary>
    Private Sub CrearPdfTemporalEImprimir(ByVal sPdf As String, ByVal oBytesPdf As Byte(), ByVal bImpresora As Boolean)
        'Tanto si el género es .doc o .pdf, se crea el archivo Pdf en la carpeta de temporales
        'y se imprime o se visualiza
        Try
            Dim sCarpetaTemporales As String = IO.Path.Combine(Application.StartupPath, Configuration.ConfigurationSettings.AppSettings.Get("CarpetaTemporales"))

            'Si el doc. es .pdf, se genera el archivo de texto con la ruta y se borra. 
            'Si está abierto volverá a saltar al llamar a la funcion para crear el archivo
            'y lo machacaria
            Dim sRutaArchivo As String = IO.Path.Combine(sCarpetaTemporales, sPdf)

            ' Any older file with the same name is deleted first so that the new bytes replace it;
            ' if the delete fails, for example because the file is open, the error ends as
            ' LogSavedException.
            If IO.File.Exists(sRutaArchivo) Then
                IO.File.Delete(sRutaArchivo)
            End If
            If Not IO.File.Exists(sRutaArchivo) Then

                ' The temporary folder is created on demand the first time it is needed.
                If Not IO.Directory.Exists(sCarpetaTemporales) Then
                    IO.Directory.CreateDirectory(sCarpetaTemporales)
                End If

                'Se crea el archivo
                ServiceComponents.IOUtils.CreateFile(oBytesPdf, sRutaArchivo)
            End If

            ' Printing always asks for one copy; otherwise the path is passed to StartFile.
            If bImpresora Then
                ImprimirPdf(sRutaArchivo, 1)
            Else
                ServiceComponents.IOUtils.StartFile(sRutaArchivo)
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Runs the pdfp.exe found in the application start folder with "-c" and the copy count, with
    ''' both the exe path and the PDF path in quotes. With 1 copy the command is the quoted exe,
    ''' then -c 1, then the quoted PDF path. A missing file is skipped silently.
    ''' </summary>
    Private Sub ImprimirPdf(ByVal sRutaPdf As String, ByVal iCopias As Integer)

        Try


            Dim sExePath As String = Application.StartupPath

            If IO.File.Exists(sRutaPdf) Then
                Dim sComandoImpresion As String = """" & sExePath & "\pdfp.exe"" -c " & iCopias.ToString() & " """ & sRutaPdf & """"
                ServiceComponents.Utilities.ExecuteCommandLineApp(sComandoImpresion, False, False)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Shows or hides the colegiados group, the technical data list and the process label and
    ''' progress bar together.
    ''' </summary>
    Private Sub MostrarColegiadosEncargantesDatosTecnicos(ByVal bMostrar As Boolean)

        Try
            m_frm.GroupboxColegiadosEncargantes.Visible = bMostrar
            ' The technical data list stays hidden in TORNERA even when bMostrar is
            ' True.
            m_frm.listViewDatosTecnicos.Visible = bMostrar And Not ComponentesDeServidor.Constantes.TORNERA
            m_frm.labelProcesos.Visible = bMostrar
            m_frm.progressProcesos.Visible = bMostrar

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Sets whether the send-to-administration check is visible and whether it is checked. In
    ''' TORNERA it is shown only for numeric formats or new documents whose ConvenioAdministracion
    ''' flag is true. An existing document takes its value from Envio_Administracion, and a new one
    ''' takes it from m_iAtributoEnvioAdministracion.
    ''' </summary>
    Private Sub ComprobarMostrarEnvioAdministracion()

        Try

            'El last tiene la posibilidad de no mostrarse aunque exista atributo en el servidor
            If ComponentesDeServidor.Constantes.TORNERA AndAlso
                    (m_frm.TipoFormato = TiposFormatos.Numérico Or m_frm.IdDocumento = -1) AndAlso
                    Not m_dSetDocumento Is Nothing AndAlso
                    Not m_dSetDocumento.Tables("ConvenioAdministracion") Is Nothing AndAlso
                    m_dSetDocumento.Tables("ConvenioAdministracion").Rows.Count > 0 AndAlso
                    m_dSetDocumento.Tables("ConvenioAdministracion").Rows(0)("ConvenioAdministracion") Then

                m_frm.CheckBoxEnvioAdministracion.Visible = True
                ' In view mode the check is switched to Edit display but disabled, so it is shown
                ' without letting the user change it.
                If m_frm.DisplayMode = DisplayModes.View Then
                    m_frm.CheckBoxEnvioAdministracion.ChangeDisplayMode(DisplayModes.Edit)
                    m_frm.CheckBoxEnvioAdministracion.Enabled = False
                Else
                    m_frm.CheckBoxEnvioAdministracion.Enabled = True
                End If
                If m_frm.IdDocumento <> -1 Then
                    ' Assumes the Documento table has a row whenever IdDocumento is not -1; a
                    ' DBNull value counts as unchecked.
                    If m_dSetDocumento.Tables("Documento").Rows(0)("Envio_Administracion") IsNot DBNull.Value Then
                        m_frm.CheckBoxEnvioAdministracion.Checked = CBool(m_dSetDocumento.Tables("Documento").Rows(0)("Envio_Administracion"))
                    Else
                        m_frm.CheckBoxEnvioAdministracion.Checked = False
                    End If
                Else
                    'Las tablas Inserted del servidor, leen el atributo para bEnvioAdministracion, el valor que tomará el docuemnto:
                    m_frm.CheckBoxEnvioAdministracion.Checked = (m_iAtributoEnvioAdministracion <> 0)
                End If
            Else
                ' This branch also runs outside TORNERA, and the block below then overwrites
                ' Checked with the stored value.
                m_frm.CheckBoxEnvioAdministracion.Visible = False
                m_frm.CheckBoxEnvioAdministracion.Checked = False
            End If

            ' Outside TORNERA the check is always hidden, but Checked still carries
            ' the stored value of an existing document.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                'Check oculto
                m_frm.CheckBoxEnvioAdministracion.Visible = False
                'Pero se lee el valor:
                If Not m_dSetDocumento Is Nothing AndAlso
                        m_frm.IdDocumento <> -1 Then
                    If m_dSetDocumento.Tables("Documento").Rows(0)("Envio_Administracion") IsNot DBNull.Value Then
                        m_frm.CheckBoxEnvioAdministracion.Checked = CBool(m_dSetDocumento.Tables("Documento").Rows(0)("Envio_Administracion"))
                    Else
                        m_frm.CheckBoxEnvioAdministracion.Checked = False
                    End If
                Else
                    ' Outside TORNERA a new document, or a missing dataset, is always unchecked,
                    ' whatever the attribute says.
                    m_frm.CheckBoxEnvioAdministracion.Checked = False
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Outside TORNERA, shows the delivery delegation combo only when the first two letters of the
    ''' archive code match the code that DameCodigoDeIdDelegacion returns for 9, ignoring case, and
    ''' the document is new or its id is above 200. With code "AB" and archive text "ab123" it is
    ''' shown. The selected value comes from Id_Delegacion_Entrega, or else from the user's
    ''' delegation.
    ''' </summary>
    Private Sub ComprobarMostrarDelegacionEntrega()

        Try

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                Dim sCodigoEntrega As String
                sCodigoEntrega = Me.DameCodigoDeIdDelegacion(9).ToUpper

                If Strings.Left(m_frm.TextBoxExpedienteCodigoArchivo.Text, 2).ToUpper = sCodigoEntrega And (m_frm.bEsDocumentoNuevo Or m_frm.IdDocumento > 200) Then
                    m_frm.ComboBoxEntregadoEn.Visible = True
                    m_frm.labelDelegacionEntrega.Visible = True
                    m_frm.labelDelegacionEntrega.Visible = True

                    If (Not m_dSetDocumento Is Nothing) AndAlso
                            m_frm.IdDocumento <> -1 Then
                        If m_dSetDocumento.Tables("Documento").Rows(0)("Id_Delegacion_Entrega") IsNot DBNull.Value Then
                            m_frm.ComboBoxEntregadoEn.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0)("Id_Delegacion_Entrega")
                        Else
                            m_frm.ComboBoxEntregadoEn.SelectedValue = EstadoDeUsuario.CodigoDelegacion
                        End If
                    Else
                        m_frm.ComboBoxEntregadoEn.SelectedValue = EstadoDeUsuario.CodigoDelegacion
                    End If
                Else
                    m_frm.ComboBoxEntregadoEn.Visible = False
                    m_frm.labelDelegacionEntrega.Visible = False
                    ' Clearing SelectedValue while hidden keeps a stale delegation from staying
                    ' selected.
                    m_frm.ComboBoxEntregadoEn.SelectedValue = Nothing
                End If
            Else
                ' In TORNERA only the combo is hidden; the label keeps its current visibility.
                m_frm.ComboBoxEntregadoEn.Visible = False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Asks the server whether the title is valid for the file's municipality. On a no, it shows an
    ''' error, focuses the title combo and returns False.
    ''' </summary>
    Private Function ComprobarDocumentoValidoEnConcello(ByVal iIdExpediente As Integer,
                                                        ByVal iIdTipoDocumentoTitulo As Integer) As Boolean

        Dim bEsValido = True

        Dim docmun = New Documento

        Try
            Try
                ' Any error from the check is swallowed and bEsValido stays True, so a check that
                ' fails counts as valid.
                bEsValido = docmun.bCompruebaDocumentoValidoEnMunicipio(iIdExpediente,
                                                                        iIdTipoDocumentoTitulo)
            Catch
            End Try

            If Not bEsValido Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageDocumentoNoValidoEnMuncipio"))
                m_frm.comboTitulo.Focus()
                m_frm.Refresh()
            End If

            Return bEsValido

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function


    ''' <summary>
    ''' Reads the EnvioAdministracion attribute, through the server utilities in TORNERA and through
    ''' the client cache otherwise, and checks the box when the value is not 0. A failed read is
    ''' ignored, and m_iAtributoEnvioAdministracion keeps whatever value it had before.
    ''' </summary>
    Private Sub ComprobarValorDefectoEnvioAdministracion()

        Dim oCache As CacheBDCliente
        Try
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                Try
                    m_iAtributoEnvioAdministracion = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("EnvioAdministracion")
                Catch ex As Exception
                End Try
            Else
                oCache = New CacheBDCliente
                Try
                    m_iAtributoEnvioAdministracion = oCache.DameValorDeAtributo("EnvioAdministracion")
                Catch ex As Exception
                End Try
            End If
            'Independientemente de que el atributo esté activo o no, se setea el check con el valor de la tabla de Atributos
            'considerando que el valor por defecto del check sólo se activa para los Usarios reales de TORTAFEN.
            'Si el usuario de conexión es el de colegiados, entonces pondrá el valor que haya en la tabla de Atributos para todos
            'los clientes Tortafen y al resto de clientes que tengan estas tablas.
            m_frm.CheckBoxEnvioAdministracion.Checked = (m_iAtributoEnvioAdministracion <> 0)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCache = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Hides the archive code textbox when it repeats the file number, is empty, or when TORNERA is
    ''' set; a file number with a comma is compared only up to that comma.
    ''' </summary>
    Private Sub ComprobarMostrarTextBoxExpedienteCodigoArchivo()

        Try
            If m_frm.textBoxExpediente.Text.IndexOf(",") <> -1 Then
                ' The textbox is hidden when it is empty, when it equals the file number up to
                ' its first comma, or in TORNERA. With "A12, B" and "A12" it is
                ' hidden.
                If m_frm.TextBoxExpedienteCodigoArchivo.Text.Trim = "" Or m_frm.TextBoxExpedienteCodigoArchivo.Text.Trim = m_frm.textBoxExpediente.Text.Substring(0, m_frm.textBoxExpediente.Text.IndexOf(",")).Trim Or ComponentesDeServidor.Constantes.TORNERA Then
                    m_frm.TextBoxExpedienteCodigoArchivo.Visible = False
                Else
                    m_frm.TextBoxExpedienteCodigoArchivo.Visible = True
                End If
            Else
                ' Without a comma the whole trimmed file number is compared, so "A12" against
                ' "A12" hides it, while "B7" against "A12" shows it unless TORNERA is set.
                If m_frm.TextBoxExpedienteCodigoArchivo.Text.Trim = "" Or m_frm.TextBoxExpedienteCodigoArchivo.Text.Trim = m_frm.textBoxExpediente.Text.Trim Or ComponentesDeServidor.Constantes.TORNERA Then
                    m_frm.TextBoxExpedienteCodigoArchivo.Visible = False
                Else
                    m_frm.TextBoxExpedienteCodigoArchivo.Visible = True
                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Returns True when the title id is among the titles valid at the current time in the current
    ''' language.
    ''' </summary>
    Private Function bEsTituloDocumentoVigente(ByVal iIdTipoDocumentoTitulo As Integer) As Boolean

        Dim bVigente As Boolean
        Dim dsTipoDocs As New DataSet
        Dim oCache As CacheBDCliente
        'NO SE TRADUCEN CAMPOS "tipos_documentos_titulos" ya que son visibles para el usuario


        Try
            oCache = New CacheBDCliente
            Try
                oCache.DameTablaSelect(dsTipoDocs, "tipos_documentos_titulos", dbCmdSelectTitulosDocumentoVigentesSegunFecha(ResourcesPool.ActualLanguage, Now))
            Catch ex As Exception
                ' If the date-filtered query fails, the full title table in the current language
                ' is loaded instead, so every title in it then counts as current.
                oCache.DameTablaEnIdioma(dsTipoDocs, "tipos_documentos_titulos", "Id_Tipo_Documento_Titulo", ResourcesPool.ActualLanguage)
            End Try
            oCache.DameTablaSelect(dsTipoDocs, "Tipos_Documentos_Titulos_Modo_Consulta", dbCmdSelectTitulosDocumento(ResourcesPool.ActualLanguage, False))
            ' For id 124 the filter reads tipos_documentos_titulos.Id_Tipo_Documento_Titulo = 124;
            ' any match sets the result, and no match leaves it False.
            If dsTipoDocs.Tables("tipos_documentos_titulos").Select("tipos_documentos_titulos.Id_Tipo_Documento_Titulo = " & iIdTipoDocumentoTitulo).GetLength(0) > 0 Then
                bVigente = True
            End If
            Return bVigente
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Class
