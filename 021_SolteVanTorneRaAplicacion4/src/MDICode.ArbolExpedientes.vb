' Sizes and toggles the case-file explorer panel of the main MDI window, and sends clicks on the
' explorer's tree nodes to the form that matches each node's type. The width helpers pick a panel
' width from the width of the screen at the origin point, then apply it, or set the panel to zero
' width when it is hidden. The two click entry points read the selected node of either the main
' tree or the documents tree, and check the new type tables with ComprobarNuevasTablasTipos. They
' then pass the node to one private handler per node type, and each handler reads its keys from
' node attributes through ObtenerValorAtributoEnNodo. Every method logs an unexpected exception
' remotely once and rethrows it as LogSavedException, passing an existing LogSavedException
' through unchanged, so callers only ever see that type.
Imports System.Configuration
Imports Generic.Log
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class MDICode

#Region "Constantes"
#End Region

#Region "Explorador"

    ''' <summary>
    ''' Dcontemplamos tres escenarios de resoluciones TOP las de 1024 X 768, las de 1280 x 1024 y las de más
    ''' </summary>
    Friend Function iDameTamañoInicialExploradorSegunResolucion() As Integer
        Try

            ' Screen.GetBounds with a point returns the bounds of the display that contains that
            ' point, so the width used is that of the screen holding the origin.
            Dim pIni As New Point(0, 0)
            Dim ScrBounds As Rectangle = Screen.GetBounds(pIni)

            ' Screens narrower than 1440 get 234, those from 1440 up to 1679 get 326, and wider
            ' ones get 393; for example, a 1366-wide screen gives 234, 1600 gives 326 and 1920
            ' gives 393.
            If ScrBounds.Width < 1280 Then
                Return 234
            ElseIf ScrBounds.Width >= 1280 And System.Windows.Forms.Screen.GetBounds(New Point(0, 0)).Width < 1440 Then
                Return 234
            ElseIf System.Windows.Forms.Screen.GetBounds(New Point(0, 0)).Width >= 1440 And ScrBounds.Width < 1680 Then
                Return 326
            Else
                Return 393
            End If

        Catch ex As LogSavedException
            ' Salimos para la tienda.
            Throw ex

        Catch ex As Exception
            ' The error is written to the remote log here and replaced by LogSavedException, which
            ' the first Catch of each caller rethrows as it is, so the same error is not logged
            ' again further up.
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try

    End Function

    ''' <summary>
    ''' Applies a width to the explorer panel, where the value -1 collapses the panel instead of
    ''' being used as a width.
    ''' </summary>
    Friend Sub EstablecerTamañosInicialesExplorador(ByVal iTamPanelExplorador As Integer)

        Try


            ' Establecemos el tamaño del panel del explorador.
            If iTamPanelExplorador = -1 Then
                ' A width of zero leaves the panel in place but takes up no space next to the MDI
                ' area.
                m_frmMeMDI.WinPanelExplorador.Width = 0

            Else
                m_frmMeMDI.WinPanelExplorador.Width = iTamPanelExplorador

            End If

        Catch ex As LogSavedException
            ' Salimos para la tienda.
            Throw ex

        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try

    End Sub

    ''' <summary>
    ''' Shows or hides the explorer, keeping its current width when it is shown and setting the
    ''' width to zero when it is hidden.
    ''' </summary>
    Friend Sub EstablecerTamañosSegunVisibilidadExplorador(ByVal bVisible As Boolean)

        Try

            Dim iAnchoPrincipal As Integer
            If bVisible = False Then
                iAnchoPrincipal = 0
            Else
                ' When the panel is shown, its existing width is passed back in unchanged, so
                ' showing the panel never resizes it.
                iAnchoPrincipal = m_frmMeMDI.WinPanelExplorador.Width
            End If

            EstablecerTamañosInicialesExplorador(iAnchoPrincipal)


            ' Visibility is set only after the width, and the splitter is then enabled only while
            ' the panel is visible, so a hidden panel cannot be dragged open.
            m_frmMeMDI.WinPanelExplorador.Visible = bVisible
            m_frmMeMDI.WinSplitterExplorador.Enabled = m_frmMeMDI.WinPanelExplorador.Visible


        Catch ex As LogSavedException
            ' Salimos para la tienda.
            Throw ex

        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try

    End Sub

#End Region

#Region " Árbol Expedientes"

    ''' <summary>
    ''' Menu contextual que se despliega al hacer bot. der. sobre el tree del árbol
    ''' </summary>
    Friend Sub TreeWiewIrA_Click()
        Try
            ' A local reference to the explorer control, used for every node lookup below and
            ' cleared once the dispatch is done.
            Dim ucMimucontrol = m_frmMeMDI.UcExploradorExpedientes1
            'todavía no hemos creado las tablas y el seeding para los nuevos tipos
            If ComprobarNuevasTablasTipos() = False Then Exit Sub

            ' The TipoNodo attribute of the selected node decides which handler opens; each branch
            ' reads the attribute again and passes the same selected node to its handler.
            If ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Expediente Then
                Me.TreeWiewIrAExpediente_Click(ucMimucontrol.TreeView.SelectedNode)
            ElseIf ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Documento Then
                Me.TreeWiewIrADocumento_Click(ucMimucontrol.TreeView.SelectedNode)
            ElseIf ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.DatosTecnicos Then
                Me.TreeWiewIrADatosTecnicos_Click(ucMimucontrol.TreeView.SelectedNode)
            ElseIf ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.EstructuraDocumental Then
                Me.TreeWiewIrAEstructuradocumental_Click(ucMimucontrol.TreeView.SelectedNode)
            ElseIf ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.DatosEconomicos Then
                Me.TreeWiewIrADatosEconomicos_Click(ucMimucontrol.TreeView.SelectedNode)
            ElseIf ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Incidencias Then
                Me.TreeWiewIrAIncidencias_Click(ucMimucontrol.TreeView.SelectedNode)
            ElseIf ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Colegiado Then
            End If


            ' Focus goes back to the explorer control after the handler has run, which may have
            ' opened a form.
            ucMimucontrol.Focus()
            ucMimucontrol = Nothing

        Catch ex As LogSavedException
            ' Salimos para la tienda.
            Throw ex

        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub


    ''' <summary>
    ''' Same dispatch as TreeWiewIrA_Click, but it reads the selected node of the documents tree and
    ''' gives focus back to that tree.
    ''' </summary>
    Friend Sub TreeWiewDocsIrA_Click()
        Try
            Dim ucMimucontrol = m_frmMeMDI.UcExploradorExpedientes1
            'todavía no hemos creado las tablas y el seeding para los nuevos tipos
            If ComprobarNuevasTablasTipos() = False Then Exit Sub

            If ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Expediente Then
                Me.TreeWiewIrAExpediente_Click(ucMimucontrol.TreeViewDocs.SelectedNode)
            ElseIf ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Documento Then
                Me.TreeWiewIrADocumento_Click(ucMimucontrol.TreeViewDocs.SelectedNode)
            ElseIf ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.DatosTecnicos Then
                Me.TreeWiewIrADatosTecnicos_Click(ucMimucontrol.TreeViewDocs.SelectedNode)
            ElseIf ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.EstructuraDocumental Then
                Me.TreeWiewIrAEstructuradocumental_Click(ucMimucontrol.TreeViewDocs.SelectedNode)
            ElseIf ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.DatosEconomicos Then
                Me.TreeWiewIrADatosEconomicos_Click(ucMimucontrol.TreeViewDocs.SelectedNode)
            ElseIf ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Incidencias Then
                Me.TreeWiewIrAIncidencias_Click(ucMimucontrol.TreeViewDocs.SelectedNode)
            ElseIf ucMimucontrol.ObtenerValorAtributoEnNodo(ucMimucontrol.TreeViewDocs.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Colegiado Then
            End If


            ' Focus is returned to the documents tree itself rather than to the whole explorer
            ' control.
            ucMimucontrol.TreeViewDocs.Focus()
            ucMimucontrol = Nothing

        Catch ex As LogSavedException
            ' Salimos para la tienda.
            Throw ex

        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub


#Region " Árbol Expedientes"

    ''' <summary>
    ''' Opens the case-file form for the node, or starts a new one, depending on the digital
    ''' case-file id stored in the node.
    ''' </summary>
    Private Sub TreeWiewIrAExpediente_Click(ByVal tNode As TreeNode)
        Try


            ' The wait cursor is restored in Finally, so an exception or an early exit cannot
            ' leave it on.
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            ' Zero means nothing is opened, -1 means a case file that does not exist yet, and any
            ' other value, for example 42, opens FormExpediente for that id.
            Dim iIdExpte As Integer = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpedienteDigital)

            If Not iIdExpte = 0 Then
                If Not iIdExpte = -1 Then
                    'Es un expediente existente del colegiado
                    Dim FrmExpte As New SolteVan.TorneRa.RegistroDocumental.FormExpediente(iIdExpte)
                    MostrarFormulario(FrmExpte, True)

                Else
                    'Es un futuro expediente digital
                    If SolteVan.ComponentesDeServidor.Constantes.TORNERA Or EstadoDeUsuario.CodigoDelegacion <> CDbl(ConfigurationSettings.AppSettings.Get(DELEGACION_DIGITAL)) Then
                        ' A blank form opens only when a last-sync date is present and either the
                        ' user entity id is positive, or it is negative and the user is not an
                        ' architect.
                        If (EstadoDeUsuario.FechaUltimaSincro <> "") And ((EstadoDeUsuario.IdEntidadUsuario > 0) OrElse (EstadoDeUsuario.IdEntidadUsuario < 0) And EstadoDeUsuario.UsuarioConectadoEsArquitecto = False) Then
                            Dim FrmExpte As New SolteVan.TorneRa.RegistroDocumental.FormExpediente
                            MostrarFormulario(FrmExpte, True)
                        ElseIf SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                            ' When TORNERA is set but those user conditions fail, the user is
                            ' asked about synchronising before adding new data.
                            PreguntarSiSincronizarAntesAnadirNuevaInformacion()
                        End If

                    Else
                        WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageNoEsPosibleCrearExpedientesDigitales"))

                    End If

                End If
            End If

        Catch ex As LogSavedException
            ' Salimos para la tienda.
            Throw ex

        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            m_frmMeMDI.Cursor = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' Opens an existing document of the case file, or offers to create a new one when the node has
    ''' no document id.
    ''' </summary>
    Private Sub TreeWiewIrADocumento_Click(ByVal tNode As TreeNode)
        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            Dim IdEntidad As Integer = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpediente)
            Dim IdDoc As Integer = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento)
            ' Only a positive document id opens FormDocumento; zero or a negative id falls through
            ' to the new-document menu for the case file.
            If IdDoc > 0 Then
                Dim FrmDoc As New FormDocumento(IdEntidad, IdDoc)
                MostrarFormulario(FrmDoc, True)
            Else 'Tenemos que crear uno nuevo
                ' The new-document menu is offered only when the new type tables check passes.
                If ComprobarNuevasTablasTipos() Then
                    MenuNuevoDocumento(IdEntidad)
                End If
            End If

        Catch ex As LogSavedException
            ' Salimos para la tienda.
            Throw ex

        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            m_frmMeMDI.Cursor = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' Opens the document-structure form for the node's digital case-file id, whatever that value
    ''' is.
    ''' </summary>
    Private Sub TreeWiewIrAEstructuradocumental_Click(ByVal tNode As TreeNode)
        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            Dim iIdExpDigital As Integer = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpedienteDigital)

            Dim FrmEstructuraDocumental As New SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental(iIdExpDigital)
            MostrarFormulario(FrmEstructuraDocumental, True)
        Catch ex As LogSavedException
            ' Salimos para la tienda.
            Throw ex

        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            m_frmMeMDI.Cursor = Cursors.Default

        End Try
    End Sub

    Private Sub TreeWiewIrADatosTecnicos_Click(ByVal tNode As TreeNode)
        Dim dFechaEntradaNuevoCalculo As Date
        Dim dFechaAlta As Date
        Dim bDocCerradoPorTramitador As Byte
        Dim iIdDelegacionTramite As Integer
        Dim iIdDocumento As Integer
        Dim bExisteCalculo As Boolean
        Dim iIdExpediente As Integer
        Dim iIdFormato As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos
        ' Used only to ask whether a base calculation already exists for the case file and
        ' document.
        Dim objrDatosTecnicos As New SolteVan.ComponentesDeServidor.RegistroDocumental.DatosTecnicos
        Dim CodigoTipoTrabajo As Integer
        Dim iIdTipoDocumentoTitulo As Integer
        Dim iTipoTrabajo As SolteVan.ComponentesDeServidor.Constantes.TiposTrabajos
        Dim sExpedienteCodigo As String

        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            iIdExpediente = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdExpedienteDigital)
            iIdTipoDocumentoTitulo = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoDocumentoTitulo)
            iIdFormato = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.Formato)
            iTipoTrabajo = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdTipoTrabajo)
            ' The document id attribute can be DBNull, in which case iIdDocumento keeps its
            ' default of zero.
            If Not m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento) Is DBNull.Value Then
                iIdDocumento = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDocumento)
            End If

            ' A value of zero for this flag means the document was not closed by the processor,
            ' which is one of the conditions for the obsolete-document check below.
            bDocCerradoPorTramitador = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.EnvioCompleto)
            sExpedienteCodigo = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo)
            iIdDelegacionTramite = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.IdDelegacionTramite)
            dFechaAlta = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.FechaEntrada)
            bExisteCalculo = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ExisteCalculo)
            ' The ColgAportaciones attribute feeds CodigoTipoTrabajo, and only its sign is tested
            ' below.
            CodigoTipoTrabajo = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, UcExploradorExpedientes.TipoAtributos.ColgAportaciones)

            'fecha para incorporación de las modificaciones de Marzo 2010
            Try
                ' The cut-off date comes from the FechaEntradaNuevoCalculo setting; if the setting
                ' is missing or not a valid date, a fixed built-in date is used instead.
                dFechaEntradaNuevoCalculo = CDate(ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculo"))
            Catch ex As Exception
                dFechaEntradaNuevoCalculo = CDate("01/03/2010")
            End Try


            ' The time of the entry date is dropped so only the day is compared; entries on or
            ' after the cut-off take the new calculation path, and older ones go straight to the
            ' base calculation screen.
            If CType(dFechaAlta.ToShortDateString, Date) >= dFechaEntradaNuevoCalculo Then
                'nuevo cálculo
                If objrDatosTecnicos.bExisteCalculoBase(iIdExpediente, iIdDocumento) <> 0 Then
                    'ya se calculó su importe base
                    ' nunca deberia habr un calculo hecho (caso abs anteriores a este calculo)
                    If ComprobarNuevasTablasTipos() = True Then
                        ' The code sent to the screen carries the document after a comma. For
                        ' example case file "E2600001" with document 1 becomes "E2600001,1".
                        LanzaPantallaDatosTecnicosCalculoBases(iIdExpediente, iIdDocumento, sExpedienteCodigo & "," & iIdDocumento.ToString, iTipoTrabajo, iIdFormato, bDocCerradoPorTramitador, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                    Else
                        ' When the type-table check fails, nothing opens, and Finally still resets
                        ' the cursor.
                        Exit Sub
                    End If
                Else
                    'no existe calculo previo para este expediente
                    If (CodigoTipoTrabajo < 0) And bDocCerradoPorTramitador = 0 AndAlso (bCompruebaDocumentoNoVigenteEnSuFechadeAlta(iIdDocumento, dFechaAlta)) Then
                        'Actualizaciones del expediente (sobreescritura mal hecha)
                        'Aportaciones a cargo del colegiado
                        WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageDocumentoObsoletoDebeEditar"))
                        ' The window is repainted so the message box is cleared before the
                        ' document form opens.
                        m_frmMeMDI.Refresh()
                        ' The user is sent to the document itself, which opens FormDocumento when
                        ' the document id is positive.
                        TreeWiewIrADocumento_Click(tNode)
                        Exit Sub
                    Else
                        ' For example, a document entered after the cut-off with no base
                        ' calculation and a positive CodigoTipoTrabajo ends up here, on the
                        ' difficulty calculation screen, which also receives the entry date.
                        LanzaPantallaDatosTecnicosCalculoDificultades(iIdExpediente, iIdDocumento, sExpedienteCodigo & "," & iIdDocumento.ToString, iTipoTrabajo, iIdFormato, bDocCerradoPorTramitador, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dFechaAlta)
                        Exit Sub
                    End If
                End If
            Else
                ' For entries before the cut-off, the base calculation screen opens only when the
                ' new type tables check passes.
                If ComprobarNuevasTablasTipos() = True Then
                    ' The same screen and arguments as the new-calculation path when a base
                    ' calculation already exists, including the code with the document id after a
                    ' comma.
                    LanzaPantallaDatosTecnicosCalculoBases(iIdExpediente, iIdDocumento, sExpedienteCodigo & "," & iIdDocumento.ToString, iTipoTrabajo, iIdFormato, bDocCerradoPorTramitador, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                Else
                    Exit Sub
                End If
            End If

        Catch ex As LogSavedException
            ' Salimos para la tienda.
            Throw ex

        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            ' The cursor is reset here on every path, including the early Exit Sub statements and
            ' the exception paths.
            m_frmMeMDI.Cursor = Cursors.Default

        End Try
    End Sub

#End Region

#End Region

End Class
