' Routes a selection in the case-file explorer to the form that matches the selected node. The two
' entry points read the node type from either the main tree or the documents tree, then hand the
' node to a private handler for that type. Each handler reads ids, codes and dates from the node
' through ObtenerValorAtributoEnNodo, shows a wait cursor and opens a case-file, document,
' document-structure or technical-data form through MostrarFormulario. Technical data branches
' further on the registration date, a configured cutoff date and a configured document type to
' pick one of several forms. Every Try block here shares one error contract: an already logged
' LogSavedException passes through, and any other exception is logged remotely and replaced by a
' new LogSavedException.
Imports System.Text
Imports Generic
Imports Generic.DataManager
Imports Generic.Security
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Security.SecurityManager
Imports Gui.Forms
Imports Generic.AppUpdater
Imports Generic.ServiceComponents.SPInvoker
Imports Generic.Databases.Connection
Imports Generic.Databases.AdoHelper
Imports SolteVan.ComponentesDeServicio
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos

Imports SolteVan.TorneRa
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.TorneRa.Arquitectos

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Informes
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.ServiciosOfrecidos.TramitacionDeExpedientes

Imports SolteVan.ComponentesDeServicio.InformesRtf.Tables


Partial Public Class MDICode

    ''' <summary>
    ''' Dispatches on the type stored in the main tree's selected node. Both trees share the same
    ''' handlers, so a handler reads everything it needs from the node it is given, whichever tree
    ''' that node came from.
    ''' </summary>
    Friend Sub TreeWiewIrA_Click()
        Try
            With m_frmMeMDI.UcExploradorExpedientes1
                Select Case .ObtenerValorAtributoEnNodo(.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.NodoTipo)
                    Case UcExploradorExpedientes.TipoNodo.Expediente
                        Me.TreeWiewIrAExpediente_Click(.TreeView.SelectedNode)

                    Case UcExploradorExpedientes.TipoNodo.Documento
                        Me.TreeWiewIrADocumento_Click(.TreeView.SelectedNode)

                    Case UcExploradorExpedientes.TipoNodo.DatosTecnicos
                        Me.TreeWiewIrADatosTecnicos_Click(.TreeView.SelectedNode)

                    ' In the main tree this handler is reached from EstructuraUrbana nodes, while
                    ' the documents tree reaches it from EstructuraDocumental nodes.
                    Case UcExploradorExpedientes.TipoNodo.EstructuraUrbana
                        Me.TreeWiewIrAEstructuradocumental_Click(.TreeView.SelectedNode)

                    Case UcExploradorExpedientes.TipoNodo.DatosEconomico
                        Me.TreeWiewIrADatosEconomicos_Click(.TreeView.SelectedNode)

                    Case UcExploradorExpedientes.TipoNodo.Incidencias
                        Me.TreeWiewIrAIncidencias_Click(.TreeView.SelectedNode)

                    ' Documentos nodes and any unlisted type open nothing, but the control still
                    ' receives focus below.
                    Case UcExploradorExpedientes.TipoNodo.Documentos

                    Case Else
                End Select

                ' Runs after the chosen handler returns, and also when no case matched.
                .Focus()
            End With

        Catch exLog As LogSavedException
            ' A LogSavedException means the error is already in the remote log, so it is passed up
            ' unchanged and is not logged twice.
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            ' Other exceptions are logged here and replaced by a LogSavedException, so callers
            ' only learn that the failure was recorded; the original exception is not attached.
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same dispatch as TreeWiewIrA_Click but on the documents tree's selected node, and focus
    ''' returns to that tree instead of the whole explorer control.
    ''' </summary>
    Friend Sub TreeWiewDocsIrA_Click()
        Try
            With m_frmMeMDI.UcExploradorExpedientes1
                Select Case .ObtenerValorAtributoEnNodo(.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.NodoTipo)
                    Case UcExploradorExpedientes.TipoNodo.Expediente
                        Me.TreeWiewIrAExpediente_Click(.TreeViewDocs.SelectedNode)

                    Case UcExploradorExpedientes.TipoNodo.Documento
                        Me.TreeWiewIrADocumento_Click(.TreeViewDocs.SelectedNode)

                    Case UcExploradorExpedientes.TipoNodo.DatosTecnicos
                        Me.TreeWiewIrADatosTecnicos_Click(.TreeViewDocs.SelectedNode)

                    Case UcExploradorExpedientes.TipoNodo.EstructuraDocumental
                        Me.TreeWiewIrAEstructuradocumental_Click(.TreeViewDocs.SelectedNode)

                    Case UcExploradorExpedientes.TipoNodo.DatosEconomico
                        Me.TreeWiewIrADatosEconomicos_Click(.TreeViewDocs.SelectedNode)

                    Case UcExploradorExpedientes.TipoNodo.Incidencias
                        Me.TreeWiewIrAIncidencias_Click(.TreeViewDocs.SelectedNode)

                    Case UcExploradorExpedientes.TipoNodo.Documentos

                    Case Else
                End Select

                .TreeViewDocs.Focus()
            End With

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException
        End Try
    End Sub

    Private Sub TreeWiewIrAExpediente_Click(ByVal tNode As TreeNode)
        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            ' IdElemento is converted to Integer, so a DBNull or non-numeric attribute throws and
            ' ends in the logging Catch.
            Dim iId As Integer = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdElemento), Integer)

            ' IdElemento selects the action: 0 does nothing, -1 asks to create a new case file,
            ' and any other value opens that case file. For example, a node holding 57 opens
            ' FormExpediente(57).
            If iId <> 0 Then
                If iId <> -1 Then
                    Dim formExp As New FormExpediente(iId)
                    MostrarFormulario(formExp, True)
                Else
                    ' Or does not short-circuit, so the digital-delegation setting is read and
                    ' converted to Double even when TORNERA is set. A missing or non-numeric
                    ' value can throw here and is logged below.
                    If (Constantes.TORNERA) Or Not SolteVan.EvlaRex.EstadoDeUsuario.CodigoDelegacion = CType(System.Configuration.ConfigurationSettings.AppSettings.Get(DELEGACION_DIGITAL), Double) Then
                        ' Creation needs a recorded last sync and an entity id that is positive,
                        ' or negative for a user who is not an architect, so an id of 0 always
                        ' fails. Because And does not short-circuit, IdEntidadUsuario is converted
                        ' to Double even when no sync date exists.
                        If Not SolteVan.EvlaRex.EstadoDeUsuario.FechaUltimaSincro = "" _
                            And (CType(SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario, Double) > 0 _
                                        OrElse (CType(SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario, Double) < 0 And SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto = False)) Then
                            Dim formExp As New FormExpediente()
                            MostrarFormulario(formExp, True)
                        Else
                            ' Outside TORNERA, failing the sync check shows nothing and opens
                            ' nothing.
                            If Constantes.TORNERA Then
                                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
                            End If
                        End If
                    Else
                        ' Reached when TORNERA is off and the user's delegation code equals the
                        ' configured digital delegation.
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoEsPosibleCrearExpedientesDigitales"))
                    End If
                End If
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException
        Finally
            ' Restores the default cursor on every exit path, including the rethrow of a
            ' LogSavedException.
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub


    Private Sub TreeWiewIrADocumento_Click(ByVal tNode As TreeNode)
        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            Dim iIdExpediente As Integer = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdElemento), Integer)
            ' Documento nodes carry the delegation in the IdComportamiento attribute. A positive
            ' value selects the constructor that also takes it, while 0 or a negative value uses
            ' the single-argument constructor.
            Dim iIdDelegacionTramite As Integer = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdComportamiento), Integer)

            Dim formDoc As FormDocumento
            If iIdDelegacionTramite > 0 Then
                formDoc = New FormDocumento(iIdExpediente, iIdDelegacionTramite)
            Else
                formDoc = New FormDocumento(iIdExpediente)
            End If
            MostrarFormulario(formDoc, True)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens the document-structure form for the case-file id that the node holds in IdElemento.
    ''' </summary>
    Private Sub TreeWiewIrAEstructuradocumental_Click(ByVal tNode As TreeNode)
        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            Dim iIdExpediente As Integer = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdElemento), Integer)

            Dim formEstrDoc As New FormEstructuraDocumental(iIdExpediente)
            MostrarFormulario(formEstrDoc, True)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub TreeWiewIrADatosTecnicos_Click(ByVal tNode As TreeNode)
        ' Created before the Try, so a failure in this constructor is neither logged nor turned
        ' into a LogSavedException.
        Dim oDatosTecnicos As New DatosTecnicos()

        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            Dim iIdexpediente As Integer = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdElemento), Integer)
            ' Converting to Byte throws OverflowException for values outside 0 to 255; the outer
            ' Catch logs it and no form opens.
            Dim iIdComportamiento As Byte = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdComportamiento), Byte)
            Dim oIdFormato As TiposFormatos = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdFormato), Integer)

            Dim oIdTipoTrabajo As TiposTrabajos = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoTrabajo), Integer)
            Dim iIdTipoDocumento As Integer
            ' A DBNull document type leaves iIdTipoDocumento at 0, and that 0 is what reaches the
            ' validity check and the forms.
            If Not m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumento) Is DBNull.Value Then
                iIdTipoDocumento = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumento), Integer)
            End If
            Dim iIdComportamientoModoPresentacion As Byte = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdComportamientoModoPresentacion), Byte)
            Dim sCodigoExpedienteTecnico As String = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Codigo), String)
            Dim iIdDelegacionTramite As Integer = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDelegacionTramite), Integer)
            ' FechaAlta must hold a date; a DBNull here fails the conversion and is logged by the
            ' outer Catch.
            Dim dtFechaAlta As Date = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.FechaAlta), Date)
            Dim bfuii As Boolean = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.BoolValue), Boolean)
            Dim iId As Integer = CType(m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdEstado), Integer)

            Dim dtFechaEntradaCalculoPrecio As Date

            Try
                ' The cutoff date for the newer price calculation comes from configuration. If
                ' reading or converting it throws, the literal below is used instead, parsed with
                ' the current culture's date format.
                dtFechaEntradaCalculoPrecio = CDate(System.Configuration.ConfigurationSettings.AppSettings.Item("FechaEntradaNuevoCalculo"))
            Catch ex As Exception
                dtFechaEntradaCalculoPrecio = CDate("01/03/2010")
            End Try

            ' Round-tripping through the short date string drops the time of day. A registration
            ' at 15:30 on the cutoff day therefore compares as midnight and counts as on or after
            ' the cutoff.
            If CDate(dtFechaAlta.ToShortDateString) >= dtFechaEntradaCalculoPrecio Then
                ' From the cutoff on, any non-zero result from bExisteCalculoBase keeps the case
                ' on the base-calculation screens; only a zero result moves on to the
                ' difficulty-based calculation.
                If Not oDatosTecnicos.bExisteCalculoBase(iIdexpediente, iIdComportamiento) = 0 Then
                    ' The code passed on joins the technical code and IdComportamiento with a
                    ' comma; for example, code ABC with IdComportamiento 2 gives ABC,2.
                    LanzaPantallaDatosTecnicosCalculoBases(iIdexpediente, iIdComportamiento, sCodigoExpedienteTecnico & "," & CStr(iIdComportamiento) _
                        , CType(oIdTipoTrabajo, Integer), oIdFormato, iIdComportamientoModoPresentacion, iIdTipoDocumento, iIdDelegacionTramite)
                Else
                    ' And and AndAlso bind left to right, so the validity lookup runs only when
                    ' IdEstado is negative and the presentation mode is 0. In that case the user
                    ' is told the document is obsolete, and the document form opens instead of
                    ' technical data.
                    If iId < 0 And iIdComportamientoModoPresentacion = 0 AndAlso Utilidades.bCompruebaDocumentoNoVigenteEnSuFechadeAlta(iIdTipoDocumento, dtFechaAlta) Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoObsoletoDebeEditar"))
                        m_frmMeMDI.Refresh()
                        ' The nested handler's Finally resets the cursor to default before this
                        ' method's own Finally runs.
                        TreeWiewIrADocumento_Click(tNode)
                    Else
                        LanzaPantallaDatosTecnicosCalculoDificultades(iIdexpediente, iIdComportamiento, sCodigoExpedienteTecnico & "," & CStr(iIdComportamiento) _
                                 , CType(oIdTipoTrabajo, Integer), oIdFormato, iIdComportamientoModoPresentacion, iIdTipoDocumento, iIdDelegacionTramite, dtFechaAlta)
                    End If
                End If
            Else
                ' Registrations before the cutoff always use the base-calculation screens,
                ' whatever bExisteCalculoBase would return.
                LanzaPantallaDatosTecnicosCalculoBases(iIdexpediente, iIdComportamiento, sCodigoExpedienteTecnico & "," & CStr(iIdComportamiento) _
                               , CType(oIdTipoTrabajo, Integer), oIdFormato, iIdComportamientoModoPresentacion, iIdTipoDocumento, iIdDelegacionTramite)
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the base-calculation form. Work type 1 opens the building form, unless its title
    ''' document type equals the configured official-works type, which opens the official-works
    ''' contributions form. Every other work type opens the other-works form.
    ''' </summary>
    Private Sub LanzaPantallaDatosTecnicosCalculoBases(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer, _
                                                        ByVal sExpedienteCodigo As String, _
                                                        ByVal iIdTipoTrabajo As Integer, _
                                                        ByVal iIdFormato As TiposFormatos, _
                                                        ByVal iEnvioCompleto As Integer, _
                                                        ByVal iIdTipoDocumentoTitulo As Integer, _
                                                        ByVal iIdDelegacionTramite As Integer)
        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            If iIdTipoTrabajo = 1 Then

                Dim sTipoDocumentoTXT As String
                Try
                    sTipoDocumentoTXT = System.Configuration.ConfigurationSettings.AppSettings.Item(KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL)
                Catch ex As Exception
                    ' If reading the setting throws, 0 is used, so only a title document type of 0
                    ' would then match.
                    sTipoDocumentoTXT = "0"
                End Try

                ' The setting is converted to Double and compared with the integer title type. A
                ' non-numeric setting throws and is logged below.
                If CType(sTipoDocumentoTXT, Double) <> iIdTipoDocumentoTitulo Then

                    Dim formDatosTecnicosEdificacion As New FormDatosTecnicosEdificacion(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                    MostrarFormulario(formDatosTecnicosEdificacion, True)

                Else

                    Dim formDatosTecnicosObraOficialAportaciones As New FormObraOficialAportaciones(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                    MostrarFormulario(formDatosTecnicosObraOficialAportaciones, True)

                End If
            Else

                Dim formDatosTecnicosOtrosTrabajos As New FormDatosTecnicosOtrosTrabajos(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                MostrarFormulario(formDatosTecnicosOtrosTrabajos, True)

            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Difficulty-based counterpart, reached from TreeWiewIrADatosTecnicos_Click for registrations
    ''' on or after the cutoff that have no base calculation. The screen is picked by
    ''' ComprobarHayMetodoPlantillaParaCalculoPrecio for the title type and registration date.
    ''' </summary>
    Private Sub LanzaPantallaDatosTecnicosCalculoDificultades(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer, _
                                                        ByVal sExpedienteCodigo As String, _
                                                        ByVal iIdTipoTrabajo As Integer, _
                                                        ByVal iIdFormato As TiposFormatos, _
                                                        ByVal iEnvioCompleto As Integer, _
                                                        ByVal iIdTipoDocumentoTitulo As Integer, _
                                                        ByVal iIdDelegacionTramite As Integer, _
                                                        ByVal dtFechaEntrada As Date)
        Dim oTipoPantalla As Byte

        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            ' Result 0 splits on the configured official-works type as the base-calculation method
            ' does, but opens FormDatosTecnicos instead of the building form. Result 1 opens the
            ' other-works form, 2 only refreshes the main window, and any other value opens
            ' nothing.
            Select Case Utilidades.ComprobarHayMetodoPlantillaParaCalculoPrecio(iIdTipoDocumentoTitulo, dtFechaEntrada)
                Case 0

                    Dim sTipoDocumentoTXT As String
                    Try
                        sTipoDocumentoTXT = System.Configuration.ConfigurationSettings.AppSettings.Item(KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL)
                    Catch ex As Exception
                        sTipoDocumentoTXT = "0"
                    End Try

                    If CType(sTipoDocumentoTXT, Double) <> iIdTipoDocumentoTitulo Then

                        Dim formDatosTecnicos As New FormDatosTecnicos(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                        MostrarFormulario(formDatosTecnicos, True)

                    Else

                        Dim formDatosTecnicosObraOficialAportaciones As New FormObraOficialAportaciones(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                        MostrarFormulario(formDatosTecnicosObraOficialAportaciones, True)

                    End If

                Case 1

                    Dim formDatosTecnicosOtrosTrabajos As New FormDatosTecnicosOtrosTrabajos(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                    MostrarFormulario(formDatosTecnicosOtrosTrabajos, True)

                Case 2
                    m_frmMeMDI.Refresh()
            End Select

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

End Class
