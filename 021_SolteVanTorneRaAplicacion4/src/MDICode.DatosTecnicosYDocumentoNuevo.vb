' Opens the MDI window's technical-data, economic-data, incidents and new-document screens for the
' document or file selected in the explorer tree. The tree handlers read the node's attributes
' from UcExploradorExpedientes and pass them to form constructors, which are shown through
' MostrarFormulario. New documents go through two paths: MenuNuevoDocumento either opens
' FormDocumento directly or runs a send/receive check and then LanzarAsistenteDocumentoNuevo. That
' wizard, held in m_oFormAsistenteDocNuevo, raises UserChoice, which creates the document and
' opens it. Every method sets the wait cursor on m_frmMeMDI, logs unexpected errors remotely and
' rethrows them as LogSavedException.
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.Resources

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.TorneRa
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Partial Public Class MDICode

#Region "Declaraciones"

#End Region

    ''' <summary>
    ''' Chooses the technical-data form by work type. Type 1 opens the building form, unless the
    ''' title document type matches the configured official-works type, which opens the
    ''' contributions form instead. Any other type opens the other-works form. Every form gets the
    ''' same eight arguments and is shown through MostrarFormulario with True.
    ''' </summary>
    Private Sub LanzaPantallaDatosTecnicosCalculoBases(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                        ByVal sExpedienteCodigo As String, _
                                                        ByVal iIdTipoTrabajo As Integer, ByVal iIdFormato As TiposFormatos, _
                                                        ByVal iEnvioCompleto As Integer, ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer)
        Try
            ' The Finally block below restores the default cursor, so it resets on both success
            ' and failure.
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            ' Only work type 1 looks at the official-works setting. Every other work type goes
            ' straight to the other-works form.
            If iIdTipoTrabajo = 1 Then
                Dim sAux As String
                Try
                    ' If reading the setting throws, "0" is used, so the official-works branch is
                    ' then taken only for a title type with id 0.
                    sAux = System.Configuration.ConfigurationSettings.AppSettings.Item(KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL)
                Catch ex As Exception
                    sAux = "0"
                End Try
                ' The setting's text is compared with the integer id. For example, a setting of
                ' "12" and a title type of 12 selects the contributions form.
                If Not iIdTipoDocumentoTitulo = sAux Then
                    Dim oForm As New SolteVan.TorneRa.RegistroDocumental.FormDatosTecnicosEdificacion(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                    MostrarFormulario(oForm, True)
                Else
                    Dim oForm As New SolteVan.TorneRa.RegistroDocumental.FormObraOficialAportaciones(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                    MostrarFormulario(oForm, True)
                End If
            Else
                Dim oForm As New SolteVan.TorneRa.RegistroDocumental.FormDatosTecnicosOtrosTrabajos(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                MostrarFormulario(oForm, True)
            End If
        Catch exLS As Generic.Log.LogSavedException
            ' An exception that is already logged is rethrown unchanged, so it is not written to
            ' the remote log a second time.
            Throw exLS
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Any other error is logged once, and callers then get a LogSavedException rather than
            ' the original exception.
            Throw New Generic.Log.LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the technical-data form from the price-calculation method that applies to the title
    ''' document type on the entry date. The difficulties method uses the same official-works split
    ''' as the bases screen, but opens FormDatosTecnicos in place of the building form.
    ''' </summary>
    Private Sub LanzaPantallaDatosTecnicosCalculoDificultades(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                                    ByVal sExpedienteCodigo As String, _
                                                                    ByVal iIdTipoTrabajo As Integer, ByVal iIdFormato As TiposFormatos, _
                                                                    ByVal iEnvioCompleto As Integer, ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer, ByVal dtFechaEntrada As Date)
        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            ' The method depends on both the document type and dtFechaEntrada. The same type can
            ' therefore open different screens depending on its entry date.
            Select Case SolteVan.EvlaRex.RegistroDocumental.Utilidades.ComprobarHayMetodoPlantillaParaCalculoPrecio(iIdTipoDocumentoTitulo, dtFechaEntrada)
                Case TiposMetodosCalculoDificultad.MetodoDificultades
                    Dim sAux As String
                    Try
                        sAux = System.Configuration.ConfigurationSettings.AppSettings.Item(KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL)
                    Catch ex As Exception
                        sAux = "0"
                    End Try
                    If Not iIdTipoDocumentoTitulo = sAux Then
                        Dim oForm As New SolteVan.TorneRa.RegistroDocumental.FormDatosTecnicos(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                        MostrarFormulario(oForm, True)
                    Else
                        Dim oForm As New SolteVan.TorneRa.RegistroDocumental.FormObraOficialAportaciones(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                        MostrarFormulario(oForm, True)
                    End If
                ' This method opens the other-works form whatever the work type is.
                Case TiposMetodosCalculoDificultad.MetodoSociedadGallega
                    Dim oForm As New SolteVan.TorneRa.RegistroDocumental.FormDatosTecnicosOtrosTrabajos(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                    MostrarFormulario(oForm, True)
                ' When there is no template method, no form opens and only the MDI window is
                ' repainted. A returned value that matches none of these cases also opens nothing.
                Case TiposMetodosCalculoDificultad.SinMetodoPlantilla
                    m_frmMeMDI.Refresh()
            End Select

        Catch exLS As Generic.Log.LogSavedException
            Throw exLS
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Opens the economic concepts of the selected document. An older document that still needs
    ''' editing is redirected to the document screen instead.
    ''' </summary>
    Private Sub TreeWiewIrADatosEconomicos_Click(ByVal tNode As System.Windows.Forms.TreeNode)
        Dim iIdExpedientes As Integer
        Dim iIdTrabajo As Integer
        Dim sCodigoExpedientes As String
        Dim iEnvioCompleto As Byte
        Dim iIdTipoDocumentoTitulo As Integer
        Dim iIdFormato As ComponentesDeServidor.Constantes.TiposFormatos
        Dim iIdTipoTrabajo As ComponentesDeServidor.Constantes.TiposTrabajos
        Dim iIdDocumento As Integer
        Dim dtFechaEntrada As Date
        Dim iIdDelegacionTramiteVisadoEncurso As Integer

        Try

            m_frmMeMDI.Cursor = Cursors.WaitCursor

            ' The expediente id is read from the node's IdTipoExpediente attribute, and the format
            ' is read from its NumeroCopias attribute.
            iIdExpedientes = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.IdTipoExpediente)

            iIdDocumento = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.IdDocumento)

            iIdFormato = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.NumeroCopias)

            iIdTipoTrabajo = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.IdTipoTrabajo)

            ' The work id is read only when the attribute is not DBNull. Otherwise iIdTrabajo
            ' stays 0, and that 0 is passed to both the validity check and the form.
            If Not m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.IdTrabajo) Is DBNull.Value Then

                iIdTrabajo = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.IdTrabajo)

            End If

            iEnvioCompleto = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.EnvioCompleto)

            sCodigoExpedientes = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo)

            iIdTipoDocumentoTitulo = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.IdTipoDocumento)

            dtFechaEntrada = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.FechaDeAltaVersion)

            iIdDelegacionTramiteVisadoEncurso = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.IdDelegacionTramiteVisadoEnCurso)

            ' Redirection happens only when the delegation id is negative, the send is not
            ' complete (EnvioCompleto 0) and the document is no longer valid on its entry date.
            ' For example, a delegation of -1 with a send of 0 runs the validity check. A
            ' delegation of 5 skips the check because of AndAlso and opens the economic form.
            If (iIdDelegacionTramiteVisadoEncurso < 0 And iEnvioCompleto = 0) AndAlso SolteVan.EvlaRex.RegistroDocumental.Utilidades.bCompruebaDocumentoNoVigenteEnSuFechadeAlta(iIdTrabajo, dtFechaEntrada) Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoObsoletoDebeEditar"))
                m_frmMeMDI.Refresh()
                ' After the notice, the handler carries on in the document screen for the same
                ' node.
                TreeWiewIrADocumento_Click(tNode)

            Else
                ' The code argument joins the file code and the document id with a comma. For
                ' example, a code of "EXP1" and document 7 give "EXP1,7".
                Dim oForm As New FormConceptosEconomicos(iIdExpedientes, iIdDocumento, sCodigoExpedientes & "," & iIdDocumento, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTrabajo, iIdTipoDocumentoTitulo)
                MostrarFormulario(oForm, True)
            End If


        Catch exLS As Generic.Log.LogSavedException
            Throw exLS
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Opens the incidents form for the selected document. The form gets the same "code,document"
    ''' text that the economic screen builds.
    ''' </summary>
    Private Sub TreeWiewIrAIncidencias_Click(ByVal tNode As System.Windows.Forms.TreeNode)
        Dim iIdFormato As ComponentesDeServidor.Constantes.TiposFormatos
        Dim iIdDocumento As Integer
        Dim iIdExpediente As Integer
        Dim sCodigoDocumentoXpdte As String
        Dim iIdDocumentoAlternativo As Integer
        Dim iVersionDocumento As Integer

        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            iIdExpediente = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.IdTipoExpediente)
            iIdDocumento = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.IdDocumento)
            iIdFormato = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.NumeroCopias)
            sCodigoDocumentoXpdte = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo) & "," & _
                                        iIdDocumento.ToString()
            ' As in the economic handler, a DBNull work id leaves iIdDocumentoAlternativo at 0.
            If Not m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.IdTrabajo) Is DBNull.Value Then

                iIdDocumentoAlternativo = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.IdTrabajo)

            End If

            ' The value passed to the form as the document version is read from the node's
            ' IdTipoDocumento attribute.
            iVersionDocumento = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.IdTipoDocumento)

            Dim oFormIncidencias As New SolteVan.TorneRa.RegistroDocumental.FormIncidenciasDocumentoNuevo(iIdExpediente, iIdDocumento, iIdFormato, iIdDocumentoAlternativo, iVersionDocumento)
            ' CodigoDocumento is set after construction and before the form is shown, so it is
            ' already available when the form first displays.
            oFormIncidencias.CodigoDocumento = sCodigoDocumentoXpdte

            MostrarFormulario(oFormIncidencias, True)

        Catch exLS As Generic.Log.LogSavedException
            Throw exLS
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try

    End Sub


    ''' <summary>
    ''' Runs when the new-document wizard reports the user's choices. It creates the document from
    ''' the hashtable, closes the wizard and shows a one-time notice when needed. It then opens the
    ''' new document and either brings it forward or starts adding members.
    ''' </summary>
    Private Sub m_oFormAsistenteDocNuevo_UserChoice(ByVal hChoice As System.Collections.Hashtable) Handles m_oFormAsistenteDocNuevo.UserChoice
        Dim oForm As FormDocumento
        Dim iIdDocumento As Integer
        Dim oResultDocumentoNuevoExpediente As Object
        Dim oDocumento As Documento
        Dim oForminformacion As FormInformacion
        Dim bNecesitaLibreriaCBC As Boolean

        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

#Region " Crear el documento del expediente "
            ' The same DOCUMENTONUEVOEXPEDIENTE entry is kept here and passed again to
            ' FormDocumento below.
            oResultDocumentoNuevoExpediente = hChoice.Item("DOCUMENTONUEVOEXPEDIENTE")
            oDocumento = New Documento
            ' bNecesitaLibreriaCBC is not assigned anywhere else in this method. It can only
            ' change through this creation call, and otherwise stays False, so the notice is
            ' skipped.
            iIdDocumento = oDocumento.CrearDocumentoAsistenteCEWeb(hChoice.Item("DOCUMENTONUEVOEXPEDIENTE"), hChoice, bNecesitaLibreriaCBC, CType(Generic.Resources.ResourcesPool.ActualLanguage, Integer), SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado)
            ' The wizard was opened with ShowDialog. Closing it here ends that modal loop before
            ' the notice and the document form are shown.
            m_oFormAsistenteDocNuevo.Close()
            m_oFormAsistenteDocNuevo.Refresh()
            m_frmMeMDI.Refresh()
            m_frmMeMDI.BringToFront()

            ' The notice appears only when the created document needs the library and the user
            ' attribute is not 1. Ticking "do not show again" and pressing OK stores 1, which
            ' hides the notice on later runs.
            If bNecesitaLibreriaCBC AndAlso _
                    Not SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("NoVolveraMostrarMensajeAsistenteDocumento") = 1 Then
                ' The HTML notice body is fixed text, in Galician for the Galician language and in
                ' Spanish for every other language. Only the title comes from the resources.
                If Generic.Resources.ResourcesPool.ActualLanguage = LanguagesClass.Languages.Galician Then
                    oForminformacion = New FormInformacion( _
                        Generic.Resources.ResourcesPool.GetString("TextIncorporacionArchivosTrabajosProfesionales"), _
                        "<p>Xerouse a Estructura Documental correspondente ó traballo seleccionado. Ademáis, sobre ésta, incorporáronse os arquivos que conforman o estado <span style=''>&nbsp;</span>actual deste traballo.</p><p><span style=''><span style=''>1.<span style='font: 7pt &quot;Times New Roman&quot;;'>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span></span></span>Utilice a opción de <b style=''>'Engadir Arquivo'</b> para presentar arquivos que se incorporan por primeira vez á tramitación.</p><p style=''><span style=''> <span style=''>2.<span style='font: 7pt &quot;Times New Roman&quot;;'>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span></span></span>Utilice a opción <b style=''>'Substituir Arquivo'</b> para presentar arqiivos que substituen a outros xa tramitados.</p><p  style=''><span style=''><span style=''>3.<span style='font: 7pt &quot;Times New Roman&quot;;'>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span></span></span>Soamente se algún dos arquivos incorporados á Estructura Documental debe ser eliminado da documentación en trámite utilice a opción <b style=''>'Eliminar Arquivo'</b>.</p><p>En calquer caso, e sempre con carácter previo ó visado, poderá utilizarse a opción de 'Restaurar Arquivo' para recuperar a versión previa da modificación ou exclusión de arquivos.</p>")
                Else

                    oForminformacion = New FormInformacion( _
                        Generic.Resources.ResourcesPool.GetString("TextIncorporacionArchivosTrabajosProfesionales"), _
                        "<p>Se ha generado la estructura documental correspondiente al trabajo seleccionado. Además, sobre ésta, se han incorporado los archivos que conforman el estado <span style=''>&nbsp;</span>actual de este trabajo.</p><p><span style=''><span style=''>1.<span style='font: 7pt &quot;Times New Roman&quot;;'>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span></span></span>Utilice la opción de <b style=''>'Añadir archivo'</b> para presentar archivos que se incorporan por primera vez a la tramitación.</p><p style=''><span style=''> <span style=''>2.<span style='font: 7pt &quot;Times New Roman&quot;;'>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span></span></span>Utilice la opción <b style=''>'Substituir archivo'</b> para presentar archivos que substituyen a otros ya tramitados.</p><p  style=''><span style=''><span style=''>3.<span style='font: 7pt &quot;Times New Roman&quot;;'>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</span></span></span>Solamente si alguno de los archivos incorporados a la estructura documental debe ser eliminado de la documentación en trámite utilice la opción <b style=''>'Excluir archivo'</b>.</p><p>En cualquier caso, y siempre con carácter previo al visado, podrá utilizarse la opción de 'Restaurar archivo' para recuperar la versión previa a la modificación o exclusión de archivos.</p>")
                End If

                oForminformacion.ChangeColor()
                oForminformacion.ChangeLanguage(ResourcesPool.Manager)
                ' Both conditions are needed: closing the dialog in any other way leaves the
                ' attribute unchanged, even when the box was ticked.
                If oForminformacion.ShowDialog() = DialogResult.OK AndAlso oForminformacion.NoVolverAMostrar Then
                    SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("NoVolveraMostrarMensajeAsistenteDocumento", 1)
                End If
            End If

            oForm = New FormDocumento(oResultDocumentoNuevoExpediente, iIdDocumento)
            ' The form opens for the id returned by the creation call.
            MostrarFormulario(oForm, True, -1)
            m_frmMeMDI.BringToFront()

            ' If members were copied into the new document, the form is only brought forward.
            ' Otherwise it is marked as new, and the add-member menu handler is called directly
            ' with no sender or event arguments.
            If hChoice.Item("DOCUMENTONUEVOCOPIARCOLEGIADOS") = 1 Then
                oForm.BringToFront()
            Else
                With oForm
                    .bEsDocumentoNuevo = True
                    .MenuMostrarAltaColegiado(Nothing, Nothing)
                End With
            End If

#End Region

        Catch exLS As Generic.Log.LogSavedException
            Throw exLS
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Loads the wizard's data for the file and builds the wizard into m_oFormAsistenteDocNuevo, so
    ''' that its UserChoice event reaches the handler above. It then shows the wizard modally.
    ''' </summary>
    Private Sub LanzarAsistenteDocumentoNuevo(ByVal iIdExpediente As Integer)
        Dim oDtsDatosAsistente As DataSet
        Dim oDtsDatosAsistenteClausulas As DataSet

        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            m_frmMeMDI.Refresh()
            ' Both datasets are declared here without values and are filled by this call before
            ' the wizard is built from them.
            SolteVan.EvlaRex.RegistroDocumental.Utilidades.GetDatosAsistenteDocumentoNuevo(iIdExpediente, oDtsDatosAsistente, oDtsDatosAsistenteClausulas)
            m_oFormAsistenteDocNuevo = SolteVan.EvlaRex.RegistroDocumental.Utilidades.GetWizardDocumentoNuevo2(iIdExpediente, oDtsDatosAsistente, oDtsDatosAsistenteClausulas, "")
            m_oFormAsistenteDocNuevo.Width = 800

            m_oFormAsistenteDocNuevo.Text = ResourcesPool.GetString("TextNuevoDocumento")
            m_oFormAsistenteDocNuevo.ChangeLanguage(ResourcesPool.Manager)
            m_oFormAsistenteDocNuevo.ChangeColor()

            ' The cursor is reset before ShowDialog because the call blocks until the wizard
            ' closes, and the UserChoice handler runs during that time.
            m_frmMeMDI.Cursor = Cursors.Default
            m_oFormAsistenteDocNuevo.ShowDialog()

        Catch exLS As Generic.Log.LogSavedException
            Throw exLS
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Starts creating a new document for a file and returns the send/receive result: 1 means
    ''' synchronise, 0 means go ahead and -1 means no connection. The result stays 0 when the
    ''' type-tables check fails, when tracing is off, or when the file has no work.
    ''' </summary>
    Friend Function MenuNuevoDocumento(ByVal iIdExpediente As Integer) As Integer
        Dim iIdTrabajo As Integer
        Dim iDocumento As Integer
        Dim iVersionTrabajo As Integer
        Dim iNumeroEstructura As Integer
        Dim oFormNuevo As FormDocumento
        Dim eEstDoc As New EstructuraDocumental
        Dim bResultadoEnviarRecibir As Integer
        Dim oExpdte As Expediente

        Try

            iIdTrabajo = 0
            iVersionTrabajo = 0

            ' If the new type tables are not present, only the requirements message is shown, and
            ' the function returns 0.
            If SolteVan.EvlaRex.RegistroDocumental.Utilidades.ComprobarNuevasTablasTipos() Then

                'Pantalla para generación de documentos del expediente
                If System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza") = 0 Then

                    ' With the ActivarTraza setting at 0, the document form opens empty and no
                    ' wizard or synchronisation check runs.
                    oFormNuevo = New FormDocumento(iIdExpediente)
                    MostrarFormulario(oFormNuevo, True)

                Else
                    oExpdte = New Expediente
                    ' A work id of 0 means the file has no professional work. It then goes
                    ' straight to the wizard.
                    iIdTrabajo = oExpdte.DameTrabajoProfesionalDeExpediente(Nothing, iIdExpediente)

                    If Not iIdTrabajo = 0 Then
                        iVersionTrabajo = oExpdte.DameUltimaVersionDeTrabajoProfesional(iIdTrabajo)
                        Dim oDocumento = New Documento
                        ' The id of the document that would be created is requested with -1 for
                        ' both remaining arguments. The check below uses it together with the
                        ' structure count of the latest work version.
                        iDocumento = oDocumento.GetIdDocumentoNuevo(iIdExpediente, -1, -1)

                        iNumeroEstructura = eEstDoc.DameNumeroEstructurasEnVersion(iVersionTrabajo)
                        bResultadoEnviarRecibir = Util_EnviarRecibir.TrazabilidadComprobarProcedeSincronizacion(iIdTrabajo, iVersionTrabajo, iIdExpediente, iDocumento, iNumeroEstructura)
                        ' A result of 1 runs the send/receive step for the work and version, and
                        ' no wizard opens from here in that case.
                        If bResultadoEnviarRecibir = 1 Then
                            MenuEnviarRecibirEnAsistenteNuevoDocumento(iIdTrabajo, iVersionTrabajo)
                        End If
                    End If

                    ' The wizard opens for a file with no work, or when the check returns 0.
                    If iIdTrabajo = 0 OrElse bResultadoEnviarRecibir = 0 Then
                        'Abrimos el asistente
                        LanzarAsistenteDocumentoNuevo(iIdExpediente)
                    End If

                    ' A result of -1 shows the no-connection error, and the wizard is not opened.
                    If iIdTrabajo > 0 AndAlso bResultadoEnviarRecibir = -1 Then
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextSinConexion"))
                    End If
                End If

            Else

                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNuevoDocumentoRequisitos"))

            End If

            Return bResultadoEnviarRecibir

        Catch exLS As Generic.Log.LogSavedException
            Throw exLS
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Only the Expediente reference is cleared. Unlike the other methods, this one never
            ' changes the cursor.
            oExpdte = Nothing
        End Try

    End Function

End Class
