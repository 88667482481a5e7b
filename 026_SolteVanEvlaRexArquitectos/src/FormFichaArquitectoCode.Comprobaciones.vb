' Runs checks against the loaded colegiado DataSet (m_dSetColegiado) and adjusts the record form
' to match. ComprobarCambiosEstatusHabilitado compares the stored enabled status with the one the
' server reports now. When the record has become NoHabilitado, it inserts a new colegiado record
' from the form's fields, then reloads the DataSet and the controls. The other checks colour the
' documentation and consultas menus, fill the suspension label from tables in the same DataSet,
' build filter strings from the number text box, and set the window captions. Each method body
' passes an already-logged LogSavedException through unchanged, and logs any other exception
' remotely before replacing it with a new LogSavedException.
Imports System.Text
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.UtilityForms
Imports Gui.Forms
Imports Gui

Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class FormFichaArquitectoCode

#Region "Atributos privados"



#End Region


#Region "Eventos públicos"

    ''' <summary>
    ''' Handler signature that receives a WinForm plus a Boolean flag.
    ''' </summary>
    Public Delegate Sub FormShowEventHandler(frm As WinForm, bTieneHijos As Boolean)

#End Region

#Region "Eventos privados"

    '''<summary>
    ''' Comprueba si el campo guardado de en la base de datos (en Colegiados.id_estatus_habilitado) y el estado real corresponde con
    ''' el vigente actualmente
    '''</summary>
    Private Sub ComprobarCambiosEstatusHabilitado()
        ' If the stored status already matches the current one, the method does nothing: no
        ' insert, no refresh and no reload.
        Try
            Dim IdEstadoBBDD As TiposHabilitados
            Dim IdHabilitado As Integer

            ' Reads row 0 of the colegiados table, so the DataSet must already be loaded with at
            ' least one row. Otherwise the failure is logged and surfaces as a LogSavedException.
            IdEstadoBBDD = CType(m_dSetColegiado.Tables.Item(TABLA_COLEGIADOS).Rows.Item(0).Item(CAMPO_HABILITADO), TiposHabilitados)

            Dim OArquitecto As New Arquitecto()
            Dim NuevoEstado As TiposHabilitados
            ' The current status is computed by the Arquitecto server component from the form's
            ' IdColegiado, not from anything on screen.
            NuevoEstado = OArquitecto.DameTipoHabilitadoVigente(m_frmMeFormFichaArquitecto.IdColegiado)
            If NuevoEstado <> IdEstadoBBDD Then

                ' Only a change to NoHabilitado inserts a new record. Any other change falls to
                ' the empty Case Else but still gets the refresh and reload below.
                Select Case NuevoEstado
                    '[SIN EJERCICIO]
                    Case TiposHabilitados.NoHabilitado

                        'Saber qué tipo de colegiado es para asignarle el idColegiado que corresponde
                        CalcularIdColegiadosSegunTipo()

                        Dim sCol As String = ""
                        Dim sNIF As String = ""
                        Dim sObservaciones As String = ""
                        Dim sNombre As String = ""
                        Dim dtFechaNacimiento As DateTime
                        Dim sSexo As String = ""
                        Dim idTipoColegiado As Integer

                        ' The colegiado type combo decides the data source. Arquitectos take the
                        ' id from m_iIdColegiado, IdHabilitado 1 and the person control; any other
                        ' type takes m_iIdColegiadoSociedad, IdHabilitado 2 and the organisation
                        ' control.
                        If m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = TiposColegiados.Arquitectos Then

                            idTipoColegiado = m_iIdColegiado
                            IdHabilitado = 1

                            sNIF = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Text
                            sObservaciones = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxObservaciones.Text

                            sNombre = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNombre.Text

                            ' The birth date is only taken when the picker is checked. In every
                            ' other case, including the organisation branch, it stays at the
                            ' DateTime default value.
                            If m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Checked Then dtFechaNacimiento = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Value
                        Else

                            idTipoColegiado = m_iIdColegiadoSociedad
                            IdHabilitado = 2

                            sNIF = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNIF.Text
                            sObservaciones = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxObservaciones.Text

                            sNombre = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNombre.Text
                        End If

                        ' Sex is read from the person control whatever the branch. Anything other
                        ' than the Hombre radio being checked yields "M".
                        If m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonHombre.Checked Then
                            sSexo = "H"
                        Else
                            sSexo = "M"
                        End If

                        ' The insert mixes both user controls regardless of branch: surnames and
                        ' the three checkboxes come from the person control, and the type comes
                        ' from the organisation combo. The form's current IdColegiado is passed as
                        ' the last argument.
                        OArquitecto.InsertColegiado(idTipoColegiado, IdHabilitado, sNIF, sObservaciones, CInt(m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue),
                                                    CInt(m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue), m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value,
                                                    m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text.Trim(), New Number(m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue),
                                                    m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text.Trim(), CInt(m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue),
                                                    m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Checked, False, sNombre, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text,
                                                    m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text, dtFechaNacimiento, sSexo,
                                                    m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked,
                                                    m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked, CInt(m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue),
                                                    EstadoDeUsuario.UsuarioConectado, False, True, m_frmMeFormFichaArquitecto.IdColegiado)

                        ' From here on, the form tracks the id that was just inserted as the one
                        ' shown.
                        m_iIdColegiadoMostrado = idTipoColegiado

                        'MOSTRAR MENSAJE: Se ha cambiado el nº de Colegiado por una nueva baja
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCambioNumeroColegiado"))

                    Case Else
                End Select

                'Refrescar el formulario
                m_frmMeFormFichaArquitecto.SuspendLayout()
                ' The form goes to Edit mode while both number fields are forced to View, so they
                ' stay read-only during the reload.
                m_frmMeFormFichaArquitecto.ChangeDisplayMode(DisplayModes.Edit)
                m_frmMeFormFichaArquitecto.textNumCol.ChangeDisplayMode(DisplayModes.View)
                m_frmMeFormFichaArquitecto.textNumColActual.ChangeDisplayMode(DisplayModes.View)

                m_frmMeFormFichaArquitecto.ResumeLayout()

                'Recargar el dataset y los controles
                CargarDataSetColegiado()

                ' Events are switched off while the reloaded data is pushed into the controls, so
                ' that filling them does not set off change handling. They are switched back on
                ' straight after.
                m_bLanzarEventos = False
                CargarDataSetColegiadoEnControles(False)
                m_bLanzarEventos = True

                m_frmMeFormFichaArquitecto.SuspendLayout()
                ' Once the reload is done, the whole form returns to View mode.
                m_frmMeFormFichaArquitecto.ChangeDisplayMode(DisplayModes.View)
                m_frmMeFormFichaArquitecto.ResumeLayout()

            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' The original exception is written to the remote log first. Callers then only see a
            ' LogSavedException and are not expected to log it again.
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub ComprobarMenuDocumentacion()
        Try

            Dim bTieneDocumentacion As Boolean
            ' The flag only means that the colegiados table exists and has rows; the actual
            ' documentation test is the field read below.
            If (Not m_dSetColegiado.Tables.Item(TABLA_COLEGIADOS) Is Nothing AndAlso
                m_dSetColegiado.Tables.Item(TABLA_COLEGIADOS).Rows.Count > 0) Then bTieneDocumentacion = True
            If (bTieneDocumentacion) Then
                ' The DocumentacionNumero value is converted implicitly to Boolean, so any
                ' non-zero number counts as having documentation. A DBNull value cannot be
                ' converted and would end in the catch.
                If m_dSetColegiado.Tables.Item(TABLA_COLEGIADOS).Rows.Item(0).Item("DocumentacionNumero") Then
                    m_frmMeFormFichaArquitecto.WinMenuDocumentacion.PictureVisible = True
                    ' Having documentation is flagged with the picture and a red link; otherwise
                    ' the link goes back to the user's context-menu colour.
                    m_frmMeFormFichaArquitecto.WinMenuDocumentacion.EnabledLinkColor = System.Drawing.Color.FromArgb(255, 0, 0)
                    m_frmMeFormFichaArquitecto.WinMenuDocumentacion.Refresh()
                Else
                    m_frmMeFormFichaArquitecto.WinMenuDocumentacion.PictureVisible = False
                    m_frmMeFormFichaArquitecto.WinMenuDocumentacion.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
                    m_frmMeFormFichaArquitecto.WinMenuDocumentacion.Refresh()
                End If
            End If
            ' The menu is enabled in every case, including when the table is missing or empty.
            m_frmMeFormFichaArquitecto.WinMenuDocumentacion.Enabled = True
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Private Sub ComprobarSuspensionYSanciones()
        Try

            '[ title="Comprobar si está suspendido o sancionado"]
            '1. Se pone invisible el control de suspendido
            m_frmMeFormFichaArquitecto.labelSuspendido.Visible = False
            ' The label is reset on every call before anything is appended to it with &=. Without
            ' this, text from an earlier check would build up.
            m_frmMeFormFichaArquitecto.labelSuspendido.ChangeDisplayMode(DisplayModes.View)
            m_frmMeFormFichaArquitecto.labelSuspendido.Refresh()
            m_frmMeFormFichaArquitecto.labelSuspendido.Text = ""
            m_bSuspendidoSancionado = False

            '2. Comprobar si está suspendido por tesorería o delegación:
            Dim bSuspendido As Boolean = False
                ' Nuevo cálculo de suspensión tranitoria por Tesorería
                '===> CASO #130 Tarea #967
                If Not TORNERA Then
                    ' Any row at all in VisadoBloqueadoTesoreria counts as a treasury suspension.
                    ' It replaces the label text with TextSuspendido and sets bSuspendido, which
                    ' later suppresses the cash-payment note.
                    If Not m_dSetColegiado Is Nothing Then
                        If Not m_dSetColegiado.Tables.Item("VisadoBloqueadoTesoreria") Is Nothing Then
                            If m_dSetColegiado.Tables.Item("VisadoBloqueadoTesoreria").Rows.Count > 0 Then
                                m_frmMeFormFichaArquitecto.labelSuspendido.Text = ResourcesPool.GetString("TextSuspendido")
                                m_frmMeFormFichaArquitecto.labelSuspendido.Visible = True
                                m_frmMeFormFichaArquitecto.labelSuspendido.ChangeDisplayMode(DisplayModes.View)

                                m_frmMeFormFichaArquitecto.labelSuspendido.ForeColor = System.Drawing.Color.FromArgb(255, 0, 0)

                                m_frmMeFormFichaArquitecto.labelSuspendido.Refresh()
                                m_bSuspendidoSancionado = True
                                bSuspendido = True
                            End If
                        End If
                    End If
                End If
                If Not TORNERA Then
                    If Not m_dSetColegiado Is Nothing Then
                    If Not m_dSetColegiado.Tables.Item("InfoSanciones") Is Nothing Then
                        If m_dSetColegiado.Tables.Item("InfoSanciones").Rows.Count > 0 Then
                            With m_frmMeFormFichaArquitecto.labelSuspendido
                                ' Only the first sanction row's Descripcion is shown, appended
                                ' after a space. Example: with no treasury row, the text becomes "
                                ' " plus that description, and with one it becomes the
                                ' TextSuspendido text, a space and the description.
                                .Text &= " " & m_dSetColegiado.Tables.Item("InfoSanciones").Rows.Item(0).Item("Descripcion")
                            End With

                            m_frmMeFormFichaArquitecto.labelSuspendido.Visible = True
                            m_frmMeFormFichaArquitecto.labelSuspendido.ChangeDisplayMode(DisplayModes.View)
                            m_frmMeFormFichaArquitecto.labelSuspendido.ForeColor = System.Drawing.Color.FromArgb(255, 0, 0)
                            m_frmMeFormFichaArquitecto.labelSuspendido.Refresh()
                            m_bSuspendidoSancionado = True
                        End If

                    End If
                End If
                End If
                ' Cash payment is shown only without a treasury block, and it is checked even when
                ' TORNERA is set, which skips both checks above.
                If m_bPagoContado And Not bSuspendido Then
                    ' Unlike the two checks above, cash payment does not set
                    ' m_bSuspendidoSancionado. It only adds text to the label and makes it visible
                    ' and red.
                    With m_frmMeFormFichaArquitecto.labelSuspendido
                        .Text &= " Pago al Contado"
                    End With

                    m_frmMeFormFichaArquitecto.labelSuspendido.Visible = True
                    m_frmMeFormFichaArquitecto.labelSuspendido.ChangeDisplayMode(DisplayModes.View)
                    m_frmMeFormFichaArquitecto.labelSuspendido.ForeColor = System.Drawing.Color.FromArgb(255, 0, 0)
                    m_frmMeFormFichaArquitecto.labelSuspendido.Refresh()
                End If
            '[/ title="Comprobar si está suspendido o sancionado"]

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub ComprobarConsultasVinculadas()
        Dim dsExp As DataSet
        Dim oExpediente As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
        Try
            '[ title="Comprobar si tiene Consulta vinculadas (Registro)"]
            If Not TORNERA Then

                ' The consultas table must exist and have at least one row for the link to turn
                ' red; a missing table or a missing DataSet gives the normal colour.
                If Not m_dSetColegiado Is Nothing AndAlso Not m_dSetColegiado.Tables.Item("consulta") Is Nothing AndAlso
                    m_dSetColegiado.Tables.Item("consulta").Rows.Count > 0 Then

                    m_frmMeFormFichaArquitecto.WinMenuVerConsultas.EnabledLinkColor = System.Drawing.Color.Red

                    ' The menu is enabled on both branches. When TORNERA is set, this method
                    ' leaves the menu's colour and enabled state untouched.
                    m_frmMeFormFichaArquitecto.WinMenuVerConsultas.Enabled = True

                Else

                    m_frmMeFormFichaArquitecto.WinMenuVerConsultas.EnabledLinkColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)

                    m_frmMeFormFichaArquitecto.WinMenuVerConsultas.Enabled = True
                End If


            End If

            '[/ title="Comprobar si tiene Consulta vinculadas (Registro)"]

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

#End Region

#Region "Métodos privados"
    ''' <summary>
    ''' Builds a WHERE fragment on ARQ_Colegiados.Id_Colegiado_Actual from the number text box. For
    ''' text "1234", it yields "( ARQ_Colegiados.Id_Colegiado_Actual = " plus the literal DBCache's
    ''' QueryLiteral formats for 1234, then " )".
    ''' </summary>
    Private Function DameFiltroConsultaExp() As String
        Dim strFiltro As String

        Try
            strFiltro = "( ARQ_Colegiados.Id_Colegiado_Actual = "
            ' CInt throws on empty or non-numeric text, which ends as a LogSavedException rather
            ' than a filter. Formatting goes through the DBCache database's literal helper instead
            ' of plain string concatenation.
            strFiltro += Database.Item("DBCache").QueryLiteral.FromNumber(CInt(m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text))
            strFiltro += " )"
            Return strFiltro

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function
    ''' <summary>
    ''' Produces exactly the same filter as DameFiltroConsultaExp, from the same text box.
    ''' </summary>
    Private Function DameFiltroConsultaDoc() As String
        Dim strFiltro As String
        Try
            strFiltro = "( ARQ_Colegiados.Id_Colegiado_Actual = "
            strFiltro += Database.Item("DBCache").QueryLiteral.FromNumber(CInt(m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text))
            strFiltro += " )"

            Return strFiltro

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Sets FormId, the window text and the title from the opening mode. Any value other than
    ''' KEY_NUEVO or KEY_EXISTENTE leaves all three unchanged.
    ''' </summary>
    Friend Sub EstablecerPropiedadesFormulario(sTipo As String)
        Try
            Select Case sTipo
                ' For a new colegiado, all three take the TextNuevoColegiado resource.
                Case KEY_NUEVO
                    m_frmMeFormFichaArquitecto.FormId = ResourcesPool.GetString("TextNuevoColegiado")
                    m_frmMeFormFichaArquitecto.Text = ResourcesPool.GetString("TextNuevoColegiado")
                    m_frmMeFormFichaArquitecto.EstablecerTitulo(ResourcesPool.GetString("TextNuevoColegiado"))
                Case KEY_EXISTENTE

                    ' For an existing record, FormId and the window text are the TextCol resource
                    ' followed by IdColegiado.
                    m_frmMeFormFichaArquitecto.Text = ResourcesPool.GetString("TextCol") & m_frmMeFormFichaArquitecto.IdColegiado
                    m_frmMeFormFichaArquitecto.FormId = ResourcesPool.GetString("TextCol") & m_frmMeFormFichaArquitecto.IdColegiado

                    ' The title also appends ": " and the name taken from whichever data control
                    ' is visible: the person control if it is shown, otherwise the organisation
                    ' control.
                    If (m_frmMeFormFichaArquitecto.UcDatosPersona1.Visible) Then
                        m_frmMeFormFichaArquitecto.EstablecerTitulo(ResourcesPool.GetString("TextCol") & m_frmMeFormFichaArquitecto.IdColegiado & ": " & m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNombre.Text)
                    Else
                        m_frmMeFormFichaArquitecto.EstablecerTitulo(ResourcesPool.GetString("TextCol") & m_frmMeFormFichaArquitecto.IdColegiado & ": " & m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNombre.Text)
                    End If

            End Select
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub



#End Region

End Class
