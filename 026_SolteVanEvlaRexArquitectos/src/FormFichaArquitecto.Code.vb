' Menu handlers and data loading routines for the architect record form, all working through
' m_frmMeFormFichaArquitecto and the shared fields m_dSetColegiado, m_iIdColegiadoMostrado and
' m_bPagoContado. The menu handlers build secondary forms for envelopes and labels, accounts,
' print configuration, the company registry and insurance. Most of them open these forms through
' the owner form's OnFormShow. Loading happens in two steps: CargarDataSetColegiado fills
' m_dSetColegiado from the server components, then CargarDataSetColegiadoEnControles copies the
' first row of each table into the person or organism panel and the member fields. Most methods
' share one error rule: a LogSavedException passes through, and any other exception is logged
' remotely and replaced by a new LogSavedException, so each failure is logged once.
Option Explicit On

Imports Gui
Imports Gui.Forms
Imports Generic.Log.Client
Imports Generic.Log.Client.LogClient
Imports Generic.Resources.ResourcesPool
Imports Generic.Log
Imports Generic.ServiceComponents
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica.Servicios
Imports SolteVan.EvlaRex.InformesEImpresion.Sobres
Imports SolteVan.EvlaRex.Visados.Constantes
Imports SolteVan.EvlaRex.InformesEImpresion.constantes
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Gui.Services
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor

