Imports Generic
Imports Generic.Log
Imports Gui
Imports UtilityForms
Imports Generic.ServiceComponents
Imports Gui.Forms
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor

Partial Public Class FormDatosTecnicosCode

#Region " -   Campos  "

    ' Id. del expediente
    ' Id. del documento

    ' Id. del tipo de documento en otorgado Titulo

    'variable global que miramos para comprobaciones de la pantalla

#End Region

#Region "    Comprobaciones previas    "

    ''' <summary>
    ''' Comprueba que los datos introducidos sean coherentes.
    ''' </summary>
    ''' <returns>Boolean.</returns>
    Private Function CompruebaCalculoConValoresControles() As Boolean

        Dim cdv As Double, precio As Double
        Dim db As New Dictionary(Of String, Double)

        Try
            'Si estamos en Estudio las comprobaciones siempre serán ciertas. No es necesario que se calcule la complejidad
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                'Calculamos la complejidad
                db = CalculaComplejidad()

                ' Both values are rounded to 2 decimals before they are compared with the text
                ' boxes, so a freshly calculated result always matches what
                ' ActualizarDatosComplejidad wrote there.
                cdv = Utilities.Round(db.Item("Complejidad"), 2)
                precio = Utilities.Round(db.Item("Precio"), 2)

                'Si la complejidad o el precio originales no concuerdan con lo mostrados
                'en el formulario, es que se está intentando hacer un cambio NO autorizado
                'ya que el código del motivo de modificación del Cdv o Precio no se ha 
                'informado.
                If ((m_oFrm.txtCdv.DecimalNumber <> cdv) OrElse _
                    ((m_oFrm.txtPrecio.DecimalNumber <> precio) AndAlso _
                    (m_oFrm.comboMotivo.SelectedValue Is Nothing))) Then

                    WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextMessageCalculoComplejidadNoConcuerda"))
                    Return False

                Else
                    Return True

                End If

            Else
                Return True
            End If


        Catch exLog As LogSavedException
            ' A LogSavedException was already logged, so it is passed on unchanged. Any other
            ' exception is logged remotely once and replaced by a LogSavedException, so callers
            ' never log it twice.
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Función que comprueba los datos introducidos.
    ''' </summary>
    ''' <returns>Boolean. True indica que se han introducido todos los datos correctamente.</returns>
    Private Function ComprobarDatos() As Boolean

        Dim iError As Integer
        Dim bEsPosibleTenerExcesoSuperficiesNoSustanciales As Boolean


        Try
            'Comprobamos si existen errores con la tipologia de la modificacion del visado.
            If m_oFrm.GroupBoxTiposModificaciones.Visible Then
                ' Plain And evaluates every operand. A choice is only demanded when both radio
                ' buttons and their group are visible.
                If m_oFrm.GroupBoxSustanciales.Visible And m_oFrm.rbtModificacionesSustanciales.Visible And _
                    m_oFrm.rbtModificacionesNoSustanciales.Visible And _
                    Not m_oFrm.rbtModificacionesSustanciales.Checked AndAlso _
                    Not m_oFrm.rbtModificacionesNoSustanciales.Checked Then


                    WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextErrorTiposModificaciones"))
                    Return False
                End If
            End If

            'Si el visado es de tipo de obra edificación debe tener marcada al menos una opción en la pestaña
            'de tipos de obra o elementos singulares dependiendo si es edificación o no
            If m_oFrm.GroupBoxTipoObra.Visible Then

                If m_oFrm.chkEdificacion.Checked Then

                    ''Comprobar si se están introduciendo valores no permitidos en Memorias de obras menores
                    If Not bCompruebaMemoriaObrasMenores() Then

                        WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextMessageComprobacionTipoObraMemoriaObrasMenores"))
                        ' bCompruebaMemoriaObrasMenores may have just changed the checkboxes, so
                        ' the form is repainted before returning.
                        Me.m_oFrm.Refresh()
                        Return False
                    End If

                    'Su pestaña de tipos de obra debe tener marcada al menos una opción
                    If Not (m_oFrm.chkObraNueva.Checked Or _
                        m_oFrm.chkReformaCompleta.Checked Or _
                        m_oFrm.chkReformaParcial.Checked Or _
                        m_oFrm.chkCambioUso.Checked) Then

                        If Not m_oFrm.chkDemolicionParcial.Checked Then


                            WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextErrorEdificacion"))
                            Return False
                        Else

                            WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextErrorDemolicionParcial"))
                            ' Partial demolition on its own is rejected, and obra nueva is checked
                            ' for the user. Validation still fails, so the user has to confirm
                            ' again.
                            m_oFrm.chkObraNueva.Checked = True
                            Return False
                        End If
                    End If

                    'Si es reforma parcial debe tener al menos marcada una de las instalaciones
                    If m_oFrm.chkReformaParcial.Checked Then
                        If m_oFrm.checkedListReformasParciales.CheckedItems.Count = 0 Then


                            WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextErrorReformasParciales"))
                            Return False
                        Else
                            'Si es necesario tipo instalación debe estar visible y marcada una de las opciones.
                            If m_oFrm.chkReformaParcial.Checked And m_oFrm.CheckedListTiposInstalaciones.Visible Then
                                If m_oFrm.CheckedListTiposInstalaciones.CheckedItems.Count = 0 Then


                                    WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextErrorTipoinstalaciones"))
                                    Return False
                                End If
                            End If
                        End If
                    End If

                    'Si hay marcada una opción de elementos singulares debe tener también uno marcado.
                    If m_oFrm.chkElementosSingulares.Checked Then
                        If m_oFrm.CheckedListElementosSingulares.CheckedItems.Count = 0 Then

                            WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextErrorElementosSingulares"))
                            Return False
                        End If
                    End If
                Else

                    'Si estamos en un documento de tipo de obra instalación tiene que estar el elemento singular marcado


                    If Not m_oFrm.chkElementosSingulares.Checked Then

                        WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextErrorTipoObra"))
                        Return False

                    End If

                    Dim sDocumentosQuePermitenElementosSingulares As String = _
                        System.Configuration.ConfigurationSettings.AppSettings(KEY_DOCUMENTOS_PERMITEN_ELEMENTOS_SINGULARES).ToString

                    ' The setting is searched for the id followed by a comma, so every id in the
                    ' list needs a trailing comma, including the last one. For example, "12,53,"
                    ' matches 53 but "12,53" does not. If the key is missing, ToString fails and
                    ' ends up as a LogSavedException.
                    If ("," & sDocumentosQuePermitenElementosSingulares).IndexOf("," & CStr(Me.m_iIdTipoDocumentoTitulo) & ",") <> -1 Then
                        If m_oFrm.CheckedListElementosSingulares.CheckedItems.Count = 0 Then

                            WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextErrorElementosSingulares"))
                            Return False
                        End If

                    Else

                        WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextMessageDocumentoNoPermiteElementosSingulares"))
                        Return False

                    End If

                End If

            End If

            ' Takes the first row for the current title type, so that row must exist in the
            ' DocumentosTitulos table. Surfaces are only required when Proporcion_Pe is greater
            ' than zero.
            If (m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Select( _
                            "Id_Tipo_Documento_Titulo = " & m_iIdTipoDocumentoTitulo)(0))("Proporcion_Pe") > 0 Then

                'Si estamos en un visado de nueva creación o es una modificacion de tipo sustancial
                'la proporcion_Pe es >0 y la edificación, debe de tener obligatoriamente superficies.
                'No basta con ponerle el check de no requieren revision porque sinó estariamos llenando
                'de documentos la tabla de superficies al daprobar y como son no requieren revision
                'con uplan 2000 la tercera condicion de que no esta marcada no requieren revision normativa
                'no llega a ejecutarse, falseando su valor.
                If (Me.m_oFrm.CheckBoxNuevoDocumento.Checked OrElse _
                        (Me.m_oFrm.CheckBoxModificacions.Checked AndAlso _
                            Me.m_oFrm.CheckBoxCambiosEdif.Checked AndAlso _
                            Me.m_oFrm.rbtModificacionesSustanciales.Checked)) Then

                    bEsPosibleTenerExcesoSuperficiesNoSustanciales = True

                End If

                'En el caso de que la modificación de naturaleza sustancial sin embargo sea por cambios en instalaciones
                'y/o elementos singulares y que por lo tanto el documento en realidad no afecte a la edificación sí
                'permitiremos que  pueda no haber superficies.
                Dim bTieneSolamenteReformasParciales As Boolean
                If m_oFrm.chkObraNueva.Checked OrElse _
                        m_oFrm.chkCambioUso.Checked Then

                    bTieneSolamenteReformasParciales = False

                Else

                    'Si es reforma parcial pero no ha afectado a elementos con dificultad fija

                    bTieneSolamenteReformasParciales = (dCalculoSoloReformasParcialesDeElementosConDificultadFija(Nothing) > 0)

                End If

                ' The surface requirement is dropped when only partial reforms are involved,
                ' meaning dCalculoSoloReformasParcialesDeElementosConDificultadFija returned a
                ' value above zero.
                If bEsPosibleTenerExcesoSuperficiesNoSustanciales And _
                    bTieneSolamenteReformasParciales Then

                    bEsPosibleTenerExcesoSuperficiesNoSustanciales = False
                End If


                'Si se trata de una modificacion sustancial debe ser para cambios en la edificación. No para instalaciones
                'y/o elementos singulares
                If bEsPosibleTenerExcesoSuperficiesNoSustanciales And _
                    (m_oFrm.chkElementosSingulares.Checked AndAlso _
                        Not m_oFrm.chkEdificacion.Checked) Then

                    bEsPosibleTenerExcesoSuperficiesNoSustanciales = False
                End If

                ' AndAlso means CalculaSuperficie only runs when surfaces are required. An empty
                ' grid and a zero total surface are both rejected.
                If bEsPosibleTenerExcesoSuperficiesNoSustanciales AndAlso _
                    (CType(m_oFrm.GridSuperficies, Gui.Forms.WinDataGrid).Binder.RecordCount = 0 OrElse _
                    CalculaSuperficie() = 0) Then


                    WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextErrorIntroducirSuperficies"))
                    Return False
                End If
            End If

            If m_oFrm.chkObraNueva.Checked AndAlso (m_oFrm.chkReformaCompleta.Checked Or m_oFrm.chkReformaParcial.Checked) Then

                'Si estamos en obra nueva, reforma completa o reforma parcial tiene que haber superficies marcadas como 
                'que son reformas, si solo hay una y es la de demolicion no se cumple la condicion.
                Dim r As Data.DataRow() = m_dtDatosTecnicosAdaptado.Select("Es_Reforma = 0 AND Fecha_Eliminacion IS NULL")

                If r.Length > 0 Then

                    Dim t As Data.DataRow() = m_dtDatosTecnicosAdaptado.Select("Es_Reforma = 1 AND Fecha_Eliminacion IS NULL")
                    If t.Length = 0 Then

                        'Como es reforma parcial si hay alguna superficie que sea de elemento con dificultad fija esta
                        'si que debe estar marcada como que es reforma pues en caso contrario no se va a calcular.
                        'Si no hay ninguna superficie marcada como reforma que identifiquemos como de elementos con dificultad
                        'fija entonces no hay que obligarle a que marque ningun reforma, da igual que sea reforma completa
                        'u obra nueva porque de todos modos no se calculara ninguna superficie
                        If dCalculoSoloReformasParcialesDeElementosConDificultadFija(Nothing) = 0 Then

                            WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextErrorMarcarEsReforma"))
                            Try
                                ' Row 1, column 12 is the first line of the Es_Reforma column. Any
                                ' failure to move the cursor is ignored so that the validation
                                ' still returns False.
                                CType(m_oFrm.GridSuperficies, Gui.Forms.WinDataGrid).CurrentCell.MoveTo(1, 12)
                            Catch ex As Exception
                            End Try

                            Return False
                        End If
                    End If

                Else

                    WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextErrorMarcarObraNueva"))
                    Try
                        CType(m_oFrm.GridSuperficies, Gui.Forms.WinDataGrid).CurrentCell.MoveTo(1, 12)
                    Catch ex As Exception
                    End Try
                    Return False
                End If
            End If

            If m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Checked Then

                'Si el documento es no requieren revision normativa debe tener marcada al menos ua superficie
                'como que no requiere revision normativa
                Dim r As Data.DataRow() = m_dtDatosTecnicosAdaptado.Select("Es_sup_no_requiere_rev_normativa = 1 AND Fecha_Eliminacion IS NULL")
                If r.Length = 0 Then


                    WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextErrorMarcarNoRequierenRevisionNormativa"))
                    Try
                        ' Column 13 holds the flag for surfaces that do not require regulatory
                        ' review.
                        CType(m_oFrm.GridSuperficies, Gui.Forms.WinDataGrid).CurrentCell.MoveTo(1, 13)
                    Catch ex As Exception
                    End Try
                    Return False
                End If
            End If

            'Comprobar si se está introduciendo un valor anormalmente elevado en el campo "Número Plantas"
            iError = iCompruebaEnGridValorNumPlantasAnormalmenteElevado()
            ' iError is the 1-based grid row of the last line with more than 10 floors, and 0
            ' means none. Answering No accepts the value and validation continues.
            If iError <> 0 Then
                If WinMsgForm.ShowQuestion( _
                   Resources.ResourcesPool.GetString("TextMessageNumeroMaximoComunPlantasLineaSuperficieSuperado"), _
                   MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                    'Mover el CurrentCell a la última línea de superficie tecleada donde se 
                    'haya introducido un valor anormalmente elevado en el campo "Número Plantas".
                    CType(Me.m_oFrm.GridSuperficies, Gui.Forms.WinDataGrid).CurrentCell.MoveTo(iError, 10)
                    CType(Me.m_oFrm.GridSuperficies, Gui.Forms.WinDataGrid).Focus()
                    Return False
                End If
            End If


            Return True

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    Private Function iCompruebaEnGridValorNumPlantasAnormalmenteElevado() As Integer

        Dim i As Integer
        Dim iLineaAdmitida As Integer

        Try

            ' Obtenemos la cantidad de registros en el grid de SuperfcieS
            With CType(Me.m_oFrm.GridSuperficies, Gui.Forms.WinDataGrid)

                ' Grid rows are 1-based, so record i is at row i + 1. The loop keeps overwriting
                ' the result, which leaves the last offending line. For example, values 12 in row
                ' 2 and 15 in row 5 return 5. A value of exactly 10 is accepted.
                For i = 0 To .Binder.RecordCount - 1
                    If IsNumeric(.Item(i + 1, 10).CellValue) Then
                        If .Item(i + 1, 10).CellValue > 10 Then
                            iLineaAdmitida = i + 1
                        End If

                    End If
                Next
            End With

            Return iLineaAdmitida

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    Private Function bCompruebaMemoriaObrasMenores() As Boolean

        Dim sStrReformasParcialesNoPermitidas As String
        Dim iIndice As Integer
        Dim iIdReformaParcial As Integer
        Dim bTipoObraMemoriaObrasMenoresCorrecto As Boolean

        Try
            bTipoObraMemoriaObrasMenoresCorrecto = True

            'Si es el tipo de documento Memoria de obras menores 
            If m_iIdTipoDocumentoTitulo = 53 Then
                If Me.m_oFrm.chkEdificacion.Checked Then

                    'Como el visado Memoria de Obras Menores realmente comparten parte de los datos
                    'de la tabla de visados de licencia con la tabla de visados presentados (entre ellas precisamente
                    'la tabla de reformas parciales) no se deberá permitir introducir Demolicion Parcial, Obra Nueva y Reformas 
                    'Completas, y cuando se trata de Reformas Parciales solo se permitirán las Instalaciones que aparecen como
                    'No Permitidas en el Web.Config

                    'Obtener la cadena de Reformas Parciales no permitidas en MEMORIA DE OBRAS MENORES que está incluida en el Web.Config
                    sStrReformasParcialesNoPermitidas = System.Configuration.ConfigurationSettings.AppSettings(KEY_REFORMAS_PARCIALES_NO_PERMITIDAS_EN_MEMORIAS_OBRA_MENORES)
                    ' y comprobar si se han introducido valores no permitidos

                    If m_oFrm.chkDemolicionParcial.Checked Or _
                       Me.m_oFrm.chkObraNueva.Checked Or _
                       Me.m_oFrm.chkReformaCompleta.Checked Or _
                       Me.m_oFrm.chkCambioUso.Checked Then

                        ' Demolition, new work, complete reform or change of use each make the
                        ' document incorrect.
                        bTipoObraMemoriaObrasMenoresCorrecto = False

                    ElseIf m_oFrm.chkReformaParcial.Checked Then

                        ' reforma parcial hemos de buscar todas las que no esten permitidas.

                        For iIndice = 0 To (m_oFrm.checkedListReformasParciales.CheckedItems.Count - 1)
                            iIdReformaParcial = CInt(m_oFrm.checkedListReformasParciales.CheckedItems(iIndice)("Id_Reforma_Parcial"))
                            ' si se han seleccionado Reformas Parciales no Permitidas, se cargan los valores adecuados
                            If ("," & sStrReformasParcialesNoPermitidas).IndexOf("," & iIdReformaParcial.ToString & ",") <> -1 Then

                                bTipoObraMemoriaObrasMenoresCorrecto = False

                            End If
                        Next

                    Else

                        'Si es el tipo de documento Memoria de la Obras Menores y no se han elegido valores NO PERMITIDOS 
                        'para sus tablas reformas parciales (lo que sin duda es un error) se obliga la selección como 
                        'Tipo de obra de reforma Parcial y las posibles Reformas Parciales que hay en las tablas del 
                        'programa (es decir todas que no están señaladas como "No Permitidas")

                        bTipoObraMemoriaObrasMenoresCorrecto = False
                    End If

                    'Si NO se han introducido los valores NO PERMITIDOS PARA MEMORIA DE OBRAS MENORES
                    'se coloca en el formulario, SIN REFRESAR TODAVÍA, la opción de Reformas Parciales y
                    ' las Reformas Parciales que OFRECE EL PROGRAMA
                    ' PARA ESTE TIPO DE DOCUMENTO CUANDO SE PINCHE EN EL REFRESCAR se formatearan adecuadamente
                    ' las Reformas Parciales Seleccionadas.

                    If Not bTipoObraMemoriaObrasMenoresCorrecto Then

                        'Cambiar valores en formulario
                        m_oFrm.chkObraNueva.Checked = False
                        m_oFrm.chkReformaCompleta.Checked = False
                        m_oFrm.chkDemolicionParcial.Checked = False
                        m_oFrm.chkReformaParcial.Checked = True

                    End If

                End If
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        ' Exceptions are always rethrown above, so this line is only reached on the normal path.
        Return bTipoObraMemoriaObrasMenoresCorrecto

    End Function

    ''' <summary>
    ''' Looks at the first row only. DBNull in either column counts as not fixed. If the dataset or
    ''' table is Nothing, no Return runs and the function yields False.
    ''' </summary>
    Private Function bTieneComplejidadOPrecioFijo() As Boolean

        Dim r As DataRow

        Try

            If Not m_dSetDatosTecnicos Is Nothing Then
                If Not m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS) Is Nothing Then
                    With m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS)

                        r = .Rows(0)

                        If ((r.Item("Precio_Fijo") IsNot System.DBNull.Value AndAlso r.Item("Precio_Fijo") = 1) Or _
                            (r.Item("Dificultad_Fija") IsNot System.DBNull.Value AndAlso r.Item("Dificultad_Fija") = 1)) Then

                            Return True
                        Else

                            Return False

                        End If

                    End With
                End If
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    Private Sub ComprobarComplejidadYPrecioFijos()

        Dim r As DataRow

        Try

            With m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS)

                ' Reads the first row of the title-type table, so that table must contain at least
                ' one row.
                r = .Rows(0)
                'comprobamos si el tipo de documento tiene Precio Fijo
                If r.Item("Precio_Fijo") = 1 Then
                    m_bPrecioFijo = True
                Else
                    m_bPrecioFijo = False
                End If
                If r.Item("Dificultad_Fija") = 1 Then
                    m_bDificultadFija = True
                Else
                    m_bDificultadFija = False
                End If

            End With

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region " ESTADOS DEL DOCUMENTO "


    ''' <summary>
    ''' Inserta estado Baremacion Confirmada
    ''' </summary>
    Private Sub InsertarEstadoBaremacionConfirmada()
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento

        Try
            oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento()
            ' The state is recorded under the connected user for this document and file.
            oDocumento.InsertarEstadoDocumento(m_iIdDocumento, m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Baremado, _
                New Object() {EstadoDeUsuario.UsuarioConectado})

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The server component reference is released whether or not the call failed.
            oDocumento = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Borra estado Baremacion Confirmada
    ''' </summary>
    Private Sub QuitarEstadoBaremacionConfirmada()
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento

        Try
            oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento()
            oDocumento.BorraEstadoDocumento(m_iIdDocumento, m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Baremado, _
                New Object() {EstadoDeUsuario.UsuarioConectado})

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try

    End Sub


    Private Sub MostrarConfirmacionBaremacion(ByVal bMostrar As Boolean)

        Try
            Me.m_oFrm.labelConfirmacion.Visible = bMostrar
            Me.m_oFrm.pictureConfirmacion.Visible = bMostrar
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' In study mode the confirm menu is left as it is. Otherwise confirming is enabled
                ' only while the fee calculation is not yet confirmed.
                m_oFrm.m_oWCMConfirmarBaremacion.Enabled = (Not bMostrar)
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Private Sub ComprobarConfirmacionBaremacion()

        Try

            ' If the table is empty, the flag and the display keep their previous values. A value
            ' of 0 means not confirmed and any other value means confirmed.
            If m_dSetDatosTecnicos.Tables("Baremacion_Confirmacion").Rows.Count > 0 Then
                If m_dSetDatosTecnicos.Tables("Baremacion_Confirmacion").Rows(0).Item(0) = 0 Then
                    m_bBaremacionConfirmada = False
                    MostrarConfirmacionBaremacion(False)
                Else
                    m_bBaremacionConfirmada = True
                    MostrarConfirmacionBaremacion(True)

                    ' Deshabilitar gestiones (edición superficies, documentos) si la baremación ha sido confirmada
                    'Deshabilitar edicion 
                    m_oFrm.m_oWCMEditarSuperficies.Enabled = False
                End If
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub ComprobarConfirmacionDatosEconomicosYVisado()

        Try
            ' Each state table follows the same rule: an empty table keeps the previous flag, 0
            ' means false and any other value means true.
            If m_dSetDatosTecnicos.Tables("Documento_Visado").Rows.Count > 0 Then
                If m_dSetDatosTecnicos.Tables("Documento_Visado").Rows(0).Item(0) = 0 Then
                    m_bDocumentoVisado = False
                Else
                    m_bDocumentoVisado = True
                End If
            End If

            If m_dSetDatosTecnicos.Tables("Documento_DatosEconomicos_Introducidos").Rows.Count > 0 Then
                If m_dSetDatosTecnicos.Tables("Documento_DatosEconomicos_Introducidos").Rows(0).Item(0) = 0 Then
                    m_bDocumentoDatosEconomicos = False
                Else
                    m_bDocumentoDatosEconomicos = True
                End If
            End If

            If m_dSetDatosTecnicos.Tables("Documento_EnTramite").Rows.Count > 0 Then
                If m_dSetDatosTecnicos.Tables("Documento_EnTramite").Rows(0).Item(0) = 0 Then
                    m_bDocumentoEnTramite = False
                Else
                    m_bDocumentoEnTramite = True
                End If
            End If

            If m_dSetDatosTecnicos.Tables("Documento_Tramitado").Rows.Count > 0 Then
                If m_dSetDatosTecnicos.Tables("Documento_Tramitado").Rows(0).Item(0) = 0 Then
                    m_bDocumentoTramitado = False
                Else
                    m_bDocumentoTramitado = True
                End If
            End If

            ' This table is read without a row count check, so it must always contain a row. Its
            ' first value is used as a Boolean.
            If m_dSetDatosTecnicos.Tables("Baremacion_Conceptos_Cobrados").Rows(0).Item(0) Then
                m_bDocumentoCobrado = True
            Else
                m_bDocumentoCobrado = False
            End If

            ' Any fee row at all means a fee calculation exists.
            If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Count > 0 Then
                m_bHayBaremacion = True
            Else
                m_bHayBaremacion = False
            End If

            ' Must run after the flags above are set, because the menu icons are taken from them.
            ComprobarMenuDatosEconomicosVisado()

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub ComprobarMenuDatosEconomicosVisado()

        Try
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                If m_bDocumentoDatosEconomicos = True Then
                    m_oFrm.m_oWCMDatosEconomicos.PictureVisible = True
                    m_oFrm.m_oWCMDatosEconomicos.Refresh()
                Else
                    m_oFrm.m_oWCMDatosEconomicos.PictureVisible = False
                    m_oFrm.m_oWCMDatosEconomicos.Refresh()
                End If
                If m_bDocumentoVisado = True Then
                    m_oFrm.m_oWCMVisar.PictureVisible = True
                    m_oFrm.m_oWCMVisar.Refresh()
                Else
                    m_oFrm.m_oWCMVisar.PictureVisible = False
                    m_oFrm.m_oWCMVisar.Refresh()
                End If
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region " ACTUALIZAR DATOS "

    ''' <summary>
    ''' Actualiza los campos para el cálculo de precio y complejidad
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ActualizarDatosComplejidad()

        Dim dComplejidad As New Dictionary(Of String, Double)

        Try
            ' No recalculation happens while refreshing, switching to query mode or editing the
            ' calculation. This keeps values that are being loaded or typed from being
            ' overwritten.
            If Not m_bRefrescando And Not m_bCambiandoAModoConsulta And Not m_bEditandoCalculo Then
                dComplejidad = CalculaComplejidad()
                m_oFrm.txtCdv.DecimalNumber = Utilities.Round(dComplejidad.Item("Complejidad"), 2)
                m_oFrm.txtPrecio.DecimalNumber = Utilities.Round(dComplejidad.Item("Precio"), 2)
                ' Copying the results into the final fields and clearing the reason leaves a state
                ' that CompruebaCalculoConValoresControles accepts.
                m_oFrm.txtCdvFinal.DecimalNumber = m_oFrm.txtCdv.DecimalNumber
                m_oFrm.txtPrecioFinal.DecimalNumber = m_oFrm.txtPrecio.DecimalNumber
                m_oFrm.comboMotivo.SelectedValue = Nothing

            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "    Mostrar-Ocultar columna Struct    "

    Private Sub MostrarOcultarColumnaGridEsReforma()
        Dim r As DataRow

        Try
            If m_oFrm.chkObraNueva.Checked AndAlso _
                (m_oFrm.chkReformaCompleta.Checked Or m_oFrm.chkReformaParcial.Checked) Then

                ' Column 12 (Es_Reforma) is shown under the same condition that ComprobarDatos
                ' uses to demand reform lines: new work combined with a complete or partial
                ' reform.
                m_oFrm.GridSuperficies.SetColHidden(12, 12, False)

            Else

                m_oFrm.GridSuperficies.SetColHidden(12, 12, True)

                ' When the column is hidden and the form is read-only with surface editing
                ' disabled, Es_Reforma is set the same way on every line. It becomes 1 if any
                ' reform is checked and 0 otherwise.
                If (Not m_oFrm.m_oWCMEditarSuperficies.Enabled And _
                    (m_oFrm.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.View)) Then

                    For Each r In m_dtDatosTecnicosAdaptado.Rows
                        ' Deleted rows are skipped because ADO.NET throws when the fields of a
                        ' deleted DataRow are accessed.
                        If Not r.RowState = DataRowState.Deleted Then
                            If m_oFrm.chkReformaCompleta.Checked Or m_oFrm.chkReformaParcial.Checked Then
                                r("Es_Reforma") = 1
                            Else

                                r("Es_Reforma") = 0
                            End If
                        End If

                    Next

                End If

            End If


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region


End Class
