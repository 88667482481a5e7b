' Loads, refreshes and saves the technical and fee data of one document on the surfaces
' calculation form, and answers whether dwellings or PEM are mandatory for a document. Refrescar
' rebuilds m_dSetDatosTecnicos from the server, then fills the surfaces grid and the controls and
' runs the confirmation and reform checks in a fixed order. GuardarDatosTecnicosComplejidad writes
' control values back into row 0 of that same dataset and sends the whole dataset to the server.
' Lookup tables and combos come from m_dSetTipos, which CargaDataSetTipos fills. Most methods log
' any unexpected exception remotely and rethrow it as LogSavedException, so callers see that
' single type.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.DataManager
Imports Generic.Security
Imports Generic.Databases
Imports Generic.Log

Partial Public Class FormDatosTecnicosNuevoCalculoCode

    ''' <summary>
    ''' Copies the form values into row 0 of the technical data table and row 0 of the fee table,
    ''' adding the row when the table is empty, and then saves everything. In an existing row a
    ''' column is written only when its value differs from the control, so unchanged fields are not
    ''' assigned.
    ''' </summary>
    Private Sub GuardarDatosTecnicosComplejidad()
        Dim oDatosTecnicos As DatosTecnicos = New DatosTecnicos()
        Dim oDocumento As Documento = New Documento()
        Dim drDatosTecnicos As DataRow
        Dim drHonorarios As DataRow

        Try
            ' With a fixed price or fixed difficulty the surface box is recomputed first, so the
            ' Superficie written below is the computed value and not what was typed.
            If m_bPrecioFijo Or m_bDificultadFija Then
                m_oFrm.txtSuperficie.DecimalNumber = CalculaSuperficie()
            End If

            ' Only the first row is ever read or written. A table that is empty gets one new row
            ' holding the four fields below.
            If m_dSetDatosTecnicos.Tables(Me.TABLA_DATOS_TECNICOS).Rows.Count > 0 Then
                If m_dSetDatosTecnicos.Tables(Me.TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas") <> m_oFrm.txtNumeroViviendas.DecimalNumber Then m_dSetDatosTecnicos.Tables(Me.TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas") = m_oFrm.txtNumeroViviendas.DecimalNumber
                If m_dSetDatosTecnicos.Tables(Me.TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas_Afectadas") <> m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber Then m_dSetDatosTecnicos.Tables(Me.TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas_Afectadas") = m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber
                If m_dSetDatosTecnicos.Tables(Me.TABLA_DATOS_TECNICOS).Rows(0).Item("Pem") <> m_oFrm.txtPEM.DecimalNumber Then m_dSetDatosTecnicos.Tables(Me.TABLA_DATOS_TECNICOS).Rows(0).Item("Pem") = m_oFrm.txtPEM.DecimalNumber
                If m_dSetDatosTecnicos.Tables(Me.TABLA_DATOS_TECNICOS).Rows(0).Item("Superficie") <> m_oFrm.txtSuperficie.DecimalNumber Then m_dSetDatosTecnicos.Tables(Me.TABLA_DATOS_TECNICOS).Rows(0).Item("Superficie") = m_oFrm.txtSuperficie.DecimalNumber
            Else
                drDatosTecnicos = m_dSetDatosTecnicos.Tables(Me.TABLA_DATOS_TECNICOS).NewRow
                drDatosTecnicos.Item("Numero_Viviendas") = m_oFrm.txtNumeroViviendas.DecimalNumber
                drDatosTecnicos.Item("Numero_Viviendas_Afectadas") = m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber
                drDatosTecnicos.Item("Pem") = m_oFrm.txtPEM.DecimalNumber
                drDatosTecnicos.Item("Superficie") = m_oFrm.txtSuperficie.DecimalNumber
                m_dSetDatosTecnicos.Tables(Me.TABLA_DATOS_TECNICOS).Rows.Add(drDatosTecnicos)
            End If


            ' The fee row follows the same rule: update row 0 if it exists, otherwise create it.
            If m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows.Count > 0 Then
                If m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad") <> m_oFrm.txtCdv.DecimalNumber Then m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad") = m_oFrm.txtCdv.DecimalNumber
                If m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final") <> m_oFrm.txtCdvFinal.DecimalNumber Then m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final") = m_oFrm.txtCdvFinal.DecimalNumber
                If m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio") <> m_oFrm.txtPrecio.DecimalNumber Then m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio") = m_oFrm.txtPrecio.DecimalNumber
                If m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final") <> m_oFrm.txtPrecioFinal.DecimalNumber Then m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final") = m_oFrm.txtPrecioFinal.DecimalNumber

                ' The empty Then branch means both fee amounts are set to DBNull whenever they
                ' hold a value, so every save clears them whatever they held before.
                If m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Referencia") Is DBNull.Value Then Else : m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Referencia") = DBNull.Value
                If m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Finales") Is DBNull.Value Then Else : m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Finales") = DBNull.Value

                ' The motive is written when the stored value is null or differs from the combo. A
                ' combo with no selection stores DBNull instead of Nothing.
                If m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") <> m_oFrm.comboMotivo.SelectedValue Then
                    If m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                        m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") = DBNull.Value
                    Else : m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue
                    End If
                End If

            Else
                ' A new fee row also gets the expediente and document ids. The update branch above
                ' never touches these two columns.
                drHonorarios = m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).NewRow
                drHonorarios.Item("Id_Expediente") = m_iIdExpediente
                drHonorarios.Item("Id_Documento") = m_iIdDocumento

                drHonorarios.Item("Honorarios_Referencia") = DBNull.Value
                drHonorarios.Item("Honorarios_Finales") = DBNull.Value

                drHonorarios.Item("Dificultad") = m_oFrm.txtCdv.DecimalNumber
                drHonorarios.Item("Dificultad_Final") = m_oFrm.txtCdvFinal.DecimalNumber
                drHonorarios.Item("Precio") = m_oFrm.txtPrecio.DecimalNumber
                drHonorarios.Item("Precio_Final") = m_oFrm.txtPrecioFinal.DecimalNumber

                If Not m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                    drHonorarios.Item("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue
                Else
                    drHonorarios.Item("Id_Motivo") = DBNull.Value
                End If

                m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO_HONORARIOS).Rows.Add(drHonorarios)
            End If

            ' Only the on-screen surface is refreshed here. The rows above already hold the value
            ' that was read before this line.
            m_oFrm.txtSuperficie.DecimalNumber = CalculaSuperficie()

            ' The whole dataset, every table included, goes to the server together with the
            ' connected user.
            oDatosTecnicos.GuardarDatosSupervisionTecnica(m_iIdExpediente, _
                                                          m_iIdDocumento, m_dSetDatosTecnicos, _
                                                          EstadoDeUsuario.UsuarioConectado)

            ' After a successful save, only the surfaces table has its changes accepted. The other
            ' tables keep their row states.
            m_dSetDatosTecnicos.Tables(Me.TABLA_SUPERFICIES).AcceptChanges()

        Catch ex As LogSavedException
            ' An exception that is already logged is passed on unchanged, so it is not logged
            ' twice.
            Throw ex
        Catch ex As Exception
            ' Any other exception is logged remotely and replaced by a LogSavedException. The
            ' caller gets no original message or type.
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDatosTecnicos = Nothing
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Only re-evaluates whether the two optional grid columns are shown. It uses the same
    ''' log-and-wrap error handling.
    ''' </summary>
    Private Sub ModificarValoresSuperficiesImportadasParaCoherenciaConControlesEnPantalla()
        Dim drSuperficie As DataRow

        Try
            MostrarOcultarColumnaGridEsReforma()
            MostrarOcultarColumnaGridEsSupNoRequiereRevNormativa()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Shows at most one informational message for title ids 83 and 84, depending on whether the
    ''' expediente already has a document with title id 34. Nothing is shown when TORNERA is set or
    ''' the baremación is confirmed.
    ''' </summary>
    Private Sub Mensajes()
        Dim oDocumento As Documento

        Try
            ' No warnings are shown when TORNERA is set or once
            ' m_bBaremacionConfirmada is True.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA And Not Me.m_bBaremacionConfirmada Then
                If Me.m_oFrm.IdTituloDocumento = 83 Or _
                    Me.m_oFrm.IdTituloDocumento = 84 Then
                    oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento()

                    ' One server check covers both titles. Title 84 warns when such a document
                    ' exists, and title 83 warns when none exists.
                    If oDocumento.bComprobarSiExisteDocumentosConIdTitulos(Me.m_iIdExpediente, 34) Then
                        If Me.m_oFrm.IdTituloDocumento = 84 Then
                            Call WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageExisteProyectoBasico"))
                            ' Repaints the form after the message box closes.
                            Me.m_oFrm.Refresh()
                        End If
                    Else
                        If Me.m_oFrm.IdTituloDocumento = 83 Then
                            Call WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoExisteProyectoBasico"))
                            Me.m_oFrm.Refresh()
                        End If
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Full reload sequence. The dataset must be loaded before the lookup and transformation steps,
    ''' those must run before the grid and controls are filled, and the confirmation and reform
    ''' checks run last, on the filled controls.
    ''' </summary>
    Friend Sub Refrescar()
        Dim oCache As CacheBDCliente = New CacheBDCliente

        Try
            Me.m_oFrm.SuspendLayout()
            ' The refreshing flag stays set during the reload and is cleared in Finally, also when
            ' the reload fails. The safety-margin check flag is turned off here and this method
            ' does not turn it back on.
            Me.m_bRefrescando = True
            Me.m_bComprobarMargenSeguridad = False

            '(1) Cargar datos
            Call CargaDataSetDatosTecnicos()

            'HONORARIOS VARIABLES
            If Not m_bFormLoad Then
                ' Plant types are reloaded only after the first load has finished (m_bFormLoad is
                ' set at the end), filtered by the document's Fecha_Entrada. This needs row 0 in
                ' the document table.
                oCache.DameTablaSelect(m_dSetTipos, TABLA_TIPOS_PLANTAS, _
                dbCmdSelectPlantasVigentesSegunFecha(ResourcesPool.ActualLanguage, m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("Fecha_Entrada")))
            End If
            ' These three steps work on the freshly loaded m_dSetDatosTecnicos, so they must
            ' follow CargaDataSetDatosTecnicos.
            Call CargaUsosDocumento()
            Call CargaUsosVivienda()
            Call TransformaDataSetSuperficies()

            '(2) Rellenar DataGridView_Superficies
            Call CargarGridSuperficies()

            '(3) Rellenar controles
            Call RellenarControles()

            ''(4) Rellenar panel Datos Tecnicos
            Call CargaDatosTecnicos()

            '(5) Comprobar si se ha confirmado la Baremacion del documento
            Call ComprobarConfirmacionBaremacion()

            ' '(5.1) Comprobar coeficientes y honorarios variables de estudio
            Call ComprobarConfirmacionDatosEconomicosYVisado()

            '(6) Comprobar complejidad y precio fijos
            Call ComprobarComplejidadYPrecioFijos()

            '(7) Reforma Parcial
            Call MostrarTipoReforma()

            ' Runs only on success. The Finally block resets m_bRefrescando but does not resume
            ' layout.
            Me.m_oFrm.ResumeLayout()
            Me.m_iIdSuperficie = False 'Aseguramos que no es el primero
            ' Marks the first load as done, so the next Refrescar also reloads plant types.
            Me.m_bFormLoad = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_bRefrescando = False
        End Try
    End Sub

    ''' <summary>
    ''' Lighter reload for the surfaces only: dataset, uses, transformation and grid. No plant
    ''' types, controls, checks or flags.
    ''' </summary>
    Friend Sub RefrescarSuperficies()
        Try
            Me.m_oFrm.SuspendLayout()

            '(1) Cargar datos
            Call CargaDataSetDatosTecnicos()
            Call CargaUsosDocumento()
            Call CargaUsosVivienda()
            Call TransformaDataSetSuperficies()

            '(2) Rellenar DataGridView_Superficies
            Call CargarGridSuperficies()

            Me.m_oFrm.ResumeLayout()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Replaces m_dSetDatosTecnicos with the server result, so earlier edits that were not saved
    ''' are dropped. It then takes the title type from row 0 of the document table, and an empty
    ''' table there ends up as a LogSavedException.
    ''' </summary>
    Private Sub CargaDataSetDatosTecnicos()
        Dim oDatosTecnicos As DatosTecnicos

        Try
            ' This empty DataSet is overwritten by the server result on the next line.
            Me.m_dSetDatosTecnicos = New DataSet()
            oDatosTecnicos = New DatosTecnicos()

            Me.m_dSetDatosTecnicos = oDatosTecnicos.GetDocumentoSuperficies(Me.m_iIdExpediente, Me.m_iIdDocumento, ResourcesPool.ActualLanguage, 1)
            Me.m_iIdTipoDocumentoTitulo = Me.m_dSetDatosTecnicos.Tables(Me.TABLA_DOCUMENTO).Rows(0).Item("id_tipo_documento_titulo")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDatosTecnicos = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds m_dSetTipos from scratch with the lookup tables the form needs and binds the motive
    ''' and singular-element combos. Several tables are filtered by the version id held in
    ''' m_oCalculoComplejidad.
    ''' </summary>
    Private Sub CargaDataSetTipos()
        Dim oCache As CacheBDCliente = New CacheBDCliente
        Dim iCont As Integer
        Dim sQuery As String
        Dim oDatosTecnicos As DatosTecnicos

        Try
            Me.m_dSetTipos = New DataSet()

            'MOTIVOS_HONORARIOS_MANUALES
            oCache.DameTablaEnIdioma(Me.m_dSetTipos, TIPOS_MOTIVOS_HONORARIOS_MANUALES, "Id_Motivo", ResourcesPool.ActualLanguage)
            Call CargarCombo(TIPOS_MOTIVOS_HONORARIOS_MANUALES, "NOMBRE", "Tipos_Baremacion_Motivos_Honorarios_Manuales.Id_Motivo", Me.m_oFrm.comboMotivo, Me.m_dSetTipos)

            'USOS
            Try
                ' If reading the version id throws, for example when m_oCalculoComplejidad is
                ' Nothing, the uses query is built with -1 instead.
                sQuery = sQueryTiposUsos(m_oCalculoComplejidad.ID_VERSION_TIPOS)
            Catch ex As Exception
                sQuery = sQueryTiposUsos(-1)
            End Try

            oCache.DameTablaSelect(Me.m_dSetTipos, Me.TABLA_TIPOS_USO, sQuery)

            'OBTENEMOS LOS USOS PARA DEFINIR EL FORMULARIO DE SUPERFICIES
            Me.m_lUsos = New Collection()
            ' m_lUsos stores each Id_Uso under its Nombre_Corto as key. A duplicate or null short
            ' name makes Add or CStr throw, and that error is logged and wrapped.
            For iCont = 0 To Me.m_dSetTipos.Tables(Me.TABLA_TIPOS_USO).Rows.Count - 1
                Me.m_lUsos.Add(Me.m_dSetTipos.Tables(Me.TABLA_TIPOS_USO).Rows(iCont).Item("Id_Uso"), CStr(Me.m_dSetTipos.Tables(Me.TABLA_TIPOS_USO).Rows(iCont).Item("Nombre_Corto")))
            Next

            ' The coefficients table is loaded without a language or version filter.
            oCache.DameTabla(Me.m_dSetTipos, TABLA_TIPOS_COEFICIENTES)

            'TIPOS ELEMENTOS SINGULARES
            oCache.DameTablaEnIdioma(Me.m_dSetTipos, TABLA_TIPOS_ELEMENTOS_SINGULARES, "Id_Elemento_Singular", _
                                     ResourcesPool.ActualLanguage, "Tipos_Elementos_Singulares.id_version=" & Me.m_oCalculoComplejidad.ID_VERSION_TIPOS, "ordinal")

            Call CargarCombo(TABLA_TIPOS_ELEMENTOS_SINGULARES, "Nombre", "Tipos_Elementos_Singulares.Id_Elemento_Singular", Me.m_oFrm.cmbElementosSingulares, Me.m_dSetTipos)

            'TIPOS DE REFORMAS
            oDatosTecnicos = New DatosTecnicos()
            ' Partial documentation types are added straight into m_dSetTipos by the server
            ' component, next to the cached tables that follow.
            oDatosTecnicos.GetTiposDocumentacionParcial(Me.m_dSetTipos, ResourcesPool.ActualLanguage)
            oCache.DameTablaEnIdioma(Me.m_dSetTipos, TABLA_TIPOS_REFORMAS_PARCIALES, "Id_Reforma_Parcial", ResourcesPool.ActualLanguage, "Tipos_Reformas_Parciales.id_version=" & Me.m_oCalculoComplejidad.ID_VERSION_TIPOS, "Tipos_Reformas_Parciales.Fecha_Inicial")
            oCache.DameTablaEnIdioma(Me.m_dSetTipos, TABLA_TIPOS_FORMATOS, "Id_Formato", ResourcesPool.ActualLanguage, "", "TIPOS_Formatos.Id_Formato")
            oCache.DameTablaEnIdioma(Me.m_dSetTipos, TABLA_TIPOS_REFORMAS_PARCIALES_INSTALACIONES, "Id_Reforma_Parcial_Instalacion", ResourcesPool.ActualLanguage, "Tipos_Reformas_Parciales_Instalaciones.id_version=" & Me.m_oCalculoComplejidad.ID_VERSION_TIPOS, "Tipos_Reformas_Parciales_Instalaciones.Id_Reforma_Parcial_Instalacion")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCache = Nothing
            oDatosTecnicos = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the new-document box is unchecked and the substantial-modifications
    ''' option is selected. Otherwise execution leaves the Try without a Return, so the function
    ''' returns the default False.
    ''' </summary>
    Private Function ComprobarSonModificacionesSustanciales() As Boolean

        Try

            If Not Me.m_oFrm.CheckBoxNuevoDocumento.Checked And Me.m_oFrm.rbtModificacionesSustanciales.Checked Then
                Return True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' In the substantial-modifications case it forces partial reform on, locks it, hides the other
    ''' reform options and the no-normative-review box, and relabels the box. The other case only
    ''' re-enables partial reform and restores its label, so it does not re-show anything hidden
    ''' earlier. No value is returned explicitly, so the result is False.
    ''' </summary>
    Private Function MostrarTipoReforma() As Boolean

        Try


            If ComprobarSonModificacionesSustanciales() Then
                Me.m_oFrm.chkReformaParcial.Checked = True
                Me.m_oFrm.chkReformaParcial.Enabled = False
                Me.m_oFrm.chkObraNueva.Enabled = False
                Me.m_oFrm.chkReformaCompleta.Enabled = False

                Me.m_oFrm.chkObraNueva.Visible = False
                Me.m_oFrm.chkReformaCompleta.Visible = False

                Me.m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Visible = False
                Me.m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Enabled = False

                Me.m_oFrm.chkReformaParcial.Text = ResourcesPool.GetString("TextElementosModificaciones")
            Else
                Me.m_oFrm.chkReformaParcial.Enabled = True
                Me.m_oFrm.chkReformaParcial.Text = ResourcesPool.GetString("TextReformaParcial")
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds the SQL for plant types with their names in the given language that are valid on the
    ''' entry date. The date goes in as a literal formatted by the DBCache database, and the
    ''' language as a plain integer.
    ''' </summary>
    Public Function dbCmdSelectPlantasVigentesSegunFecha(ByVal iIdioma As Integer, _
                                                         ByVal dtFechaEntrada As Date) As String
        Dim sbSql As System.Text.StringBuilder

        Try
            sbSql = New System.Text.StringBuilder

            sbSql.Append("SELECT T.id_Tipo_Planta, I.nombre ")
            sbSql.Append("FROM Tipos_Baremacion_Plantas T ")
            sbSql.Append("INNER JOIN Tipos_Baremacion_Plantas_Idiomas I ON T.Id_Tipo_Planta = I.Id_Tipo_Planta ")

            sbSql.Append(" WHERE id_Idioma = " & iIdioma & " ")
            sbSql.Append(" AND ")

            ' Both bounds are strict. Example: an entry date equal to Fecha_Inicial, or equal to
            ' Fecha_Final, excludes that plant type. A null Fecha_Final leaves the range open.
            sbSql.Append("(( Fecha_Inicial < " & Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " )")
            sbSql.Append(" AND( Fecha_Final is NULL ")
            sbSql.Append(" OR Fecha_Final > " & Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " ))")
            sbSql.Append(" ORDER BY T.id_Tipo_Planta")


            Return sbSql.ToString

        Catch ex As Exception
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the tipología's first three columns, joined, start with the configured
    ''' setting. If the setting is missing or no row is found, the result stays False.
    ''' </summary>
    Private Function bCompruebaEsObligatorioNumViviendasSegunTipologia(ByVal id_tipologia As Integer) As Boolean
        Dim dsTipologia As DataSet
        Dim cachebd As CacheBDCliente
        Dim sTipologia As String
        Dim sConfig As String

        Try
            dsTipologia = New DataSet
            cachebd = New CacheBDCliente
            ' Fills a local dataset through the client cache with the single tipología row. Only
            ' the first row's first three columns are used.
            cachebd.DameTablaSelect(dsTipologia, TIPOS_EXPEDIENTES_TIPOLOGIAS, sQueryTiposDeTipologia(id_tipologia))
            If Not dsTipologia Is Nothing Then
                If dsTipologia.Tables(0).Rows.Count > 0 Then
                    sTipologia = IsNull(dsTipologia.Tables(0).Rows(0).Item(0), "").ToString() & _
                                 IsNull(dsTipologia.Tables(0).Rows(0).Item(1), "").ToString() & _
                                 IsNull(dsTipologia.Tables(0).Rows(0).Item(2), "").ToString()
                    ' A missing setting gives Nothing, and the result then stays at its default
                    ' False.
                    sConfig = CStr(System.Configuration.ConfigurationSettings.AppSettings(KEY_TIPOLOGIAS_OBLIGATORIO_VIVIENDAS))
                    If Not sConfig Is Nothing Then
                        ' The setting is matched as a prefix of the three joined columns, with
                        ' nulls counting as empty. Example: columns "AB", "C" and null give
                        ' "ABC", which matches a setting of "AB". A joined text shorter than
                        ' the setting does not match.
                        If sTipologia.Length >= sConfig.Length AndAlso sTipologia.Substring(0, sConfig.Length) = sConfig Then
                            bCompruebaEsObligatorioNumViviendasSegunTipologia = True
                        End If
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            cachebd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the setting lists document types and the server query finds this title
    ''' among them. A missing or empty setting gives False without any query, because Nothing
    ''' compares equal to "" here.
    ''' </summary>
    Private Function bCompruebaEsObligatorioViviendasSegunTitulo(ByVal idTipoDocumentoTitulo As Integer) As Boolean
        Dim dsTipos As DataSet
        Dim cachebd As CacheBDCliente
        Dim sConfig As String

        Try
            dsTipos = New DataSet
            cachebd = New CacheBDCliente
            sConfig = CStr(System.Configuration.ConfigurationSettings.AppSettings(Me.TIPOS_DOCUMENTOS_VIVIENDAS_OBLIGATORIAS))
            If sConfig <> "" Then
                ' The title id and the configured text are both passed as strings to the query
                ' builder. The function only checks whether any row comes back.
                cachebd.DameTablaSelect(dsTipos, "TIPOS_Documentos_Titulos", sQueryEstaIdTipoDocumentoTituloEnTipos(CStr(idTipoDocumentoTitulo), sConfig))
                If Not dsTipos Is Nothing Then
                    If dsTipos.Tables(0).Rows.Count > 0 Then
                        bCompruebaEsObligatorioViviendasSegunTitulo = True
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            cachebd = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The default result is True: PEM counts as mandatory unless the title is found through the
    ''' configured not-mandatory list. A missing or empty setting keeps True.
    ''' </summary>
    Private Function bCompruebaEsObligatorioPEMSegunTitulo(ByVal idTipoDocumentoTitulo As Integer) As Boolean
        Dim dsTipos As DataSet
        Dim cachebd As CacheBDCliente
        Dim sConfig As String

        Try
            bCompruebaEsObligatorioPEMSegunTitulo = True
            dsTipos = New DataSet
            cachebd = New CacheBDCliente
            sConfig = ""
            sConfig = CStr(System.Configuration.ConfigurationSettings.AppSettings(KEY_TIPOS_DOCUMENTOS_PEM_NO_OBLIGATORIO))
            If sConfig <> "" Then
                cachebd.DameTablaSelect(dsTipos, "TIPOS_Documentos_Titulos_Pem_Obligatorio", sQueryEstaIdTipoDocumentoTituloEnIdTipos(CStr(idTipoDocumentoTitulo), sConfig))
                If Not dsTipos Is Nothing Then
                    If dsTipos.Tables(0).Rows.Count > 0 Then
                        ' A match clears the flag. Example: if the setting is non-empty and the
                        ' query for this title returns one row, the result is False.
                        bCompruebaEsObligatorioPEMSegunTitulo = False
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Call Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            cachebd = Nothing
        End Try
    End Function

End Class
