' Handles the menu and grid actions of a document form: deleting the document, opening its related
' windows (incidencias, estructura documental, conceptos económicos, datos técnicos, expediente,
' clonado, and the colegiado, encargante and profesional records), and running the wizard that
' changes the encargo type. Each method reads what it needs from the FormDocumento given to the
' constructor: ids, combo selections and new-document flags. Several methods also write flags back
' to that form. For a new document the child forms are chained: each one gets a
' BeforeCloseActionDelegate naming the step being edited and a FinalizingDelegate that opens the
' next step, ending at MostrarEstructuraDocumental. Failures are written to the remote log once
' and rethrown as LogSavedException, which every method passes on untouched.
Imports System.Windows.Forms
Imports System.Configuration
Imports Gui.Forms
Imports Gui
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports System.Data
Imports Generic.UtilityForms
Imports Generic.Databases
Imports SolteVan.TorneRa.[Global]
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.RegistroDocumental

Namespace SolteVan.TorneRa.RegistroDocumental
''' <summary>
''' Controller bound to exactly one FormDocumento. The constructor must receive that form before any
''' Friend method runs, because every method dereferences m_frmDocumento without a null check.
''' </summary>
Public Class FormDocumentoCode
    ''' <summary>
    ''' Owning form. Ids, combo values and step flags are read from it at call time, so each action
    ''' sees the form as it is when the menu item fires.
    ''' </summary>
    Private m_frmDocumento As FormDocumento
    Private Const DOCUMENTO_PADRE As Integer = (-1)

    ''' <summary>
    ''' AppSettings key. MostrarDatostecnicosOld compares its value with the selected title id to
    ''' decide whether to open FormObraOficialAportaciones or FormDatosTecnicosEdificacion.
    ''' </summary>
    Dim KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL As String = "TiposDocumentosObraOficial"

    ''' <summary>
    ''' Written by MenuEditarTituloDocumento. A value of 0 means the expediente has no trabajo
    ''' profesional, and in that case no synchronisation check is made.
    ''' </summary>
    Private m_iIdTrabajoProfesional As Integer
    ''' <summary>
    ''' Last version of the trabajo profesional. It is fetched only when m_iIdTrabajoProfesional is
    ''' non-zero and is passed to TrazabilidadComprobarProcedeSincronizacion.
    ''' </summary>
    Private m_iIdUltimaVersionTrazaCliente As Integer
    ''' <summary>
    ''' Declared WithEvents so that m_oFormAsistenteDocNuevo_UserChoice receives the wizard's
    ''' UserChoice event. The field is replaced on each call to ModificarTipologiaEncargo.
    ''' </summary>
    Private WithEvents m_oFormAsistenteDocNuevo As FormWizardNuevo
    ''' <summary>
    ''' Passed to GetDatosAsistenteDocumentoNuevo together with m_dSetDatosAsistente, and then to
    ''' GetWizardDocumentoNuevo2, in that order, in ModificarTipologiaEncargo.
    ''' </summary>
    Private m_dSetTiposAsistente As DataSet
    Private m_dSetDatosAsistente As DataSet

    Public Sub New(ByVal frm As SolteVan.TorneRa.RegistroDocumental.FormDocumento)

        ' Error pattern used by every method in this class. A LogSavedException was already logged
        ' and is rethrown as is. Any other exception is sent to the remote log once and replaced
        ' by LogSavedException, so no caller logs it a second time.
        Try
            m_frmDocumento = frm
        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the current document after a Yes/No confirmation. Only a server result of 1 removes
    ''' the physical files and closes the form. Answering No does nothing and leaves the cursor
    ''' unchanged.
    ''' </summary>
    Friend Sub MenuBorrar()
        Try
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageEliminarDocumento"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                Dim oDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                ' The form is repainted before and after the cursor change, so the confirmation
                ' area is redrawn and the wait cursor is visible during the server calls that
                ' follow.
                m_frmDocumento.Refresh()
                m_frmDocumento.Cursor = Cursors.WaitCursor
                m_frmDocumento.Refresh()
                Dim iRet As Integer
                Dim RutasFicheros As New DataSet
                ' The file paths are read before BorrarDocumento and kept in RutasFicheros.
                ' BorrarDocumentosYCarpetasFisicos later works only from this set, once the record
                ' deletion has reported success.
                RutasFicheros = oDocumento.ObtenerRutasFicherosFisicos(m_frmDocumento.IdExpediente, 1, m_frmDocumento.IdDocumento)
                ' The last argument of BorrarDocumento is True only for the connected user
                ' userwebcall. The name is compared after ToLower, so any casing of that user
                ' takes the True branch.
                If SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado.ToLower <> "userwebcall" Then
                    iRet = oDocumento.BorrarDocumento(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, False)
                Else
                    iRet = oDocumento.BorrarDocumento(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, True)
                End If
                ' Each negative result shows its own message and leaves the form open. A value not
                ' listed here only restores the cursor.
                Select Case iRet
                    Case -1
                        m_frmDocumento.Cursor = Cursors.Default
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextEsPadreDeDocumento"))
                    Case -2
                        m_frmDocumento.Cursor = Cursors.Default
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextHayConceptosEconomicos"))
                    Case -3
                        m_frmDocumento.Cursor = Cursors.Default
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextAvisosEnDoc"))
                    Case -4
                        m_frmDocumento.Cursor = Cursors.Default
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextDocumentoExistenteEnServidor"))
                    Case 1
                        'borrando directorios y ficheros físicos
                        oDocumento.BorrarDocumentosYCarpetasFisicos(RutasFicheros, m_frmDocumento.textBoxExpediente.Text.Trim, 1, m_frmDocumento.IdDocumento)
                        m_frmDocumento.Cursor = Cursors.Default
                        ' Close is followed by Dispose, so the form is unusable after a successful
                        ' delete. Only the cursor resets in the catch blocks touch it again.
                        m_frmDocumento.Close()
                        m_frmDocumento.Dispose()
                    Case Else
                        m_frmDocumento.Cursor = Cursors.Default
                End Select
            End If
        Catch eLogSave As LogSavedException
            ' There is no Finally block here, so each catch restores the default cursor itself
            ' before rethrowing.
            m_frmDocumento.Cursor = Cursors.Default
            Throw eLogSave
        Catch ex As System.Exception
            m_frmDocumento.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens the incidencias window for this document. The form passes its expediente, document,
    ''' format, title and delegación ids, plus the expediente text box content as the document code.
    ''' </summary>
    Friend Sub MostrarIncidencias()
        Try
            Dim frmNuevo As New FormIncidenciasDocumentoNuevo(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, m_frmDocumento.TipoFormato, m_frmDocumento.IdTituloDocumento, m_frmDocumento.IdDelegacionTramite)
            frmNuevo.CodigoDocumento = m_frmDocumento.textBoxExpediente.Text
            m_frmDocumento.OnFormShow(frmNuevo, True)
        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens the estructura documental window. Other steps also use this method as their
    ''' FinalizingDelegate, which makes it the last step of the new-document chain.
    ''' </summary>
    Friend Sub MostrarEstructuraDocumental()
        Try
            m_frmDocumento.Cursor = Cursors.WaitCursor
            Dim frm As New FormEstructuraDocumental(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento)
            ' An existing document needs no extra wiring: the window is just shown.
            If Not m_frmDocumento.bEsDocumentoNuevo Then
            Else ' El documento es nuevo
                ' The BeforeCloseActionDelegate is attached only when TORNERA is set. The Closed
                ' handler and the bEditandoEstDocNuevoDocumento flag are set in both cases.
                If ComponentesDeServidor.Constantes.TORNERA Then
                    frm.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoEstrDocNuevoDocumento
                End If
                AddHandler frm.Closed, AddressOf m_frmDocumento.CerrarAltaEstructuraDocumentalNuevoDocumento
                ' The flag is raised before OnFormShow, so the owning form already sees the step
                ' as in progress when the window appears.
                m_frmDocumento.bEditandoEstDocNuevoDocumento = True
            End If
            m_frmDocumento.OnFormShow(frm, True)
        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on every path, including the error paths, so the wait cursor set at the start
            ' never stays on.
            m_frmDocumento.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Opens the conceptos económicos window. For an existing document it may first refuse because
    ''' the title is obsolete. For a new document it chains on to the estructura documental step
    ''' when the window finishes.
    ''' </summary>
    Friend Sub MuestraConceptosEconomicos()
        Try
            m_frmDocumento.Cursor = Cursors.WaitCursor
            m_frmDocumento.m_WXPContextMenuGroup.Refresh()
            m_frmDocumento.Refresh()
            Dim frm As New FormConceptosEconomicos(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, m_frmDocumento.textBoxExpediente.Text, m_frmDocumento.IdTipoTrabajo, m_frmDocumento.TipoFormato, m_frmDocumento.EnvioCompleto, m_frmDocumento.IdTituloDocumento, m_frmDocumento.IdDelegacionTramite)
            If Not m_frmDocumento.bEsDocumentoNuevo Then
                ' The obsolete-title check applies only while IdObjetoUnicoWorkflow is below zero
                ' and EnvioCompleto is 0. For example, a workflow id of 5 skips the check and the
                ' window opens directly.
                If m_frmDocumento.IdObjetoUnicoWorkflow < 0 And m_frmDocumento.EnvioCompleto = 0 Then
                    ' Checks the selected title against the entry date picker's value. When the
                    ' check reports the title as not in force on that date, the user is told to
                    ' edit the document, and the window is not shown.
                    If EvlaRex.RegistroDocumental.Utilidades.bCompruebaDocumentoNoVigenteEnSuFechadeAlta(m_frmDocumento.comboTitulo.SelectedValue, m_frmDocumento.dtPickerFechaEntrada.Value) Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoObsoletoDebeEditar"))
                        m_frmDocumento.Refresh()
                        ' Exit Sub inside Try still runs the Finally block, which restores the
                        ' default cursor.
                        Exit Sub
                    End If
                End If
                ' When the window closes, the owning form refreshes its economic-data menu
                ' entries.
                AddHandler frm.Closed, AddressOf m_frmDocumento.RefrescarMenuDatosEconomicos
                m_frmDocumento.OnFormShow(frm, True)
                m_frmDocumento.Cursor = Cursors.Default
                Exit Sub
            End If
            'El documento es nuevo
            frm.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoDatosEconomicosNuevoDocumento
            frm.FinalizingDelegate = AddressOf MostrarEstructuraDocumental
            AddHandler frm.Closed, AddressOf m_frmDocumento.CerrarAltaDatosEconomicosNuevoDocumento
            m_frmDocumento.bEditandoEstDocNuevoDocumento = True
            m_frmDocumento.OnFormShow(frm, True)
            m_frmDocumento.Cursor = Cursors.Default
        Catch eLogSave As LogSavedException
            m_frmDocumento.Cursor = Cursors.Default
            Throw eLogSave
        Catch ex As System.Exception
            m_frmDocumento.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The cursor is also reset in each catch, so error paths reset it twice; the result is
            ' the same either way.
            m_frmDocumento.Cursor = Cursors.Default
        End Try
    End Sub

    Friend Sub MostrarExpediente()
        Try
            Dim frm As New FormExpediente(m_frmDocumento.IdExpediente)
            m_frmDocumento.OnFormShow(frm, True)
        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds the datos técnicos window through UtilidadesCE.IrADatosTecnicos, which picks the
    ''' concrete form type. For a new document it wires that form into the creation chain.
    ''' </summary>
    Friend Sub MostrarDatosTecnicos()
        Const CODIGO_TIPO_CONVOCATORIA_ANTIGUA = 0
        Dim expediente As String

        Try

            m_frmDocumento.Cursor = Cursors.WaitCursor
            m_frmDocumento.m_WXPContextMenuGroup.Refresh()
            m_frmDocumento.Refresh()
            ' Keeps the text before the first comma as the expediente code. For example, "ABC123,
            ' 2" gives "ABC123". If there is no comma, or the comma is the first character,
            ' expediente stays Nothing.
            If m_frmDocumento.textBoxExpediente.Text.IndexOf(",") > 0 Then
                expediente = m_frmDocumento.textBoxExpediente.Text.Substring(0, m_frmDocumento.textBoxExpediente.Text.IndexOf(","))
            End If
            ' CODIGO_TIPO_CONVOCATORIA_ANTIGUA (0) is always passed as the last argument.
            ' IrADatosTecnicos can return Nothing, and that case is handled in the Else below.
            Dim frmDatosTecnicos As WinForm = UtilidadesCE.IrADatosTecnicos(m_frmDocumento.dtPickerFechaEntrada.Value, m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, expediente, CType(m_frmDocumento.comboTrabajoDe.SelectedValue, Integer), m_frmDocumento.TipoFormato, m_frmDocumento.EnvioCompleto, m_frmDocumento.comboTitulo.SelectedValue, m_frmDocumento.IdDelegacionTramite, CODIGO_TIPO_CONVOCATORIA_ANTIGUA)
            'ponemos el titulo del documento antes (y tiene que estar asi en UtilidadesCE.IrADatostecnicos)
            If (Not frmDatosTecnicos Is Nothing) Then
                If Not m_frmDocumento.bEsDocumentoNuevo Then
                    ' For an existing document the only wiring is a menu refresh on close.
                    AddHandler frmDatosTecnicos.Closed, AddressOf m_frmDocumento.RefrescarMenuDatosTecnicos
                Else
                    ' El documento es nuevo
                    Select Case frmDatosTecnicos.GetType().FullName
                        Case "SolteVan.TorneRa.RegistroDocumental.FormDatosTecnicos"
                            CType(frmDatosTecnicos, FormDatosTecnicos).BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoDatosTecnicosNuevoDocumento
                            If ComponentesDeServidor.Constantes.TORNERA Then
                                ' Only under TORNERA does finishing the datos técnicos window lead
                                ' on to the estructura documental step.
                                CType(frmDatosTecnicos, FormDatosTecnicos).FinalizingDelegate = AddressOf MostrarEstructuraDocumental
                            End If
                        Case "SolteVan.TorneRa.RegistroDocumental.FormDatosTecnicosNuevoCalculo2016"
                            CType(frmDatosTecnicos, FormDatosTecnicosNuevoCalculo2016).BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoDatosTecnicosNuevoDocumento
                            If ComponentesDeServidor.Constantes.TORNERA Then
                                CType(frmDatosTecnicos, FormDatosTecnicosNuevoCalculo2016).FinalizingDelegate = AddressOf MostrarEstructuraDocumental
                            End If
                        Case "SolteVan.TorneRa.RegistroDocumental.FormDatosTecnicosOtrosTrabajos"
                            CType(frmDatosTecnicos, FormDatosTecnicosOtrosTrabajos).BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoDatosTecnicosNuevoDocumento
                            If ComponentesDeServidor.Constantes.TORNERA Then
                                CType(frmDatosTecnicos, FormDatosTecnicosOtrosTrabajos).FinalizingDelegate = AddressOf MostrarEstructuraDocumental
                            End If
                    End Select

                    AddHandler frmDatosTecnicos.Closed, AddressOf m_frmDocumento.CerrarAltaDatosTecnicosNuevoDocumento
                    ' Set for every new-document case, whichever concrete form was returned.
                    m_frmDocumento.bEditandoDatosTecnicosNuevoDocumento = True
                End If
                m_frmDocumento.OnFormShow(frmDatosTecnicos, True)
            Else
                ' When no window is built, the datos técnicos step is closed at once by calling
                ' its close handler directly with Nothing arguments. This happens for existing
                ' documents too.
                m_frmDocumento.Refresh()
                m_frmDocumento.CerrarAltaDatosTecnicosNuevoDocumento(Nothing, Nothing)
                m_frmDocumento.bEditandoDatosTecnicosNuevoDocumento = True
            End If

        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frmDocumento.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Older way to open datos técnicos, chosen by the trabajo type combo. EDIFICACION opens either
    ''' the obra-oficial aportaciones form or the edificación form, and every other type opens the
    ''' otros trabajos form. For a new document each branch chooses the next step in the same way.
    ''' </summary>
    Friend Sub MostrarDatostecnicosOld()
        ' Stays -1 when no title is selected, so it can only match a setting of "-1".
        Dim iIdTipoTitulo As Integer = -1
        Try
            m_frmDocumento.Cursor = Cursors.WaitCursor
            m_frmDocumento.m_WXPContextMenuGroup.Refresh()
            m_frmDocumento.Refresh()
            If m_frmDocumento.comboTrabajoDe.SelectedValue = ComponentesDeServidor.Constantes.TiposTrabajos.EDIFICACION Then
                Dim frmEd As FormDatosTecnicosEdificacion
                Dim frmObraOficialAportaciones As FormObraOficialAportaciones

                If (Not m_frmDocumento.comboTitulo.SelectedValue Is Nothing) Then
                    iIdTipoTitulo = CInt(m_frmDocumento.comboTitulo.SelectedValue)
                End If
                Dim sTipoDocObraOficial As String
                ' If reading the setting throws, "0" is used, so the obra-oficial branch is taken
                ' only for title id 0.
                Try
                    sTipoDocObraOficial = ConfigurationSettings.AppSettings(KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL)
                Catch ex As System.Exception
                    sTipoDocObraOficial = "0"
                End Try
                ' The String setting is compared with the Integer id through VB conversion, so
                ' "12" matches id 12. A non-numeric setting raises a conversion error here, which
                ' the outer catch logs.
                If sTipoDocObraOficial = iIdTipoTitulo Then
                    frmObraOficialAportaciones = New FormObraOficialAportaciones(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, m_frmDocumento.textBoxExpediente.Text, CType(m_frmDocumento.comboTrabajoDe.SelectedValue, Integer), m_frmDocumento.TipoFormato, m_frmDocumento.EnvioCompleto, m_frmDocumento.comboTitulo.SelectedValue, m_frmDocumento.IdDelegacionTramite)
                    If Not m_frmDocumento.bEsDocumentoNuevo Then
                        AddHandler frmObraOficialAportaciones.Closed, AddressOf m_frmDocumento.RefrescarMenuDatosTecnicos
                    Else ' El documento es nuevo
                        ' The attribute is stored in a Byte and later compared with "1". VB
                        ' converts the string numerically, so a stored value of 1 selects the
                        ' economic-data step.
                        Dim eIntroduccionDatosEconomicos As Byte
                        ' Under TORNERA the attribute comes from ComponentesDeServidor.Utilidades.
                        ' Otherwise it comes from a client cache, CacheBDCliente.
                        If ComponentesDeServidor.Constantes.TORNERA Then
                            eIntroduccionDatosEconomicos = ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                        Else
                            Dim oCache As New EvlaRex.CacheBDCliente()
                            eIntroduccionDatosEconomicos = oCache.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                        End If
                        ' Economic data comes next only if bComprobarDevenga is true and the
                        ' attribute is 1. Otherwise the step ends at estructura documental. For
                        ' example, Devenga true with an attribute of 0 goes straight to estructura
                        ' documental.
                        If m_frmDocumento.bComprobarDevenga() AndAlso eIntroduccionDatosEconomicos = "1" Then
                            frmObraOficialAportaciones.FinalizingDelegate = AddressOf MuestraConceptosEconomicos
                            frmObraOficialAportaciones.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoDatosEconomicosNuevoDocumento
                        Else
                            frmObraOficialAportaciones.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoDatosTecnicosNuevoDocumento
                            frmObraOficialAportaciones.FinalizingDelegate = AddressOf MostrarEstructuraDocumental
                        End If

                        ' Closing always runs the datos técnicos close handler, even when the next
                        ' step is economic data.
                        AddHandler frmObraOficialAportaciones.Closed, AddressOf m_frmDocumento.CerrarAltaDatosTecnicosNuevoDocumento
                        m_frmDocumento.bEditandoDatosTecnicosNuevoDocumento = True
                    End If
                    m_frmDocumento.OnFormShow(frmObraOficialAportaciones, True)
                Else
                    ' Same wiring as the obra-oficial branch, applied to the edificación form.
                    frmEd = New FormDatosTecnicosEdificacion(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, m_frmDocumento.textBoxExpediente.Text, CType(m_frmDocumento.comboTrabajoDe.SelectedValue, Integer), m_frmDocumento.TipoFormato, m_frmDocumento.EnvioCompleto, m_frmDocumento.comboTitulo.SelectedValue, m_frmDocumento.IdDelegacionTramite)
                    If Not m_frmDocumento.bEsDocumentoNuevo Then
                        AddHandler frmEd.Closed, AddressOf m_frmDocumento.RefrescarMenuDatosTecnicos
                    Else ' El documento es nuevo
                        Dim eIntroduccionDatosEconomicos As Byte
                        If ComponentesDeServidor.Constantes.TORNERA Then
                            eIntroduccionDatosEconomicos = ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                        Else
                            Dim oCache As New EvlaRex.CacheBDCliente()
                            eIntroduccionDatosEconomicos = oCache.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                        End If
                        If m_frmDocumento.bComprobarDevenga() AndAlso eIntroduccionDatosEconomicos = "1" Then
                            frmEd.FinalizingDelegate = AddressOf MuestraConceptosEconomicos
                            frmEd.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoDatosEconomicosNuevoDocumento
                        Else
                            frmEd.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoDatosTecnicosNuevoDocumento
                            frmEd.FinalizingDelegate = AddressOf MostrarEstructuraDocumental
                        End If
                        AddHandler frmEd.Closed, AddressOf m_frmDocumento.CerrarAltaDatosTecnicosNuevoDocumento
                        m_frmDocumento.bEditandoDatosTecnicosNuevoDocumento = True
                    End If
                    m_frmDocumento.OnFormShow(frmEd, True)
                End If
            Else
                Dim frmOC As FormDatosTecnicosOtrosTrabajos
                ' For an existing document the otros trabajos form only refreshes the menu on
                ' close.
                If Not m_frmDocumento.bEsDocumentoNuevo Then
                    frmOC = New FormDatosTecnicosOtrosTrabajos(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, m_frmDocumento.textBoxExpediente.Text, CType(m_frmDocumento.comboTrabajoDe.SelectedValue, Integer), m_frmDocumento.TipoFormato, m_frmDocumento.EnvioCompleto, m_frmDocumento.comboTitulo.SelectedValue, m_frmDocumento.IdDelegacionTramite)

                    AddHandler frmOC.Closed, AddressOf m_frmDocumento.RefrescarMenuDatosTecnicos
                Else 'El documento es nuevo

                    ' The title id is read again here for the new-document case, but this branch
                    ' does not use it when building the form.
                    If (Not m_frmDocumento.comboTitulo.SelectedValue Is Nothing) Then
                        iIdTipoTitulo = CInt(m_frmDocumento.comboTitulo.SelectedValue)
                    End If
                    frmOC = New FormDatosTecnicosOtrosTrabajos(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, m_frmDocumento.textBoxExpediente.Text, CType(m_frmDocumento.comboTrabajoDe.SelectedValue, Integer), m_frmDocumento.TipoFormato, m_frmDocumento.EnvioCompleto, m_frmDocumento.comboTitulo.SelectedValue, m_frmDocumento.IdDelegacionTramite)

                    Dim eIntroduccionDatosEconomicos As Byte
                    If ComponentesDeServidor.Constantes.TORNERA Then
                        eIntroduccionDatosEconomicos = ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                    Else
                        Dim oCache As New EvlaRex.CacheBDCliente()
                        eIntroduccionDatosEconomicos = oCache.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                    End If
                    ' Same next-step rule as the edificación branches: conceptos económicos when
                    ' Devenga and the attribute allow it, otherwise estructura documental.
                    If m_frmDocumento.bComprobarDevenga() AndAlso eIntroduccionDatosEconomicos = "1" Then
                        frmOC.FinalizingDelegate = AddressOf MuestraConceptosEconomicos
                        frmOC.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoDatosEconomicosNuevoDocumento
                    Else
                        frmOC.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoDatosTecnicosNuevoDocumento
                        frmOC.FinalizingDelegate = AddressOf MostrarEstructuraDocumental
                    End If
                    AddHandler frmOC.Closed, AddressOf m_frmDocumento.CerrarAltaDatosTecnicosNuevoDocumento
                    m_frmDocumento.bEditandoDatosTecnicosNuevoDocumento = True
                End If
                m_frmDocumento.OnFormShow(frmOC, True)
            End If
            ' Reached only on success. Each catch restores the cursor itself because this method
            ' has no Finally.
            m_frmDocumento.Cursor = Cursors.Default
        Catch eLogSave As LogSavedException
            m_frmDocumento.Cursor = Cursors.Default
            Throw eLogSave
        Catch ex As System.Exception
            m_frmDocumento.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Clones the document through a modal dialog. If at least one clone was created, the first
    ''' cloned document is opened. Nothing happens unless ComprobarNuevasTablasTipos returns true.
    ''' </summary>
    Friend Sub ClonarDocumento()
        Dim frmClonadoDoc As FormClonadoDocumento
        Try
            If EvlaRex.RegistroDocumental.Utilidades.ComprobarNuevasTablasTipos() Then
                frmClonadoDoc = New FormClonadoDocumento(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento)
                frmClonadoDoc.ChangeLanguage(ResourcesPool.Manager)
                frmClonadoDoc.StartPosition = FormStartPosition.CenterParent

                ' ShowDialog blocks until the dialog closes. Any result other than OK skips
                ' opening a clone.
                If frmClonadoDoc.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    If frmClonadoDoc.IdDocumentoClonado.Count > 0 Then
                        frmClonadoDoc.Close()
                        frmClonadoDoc.Dispose()
                        m_frmDocumento.Refresh()
                        m_frmDocumento.Cursor = Cursors.WaitCursor
                        ' Only element 0 is used. For example, cloned ids {57, 58} open document
                        ' 57 only, and an id of 0 or below opens nothing.
                        Dim iIdDocumento As Integer = CInt(frmClonadoDoc.IdDocumentoClonado(0))
                        If iIdDocumento > 0 Then
                            Dim frmDoc As New FormDocumento(m_frmDocumento.IdExpediente, iIdDocumento)
                            m_frmDocumento.OnFormShow(frmDoc, True)
                        End If
                    End If
                    m_frmDocumento.Cursor = Cursors.Default
                End If
                ' The dialog is closed and disposed here on every path out of the If, and disposed
                ' again in Finally.
                If Not frmClonadoDoc Is Nothing Then
                    frmClonadoDoc.Close()
                    frmClonadoDoc.Dispose()
                End If
            End If

        Catch eLogSave As LogSavedException
            m_frmDocumento.Cursor = Cursors.Default
            Throw eLogSave
        Catch ex As System.Exception
            m_frmDocumento.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The Finally block disposes the dialog even when an exception interrupted the flow.
            If Not (frmClonadoDoc Is Nothing) Then
                frmClonadoDoc.Dispose()
                frmClonadoDoc = Nothing
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Opens the colegiado record for the clicked grid row. Column 1 of the row holds the colegiado
    ''' id.
    ''' </summary>
    Friend Sub WinDataGridColegiadosDocumento_CellClick(ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try
            If e.RowIndex > 0 Then ' Para que no haga nada al clicar sobre la primera fila
                Dim iIdColegiado As Integer = CInt(m_frmDocumento.dataGridColegiadosDocumento.Item(e.RowIndex, 1).CellValue)
                ' The wait cursor stays on while the modal record is open. The Finally block
                ' restores it once MostrarColegiado returns.
                m_frmDocumento.Cursor = Cursors.WaitCursor
                MostrarColegiado(iIdColegiado)
            End If
        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frmDocumento.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens the encargante record for the clicked row. Column 1 holds the entity id and column 7
    ''' the organismo type.
    ''' </summary>
    Friend Sub WinDataGridEncargantesDocumento_CellClick(ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try
            If e.RowIndex > 0 Then ' Para que no haga nada al clicar sobre la primera fila
                Dim iIdEntidad As Integer = CInt(m_frmDocumento.winDataGridEncargantesDocumento.Item(e.RowIndex, 1).Text)
                Dim iIdTipoOrganismo As Integer
                ' Empty text in column 7 becomes -1, which MostrarEncargate treats as a person.
                ' Any other value is read as the organismo type id.
                If m_frmDocumento.winDataGridEncargantesDocumento.Item(e.RowIndex, 7).Text = "" Then
                    iIdTipoOrganismo = -1
                Else
                    iIdTipoOrganismo = CInt(m_frmDocumento.winDataGridEncargantesDocumento.Item(e.RowIndex, 7).CellValue)
                End If
                m_frmDocumento.Cursor = Cursors.WaitCursor
                MostrarEncargate(iIdEntidad, iIdTipoOrganismo)
            End If
        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frmDocumento.Cursor = Cursors.Default
        End Try
    End Sub

#Region "Colegiados, encargantes y profesionales"
    ''' <summary>
    ''' Picks the record form from the type. The value -1 opens the persona record, and any other
    ''' value opens the organismo record. Both are shown modally over the document form with the
    ''' same numeric arguments.
    ''' </summary>
    Private Sub MostrarEncargate(ByVal iIdEntidad As Integer, ByVal iIdTipoOrganismo As Integer)
        Try
            Select Case iIdTipoOrganismo
                Case -1 'Es alguna persona
                    Dim FormFichaP As New SolteVan.TorneRa.Entidades.FormFichaPersona(iIdEntidad)
                    UtilidadesCE.MostrarModal(FormFichaP, 470, 762, m_frmDocumento)
                Case Else 'Es algun organismo
                    Dim FormFichaOrg As New SolteVan.TorneRa.Entidades.FormFichaOrganismo(iIdEntidad)
                    UtilidadesCE.MostrarModal(FormFichaOrg, 470, 762, m_frmDocumento)
            End Select
        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows the arquitecto record for the given id modally over the document form.
    ''' </summary>
    Private Sub MostrarColegiado(ByVal iIdColegiado As Integer)

        Try
            Dim FormFichaA As New SolteVan.TorneRa.Arquitectos.FormFichaArquitecto(iIdColegiado)
            UtilidadesCE.MostrarModal(FormFichaA, 350, 752, m_frmDocumento)
        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Changes the encargo type through the new-document wizard. This is allowed only for title id
    ''' 219 while m_iEnvioCompleto is not "1", and only if no documents were created from this
    ''' encargo. The choice is applied in m_oFormAsistenteDocNuevo_UserChoice.
    ''' </summary>
    Friend Sub ModificarTipologiaEncargo()
        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim lPermitidoCambiarTipologia As Boolean = True

        Try
            If Me.m_frmDocumento.IdTituloDocumento = 219 AndAlso Not Me.m_frmDocumento.m_iEnvioCompleto = "1" Then
                ' The first argument is passed as Nothing. The number of rows in the
                ' ExpedienteDocumentos table decides whether the change is allowed.
                Dim oDs As DataSet = oDocumento.DameDocumentosCreadosAPartirEncomenda(Nothing, Me.m_frmDocumento.IdExpediente, Me.m_frmDocumento.IdDocumento)
                If oDs.Tables("ExpedienteDocumentos").Rows.Count > 0 Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextHayTrabajosCreadosapartirEncargo"))
                    lPermitidoCambiarTipologia = False
                End If

                If lPermitidoCambiarTipologia Then
                    ' The wizard data must be loaded into the two DataSet fields before
                    ' GetWizardDocumentoNuevo2 reads them.
                    EvlaRex.RegistroDocumental.Utilidades.GetDatosAsistenteDocumentoNuevo(Me.m_frmDocumento.IdExpediente, Me.m_dSetDatosAsistente, Me.m_dSetTiposAsistente)
                    Me.m_frmDocumento.Refresh()
                    m_oFormAsistenteDocNuevo = EvlaRex.RegistroDocumental.Utilidades.GetWizardDocumentoNuevo2(Me.m_frmDocumento.IdExpediente, Me.m_dSetDatosAsistente, Me.m_dSetTiposAsistente, Me.m_frmDocumento.textBoxExpediente.Text, True, False)
                    ' When the wizard finishes, the same document is reopened through
                    ' VolverAFormularioActual.
                    Me.m_oFormAsistenteDocNuevo.FinalizingDelegate = AddressOf Me.VolverAFormularioActual
                    ' The window title is in Galician when that is the active language, and in
                    ' Spanish otherwise.
                    If ResourcesPool.ActualLanguage = LanguagesClass.Languages.Galician Then
                        Me.m_oFormAsistenteDocNuevo.Text = "Cambiar Tipo Encomenda en Expediente " + Me.m_frmDocumento.textBoxExpediente.Text
                    Else
                        Me.m_oFormAsistenteDocNuevo.Text = "Cambiar Tipo Encargo en Expediente " + Me.m_frmDocumento.textBoxExpediente.Text
                    End If
                    ' Modal. The UserChoice handler closes and disposes the wizard from inside
                    ' this call.
                    Me.m_oFormAsistenteDocNuevo.ShowDialog()
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMensajeNoSepermiteCambiarTipologiaEncargo"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_frmDocumento.Cursor = Cursors.Default
        End Try
    End Sub

