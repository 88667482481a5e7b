' Runs the menu actions of the technical-data calculation form. Each action works from the class's
' shared state: the expediente and document ids, the document format, the flags for tramitado,
' cobrado, visado and baremación, and the owning form m_oFrm. An action either opens another form
' through the FormShow event, or asks the user and then changes server data through
' RegistroDocumental components, or moves to a neighbouring document and refreshes. Every method
' logs a new exception once to the remote log and rethrows it as LogSavedException, so callers can
' tell it is already recorded.
Imports System.Text
Imports Generic
Imports Generic.Log
Imports Gui
Imports Gui.FormsC
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Constantes
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Resources
Imports SolteVan.EvlaRex.Avisos
Imports Generic.DataManager
Imports Syncfusion.Grid
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica

Partial Public Class FormDatosTecnicosNuevoCalculoCode

#Region " Variables "

#End Region

#Region " Eventos "
#End Region


#Region " Otras funciones "

    Friend Sub MuestraConceptosEconomicos()
        Try
            ' The new form gets the current ids, format, envío flag, title type and delegación. It
            ' is handed to the host through FormShow rather than shown here, so the host decides
            ' how it appears.
            Dim oFrmNew As FormDatosEconomicos = New FormDatosEconomicos(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, -1, m_iFormatoDocumento, m_iEnvioCompleto, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite)
            RaiseEvent FormShow(oFrmNew, True)
        Catch ex As LogSavedException
            ' An exception that was already logged is rethrown unchanged so it is not written to
            ' the remote log twice.
            Throw ex
        Catch ex As System.Exception
            ' Any other failure is logged here first, then replaced by a LogSavedException so
            ' outer handlers skip logging it again.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuVisar()
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim oFormVisado As FormVisado
        Dim oFormEstructura As FormEstructuraDocumental

        Try

            ' Only electronic documents open a form here. Utilidades.MostrarPantallaVisado decides
            ' from the expediente, document and title type whether the visado screen applies, and
            ' when it returns False nothing is shown.
            If m_iFormatoDocumento = TiposFormatos.Electronico Then
                oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento

                If Utilidades.MostrarPantallaVisado(m_iIdExpediente, m_iIdDocumento, m_iIdTipoDocumentoTitulo) Then
                    oFormVisado = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True, m_iFormatoDocumento, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite)
                    RaiseEvent FormShow(oFormVisado, True)
                Else
                End If
            ElseIf m_iFormatoDocumento = TiposFormatos.Electronico Then
                If Not m_bDocumentoVisado Then
                    oFormEstructura = New FormEstructuraDocumental(m_iIdExpediente)
                    RaiseEvent FormShow(oFormEstructura, True)
                Else
                    oFormVisado = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True, m_iFormatoDocumento, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite)
                    RaiseEvent FormShow(oFormVisado, True)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Sub

    'Introducir Estado Baremacion Confirmada.
    Friend Sub ConfirmarCalculo()
        Try
            ' For this title document id only, an extra message is shown and the form is repainted
            ' before the confirmation question.
            If m_oFrm.IdTituloDocumento = 87 Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageConfirmacionDatosTecnicosDocumentacionSeguimientoSS"))
                m_oFrm.Refresh()
            End If

            'Preguntamos si desea cerrar el documento o modificarlo.
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageConfirmarBaremacionPreguntar"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                'Comprobamos que CalculoConValores = True porque si Cuando confirmamos, el que aparece en memoria el botón con la estrellita, no lo hace sin salvarlo antes, es posible que los datos introducidos en los controles numéricos del Total de viviendas y locales y Total Edificación y urbanización, esta situación se puede dar si el botón está activo por que no ha habido calculo, por que  se han guardado los datos y se va directamente a cerrar, interesaría si is ocurre esta circunstancia comprobar antes de cerrar que los datos introducidos en estos dos campos, son los mismos reflejados en la tabla DatosBaremacion, de tal manera que compararíamos los valores existentes en: m_oFrm.NumericUpDownTotalViviendasLocales0.Value y m_oFrm.NumericUpDownTotalEdificacionUrbanizacion.Value, con los reflejados por tipo de actuacion en DatosBaremacion. Si esto ocurriera Si se han modificado los valores en la tabla DatosBaremacion, entonces habríque guardar los datos para actualizar estos valores en DatosBaremacion antes de cerrar y tambien generar un valor del campo calculoConValores igual a 1
                If CompruebaCalculoConValoresControles() Then
                    ' The confirmed state is stored, shown and flagged before switching to
                    ' read-only mode. When the check fails, the form returns to edit mode so the
                    ' values can be saved first.
                    InsertarEstadoBaremacionConfirmada()
                    MostrarConfirmacionBaremacion(True)
                    m_bBaremacionConfirmada = True
                    ModoConsulta()
                Else
                    ModoEdicion()
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub ImportarSuperficies()
        Dim FormDocumentoSuperficiesAnteriores As FormDocumentosSuperficiesAnteriores = Nothing
        Try
            ' A modal dialog is opened directly instead of through FormShow, because the result
            ' decides whether the surfaces are reloaded.
            FormDocumentoSuperficiesAnteriores = New FormDocumentosSuperficiesAnteriores(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True)
            FormDocumentoSuperficiesAnteriores.ChangeLanguage(ResourcesPool.Manager)
            FormDocumentoSuperficiesAnteriores.ChangeColor()
            ' Nothing is refreshed or saved unless the user accepts the import with OK.
            If FormDocumentoSuperficiesAnteriores.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The form is refreshed first, then the surfaces are reloaded, then the imported
                ' values are adjusted to match the on-screen controls, so that the later checks
                ' see consistent data.
                m_oFrm.Refresh()
                RefrescarSuperficies()
                ModificarValoresSuperficiesImportadasParaCoherenciaConControlesEnPantalla()
                'Actualiza los datos superficiales de complejidad con los datos de superficies
                If m_oFrm.m_oWCMEditarSuperficies.Enabled = False And m_oFrm.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.View Then
                    ActualizarDatosComplejidad()
                End If
                ' AndAlso short-circuits, so each check runs only if the previous ones passed, and
                ' the calculation is saved only when all five pass.
                If ComprobarDatos() AndAlso ComprobarCamposObligatoriosDatosTecnicos() AndAlso ComprobarCamposObligatoriosCalculoComplejidad() AndAlso CompruebaCalculoConValoresControles() AndAlso ControlHeuristicoViviendas() Then
                    GuardarCalculoDatosTecnicosComplejidad()
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Forms shown with ShowDialog are not disposed when closed, so the dialog is disposed
            ' here even when an exception occurred.
            If FormDocumentoSuperficiesAnteriores IsNot Nothing Then
                FormDocumentoSuperficiesAnteriores.Dispose()
            End If
        End Try
    End Sub

    Friend Sub MenuEliminarDatosTecnicosEdificacion()
        Try
            ' Removal is allowed only when the document is neither tramitado nor cobrado. When
            ' both flags are set, the cobrado message wins because it is tested first. With no
            ' baremación, nothing happens.
            If Not m_bDocumentoTramitado And Not m_bDocumentoCobrado Then
                If m_bHayBaremacion = True Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageBaremacionEliminar"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        Dim oDatosTecnicos As New ComponentesDeServidor.RegistroDocumental.DatosTecnicos
                        ' The deletion is recorded under the connected user. Refrescar then
                        ' reloads the form and ModoConsulta leaves it read-only.
                        oDatosTecnicos.EliminaBaremacion(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                        Refrescar()
                        ModoConsulta()
                    End If
                End If
            ElseIf m_bDocumentoCobrado Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageBaremacionDocumentoCobrado"))
            ElseIf m_bDocumentoTramitado Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageBaremacionDocumentoTramitado"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuIrAExpediente()
        Try
            ' The expediente form is passed to the host through FormShow for the current
            ' expediente id.
            Dim FormExp As FormExpediente = New FormExpediente(m_iIdExpediente)
            RaiseEvent FormShow(FormExp, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    Friend Sub MenuIrADocumento()
        Try
            ' The documents form opens on the same expediente and document pair shown here.
            Dim FormDoc As FormDocumentos = New FormDocumentos(m_iIdExpediente, m_iIdDocumento)
            RaiseEvent FormShow(FormDoc, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    Friend Sub MenuEliminarLineasSuperficies()
        Try
            ' Removal on the grid is switched on only around the deletion of the selected rows,
            ' and only when the grid has records, so users cannot delete rows through the grid at
            ' other times.
            If m_oFrm.GridSuperficies.Binder.RecordCount > 0 Then
                m_oFrm.GridSuperficies.EnableRemove = True
                m_oFrm.GridSuperficies.DeleteSelectedRows()
                m_oFrm.GridSuperficies.Refresh()
                m_oFrm.GridSuperficies.EnableRemove = False
            End If

            ' Complexity data is recalculated even when the grid was already empty.
            ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'Gestión de Documentos
    Friend Sub NextDocumento()
        Try
            Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
            Dim iIdDocumentoSiguiente As Integer

            ' The server returns -1 when no next document exists, and in that case the form stays
            ' on the current one.
            iIdDocumentoSiguiente = oDocumento.CompruebaDocumentoSiguiente(m_oFrm.IdExpediente, m_oFrm.IdDocumento)

            If iIdDocumentoSiguiente <> -1 Then
                ' The id must change before Refrescar so the reload reads the new document.
                m_oFrm.IdDocumento = iIdDocumentoSiguiente

                Me.Refrescar()
                ' The form id follows the pattern "Doc. expediente,documento". For example,
                ' expediente 12 with next document 34 gives "Doc. 12,34".
                m_oFrm.FormId = "Doc. " & m_oFrm.IdExpediente & "," & iIdDocumentoSiguiente
                m_oFrm.Text = ResourcesPool.GetString("TextDocDatosTecnicos") & " " & m_oFrm.ExpedienteCodigo
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    Friend Sub PreviousDocumento()
        Try
            Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
            Dim iIdDocumentoAnterior As Integer

            ' As in NextDocumento, -1 means there is no previous document and nothing changes.
            iIdDocumentoAnterior = oDocumento.CompruebaDocumentoAnterior(m_oFrm.IdExpediente, m_oFrm.IdDocumento)

            If iIdDocumentoAnterior <> -1 Then
                ' The new id is set before refreshing so the form loads the previous document's
                ' data.
                m_oFrm.IdDocumento = iIdDocumentoAnterior

                Me.Refrescar()
                ' The form id and title are rebuilt the same way as in NextDocumento so they match
                ' the document now shown.
                m_oFrm.FormId = "Doc. " & m_oFrm.IdExpediente & "," & iIdDocumentoAnterior
                m_oFrm.Text = ResourcesPool.GetString("TextDocDatosTecnicos") & " " & m_oFrm.ExpedienteCodigo
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region


End Class