Partial Public Class FormFichaArquitectoCode

    'Colegiados

    ''' <summary>
    ''' Mostrar el formulario de sobres y etiquetas
    ''' </summary>
    Friend Sub MenuEditarSobresyEtiquetas()
        Try
            ' In Visual Basic, `= Nothing` compares IdEntidad with the default value of its type
            ' (zero for a number), so a default id takes the error branch and no form is opened.
            If Not m_frmMeFormFichaArquitecto.IdEntidad = Nothing Then

                ' The envelope form gets only the Arquitectos entity type and the connected user,
                ' not the current record's id. Show is modeless, so the method returns at once.
                Dim wfFormSobresyEtiquetas As New FormSobresyEtiquetas(ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos, EstadoDeUsuario.UsuarioConectado)
                wfFormSobresyEtiquetas.Show()

            Else
                WinMsgForm.ShowError(GetString("TextCondicionEditar"))
            End If

        Catch ex As LogSavedException
            ' An already-logged exception is rethrown as it is, so the caller does not log it a
            ' second time. `Throw ex` resets its stack trace.
            Throw ex
        Catch ex As Exception
            ' Any other failure is logged remotely first and then replaced by a bare
            ' LogSavedException, so callers see only that type.
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#Region "MenúEditar"
    ''' <summary>
    ''' Abre un editable con la lista de cuentas del colegiado para que pueda
    ''' ser seleccionada.
    ''' </summary>
    Friend Sub MenuEditarCobrosPagos()
        Try
            If Not m_frmMeFormFichaArquitecto.IdEntidad = Nothing Then
                ' The menu item is made checkable and checked while the accounts list is open.
                ' It is unchecked after the dialog closes, or if opening it fails.
                m_frmMeFormFichaArquitecto.WinMenuEditarCobrosPagos.Checkable = True
                m_frmMeFormFichaArquitecto.WinMenuEditarCobrosPagos.Checked = True
                Try

                '----------------------------------------------------------------------
                'Obtengo las Cuentas del colegiado
                '----------------------------------------------------------------------
                Dim currentNavision As New ComponentesDeServidor.GestionEconomica.Navision()

                ' The accounts come from the Navision component, keyed by IdColegiado as a string.
                ' The "Cuentas" table of the returned DataSet feeds the selection form, and Using
                ' disposes the modal dialog once it closes.
                Using formSeleccionElementos As New FormSeleccionElementos(currentNavision.DameCuentasColegiados(m_frmMeFormFichaArquitecto.IdColegiado.ToString()).tables("Cuentas"), False, "Cuentas", Nothing)
                formSeleccionElementos.Width = 350
                formSeleccionElementos.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                formSeleccionElementos.ChangeColor()
                ' No selection or dialog result is read back after ShowDialog, so the list is only
                ' displayed.
                formSeleccionElementos.DisabledButtonAceptar = True
                formSeleccionElementos.ShowDialog()
                End Using
                Finally
                ' Because this runs in Finally, the menu item is unchecked even when the account
                ' lookup throws, and before the outer handlers run.
                m_frmMeFormFichaArquitecto.WinMenuEditarCobrosPagos.Checked = False
                End Try
            Else
                WinMsgForm.ShowError(GetString("TextCondicionEditar"))
            End If
        Catch ex As BusinessException
            ' BusinessException is let through unlogged here, which only this method does.
            ' Business errors from the account lookup therefore reach the caller in their own
            ' type.
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
#End Region


#Region "Métodos privados"
    ''' <summary>
    ''' Este método esta pensado para ser llamado cuando la ventana es mostrada a petición de un cliente que piensa que
    ''' le falta algún dato o discrepa de alguna forma, y por tanto el operador de GESCOL precisa de refrescar la ventana.
    ''' </summary>
    Friend Sub Refrescar()
        Try
            ' A refresh simply reruns FormFichaArquitecto_Load, so everything that handler does is
            ' repeated on each call.
            FormFichaArquitecto_Load()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Imprimir sobres de todas las direcciones
    ''' </summary>
    Friend Sub MenuImprimirSobres()
        Try

            Dim ContenidoSobre As New ContenidoImprimible
            Dim cUtilidadesImpresion As New UtilidadesImpresion
            ' The reader fills the printable content for IdEntidad, converted to a string, using
            ' the Estudio address type. The object it returns replaces the one passed in.
            ContenidoSobre = cUtilidadesImpresion.LeerContenidoImprimibleSobre(Nothing, ContenidoSobre, CStr(m_frmMeFormFichaArquitecto.IdEntidad), ComponentesDeServidor.Constantes.TiposDomicilios.Estudio)


            ' With no DataSet, or an empty first table, the method ends silently: no print form
            ' and no message.
            If Not ContenidoSobre.dSetContenido Is Nothing Then
                If ContenidoSobre.dSetContenido.Tables(0).Rows.Count > 0 Then
                    Dim frm As WinForm
                    ' The configuration form shares the owner form's print-preview document and
                    ' gets the user's entity id and delegation. CInt throws if IdEntidadUsuario
                    ' cannot convert, and that failure is then logged and rethrown.
                    Dim wfFormConfiguracionImpresion As New FormConfiguracionImpresion(ComponentesDeServidor.Constantes.TiposImprimibles.Sobres, _
                                                                                m_frmMeFormFichaArquitecto.PrintPreviewDialogArquitecto.Document, _
                                                                                ContenidoSobre, _
                                                                                CInt(EstadoDeUsuario.IdEntidadUsuario), _
                                                                                EstadoDeUsuario.CodigoDelegacion)

                    frm = wfFormConfiguracionImpresion
                    m_frmMeFormFichaArquitecto.OnFormShow(frm, True)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Imprimir la etiqueta visado principal.
    ''' </summary>
    Friend Sub MenuImprimirEtiquetas()
        Try
            Dim ContenidoEtiqueta As New ContenidoImprimible
            Dim cUtilidadesImpresion As New UtilidadesImpresion
            ' Labels are read through the same envelope reader with the Estudio address type. Only
            ' the printable type passed below differs from MenuImprimirSobres.
            ContenidoEtiqueta = cUtilidadesImpresion.LeerContenidoImprimibleSobre(Nothing, ContenidoEtiqueta, CStr(m_frmMeFormFichaArquitecto.IdEntidad), ComponentesDeServidor.Constantes.TiposDomicilios.Estudio)

            If Not ContenidoEtiqueta.dSetContenido Is Nothing Then
                If ContenidoEtiqueta.dSetContenido.Tables(0).Rows.Count > 0 Then
                    Dim wfFormConfiguracionImpresion As New FormConfiguracionImpresion(ComponentesDeServidor.Constantes.TiposImprimibles.Etiquetas, _
                                                                            m_frmMeFormFichaArquitecto.PrintPreviewDialogArquitecto.Document, _
                                                                            ContenidoEtiqueta, _
                                                                            CInt(EstadoDeUsuario.IdEntidadUsuario), _
                                                                            EstadoDeUsuario.CodigoDelegacion)

                    Dim frmConfiguracionImpresion As WinForm = wfFormConfiguracionImpresion
                    m_frmMeFormFichaArquitecto.OnFormShow(frmConfiguracionImpresion, True)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Creará y abre el formulario con los datos del registro de la sociedad
    ''' </summary>
    Friend Sub MenuRegistroSociedad()
        Try
            ' This form is keyed by IdColegiado, not IdEntidad, and no check on the current id is
            ' made before opening it.
            Dim wfFormRegistroSociedad As New FormRegistroSociedad(m_frmMeFormFichaArquitecto.IdColegiado)
            m_frmMeFormFichaArquitecto.OnFormShow(wfFormRegistroSociedad, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Creará y abre el formulario con el listado de seguros relaciondos con el registrado
    ''' </summary>
    Friend Sub MenuSeguros()
        Try
            ' Same pattern as the company registry: IdColegiado is passed straight to the
            ' insurance form.
            Dim wfFormSeguros As New FormSegurosSociedad(m_frmMeFormFichaArquitecto.IdColegiado)
            m_frmMeFormFichaArquitecto.OnFormShow(wfFormSeguros, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Selecciona los valores de trabajo del usuario conectado, para los
    ''' distintos campos.
    ''' </summary>
    Private Sub SeleccionarValoresTrabajoUsuario()

        Try
            ' If assigning the user's working date fails, the error is logged and swallowed. The
            ' picker keeps its previous value and the caller never sees the exception.
            m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value = ValoresTrabajoUsuario.FechaTrabajoAltas
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            'No pasa nada si salta la excepción
            'Puede que el usuario haya borrado la fecha
        End Try

    End Sub

    ''' <summary>
    ''' This fills m_dSetColegiado for m_iIdColegiadoMostrado. Only when TORNERA is
    ''' False does it add the treasury block table and the advisory consultations table and set
    ''' m_bPagoContado. Otherwise m_bPagoContado keeps its previous value.
    ''' </summary>
    Private Sub CargarDataSetColegiado()
        Dim dSetSolicitudesConsultasAsesoria As DataSet
        Dim objArquitecto As ComponentesDeServidor.Arquitectos.Arquitecto
        Dim objExpediente As Expediente
        Dim navisionLoad As New ComponentesDeServidor.GestionEconomica.Navision()

        Try

            objArquitecto = New ComponentesDeServidor.Arquitectos.Arquitecto
            ' GetColegiado returns a new DataSet for the id in the current language. It replaces
            ' m_dSetColegiado entirely, so tables added during the previous load are not carried
            ' over.
            m_dSetColegiado = objArquitecto.GetColegiado(m_iIdColegiadoMostrado, CInt(ActualLanguage))
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                'Comprobamos si hay que bloquear por motivos de tesorería
                m_dSetColegiado.Tables.Add(navisionLoad.dTableGetColegiadosVisadoBloqueadoTesoreria(m_iIdColegiadoMostrado).Copy)

                ' The NIF comes from the first entity row. If the entity table has no rows,
                ' Rows(0) throws and the whole load ends as a LogSavedException, with the treasury
                ' table already added.
                m_bPagoContado = navisionLoad.bCompruebaEntidadConPagoContado(CStr(m_dSetColegiado.Tables(TABLA_ENTIDADES).Rows(0).Item(CAMPO_NIF)))

                dSetSolicitudesConsultasAsesoria = New DataSet
                objExpediente = New Expediente
                ' This inner Try swallows any failure of the advisory lookup. m_dSetColegiado may
                ' then simply lack that table, so any reader of it has to allow for its absence.
                Try
                    dSetSolicitudesConsultasAsesoria = objExpediente.dSetConsultasAsesoriaColegiado(CType(m_iIdColegiadoMostrado, String))
                    m_dSetColegiado.Tables.Add(dSetSolicitudesConsultasAsesoria.Tables(0).Copy)
                Catch OpExc As Exception
                End Try
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            dSetSolicitudesConsultasAsesoria = Nothing
            navisionLoad = Nothing
            objExpediente = Nothing
            objArquitecto = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Carga la información que se recupera en los datasets
    ''' en los controles del formulario.
    ''' </summary>
    Private Sub CargarDataSetColegiadoEnControles(ByVal bCargarFoto As Boolean)
        ' Every lookup below reads only Rows(0) of its table; any further rows are ignored.
        Dim DatosColegiado As DataRow
        Dim DatosEntidad As DataRow
        Dim DatosPersona As DataRow
        Dim DatosOrganismo As DataRow
        Try
            '-------------------------------------------------------------------------------
            'Datos personales del colegiado
            '-------------------------------------------------------------------------------
            If m_dSetColegiado.Tables(TABLA_ENTIDADES).Rows.Count > 0 Then

                ' The entity type decides which panel is shown. A type that is neither Personas
                ' nor Organismo leaves both panels and their contents as they were.
                DatosEntidad = m_dSetColegiado.Tables(TABLA_ENTIDADES).Rows(0)

                If DatosEntidad.Item(CAMPO_ID_TIPO_ENTIDAD) = ComponentesDeServidor.Constantes.TiposEntidades.Personas Then

                    m_frmMeFormFichaArquitecto.UcDatosOrganismo1.Visible = False
                    m_frmMeFormFichaArquitecto.UcDatosPersona1.Visible = True

                    ' With no person row, only the birth date is cleared. NIF, names and flags
                    ' keep whatever the panel showed before, which matters when Refrescar reloads
                    ' a different state.
                    If Not m_dSetColegiado.Tables(TABLA_PERSONAS).Rows.Count = 0 Then
                        DatosPersona = m_dSetColegiado.Tables(TABLA_PERSONAS).Rows(0)

                        'Datos personales
                        m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Text = CStr(DatosEntidad.Item(CAMPO_NIF))
                        ' CStr throws on DBNull, so a null name or surname makes the load fail and
                        ' be logged.
                        m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNombre.Text = CStr(DatosPersona.Item(CAMPO_NOMBRE))
                        m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text = CStr(DatosPersona.Item(CAMPO_APELLIDO1))
                        m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text = CStr(DatosPersona.Item(CAMPO_APELLIDO2))

                        ' A null birth date unchecks the picker instead of assigning it, because
                        ' CDate would throw on DBNull.
                        If IsDBNull(DatosPersona.Item(CAMPO_NACIMIENTO)) Then
                            m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Checked = False
                        Else
                            m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Checked = True
                            m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Value = CDate(DatosPersona.Item(CAMPO_NACIMIENTO))
                        End If

                        ' Only "H" selects male; any other non-null value selects female. A null
                        ' value leaves both radio buttons unchanged.
                        If Not IsDBNull(DatosPersona.Item(CAMPO_SEXO)) Then
                            If DatosPersona.Item(CAMPO_SEXO) = "H" Then
                                m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonHombre.Checked = True
                                m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonMujer.Checked = False
                            Else
                                m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonHombre.Checked = False
                                m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonMujer.Checked = True
                            End If
                        End If

                        ' CBool throws on DBNull, so the architect, employee and
                        ' commissioning-party flags below must all be non-null.
                        If CBool(DatosPersona.Item(CAMPO_ARQUITECTO)) Then
                            m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked = True
                        Else
                            m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked = False
                        End If

                        If CBool(DatosPersona.Item(CAMPO_EMPLEADO)) Then
                            m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked = True
                        Else
                            m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked = False
                        End If

                        If CBool(DatosPersona.Item(CAMPO_ENCARGANTE)) Then
                            m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked = True
                        Else
                            m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked = False
                        End If

                    Else
                        m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Checked = False
                    End If

                    'Common
                    If Not IsDBNull(DatosEntidad.Item(CAMPO_OBSERVACIONES)) Then
                        ' A null value leaves the observations box unchanged rather than clearing
                        ' it.
                        m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxObservaciones.Text = CStr(DatosEntidad.Item(CAMPO_OBSERVACIONES))
                    End If

                    ' The photo is reloaded only on request, but the signature is reloaded on
                    ' every call when TORNERA is False.
                    If bCargarFoto Then

                        'Mostrar la foto
                        CargarFotoColegiado()

                    End If


                    'Mostrar la firma
                    If ComponentesDeServidor.Constantes.TORNERA = False Then
                        CargarFirmaColegiado()
                    End If

                    'Fin Datos personales del colegiado


                ElseIf DatosEntidad.Item(CAMPO_ID_TIPO_ENTIDAD) = ComponentesDeServidor.Constantes.TiposEntidades.Organismo Then
                    'Datos del organismo


                    'Ocultamos el control de datos de personas.
                    'Mostramos el de Datos de Organismo
                    m_frmMeFormFichaArquitecto.UcDatosPersona1.Hide()
                    m_frmMeFormFichaArquitecto.UcDatosOrganismo1.Show()

                    ' There is no row-count check here. An organism entity without an organism row
                    ' throws, and the load ends as a LogSavedException.
                    DatosOrganismo = m_dSetColegiado.Tables(TABLA_ORAGANISMOS).Rows(0)

                    'Datos del organismo
                    m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNIF.Text = CStr(DatosEntidad.Item(CAMPO_NIF))
                    m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue = DatosOrganismo.Item(CAMPO_ID_TIPO_ORGANISMO)
                    m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNombre.Text = CStr(DatosOrganismo.Item(CAMPO_NOMBRE))
                    If Not IsDBNull(DatosEntidad.Item(CAMPO_OBSERVACIONES)) Then
                        m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxObservaciones.Text = CStr(DatosEntidad.Item(CAMPO_OBSERVACIONES))
                    End If
                End If
            Else

            End If

            '-----------------------------------------------------------------------------------------
            'Datos de colegiado
            '-----------------------------------------------------------------------------------------
            If m_dSetColegiado.Tables(TABLA_COLEGIADOS).Rows.Count > 0 Then
                ' The member number shown comes from m_iIdColegiadoMostrado, not from a column of
                ' this row.
                DatosColegiado = m_dSetColegiado.Tables(TABLA_COLEGIADOS).Rows(0)

                'Datos del colegiado
                m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = CStr(m_iIdColegiadoMostrado)

                If IsDBNull(DatosColegiado.Item(CAMPO_FECHA_PRIMERA_ALTA)) Then
                    m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Checked = False
                Else
                    m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Checked = True
                    m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value = CDate(DatosColegiado.Item(CAMPO_FECHA_PRIMERA_ALTA))
                End If

                If Not IsDBNull(DatosColegiado.Item(CAMPO_NUMCONSEJOSUP)) Then
                    m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text = CStr(DatosColegiado.Item(CAMPO_NUMCONSEJOSUP))
                Else
                    m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text = ""
                End If

                If Not IsDBNull(DatosColegiado.Item(CAMPO_CODIGO_ORIGEN)) Then
                    m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text = CStr(DatosColegiado.Item(CAMPO_CODIGO_ORIGEN))
                Else
                    m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text = ""
                End If

                ' When the current member id differs from this row's id, the current one is shown.
                ' For example, row id 120 with current id 345 shows "345"; equal ids leave the box
                ' empty.
                If DatosColegiado.Item(CAMPO_ID_COLEGIADO_ACTUAL) <> DatosColegiado.Item(CAMPO_ID_COLEGIADO) Then
                    m_frmMeFormFichaArquitecto.textNumColActual.Text = CStr(DatosColegiado.Item(CAMPO_ID_COLEGIADO_ACTUAL))
                Else
                    m_frmMeFormFichaArquitecto.textNumColActual.Text = ""
                End If

                ' These two calls run only when a member row exists. The Else branch skips the
                ' suspension checks and control selection.
                ComprobarSuspensionYSanciones()

                SeleccionarValoresControles()


            Else
                'No hay datos de colegiado
                m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = CStr(m_iIdColegiadoMostrado)
            End If
            'Fin Datos de colegiado


            Dim sAuxNumCol As String = Nothing
            ' The loop joins the first column of every member-number row with ", ", so rows 101
            ' and 205 give "101, 205". The `= ""` test is true for the initial Nothing, so the
            ' first value starts the list. With no rows, the box is set to Nothing and shows
            ' empty.
            Dim i As Integer = 0
            For i = 0 To m_dSetColegiado.Tables(TABLA_NUM_COLEGIADOS).Rows.Count - 1
                If sAuxNumCol = "" Then
                    sAuxNumCol = CType(m_dSetColegiado.Tables(TABLA_NUM_COLEGIADOS).Rows(i).Item(0), String)
                Else
                    sAuxNumCol = sAuxNumCol & ", " & CType(m_dSetColegiado.Tables(TABLA_NUM_COLEGIADOS).Rows(i).Item(0), String)
                End If

            Next
            m_frmMeFormFichaArquitecto.textNumCol.Text = sAuxNumCol

            If ComponentesDeServidor.Constantes.TORNERA = False Then
                ' The documentation menu is checked only when TORNERA is False, the same condition
                ' that loads the treasury and advisory data.
                ComprobarMenuDocumentacion()
            End If

            ' This runs last, after all controls are filled, and is reached even when the entity
            ' or member table had no rows.
            EstablecerPropiedadesFormulario(KEY_EXISTENTE)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

End Class
