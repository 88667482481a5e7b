' Handles activation, menu commands and check-box changes for the document form, and passes almost
' all real work to m_oFormDocumentosCode, whose data set m_dSetDocumento holds the loaded
' document. On activation the form reads the expediente codes from the "Documento" table, or from
' textBoxExpediente when no row is loaded, raises FormDocumentoAExplorador and relabels the visado
' date for registration procedures. Menu and check-box handlers show errors to the user
' themselves. The Refrescar*, CerrarAlta* and Editando* methods instead log the error and rethrow
' it as LogSavedException, so their caller decides how to report it. bComprobarDevenga and
' bComprobarBarema read flags from the "TipoDocumento" and "Tipos_Modificaciones" tables.
Imports SolteVan.ComponentesDeServidor.GestionEconomica.DatosEconomicos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports System.Data
Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Avisos
Imports Generic.DataManager
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.Runtime
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.EvlaRex.RegistroDocumental.Utilidades
Imports SolteVan.EvlaRex.Arquitectos

Partial Public Class FormDocumentos
    Inherits Gui.Forms.WinForm
    Implements IContextMenuProvider, IResourceKeys, ISolapa

#Region "Miembros"

#End Region

#Region "Enventos"
    ''' <summary>
    ''' Runs on every activation. When IdDocumento is -1 the technical-data list is hidden and no
    ''' event is raised. Otherwise the expediente code and its archive code are gathered and sent on
    ''' to the explorer.
    ''' </summary>
    Private Sub FormDocumentos_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            If IdDocumento <> -1 Then
                Dim nExpediente As String
                Dim nExpedienteAlt As String
                ' A loaded "Documento" row is the preferred source of the codes. A DBNull
                ' expediente_codigo_archivo becomes an empty string so the event never receives
                ' DBNull.
                If Not m_oFormDocumentosCode.m_dSetDocumento Is Nothing AndAlso m_oFormDocumentosCode.m_dSetDocumento.Tables.Item("Documento").Rows.Count > 0 Then
                    nExpediente = CStr(m_oFormDocumentosCode.m_dSetDocumento.Tables.Item("Documento").Rows(0).Item("expediente_codigo"))
                    If Not m_oFormDocumentosCode.m_dSetDocumento.Tables.Item("Documento").Rows(0).Item("expediente_codigo_archivo") Is DBNull.Value Then
                        nExpedienteAlt = CStr(m_oFormDocumentosCode.m_dSetDocumento.Tables.Item("Documento").Rows(0).Item("expediente_codigo_archivo"))
                    Else
                        nExpedienteAlt = ""
                    End If
                Else
                    ' With no row loaded, the code is the text before the first comma, trimmed:
                    ' "EXP-12, Obra" gives "EXP-12". IndexOf > 0 means that text with no comma, or
                    ' with a comma in position 0, is used whole.
                    If textBoxExpediente.Text.IndexOf(",") > 0 Then
                        nExpediente = textBoxExpediente.Text.Substring(0, textBoxExpediente.Text.IndexOf(",")).Trim()
                    Else
                        nExpediente = textBoxExpediente.Text
                    End If
                    nExpedienteAlt = ""
                End If
                ' The event fires only when the data set has at least one "Documento" row.
                If Not m_oFormDocumentosCode.m_dSetDocumento Is Nothing AndAlso m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                    RaiseEvent FormDocumentoAExplorador(IdExpediente, IdDocumento, nExpediente, nExpedienteAlt, m_oFormDocumentosCode.m_dSetDocumento)
                End If
            Else
                Me.listViewDatosTecnicos.Visible = False
            End If
            ' Runs on every activation, whatever IdDocumento is. labelFechaVisado is only
            ' reassigned after this call.
            ChangeLanguage(ResourcesPool.Manager)
            If IdDocumento <> -1 Then
                ' This checks only that the table exists, not that it has rows. With an empty
                ' table Rows(0) throws, and the generic catch below logs the exception.
                If Not m_oFormDocumentosCode.m_dSetDocumento Is Nothing AndAlso Not m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento") Is Nothing Then
                    ' For a procedure of type tiposTramite.Registro the date label shows the
                    ' "textfecharegistro" resource text.
                    If m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows(0).Item("id_visado_tramite") = SolteVan.ComponentesDeServidor.Constantes.tiposTramite.Registro Then
                        Me.labelFechaVisado.Text = ResourcesPool.GetString("textfecharegistro")
                    End If
                End If
            End If
        Catch oLogEx As LogSavedException
            ' Las excepciones de tipo LogSaved son las que ya se han guardado
            ' en el log.
        Catch ex As Exception
            ' Errors during activation are logged remotely but no dialog is shown. A
            ' LogSavedException, which is already logged, is ignored silently.
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub
#End Region

#Region "Eventos de Menu"
    ''' <summary>
    ''' All the menu handlers share one pattern. A LogSavedException is already logged, so its
    ''' message goes straight into the error dialog. Any other exception is logged first, and only
    ''' the generic DefaultError text is shown.
    ''' </summary>
    Public Sub MenuVerCertificadoRegistro(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.VerCertificadoRegistro(False)
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Sub MenuInterterritorial(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.Interterritorial()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Sub MenuVerAutorizacionesEnvioAdministracion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.VerAutorizacionesEnvioAdministracion()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' A refresh happens only in View display mode or when the user works in modal windows. Or does
    ''' not short-circuit, so both conditions are always evaluated.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If MyBase.DisplayMode = Gui.DisplayModes.View Or  _
            ValoresTrabajoUsuario.TrabajosEnVentanaModal.Equals(True) Then
                ' The wait cursor is set only when a refresh runs. The Finally block restores the
                ' default cursor on every path, including when no refresh happened.
                Me.Cursor = Cursors.WaitCursor
                MenuRefrescar(sender, e)
            End If
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            '' Cambiamos el cursor
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the refresh helpers that follow, this one shows its errors to the user instead of
    ''' rethrowing them.
    ''' </summary>
    Public Sub RefrescarMenuDatosTecnicos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.RefrescarMenuDatosTecnicos()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The refresh helpers rethrow instead of showing errors. A LogSavedException passes through
    ''' unchanged. Any other exception is logged remotely and replaced by a new LogSavedException,
    ''' so the caller gets an already-logged error without the original message.
    ''' </summary>
    Public Sub RefrescarListViewColegiados(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.RefrescarListViewColegiados()
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Public Sub RefrescarListViewEncargantes(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.RefrescarListViewEncargantes()
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Public Sub RefrescarListViewprofesionales(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.RefrescarListViewProfesionales()
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Same rethrow contract as the list-view refreshers: the caller is responsible for showing any
    ''' error.
    ''' </summary>
    Public Sub RefrescarMenuDatosEconomicos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.RefrescarMenuDatosEconomicos()
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Public Sub RefrescarMenuRevisionAdm(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.RefrescarMenuRevisionAdm()
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' The CerrarAlta* methods delegate to the code object and follow the same log-then-rethrow
    ''' contract. Callers that catch LogSavedException must not log it again.
    ''' </summary>
    Public Sub CerrarAltaColegiadosNuevoDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.CerrarAltaColegiadosNuevoDocumento()
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Public Sub CerrarAltaDatosEconomicosNuevoDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.CerrarAltaDatosEconomicosNuevoDocumento()
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Public Sub CerrarAltaDatosTecnicosNuevoDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.CerrarAltaDatosTecnicosNuevoDocumento()
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Public Sub CerrarAltaEncargantesNuevoDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.CerrarAltaEncargantesNuevoDocumento()
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Public Sub CerrarAltaProfesionalesNuevoDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.CerrarAltaProfesionalesNuevoDocumento()
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub CerrarAltaEstructuraDocumentalNuevoDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormDocumentosCode.CerrarAltaEstructuraDocumentalNuevoDocumento()
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The Editando* methods only raise a form-level flag. Nothing in this file clears these flags.
    ''' The Try wrapper keeps the same exception contract as the other members of this region.
    ''' </summary>
    Public Sub EditandoColegiadosNuevoDocumento()
        Try
            bEditandoColegiadosNuevoDocumento = True
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Public Sub EditandoEncargantesNuevoDocumento()
        Try
            bEditandoEncargantesNuevoDocumento = True
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Despite the spelling of the method name, this sets bEditandoProfesionalesNuevoDocumento.
    ''' </summary>
    Public Sub EditantoProfesionalesNuevoDocumento()
        Try
            bEditandoProfesionalesNuevoDocumento = True
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Public Sub EditandoDatosTecnicosNuevoDocumento()
        Try
            bEditandoDatosTecnicosNuevoDocumento = True
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Public Sub EditandoDatosEconomicosNuevoDocumento()
        Try
            bEditandoDatosEconomicosNuevoDocumento = True
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' This sets bEditandoEstDocNuevoDocumento, whose name is not the same as the method's.
    ''' </summary>
    Public Sub EditandoEstrDocNuevoDocumento()
        Try
            bEditandoEstDocNuevoDocumento = True
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the first "TipoDocumento" row has Devenga equal to 1. A missing or
    ''' empty table reaches the end of the function and returns the Boolean default, False. A
    ''' Nothing data set raises NullReferenceException, which is logged and rethrown as
    ''' LogSavedException.
    ''' </summary>
    Public Function bComprobarDevenga() As Boolean
        Try
            If Not m_oFormDocumentosCode.m_dSetDocumento.Tables("TipoDocumento") Is Nothing AndAlso m_oFormDocumentosCode.m_dSetDocumento.Tables("TipoDocumento").Rows.Count > 0 Then
                If m_oFormDocumentosCode.m_dSetDocumento.Tables("TipoDocumento").Rows(0)("Devenga") = 1 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns True when Barema is 1, a price condition holds, and the first "Tipos_Modificaciones"
    ''' row marks a new document or a substantial modification affecting the building. Every other
    ''' path returns False: no "TipoDocumento" rows, Barema not 1, neither price condition true, or
    ''' an empty "Tipos_Modificaciones" table (where the function falls off its end).
    ''' </summary>
    Public Function bComprobarBarema() As Boolean
        Try
            If Not m_oFormDocumentosCode.m_dSetDocumento.Tables("TipoDocumento") Is Nothing AndAlso m_oFormDocumentosCode.m_dSetDocumento.Tables("TipoDocumento").Rows.Count > 0 Then
                If m_oFormDocumentosCode.m_dSetDocumento.Tables("TipoDocumento").Rows(0)("Barema") = 1 Then
                    ' OrElse short-circuits, so the calculation-method lookup for the selected
                    ' title and entry date runs only when Proporcion_Pe is not greater than 0.
                    If m_oFormDocumentosCode.m_dSetDocumento.Tables("TipoDocumento").Rows(0)("Proporcion_Pe") > 0 OrElse _
                        Utilidades.ComprobarHayMetodoPlantillaParaCalculoPrecio(Me.comboTitulo.SelectedValue, Me.dtPickerFechaEntrada.Value) = Utilidades.TiposMetodosCalculoDificultad.MetodoSociedadGallega Then
                        If m_oFormDocumentosCode.m_dSetDocumento.Tables("Tipos_Modificaciones").Rows.Count > 0 Then
                            ' Each flag treats DBNull as False and otherwise is True only for the
                            ' value 1. Only the first "Tipos_Modificaciones" row is consulted.
                            Dim bNuevoDoc As Boolean = If(Not m_oFormDocumentosCode.m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Nuevo_Documento") Is System.DBNull.Value, m_oFormDocumentosCode.m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Nuevo_Documento") = 1, False)
                            Dim bModificacion As Boolean = If(Not m_oFormDocumentosCode.m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Modificaciones") Is System.DBNull.Value, m_oFormDocumentosCode.m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Modificaciones") = 1, False)
                            Dim bAfectanEd As Boolean = If(Not m_oFormDocumentosCode.m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Afectan_Edificacion") Is System.DBNull.Value, m_oFormDocumentosCode.m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Afectan_Edificacion") = 1, False)
                            Dim bSustancial As Boolean = If(Not m_oFormDocumentosCode.m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Sustancial") Is System.DBNull.Value, m_oFormDocumentosCode.m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Sustancial") = 1, False)
                            ' The Not bNuevoDoc test is redundant after OrElse: the result is True
                            ' for a new document, or for a modification that both affects the
                            ' building and is substantial. Example: Nuevo_Documento DBNull,
                            ' Modificaciones 1, Afectan_Edificacion 1, Sustancial 0 gives False.
                            If bNuevoDoc OrElse (Not bNuevoDoc AndAlso bModificacion AndAlso bAfectanEd AndAlso bSustancial) Then
                                Return True
                            Else
                                Return False
                            End If
                        End If
                    End If
                Else
                    Return False
                End If
            End If
        Catch oLogEx As LogSavedException
            Throw (oLogEx)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' The check-box handlers show errors themselves because they sit at the top of a UI event,
    ''' with no caller to rethrow to.
    ''' </summary>
    Private Sub CheckBoxNuevoDocumento_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxNuevoDocumento.CheckedChanged
        Try
            Me.m_oFormDocumentosCode.CompruebaCheckNuevoDocumento()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    Private Sub CheckBoxModificacions_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxModificacions.CheckedChanged
        Try
            Me.m_oFormDocumentosCode.CompruebaCheckModificaciones()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' While m_bLanzarEvento is True, CambiosEdif and CambiosNonEdif act as a mutually exclusive
    ''' pair. Checking one clears the other. Clearing both checks CheckBoxAdicional, but only if it
    ''' is visible. When m_bLanzarEvento is False these rules are skipped, so state can be loaded
    ''' without side effects.
    ''' </summary>
    Private Sub CheckBoxCambiosEdif_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxCambiosEdif.CheckedChanged
        Try
            If Me.m_oFormDocumentosCode.m_bLanzarEvento Then
                If Me.CheckBoxCambiosEdif.Checked Then
                    ' This assignment fires CheckBoxCambiosNonEdif_CheckedChanged. There
                    ' CambiosEdif is still checked, so that handler does not tick
                    ' CheckBoxAdicional.
                    Me.CheckBoxCambiosNonEdif.Checked = False
                Else
                    ' And does not short-circuit, so all three conditions are evaluated.
                    ' CheckBoxAdicional is ticked only when both change boxes are clear and it is
                    ' visible.
                    If Not Me.CheckBoxCambiosEdif.Checked And Not Me.CheckBoxCambiosNonEdif.Checked And Me.CheckBoxAdicional.Visible Then
                        Me.CheckBoxAdicional.Checked = True
                    End If
                End If
            End If
            ' Runs whether or not m_bLanzarEvento is set, so visibility of the substantial group
            ' box always follows CambiosEdif, even during programmatic loads.
            Me.m_oFormDocumentosCode.OcultarMostrarGroupBoxSustancial(Me.CheckBoxCambiosEdif.Checked)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' This is the mirror of the CambiosEdif handler: checking NonEdif clears Edif, and clearing
    ''' both ticks CheckBoxAdicional when it is visible.
    ''' </summary>
    Private Sub CheckBoxCambiosNonEdif_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxCambiosNonEdif.CheckedChanged
        Try
            If Me.m_oFormDocumentosCode.m_bLanzarEvento Then
                If Me.CheckBoxCambiosNonEdif.Checked Then
                    ' This re-enters the CambiosEdif handler with CambiosEdif now clear and
                    ' CambiosNonEdif checked. That handler therefore leaves CheckBoxAdicional
                    ' alone and hides the substantial group box.
                    Me.CheckBoxCambiosEdif.Checked = False
                Else
                    If Not Me.CheckBoxCambiosEdif.Checked And Not Me.CheckBoxCambiosNonEdif.Checked And Me.CheckBoxAdicional.Visible Then
                        Me.CheckBoxAdicional.Checked = True
                    End If
                End If
            End If
            ' Passes the CambiosEdif state, not CambiosNonEdif, so this handler keeps the group
            ' box in step with the same box the other handler uses.
            Me.m_oFormDocumentosCode.OcultarMostrarGroupBoxSustancial(Me.CheckBoxCambiosEdif.Checked)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub
#End Region

End Class
