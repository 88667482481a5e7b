' Drives the record form's menus and navigation. It switches the form between edit and view mode,
' saves or discards edits, moves to the next or previous record by code, id or archive code, and
' opens related forms: old incidents, the antecedent record and a clone. Every method works on the
' form held in m_frmMeFormExpediente and reads the TORNERA constant to pick between two
' behaviours, such as which menus are managed and which server lookup runs. Accept and Cancel
' validate or reload the data, then return the form to view mode and re-hide the attributes grid
' column. New forms are passed out through the FormShow event, and only the old-incidents form is
' also shown here directly. A LogSavedException passes through unchanged, while any other
' exception is written to the remote log once and replaced by a new LogSavedException.
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Resources.ResourcesPool

Partial Class FormExpedienteCode


#Region "Properties"
#End Region


    ''' <summary>
    ''' Sets which menu items and fields are usable for the given mode. Edit and View switch the
    ''' same menu items in opposite directions, and the rest of the method runs for every mode. Any
    ''' other DisplayModes value therefore gets only the shared steps and leaves the menus as they
    ''' were. Some menu items are tested for Nothing before use; the others are used directly in
    ''' both branches.
    ''' </summary>
    Friend Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        Try
            ' Layout is suspended while many controls change visibility and enabled state, and
            ' resumed in the Finally block, so it is also resumed when an exception is
            ' thrown.
            Me.m_frmMeFormExpediente.SuspendLayout()
            'Modificamos los controles creados dinamicamente
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                ' Outside TORNERA these grids are always put in view mode, whatever
                ' iMode is, and the list views are refilled from them.
                Me.m_frmMeFormExpediente.dataGridEncargantes.ChangeDisplayMode(Gui.DisplayModes.View)
                Me.m_frmMeFormExpediente.dataGridColegiados.ChangeDisplayMode(Gui.DisplayModes.View)
                Call RellenarListViewColegiados()
                Call RellenarListViewEncargantes()
                ' Trims the antecedent in place, so surrounding spaces do not carry over into view
                ' mode or into the blank test below.
                Me.m_frmMeFormExpediente.WinTextBoxAntecedente.Text = m_frmMeFormExpediente.WinTextBoxAntecedente.Text.Trim()
                Me.m_frmMeFormExpediente.WinTextBoxAntecedente.Visible = True
                Me.m_frmMeFormExpediente.LabelAntecedente.Visible = True

                ' The picture appears only in View mode with a non-blank antecedent. For example,
                ' "  " trims to "" and hides it, and any text hides it while in Edit mode.
                If Me.m_frmMeFormExpediente.WinTextBoxAntecedente.Text.Trim() <> "" And iMode = Gui.DisplayModes.View Then
                    Me.m_frmMeFormExpediente.WinPictureExp.Visible = True
                Else
                    Me.m_frmMeFormExpediente.WinPictureExp.Visible = False
                    Me.m_frmMeFormExpediente.WinPictureExp.Refresh()
                End If
            End If

            ' These five controls are hidden in every mode and under both settings of TORNERA.
            ' Nothing later in this method shows them again.
            Me.m_frmMeFormExpediente.WinComboBoxTarifas.Visible = False
            Me.m_frmMeFormExpediente.WinDateTimePickerCierre.Visible = False
            Me.m_frmMeFormExpediente.WinLabelTarifa.Visible = False
            Me.m_frmMeFormExpediente.WinComboBoxClaseEncargo.Visible = False
            Me.m_frmMeFormExpediente.WinLabelClaseEncargo.Visible = False

            If ComponentesDeServidor.Constantes.TORNERA = True Then
                ' Under TORNERA the date pickers and the status combo are also fixed in view mode
                ' whatever iMode is. The grids and list views are then handled as in the other
                ' branch.
                Me.m_frmMeFormExpediente.WinDateTimePickerEntrada.ChangeDisplayMode(Gui.DisplayModes.View)
                Me.m_frmMeFormExpediente.WinDateTimePickerCierre.ChangeDisplayMode(Gui.DisplayModes.View)
                Me.m_frmMeFormExpediente.WinComboBoxEstado.ChangeDisplayMode(Gui.DisplayModes.View)
                Me.m_frmMeFormExpediente.dataGridEncargantes.ChangeDisplayMode(Gui.DisplayModes.View)
                Me.m_frmMeFormExpediente.dataGridColegiados.ChangeDisplayMode(Gui.DisplayModes.View)
                Call RellenarListViewColegiados()
                Call RellenarListViewEncargantes()
            End If
            'Los controles del datagrid de superficie son los mismos para todos los modos.
            'El formulario permanece igual en los tres modos.
            If iMode = Gui.DisplayModes.Edit Then
                Me.m_frmMeFormExpediente.gridAtributos.SetColHidden(0, 0, True) 'Ocultar la columna "b_visto"
                ' In Edit, document creation, deletion, cloning, history, refresh and record
                ' navigation are all disabled. They are enabled again only by a later call with
                ' View.
                If Not (Me.m_frmMeFormExpediente.WinMenuNuevoDocumento Is Nothing) Then
                    Me.m_frmMeFormExpediente.WinMenuNuevoDocumento.Enabled = False
                End If
                If Not (Me.m_frmMeFormExpediente.WinMenuNuevaComunicacionEncargo Is Nothing) Then
                    Me.m_frmMeFormExpediente.WinMenuNuevaComunicacionEncargo.Enabled = False
                End If
                Me.m_frmMeFormExpediente.WinMenuExpedienteEliminar.Enabled = False
                If Not (Me.m_frmMeFormExpediente.WinMenuClonarExpediente Is Nothing) Then
                    Me.m_frmMeFormExpediente.WinMenuClonarExpediente.Enabled = False
                End If
                Me.m_frmMeFormExpediente.WinMenuEditarDirecciones.Enabled = False
                Me.m_frmMeFormExpediente.WinMenuEstructuraDocumental.Enabled = False
                If Not (Me.m_frmMeFormExpediente.WinMenuHistorialColegiados Is Nothing) Then
                    Me.m_frmMeFormExpediente.WinMenuHistorialColegiados.Enabled = False
                End If
                If Not (Me.m_frmMeFormExpediente.WinMenuHistorialEncargantes Is Nothing) Then
                    Me.m_frmMeFormExpediente.WinMenuHistorialEncargantes.Enabled = False
                End If
                Me.m_frmMeFormExpediente.WinMenuRefrescar.Enabled = False
                Me.m_frmMeFormExpediente.WinMenuExpedienteSiguiente.Enabled = False
                Me.m_frmMeFormExpediente.WinMenuExpedienteAnterior.Enabled = False


                ' The menus below are handled only outside TORNERA; under TORNERA this method
                ' leaves them untouched in both modes.
                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    Me.m_frmMeFormExpediente.WinMenuResumenDatosTecnicos.Enabled = False
                    Me.m_frmMeFormExpediente.WinMenuEditarIncidencias.Enabled = False
                    Me.m_frmMeFormExpediente.WinMenuEditarOrdenes.Enabled = False
                    Me.m_frmMeFormExpediente.WinMenuExpedientesSuperficies.Enabled = False
                    Me.m_frmMeFormExpediente.WinMenuExpedientesRelacionados.Enabled = False
                    If Not (Me.m_frmMeFormExpediente.WinMenuDocumentosTitulares Is Nothing) Then
                        Me.m_frmMeFormExpediente.WinMenuDocumentosTitulares.Enabled = False
                    End If
                    If Not (Me.m_frmMeFormExpediente.WinMenuDocumentosResincronizar Is Nothing) Then
                        Me.m_frmMeFormExpediente.WinMenuDocumentosResincronizar.Enabled = False
                    End If
                    Me.m_frmMeFormExpediente.WinMenuIncidenciasAntiguas.Enabled = False
                    Me.m_frmMeFormExpediente.WinMenuObrasEncarganteMunicipio.Enabled = False
                    If Not (Me.m_frmMeFormExpediente.WinMenuRecuperarArchivo Is Nothing) Then
                        Me.m_frmMeFormExpediente.WinMenuRecuperarArchivo.Enabled = False
                    End If
                    Me.m_frmMeFormExpediente.WinMenuAvisosExpedientes.Enabled = False
                    Me.m_frmMeFormExpediente.WinMenuExpedienteAnteriorEnArchivo.Enabled = False
                    Me.m_frmMeFormExpediente.WinMenuExpedienteSiguienteEnArchivo.Enabled = False
                    If Not (Me.m_frmMeFormExpediente.WinMenuDocumentacion Is Nothing) Then
                        Me.m_frmMeFormExpediente.WinMenuDocumentacion.Enabled = False
                    End If
                End If


                ' The panel is enabled only in Edit mode; the View branch, Accept and Cancel all
                ' disable it again.
                Me.m_frmMeFormExpediente.WinRoundPanel1.Enabled = True

            ElseIf iMode = Gui.DisplayModes.View Then

                ' View mirrors the Edit branch and re-enables the same items, with the same
                ' Nothing checks on the same items.
                If Not (Me.m_frmMeFormExpediente.WinMenuNuevoDocumento Is Nothing) Then
                    Me.m_frmMeFormExpediente.WinMenuNuevoDocumento.Enabled = True
                End If
                If Not (Me.m_frmMeFormExpediente.WinMenuNuevaComunicacionEncargo Is Nothing) Then
                    Me.m_frmMeFormExpediente.WinMenuNuevaComunicacionEncargo.Enabled = True
                End If
                Me.m_frmMeFormExpediente.WinMenuExpedienteEliminar.Enabled = True
                Me.m_frmMeFormExpediente.WinMenuEditarDirecciones.Enabled = True
                Me.m_frmMeFormExpediente.WinMenuEstructuraDocumental.Enabled = True
                If Not (Me.m_frmMeFormExpediente.WinMenuHistorialColegiados Is Nothing) Then
                    Me.m_frmMeFormExpediente.WinMenuHistorialColegiados.Enabled = True
                End If
                If Not (Me.m_frmMeFormExpediente.WinMenuHistorialEncargantes Is Nothing) Then
                    Me.m_frmMeFormExpediente.WinMenuHistorialEncargantes.Enabled = True
                End If
                If Not (Me.m_frmMeFormExpediente.WinMenuClonarExpediente Is Nothing) Then
                    Me.m_frmMeFormExpediente.WinMenuClonarExpediente.Enabled = True
                End If
                Me.m_frmMeFormExpediente.WinMenuRefrescar.Enabled = True
                Me.m_frmMeFormExpediente.WinMenuExpedienteSiguiente.Enabled = True


                Me.m_frmMeFormExpediente.WinRoundPanel1.Enabled = False

                ' Outside TORNERA the extra menus are enabled here, including the archive
                ' navigation items used by PreviousExpedienteEnArchivo and
                ' NextExpedienteEnArchivo.
                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    Me.m_frmMeFormExpediente.WinMenuResumenDatosTecnicos.Enabled = True
                    Me.m_frmMeFormExpediente.WinMenuEditarIncidencias.Enabled = True
                    Me.m_frmMeFormExpediente.WinMenuEditarOrdenes.Enabled = True
                    Me.m_frmMeFormExpediente.WinMenuExpedientesSuperficies.Enabled = True
                    Me.m_frmMeFormExpediente.WinMenuExpedientesRelacionados.Enabled = True
                    Me.m_frmMeFormExpediente.WinMenuIncidenciasAntiguas.Enabled = True
                    If Not (Me.m_frmMeFormExpediente.WinMenuDocumentosTitulares Is Nothing) Then
                        Me.m_frmMeFormExpediente.WinMenuDocumentosTitulares.Enabled = True
                    End If
                    If Not (Me.m_frmMeFormExpediente.WinMenuDocumentosResincronizar Is Nothing) Then
                        Me.m_frmMeFormExpediente.WinMenuDocumentosResincronizar.Enabled = True
                    End If

                    Me.m_frmMeFormExpediente.WinMenuObrasEncarganteMunicipio.Enabled = True
                    If Not (Me.m_frmMeFormExpediente.WinMenuRecuperarArchivo Is Nothing) Then
                        Me.m_frmMeFormExpediente.WinMenuRecuperarArchivo.Enabled = True
                    End If
                    Me.m_frmMeFormExpediente.WinMenuAvisosExpedientes.Enabled = True

                    Me.m_frmMeFormExpediente.WinMenuExpedienteAnteriorEnArchivo.Enabled = True
                    Me.m_frmMeFormExpediente.WinMenuExpedienteSiguienteEnArchivo.Enabled = True
                    If Not (Me.m_frmMeFormExpediente.WinMenuDocumentacion Is Nothing) Then
                        Me.m_frmMeFormExpediente.WinMenuDocumentacion.Enabled = True
                    End If
                End If

                Me.m_frmMeFormExpediente.WinMenuExpedienteAnterior.Enabled = True
                Me.m_frmMeFormExpediente.WinMenuExpedienteSiguiente.Enabled = True


            End If

            ' The work-type combo is fixed and hidden when m_bHayDocumentosNuevoModelo is set or
            ' Utilidades.bEntradaEnVigorNuevoCalculoComplejidad returns True for the entry date.
            ' This method never makes it visible again.
            If (Me.m_bHayDocumentosNuevoModelo = True) OrElse Utilidades.bEntradaEnVigorNuevoCalculoComplejidad(Me.m_frmMeFormExpediente.WinDateTimePickerEntrada.Value) Then
                Me.m_frmMeFormExpediente.WinComboBoxTipoTrabajo.ChangeDisplayMode(Gui.DisplayModes.View)
                Me.m_frmMeFormExpediente.WinComboBoxTipoTrabajo.Visible = False
            End If


            ' These fields are locked only in TORNERA mode once there are visa
            ' documents. Otherwise they are enabled in both view and edit mode.
            If bHayDocumentosVisados() = True And ComponentesDeServidor.Constantes.TORNERA = True Then
                Me.m_frmMeFormExpediente.WinTextBoxAntecedente.Enabled = False
                Me.m_frmMeFormExpediente.ComboBoxAlmacen.Enabled = False
            Else
                Me.m_frmMeFormExpediente.WinTextBoxAntecedente.Enabled = True
                Me.m_frmMeFormExpediente.ComboBoxAlmacen.Enabled = True
            End If


            ' In TORNERA mode the archive code is never shown.
            If ComponentesDeServidor.Constantes.TORNERA = True Then
                Me.m_frmMeFormExpediente.labelCodigoArchivo.Visible = False
                Me.m_frmMeFormExpediente.WinTextBoxCodigoArchivo.Visible = False
            End If


            ' The label is greyed in every mode.
            Me.m_frmMeFormExpediente.WinLabelTipoObraAutorizacionMunicipal.ForeColor = Color.Gray

        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it is passed on unchanged. Any other
            ' exception is logged remotely and replaced, so callers only ever see
            ' LogSavedException.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' ResumeLayout sits in Finally so that layout is resumed on every path, including
            ' after a logged error.
            Me.m_frmMeFormExpediente.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' Saves the form and returns 1 when it did. When validation fails, or a new record's code
    ''' already exists, the function ends without Return and yields the Byte default of 0.
    ''' IdExpediente -1 selects the insert path.
    ''' </summary>
    Friend Function WinButtonAceptar_Click() As Byte
        Try
            If Me.m_frmMeFormExpediente.IdExpediente <> -1 Then
                If ComprobarCamposObligatorios() = True Then 'ComprobarCamposObligatorios devuelve True cuando
                    ' la validacion es ok.
                    'Guardar cambios
                    Me.m_frmMeFormExpediente.Cursor = Cursors.WaitCursor
                    ' Saving comes before the switch to View. An exception here leaves the form in
                    ' Edit with the typed values, and the catch blocks restore the cursor.
                    GuardarCambios()
                    Me.m_frmMeFormExpediente.Cursor = Cursors.Default
                    Me.m_frmMeFormExpediente.SuspendLayout()
                    ' After the mode change the b_visto column is hidden again and the panel
                    ' disabled, the same three steps as in WinButtonCancelar_Click.
                    Me.m_frmMeFormExpediente.ChangeDisplayMode(Gui.DisplayModes.View)
                    Me.m_frmMeFormExpediente.gridAtributos.SetColHidden(0, 0, True) 'Ocultar la columna "b_visto"
                    Me.m_frmMeFormExpediente.ResumeLayout()
                    Me.m_frmMeFormExpediente.WinRoundPanel1.Enabled = False
                    Return 1
                End If
            Else
                ' Esto de abajo no sera usado probablemente, porque no tenemos botones 
                ' del formulario en modo insert.

                If ComprobarCamposObligatorios() = True Then 'ComprobarCamposObligatorios devuelve True cuando
                    ' la validacion es ok.
                    If ExisteCodigoExpediente() = False Then
                        ' The wait cursor is set only once the code is known to be free. When the
                        ' code exists, the user gets the message and the cursor was never changed.
                        Me.m_frmMeFormExpediente.Cursor = Cursors.WaitCursor
                        'Crear el encargo en la BBDD
                        GuardarNuevoExpediente()
                        'cargar los datos del expediente en el dataset
                        Call CargarDataSetExpediente()

                        'Poner controles en modo visualización.
                        Me.m_frmMeFormExpediente.SuspendLayout()
                        ' CargarDataSetExpediente runs after the insert and before this mode
                        ' change. ControlesExpedienteExistente and MostrarDatosDeDocumentos then
                        ' run after the switch to View.
                        Me.m_frmMeFormExpediente.ChangeDisplayMode(Gui.DisplayModes.View)
                        Me.m_frmMeFormExpediente.gridAtributos.SetColHidden(0, 0, True) 'Ocultar la columna "b_visto"
                        Me.m_frmMeFormExpediente.ResumeLayout()
                        'Modificamos los controles creados dinamicamente
                        ControlesExpedienteExistente()
                        MostrarDatosDeDocumentos(True)
                        Me.m_frmMeFormExpediente.Cursor = Cursors.Default
                        Return 1
                    Else
                        'Informar al usuario de que ya existe el código de expediente
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCodigoExpedienteExistente"))
                    End If
                End If
            End If

        Catch ex As LogSavedException
            ' Both catch blocks put the cursor back, because an exception from saving skips the
            ' cursor resets inside the Try block.
            Me.m_frmMeFormExpediente.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            Me.m_frmMeFormExpediente.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Discards the edits. For a stored record the controls are refilled from the dataset and the
    ''' form returns to View. For a new record (IdExpediente -1) the form is closed and disposed and
    ''' the reference cleared, after which any member here that touches m_frmMeFormExpediente throws
    ''' NullReferenceException.
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()

        Try
            If Me.m_frmMeFormExpediente.IdExpediente <> -1 Then
                'Cargar los datos del dataset en los controles
                CargarDataSetExpedienteEnControles()
                'Cambiar a modo visualización
                Me.m_frmMeFormExpediente.SuspendLayout()
                Me.m_frmMeFormExpediente.ChangeDisplayMode(Gui.DisplayModes.View)
                Me.m_frmMeFormExpediente.gridAtributos.SetColHidden(0, 0, True) 'Ocultar la columna "b_visto"
                Me.m_frmMeFormExpediente.ResumeLayout()
                Me.m_frmMeFormExpediente.WinRoundPanel1.Enabled = False
            Else
                Me.m_frmMeFormExpediente.Close()
                Me.m_frmMeFormExpediente.Dispose()
                Me.m_frmMeFormExpediente = Nothing
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the next record into this same form instead of opening a new one. All four navigation
    ''' methods share one sequence after the lookup: set IdExpediente, call Refrescar, then rebuild
    ''' FormId and the captions. A change to that sequence belongs in all four.
    ''' </summary>
    Friend Sub NextExpediente()
        Try
            Dim objExpediente As Expediente = New Expediente
            Dim iLong As Integer

            ' Only the lookup call differs between the two settings; everything after it is
            ' shared.
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                iLong = objExpediente.CompruebaExpedienteSiguiente(m_frmMeFormExpediente.CodigoExpediente)
            Else
                iLong = objExpediente.CompruebaExpedienteSiguienteTorneRa(m_frmMeFormExpediente.m_iIdExpediente)
            End If

            ' CompruebaExpedienteSiguiente returns the id of the next record, or -1 when there
            ' is none. Outside TORNERA the search starts from the record code; in
            ' that mode it starts from the internal id.
            If iLong <> -1 Then
                ' el siguiente expediente existe
                m_frmMeFormExpediente.IdExpediente = iLong
                Refrescar()
                ' FormId and the captions are built after Refrescar, so they read the new record's
                ' code and title. For example, id 1234, code A-15 and title Casa give FormId
                ' Exp1234 and the title Exp: A-15 "Casa".
                m_frmMeFormExpediente.FormId = "Exp" & m_frmMeFormExpediente.IdExpediente
                m_frmMeFormExpediente.Text = ResourcesPool.GetString("TextExp") & " " & m_frmMeFormExpediente.WinTextBoxCodigo.Text
                m_frmMeFormExpediente.EstablecerTitulo("Exp: " & m_frmMeFormExpediente.WinTextBoxCodigo.Text & " """ & m_frmMeFormExpediente.WinTextBoxTitulo.Text & """")
            Else
                ' When there is no next record, the form keeps the current one and only shows a
                ' message.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoseEncuentranDatos"))

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Works like NextExpediente in the other direction. The result is held in a String, so Visual
    ''' Basic converts it to a number for the test against -1 and again when assigning IdExpediente.
    ''' A returned "-1" compares equal and means no previous record.
    ''' </summary>
    Friend Sub PreviousExpediente()
        Try
            Dim objExpediente As Expediente = New Expediente
            Dim sCodigo As String

            If ComponentesDeServidor.Constantes.TORNERA = False Then
                sCodigo = objExpediente.CompruebaExpedienteAnterior(m_frmMeFormExpediente.CodigoExpediente)
            Else
                sCodigo = objExpediente.CompruebaExpedienteAnteriorTorneRa(m_frmMeFormExpediente.m_iIdExpediente)
            End If

            If sCodigo <> -1 Then ' el anterior expediente existe
                m_frmMeFormExpediente.IdExpediente = sCodigo
                Refrescar()
                m_frmMeFormExpediente.FormId = "Exp" & m_frmMeFormExpediente.IdExpediente
                m_frmMeFormExpediente.Text = ResourcesPool.GetString("TextExp") & " " & m_frmMeFormExpediente.WinTextBoxCodigo.Text
                m_frmMeFormExpediente.EstablecerTitulo("Exp: " & m_frmMeFormExpediente.WinTextBoxCodigo.Text & " """ & m_frmMeFormExpediente.WinTextBoxTitulo.Text & """")
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoseEncuentranDatos"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Steps back by archive code (CodigoArchivoExpediente) rather than by record code, then reuses
    ''' the same refresh-and-caption sequence.
    ''' </summary>
    Friend Sub PreviousExpedienteEnArchivo()
        Try
            Dim objExpediente As Expediente = New Expediente
            Dim sCodigo As String

            ' In TORNERA mode this does nothing at all, not even the not-found
            ' message. The archive menu items are only managed outside that mode.
            If ComponentesDeServidor.Constantes.TORNERA = False Then

                sCodigo = objExpediente.CompruebaExpedienteAnteriorEnArchivo(m_frmMeFormExpediente.CodigoArchivoExpediente)

                If sCodigo <> -1 Then ' el anterior expediente existe
                    m_frmMeFormExpediente.IdExpediente = sCodigo
                    Refrescar()
                    m_frmMeFormExpediente.FormId = "Exp" & m_frmMeFormExpediente.IdExpediente
                    m_frmMeFormExpediente.Text = ResourcesPool.GetString("TextExp") & " " & m_frmMeFormExpediente.WinTextBoxCodigo.Text
                    m_frmMeFormExpediente.EstablecerTitulo("Exp: " & m_frmMeFormExpediente.WinTextBoxCodigo.Text & " """ & m_frmMeFormExpediente.WinTextBoxTitulo.Text & """")

                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoseEncuentranDatos"))

                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub NextExpedienteEnArchivo()
        Try
            Dim objExpediente As Expediente = New Expediente
            Dim sCodigo As String

            ' Archive navigation starts from the archive code, not the record code, and it
            ' only runs outside TORNERA.
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                sCodigo = objExpediente.CompruebaExpedienteSiguienteEnArchivo(m_frmMeFormExpediente.CodigoArchivoExpediente)
                ' As in PreviousExpedienteEnArchivo, the String result is converted both for the
                ' -1 test and for IdExpediente.
                If sCodigo <> -1 Then
                    ' el siguiente expediente existe
                    m_frmMeFormExpediente.IdExpediente = sCodigo
                    Refrescar()
                    m_frmMeFormExpediente.FormId = "Exp" & m_frmMeFormExpediente.IdExpediente
                    m_frmMeFormExpediente.Text = ResourcesPool.GetString("TextExp") & " " & m_frmMeFormExpediente.WinTextBoxCodigo.Text
                    m_frmMeFormExpediente.EstablecerTitulo("Exp: " & m_frmMeFormExpediente.WinTextBoxCodigo.Text & " """ & m_frmMeFormExpediente.WinTextBoxTitulo.Text & """")
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoseEncuentranDatos"))

                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the old-incidents viewer for the current record, built from what
    ''' DameIncidenciasAntiguasDocumento returns for IdExpediente with -1 as the second argument.
    ''' FormShow is raised with the form before Show is called, so handlers receive it before it
    ''' appears.
    ''' </summary>
    Friend Sub MenuIncidenciasAntiguas()
        Dim objFrmInfoAntigua As FormInformacionAntiguaXml
        Dim objDocumento As Documento

        Try
            objDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento()

            objFrmInfoAntigua = New FormInformacionAntiguaXml(objDocumento.DameIncidenciasAntiguasDocumento(Me.m_frmMeFormExpediente.IdExpediente, -1))

            RaiseEvent FormShow(objFrmInfoAntigua, True, -1)

            objFrmInfoAntigua.Show()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Only the server object is released here; the viewer form was shown and is not closed
            ' or disposed by this method.
            objDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens the record named in WinTextBoxAntecedente in a new form. Only an id above 0 opens a
    ''' form; any other result does nothing and shows no message. The new form is passed out through
    ''' FormShow and is not shown here.
    ''' </summary>
    Friend Sub MenuIraExpedienteAntecedente()
        Dim objLocal As FormExpediente
        Dim objExp As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        objExp = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
        Try
            Me.m_frmMeFormExpediente.Cursor = Cursors.WaitCursor
            ' Trim is applied again here, so spaces around the code do not affect the lookup even
            ' if ChangeDisplayMode has not run.
            Dim i As Integer = objExp.GetIdExpedienteCodigo(Me.m_frmMeFormExpediente.WinTextBoxAntecedente.Text.Trim())

            If i > 0 Then
                objLocal = New FormExpediente(i)
                RaiseEvent FormShow(objLocal, True, -1)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' The cursor is reset in Finally, so it returns to normal on success, on a missing
            ' antecedent and on error.
            Me.m_frmMeFormExpediente.Cursor = Cursors.Default
            objLocal = Nothing
            objExp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens the clone dialog. When the dialog ends with OK and a non-zero clone id, the clone is
    ''' opened in a new form through FormShow.
    ''' </summary>
    Friend Sub MenuClonarExpediente()

        Dim objFrm As FormClonadoExpediente
        Dim objFrmNuevoExp As FormExpediente
        Dim iIdExpedienteClonado As Integer

        Try

            Dim objExpediente As Expediente = New Expediente
            ' Cloning is allowed in TORNERA mode, or otherwise only when neither the
            ' user's delegation nor the record's delegation matches the CodDelegacionDigital
            ' setting. OrElse skips the rest in TORNERA mode, but the inner Or does
            ' not short-circuit, so DameiIdDelegacionExpediente is always called on the server
            ' when the first test is false.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA OrElse Not (System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital") = EstadoDeUsuario.CodigoDelegacion _
                                   Or objExpediente.DameiIdDelegacionExpediente(Me.m_frmMeFormExpediente.IdExpediente) = System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital")) Then
                objFrm = New FormClonadoExpediente(Me.m_frmMeFormExpediente.IdExpediente)
                ' The dialog is given the shared resource manager before it is shown, so it uses
                ' the same language as the rest of the screens.
                objFrm.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                objFrm.StartPosition = FormStartPosition.CenterParent
                If (objFrm.ShowDialog() = DialogResult.OK) Then
                    iIdExpedienteClonado = objFrm.IdExpedienteClonado
                    ' An OK result with IdExpedienteClonado 0 opens nothing, and the cursor is
                    ' still reset below.
                    If iIdExpedienteClonado <> 0 Then
                        objFrm.Close()
                        objFrm.Dispose()
                        Me.m_frmMeFormExpediente.Refresh()
                        Me.m_frmMeFormExpediente.Cursor = Cursors.WaitCursor
                        objFrmNuevoExp = New FormExpediente(iIdExpedienteClonado)
                        RaiseEvent FormShow(objFrmNuevoExp, True, -1)
                    End If
                    Me.m_frmMeFormExpediente.Cursor = Cursors.Default
                End If

            Else
                ' Outside TORNERA, when either delegation matches the setting, cloning is refused
                ' with this message and no dialog is created.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoEsPosibleClonarExpedientesDigitales"))
            End If

        Catch ex As LogSavedException
            Me.m_frmMeFormExpediente.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            Me.m_frmMeFormExpediente.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' The Finally block closes and disposes the dialog on every path where it was created,
            ' including after an exception from ShowDialog.
            If Not objFrm Is Nothing Then
                objFrm.Close()
                objFrm.Dispose()
            End If
        End Try

    End Sub

    Friend Sub WinListViewColegiados_ItemDblClick()
        Dim objFrmGastos As SolteVan.EvlaRex.GestionEconomica.FormConceptosResumenes
        Dim iIdDocumento As Integer

        Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            objFrmGastos = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' The checks before saving an expediente, as the clone screen makes them: the title is required,
    ''' the code too under TORNERA (a missing one gives TextFaltanDatos), and the entry date may not be
    ''' later than today (TextFechaEntradaPosteriorFechaActual). True when all pass.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        Dim bCorrecto As Boolean

        Try
            bCorrecto = True

            ' Blank means empty after Trim, so a title made only of spaces fails.
            If m_frmMeFormExpediente.WinTextBoxTitulo.Text.Trim = "" Then
                bCorrecto = False
            End If
            If ComponentesDeServidor.Constantes.TORNERA AndAlso m_frmMeFormExpediente.WinTextBoxCodigo.Text.Trim = "" Then
                bCorrecto = False
            End If
            ' The title and code checks share one message, shown at most once even when both
            ' fields are blank.
            If Not bCorrecto Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            End If

            ' Both sides are turned into short date strings and parsed back under the current
            ' culture, so only the day counts. An entry time of 23:59 today passes, and 00:01
            ' tomorrow fails. This test runs even after a missing-field error, so one call can
            ' show two messages.
            If CDate(m_frmMeFormExpediente.WinDateTimePickerEntrada.Value.ToShortDateString) > CDate(Now.ToShortDateString) Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFechaEntradaPosteriorFechaActual"))
                bCorrecto = False
            End If

            Return bCorrecto

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

End Class