#Region "Alta de Colegiados, Encargantes y Profesionales"
    ''' <summary>
    ''' Opens the colegiados window for the document. For a new document, once it closes, it may
    ''' chain into the encargantes step, or close the colegiados step.
    ''' </summary>
    Friend Sub MostrarAltaColegiado(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim FidFC As FormFichaColegiadosDocumento
        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento

        Try

            m_frmDocumento.Cursor = Cursors.WaitCursor
            m_frmDocumento.m_WXPContextMenuGroup.Refresh()
            m_frmDocumento.Refresh()
            ''''''MIENTRAS qUE NO SE HACE EDIDACION DE COLEGIADOS EN ENVIO COMPLETO
            If Not ((Not m_frmDocumento.bEsDocumentoNuevo And ComponentesDeServidor.Constantes.TORNERA) _
    AndAlso SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado.ToLower() <> "userwebcall") _
    Or (ComponentesDeServidor.Constantes.TORNERA _
        And oDocumento.DameDocumentosEnvioCompleto(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento) = 0) Then
                ' Under bNuevoModeloTrabajos, colegiados can be edited only on title 219. Any
                ' other title shows a message and leaves. The Finally block still resets the
                ' cursor.
                If m_frmDocumento.bNuevoModeloTrabajos Then
                    If Not m_frmDocumento.IdTituloDocumento = 219 Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextEditarcolegiadosEncargantesHacefaltaComunicacionEncargo"))
                        Exit Sub
                    End If
                End If
                FidFC = New FormFichaColegiadosDocumento(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, m_frmDocumento.textBoxExpediente.Text)
                ' For a new document the colegiados step is marked as being edited before the
                ' dialog opens, so a plain close still leaves the document flagged.
                If Not m_frmDocumento.bEsDocumentoNuevo Then
                Else ' El documento es nuevo
                    FidFC.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoEncargantesNuevoDocumento
                    ' Pq si le das a cerrar indica que el Docuemnto está siendo editado'''
                    m_frmDocumento.EditandoColegiadosNuevoDocumento()
                End If
                FidFC.ChangeLanguage(ResourcesPool.Manager)
                FidFC.ChangeColor()
                FidFC.Icon = ResourcesPool.GetIcon("imgIconoCe")
                FidFC.ShowDialog()
                m_frmDocumento.Refresh()

                ' de momento se cancela la asociación de encargantes sólo con colegiados:
                If m_frmDocumento.bEditandoEncargantesNuevoDocumento Then
                    Me.MostrarAltaEncargante(sender, e)
                    m_frmDocumento.Refresh()
                End If

                ' When colegiados is no longer being edited, the grid is reloaded and the baja
                ' link is enabled only if at least one row remains. Otherwise the new-document
                ' colegiados step is closed.
                If Not m_frmDocumento.bEditandoColegiadosNuevoDocumento Then
                    m_frmDocumento.Refresh()
                    m_frmDocumento.RefrescarListViewColegiados(sender, e)
                    m_frmDocumento.WinLinkLabelBajaArquitectos.Enabled = (m_frmDocumento.dataGridColegiadosDocumento.Binder.RecordCount > 0)
                Else
                    m_frmDocumento.CerrarAltaColegiadosNuevoDocumento(sender, e)
                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                ' A blocked document also has its save button disabled.
                m_frmDocumento.ButtonGuardar.Enabled = False

            End If
            m_frmDocumento.Cursor = Cursors.Default
        Catch eLogSave As LogSavedException
            m_frmDocumento.Cursor = Cursors.Default
            Throw eLogSave
        Catch ex As System.Exception
            m_frmDocumento.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frmDocumento.Cursor = Cursors.Default
            oDocumento = Nothing
            ' FidFC is still Nothing if the method left before creating it, so the dialog is
            ' disposed only when it exists.
            If Not FidFC Is Nothing Then
                FidFC.Dispose()
                FidFC = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the encargantes window. For a new document it chooses the next step in this order:
    ''' profesionales for a final-work certificate, datos técnicos when baremación and the attribute
    ''' allow it, otherwise estructura documental under TORNERA.
    ''' </summary>
    Friend Sub MostrarAltaEncargante(ByVal sender As Object, ByVal e As System.EventArgs)
        Const CODIGO_ESTADO_DOCUMENTO_SIN_DATOS_COMPLETOS As Integer = 1
        Dim frmFichaE As FormFichaEncargante = Nothing
        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim oCache As SolteVan.EvlaRex.CacheBDCliente

        Try
            m_frmDocumento.Cursor = Cursors.WaitCursor
            m_frmDocumento.Refresh()
            ''''''MIENTRAS qUE NO SE HACE EDIDACION DE COLEGIADOS EN ENVIO COMPLETO
            If Not ((Not m_frmDocumento.bEsDocumentoNuevo And ComponentesDeServidor.Constantes.TORNERA) _
            AndAlso SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado.ToLower() <> "userwebcall") _
            Or (ComponentesDeServidor.Constantes.TORNERA _
                AndAlso oDocumento.DameDocumentosEnvioCompleto(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento) = 0) Then
                If m_frmDocumento.bNuevoModeloTrabajos Then
                    If Not m_frmDocumento.IdTituloDocumento = 219 Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextEditarcolegiadosEncargantesHacefaltaComunicacionEncargo"))
                        Exit Sub
                    End If
                End If
                frmFichaE = New FormFichaEncargante(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, m_frmDocumento.textBoxExpediente.Text)
                If Not m_frmDocumento.bEsDocumentoNuevo Then
                Else ' El documento es nuevo
                    Dim eIntroduccionDatosTecnicos As Byte
                    Dim eIntroduccionDatosEconomicos As Byte
                    If ComponentesDeServidor.Constantes.TORNERA Then
                        eIntroduccionDatosTecnicos = ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento")
                        eIntroduccionDatosEconomicos = ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                    End If
                    ' Outside TORNERA both attribute values keep the Byte default 0, so the
                    ' technical-data branch is never taken there. A final-work certificate always
                    ' moves on to professionals first.
                    If SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(CInt(m_frmDocumento.comboTitulo.SelectedValue)) Then
                        ' The certificate case sets only a BeforeCloseActionDelegate, so the
                        ' profesionales step is reached through the flag check after ShowDialog,
                        ' not through a FinalizingDelegate.
                        frmFichaE.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditantoProfesionalesNuevoDocumento
                    ElseIf m_frmDocumento.bComprobarBarema() AndAlso eIntroduccionDatosTecnicos = "1" Then
                        frmFichaE.FinalizingDelegate = AddressOf MostrarDatosTecnicos
                        frmFichaE.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoDatosTecnicosNuevoDocumento
                    Else
                        frmFichaE.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoEncargantesNuevoDocumento
                        If ComponentesDeServidor.Constantes.TORNERA Then
                            frmFichaE.FinalizingDelegate = AddressOf MostrarEstructuraDocumental
                        End If
                    End If
                    AddHandler frmFichaE.Closed, AddressOf m_frmDocumento.CerrarAltaEncargantesNuevoDocumento
                    ' Pq si le das a cerrar indica que el Docuemnto está siendo editado'''
                    m_frmDocumento.EditandoEncargantesNuevoDocumento()
                End If
                frmFichaE.ChangeLanguage(ResourcesPool.Manager)
                frmFichaE.ChangeColor()
                frmFichaE.Icon = ResourcesPool.GetIcon("imgIconoCe")
                frmFichaE.ShowDialog()
                m_frmDocumento.Refresh()

                m_frmDocumento.Cursor = Cursors.WaitCursor
                ' Set by the certificate path's delegate. In that case the profesionales window
                ' opens straight after this one.
                If m_frmDocumento.bEditandoProfesionalesNuevoDocumento Then
                    Me.MostrarAltaProfesional()
                    m_frmDocumento.Refresh()
                End If
                If Not m_frmDocumento.bEditandoEncargantesNuevoDocumento Then
                    m_frmDocumento.Refresh()
                    ' Reloads the encargantes grid. The baja link is enabled only while the grid
                    ' has at least one record.
                    m_frmDocumento.RefrescarListViewEncargantes(sender, e)
                    m_frmDocumento.WinLinkLabelBajapromotores.Enabled = (m_frmDocumento.winDataGridEncargantesDocumento.Binder.RecordCount > 0)
                Else
                    m_frmDocumento.CerrarAltaEncargantesNuevoDocumento(sender, e)
                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                m_frmDocumento.ButtonGuardar.Enabled = False
            End If
            m_frmDocumento.Cursor = Cursors.Default
        Catch eLogSave As LogSavedException
            m_frmDocumento.Cursor = Cursors.Default
            Throw eLogSave
        Catch ex As System.Exception
            m_frmDocumento.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCache = Nothing
            oDocumento = Nothing
            If Not frmFichaE Is Nothing Then
                frmFichaE.Dispose()
                frmFichaE = Nothing
            End If
            m_frmDocumento.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens the profesionales window. For a new document it chains on to datos técnicos or
    ''' estructura documental, and afterwards it either refreshes the grid or closes the
    ''' profesionales step.
    ''' </summary>
    Friend Sub MostrarAltaProfesional()
        Dim frmFichaP As FormFichaProfesional = Nothing
        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim oCache As SolteVan.EvlaRex.CacheBDCliente

        Try

            m_frmDocumento.Cursor = Cursors.WaitCursor
            m_frmDocumento.Refresh()
            ''''''MIENTRAS qUE NO SE HACE EDIDACION DE COLEGIADOS EN ENVIO COMPLETO
            If Not ((Not m_frmDocumento.bEsDocumentoNuevo And ComponentesDeServidor.Constantes.TORNERA) _
    AndAlso SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado.ToLower() <> "userwebcall") _
    Or (ComponentesDeServidor.Constantes.TORNERA _
        And oDocumento.DameDocumentosEnvioCompleto(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento) = 0) Then

                frmFichaP = New FormFichaProfesional(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, m_frmDocumento.textBoxExpediente.Text)
                If Not m_frmDocumento.bEsDocumentoNuevo Then
                Else ' El documento es nuevo
                    Dim eIntroduccionDatosTecnicos As Byte
                    If ComponentesDeServidor.Constantes.TORNERA Then
                        eIntroduccionDatosTecnicos = ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento")
                    End If
                    ' Outside TORNERA eIntroduccionDatosTecnicos stays 0, so technical data is
                    ' never chained from here.
                    If m_frmDocumento.bComprobarBarema() AndAlso eIntroduccionDatosTecnicos = "1" Then
                        frmFichaP.FinalizingDelegate = AddressOf MostrarDatosTecnicos
                        frmFichaP.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditandoDatosTecnicosNuevoDocumento
                    Else
                        frmFichaP.BeforeCloseActionDelegate = AddressOf m_frmDocumento.EditantoProfesionalesNuevoDocumento
                        If ComponentesDeServidor.Constantes.TORNERA Then
                            frmFichaP.FinalizingDelegate = AddressOf MostrarEstructuraDocumental
                        End If
                    End If
                    AddHandler frmFichaP.Closed, AddressOf m_frmDocumento.CerrarAltaProfesionalesNuevoDocumento
                    ' Pq si le das a cerrar indica que el Docuemnto está siendo editado'''
                    m_frmDocumento.EditantoProfesionalesNuevoDocumento()
                End If
                frmFichaP.ChangeLanguage(ResourcesPool.Manager)
                frmFichaP.ChangeColor()
                frmFichaP.Icon = ResourcesPool.GetIcon("imgIconoCe")
                frmFichaP.ShowDialog()
                m_frmDocumento.Cursor = Cursors.WaitCursor
                m_frmDocumento.Refresh()
                If Not m_frmDocumento.bEditandoProfesionalesNuevoDocumento Then
                    ' New Object and EventArgs instances stand in for sender and arguments,
                    ' because no event triggered this refresh.
                    m_frmDocumento.RefrescarListViewprofesionales(New Object, New EventArgs)

                    ' The baja link is enabled only while the profesionales grid has rows.
                    m_frmDocumento.WinLinkLabelBajaAgentes.Enabled = (m_frmDocumento.WinDataGridProfesionales.Binder.RecordCount > 0)

                    m_frmDocumento.Refresh()
                Else
                    m_frmDocumento.CerrarAltaProfesionalesNuevoDocumento(New Object, New EventArgs)
                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                m_frmDocumento.ButtonGuardar.Enabled = False
            End If
            m_frmDocumento.Cursor = Cursors.Default
        Catch eLogSave As LogSavedException
            m_frmDocumento.Cursor = Cursors.Default
            Throw eLogSave
        Catch ex As System.Exception
            m_frmDocumento.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCache = Nothing
            oDocumento = Nothing
            If Not frmFichaP Is Nothing Then
                frmFichaP.Dispose()
                frmFichaP = Nothing
            End If
            m_frmDocumento.Cursor = Cursors.Default
        End Try
    End Sub
#End Region

#Region "Asistente Documento Nuevo"
    ''' <summary>
    ''' Prepares a title change. It may first delete the baremación, then checks whether the linked
    ''' trabajo profesional allows synchronisation, and launches the title-change wizard only when
    ''' it does. The function body assigns no return value.
    ''' </summary>
    Friend Function MenuEditarTituloDocumento() As Integer
        Dim oExpediente As ComponentesDeServidor.RegistroDocumental.Expediente
        Dim iRet As Integer
        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim DS As New DataSet
        Dim bContinuar As Boolean = True

        Try
            'Antes de sacar el asistente hay que recuperar el tipo de trabajo profesional que está asociado al expediente
            'para ver si se puede editar el documento desconectado, o por el contrario tiene un trabajo profesional
            'sincronizado contra el webservice de integración, en ese caso hay que conectarse on-line y darse de baja
            'para que no se produzcan conflictos.
            m_iIdTrabajoProfesional = 0
            m_iIdUltimaVersionTrazaCliente = 0

            If EvlaRex.RegistroDocumental.Utilidades.ComprobarNuevasTablasTipos() Then
                DS = oDocumento.DameDocumentoInfoDatosTecnicosTiposModificaciones(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento)
                ' AndAlso makes sure Rows(0) is read only when the Honorarios table has a row.
                ' Only a non-null precio_final triggers the baremación question.
                If (DS.Tables("Honorarios").Rows.Count > 0 AndAlso DS.Tables("Honorarios").Rows(0)("precio_final") IsNot DBNull.Value) Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageCambioTituloDocumentoEliminarBaremacionContinuar"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                        Dim oDT As New ComponentesDeServidor.RegistroDocumental.DatosTecnicos
                        m_frmDocumento.Refresh()
                        m_frmDocumento.Cursor = Cursors.WaitCursor
                        ' Deletes the baremación on the server in the name of the connected user,
                        ' before any trabajo profesional check. Answering No instead stops the
                        ' whole change.
                        oDT.EliminaBaremacion(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado)
                        oDT = Nothing
                    Else
                        bContinuar = False
                    End If
                End If

                If bContinuar Then
                    oExpediente = New ComponentesDeServidor.RegistroDocumental.Expediente

                    ' The first argument is passed as Nothing. A result of 0 means there is no
                    ' trabajo profesional, and the sync check is skipped.
                    m_iIdTrabajoProfesional = oExpediente.DameTrabajoProfesionalDeExpediente(Nothing, m_frmDocumento.IdExpediente)

                    If m_iIdTrabajoProfesional <> 0 Then
                        m_iIdUltimaVersionTrazaCliente = oExpediente.DameUltimaVersionDeTrabajoProfesional(m_iIdTrabajoProfesional)
                        ' iRet keeps its default of 0 when there is no trabajo profesional, which
                        ' lets the wizard launch below.
                        iRet = Util_EnviarRecibir.TrazabilidadComprobarProcedeSincronizacion(m_iIdTrabajoProfesional, m_iIdUltimaVersionTrazaCliente, m_frmDocumento.IdExpediente, -1, -1)
                        m_frmDocumento.Refresh()
                    End If

                    ' Worked cases: trabajo 0 launches the wizard; trabajo 15 with iRet 0 launches
                    ' it; trabajo 15 with iRet -1 shows the no-connection error; any other iRet,
                    ' such as 1, does neither.
                    If m_iIdTrabajoProfesional = 0 OrElse iRet = 0 Then 'si es 0 todo correcto y nada de PW.
                        Me.LanzarAsistenteDocumentoCambioTitulo()
                    End If
                    ' Requires a positive trabajo id. A negative id with iRet -1 therefore shows
                    ' no error.
                    If Me.m_iIdTrabajoProfesional > 0 AndAlso iRet = -1 Then
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextSinConexion"))
                    End If
                End If
            End If
        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpediente = Nothing
        End Try
    End Function

    Private WithEvents m_oFormAsistenteDocCambioTitulo As FormWizard
    Friend Sub LanzarAsistenteDocumentoCambioTitulo()
        Dim eTipoRama As ComponentesDeServidor.Constantes.TiposRamas
        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        Try

        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Calling this method always restores the default cursor, including the wait cursor
            ' that MenuEditarTituloDocumento may have set before the baremación deletion.
            m_frmDocumento.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' FinalizingDelegate of the type-change wizard. It opens a new FormDocumento for the same
    ''' expediente and document through the owning form's OnFormShow.
    ''' </summary>
    Private Sub VolverAFormularioActual()
        Try
            Dim formatosDeDocumentos As New FormDocumento(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento)
            m_frmDocumento.OnFormShow(formatosDeDocumentos, True)
        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Handles the wizard's choice. The wizard is closed and disposed first. The type is changed
    ''' only if the chosen grupo temático or trámite municipal differs from what the form's combos
    ''' show, and only after the documents created from the encomienda are deleted.
    ''' </summary>
    Private Sub m_oFormAsistenteDocNuevo_UserChoice(ByVal hChoice As System.Collections.Hashtable) Handles m_oFormAsistenteDocNuevo.UserChoice
        Try
            m_frmDocumento.Cursor = Cursors.WaitCursor
            m_frmDocumento.Refresh()
            m_oFormAsistenteDocNuevo.Close()
            m_oFormAsistenteDocNuevo.Refresh()
            m_oFormAsistenteDocNuevo.Dispose()
            ' Or evaluates both comparisons. For example, grupo 3 against a combo value of 3 with
            ' trámite 7 against 5 counts as a change. A missing Hashtable key yields Nothing in
            ' the comparison.
            If hChoice("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO") <> m_frmDocumento.comboTipoGrupoObra.SelectedValue Or hChoice("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL") <> m_frmDocumento.comboTipoTramiteMunicipal.SelectedValue Then
                Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
                ' ActualizarTipologiaEncargo runs only when deleting the dependent documents
                ' returns 1. Any other result shows the error, and the type is left as it was.
                If oDocumento.BorrarDocumentosDeEncomenda(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, m_frmDocumento.textBoxExpediente.Text) = 1 Then
                    ' Saves the grupo temático, trámite municipal and fase taken from the wizard's
                    ' choice, in the name of the connected user.
                    oDocumento.ActualizarTipologiaEncargo(m_frmDocumento.IdExpediente, m_frmDocumento.IdDocumento, hChoice("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO"), hChoice("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL"), hChoice("DOCUMENTONUEVOIDTIPOFASE"), SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado)
                Else
                    ' This message is a fixed Spanish string and does not depend on the active
                    ' language.
                    WinMsgForm.ShowError("No fue posible eliminar los trabajos creados a partir de esta Comunicacion de encargo, no se cambiará la tipología, contacte con informatica")
                End If
                ' Runs whether or not the type was updated. The form switches to edit mode unless
                ' work windows are configured as modal.
                If Not SolteVan.EvlaRex.ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                    m_frmDocumento.ChangeDisplayMode(Gui.DisplayModes.Edit)
                End If
                m_frmDocumento.RefrescarPantalla(Nothing, Nothing)
            Else
                m_frmDocumento.Cursor = Cursors.Default
                ' The "not changed" message is in Spanish when that is the active language, and in
                ' Galician otherwise.
                If ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.Spanish Then
                    WinMsgForm.ShowMsg("No se ha cambiado el Tipo del Encargo")
                Else
                    WinMsgForm.ShowMsg("Non se cambiou o Tipo de Encomenda")
                End If
            End If

            m_frmDocumento.Refresh()
            ' The document form is brought back in front once the wizard has closed, whichever
            ' branch ran.
            m_frmDocumento.BringToFront()
        Catch eLogSave As LogSavedException
            Throw eLogSave
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frmDocumento.Cursor = Cursors.Default
        End Try
    End Sub
#End Region

End Class
End Namespace
