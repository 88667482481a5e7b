Imports Generic
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades

Partial Public Class FormDatosTecnicosCode

#Region "Atributos"

    'Id del tipo de documento visado seleccionado
    'Id del tipo de trabajo (visado o certificado)

#End Region

#Region "Constantes"

#End Region

#Region "Funciones Privadas"

    ''' <summary>
    ''' Fills the controls from m_dSetDatosTecnicos. The original locations are loaded first
    ''' because the shift computed below relies on them.
    ''' </summary>
    Private Sub RellenarControles()
        Try
            'Se establecen los valores correctos en tema emplazamientos originales
            CargarEmplazamientosOriginales()


            'Si estamos en una modificacion afecta-sustancial ponemos visibles los 2 radio botones de Si/No
            If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES) Is Nothing Then
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0 Then
                    ' Modificaciones and Afectan_Edificacion must be non-null; CInt on DBNull
                    ' throws and the whole fill is aborted through the catch below.
                    If CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Modificaciones")) = 1 Then
                        If CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Afectan_Edificacion")) = 1 Then

                            m_oFrm.GroupBoxSustanciales.Visible = True
                            m_oFrm.rbtModificacionesNoSustanciales.Visible = True
                            m_oFrm.rbtModificacionesSustanciales.Visible = True

                            ' Sustancial may be null, and then neither option is preselected.
                            ' A value other than 0 or 1 leaves the radio buttons as they were.
                            If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Sustancial") IsNot DBNull.Value Then
                                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Sustancial") = 1 Then
                                    m_oFrm.rbtModificacionesSustanciales.Checked = True
                                ElseIf m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Sustancial") = 0 Then
                                    m_oFrm.rbtModificacionesNoSustanciales.Checked = True
                                End If
                            Else
                                m_oFrm.rbtModificacionesNoSustanciales.Checked = False
                                m_oFrm.rbtModificacionesSustanciales.Checked = False
                            End If
                        Else
                            ' Hides the group and also unchecks both options, so no stale
                            ' choice remains when modifications do not affect the building.
                            OcultarMostrarGroupBoxSustancial(False)
                        End If
                    Else
                        OcultarMostrarGroupBoxSustancial(False)
                    End If
                Else
                    OcultarMostrarGroupBoxSustancial(False)
                End If
            Else
                OcultarMostrarGroupBoxSustancial(False)
            End If

            'Cargamos el titulo en el frame de los checkBoxes de tipos modificaciones
            Me.m_oFrm.GroupBoxTiposModificaciones.text = ResourcesPool.GetString("TextTipoDocumentoReg") & ": " & m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0)("titulo")

            'Rellenar Modificaciones.
            'Ponemos los checkboxes de modificaciones seleccionados o no segun la tabla
            RellenarCheckBoxTiposDocumentoModificaciones()

            ' Accumulates how far the lower group boxes must move up, adding the vertical gap
            ' each hidden box leaves. It starts at zero when nothing is hidden.
            Dim iDesplazamientoComprobadas As Integer
            If bTieneComplejidadOPrecioFijo() Then

                'TIENE COMPLEJIDAD
                Me.m_oFrm.GroupBoxDocumentacionParcial.Visible = False
                Me.m_oFrm.GroupBoxTipoObra.Visible = False
                ' Both Documentacion Parcial and Tipo Obra are hidden here, so the shift is
                ' the whole gap from the top of Documentacion Parcial to the top of
                ' Superficies. For example, tops at 120 and 300 give a shift of 180.
                iDesplazamientoComprobadas = Me.m_oFrm.groupboxsuperfcies.Location.y - Me.m_oFrm.GroupBoxDocumentacionParcial.Location.y

                ' Adds the gap between Superficies and groupDatos, measured from the current
                ' positions, when surfaces are not required.
                If Not bRequiereSuperficies() Then
                    'no requiere superficies, quitamos el Groupboxsuperficies
                    iDesplazamientoComprobadas = iDesplazamientoComprobadas + m_oFrm.groupDatos.Location.y - Me.m_oFrm.groupboxsuperfcies.Location.y
                    Me.m_oFrm.groupboxsuperfcies.Visible = False
                Else
                    m_oFrm.groupboxsuperfcies.Visible = True
                End If

            Else

                'NO TIENE COMPLEJIDAD
                iDesplazamientoComprobadas = 0
                ' With the modification types box hidden, the shift starts with the design gap
                ' between it and Documentacion Parcial.
                If m_oFrm.GroupBoxTiposModificaciones.Visible = False Then
                    'Mantenemos la misma distancia (diferencia de distancia que hay entre los groupbox) que hay en el diseño
                    iDesplazamientoComprobadas = m_GroupBoxDocumentacionParcialLocationYOriginal - m_GroupBoxTiposModificacionesLocationYOriginal
                End If

                'Mostramos o ocultamos el CheckedListBox de las documentaciones parciales visadas
                If CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Select("Id_Tipo_Documento_Titulo = " & m_iIdTipoDocumentoTitulo)(0)("Permite_Documentacion_Previa_Visada")) = 1 Then
                    ' The Select above takes the first row whose Id_Tipo_Documento_Titulo
                    ' equals m_iIdTipoDocumentoTitulo. If no row matches, the index throws,
                    ' and the error is logged and rethrown as LogSavedException.
                    Me.m_oFrm.GroupBoxDocumentacionParcial.Visible = True
                    ' CheckBoxNuevoDocumento was set by
                    ' RellenarCheckBoxTiposDocumentoModificaciones above, so that call must
                    ' stay before this block. When there is no stored modifications row it is
                    ' checked, and the group stays visible if the title allows it.
                    If Me.m_oFrm.CheckBoxNuevoDocumento.Checked = False Then
                        If Me.m_oFrm.GroupBoxDocumentacionParcial.Visible Then
                            Me.m_oFrm.GroupBoxDocumentacionParcial.Visible = False
                            iDesplazamientoComprobadas = iDesplazamientoComprobadas + m_GroupBoxTipoObraLocationYOriginal - m_GroupBoxDocumentacionParcialLocationYOriginal
                        End If
                    Else
                        Me.m_oFrm.GroupBoxDocumentacionParcial.Visible = True
                    End If
                Else
                    Me.m_oFrm.GroupBoxDocumentacionParcial.Visible = False
                    iDesplazamientoComprobadas = iDesplazamientoComprobadas + m_GroupBoxTipoObraLocationYOriginal - m_GroupBoxDocumentacionParcialLocationYOriginal
                End If

                CargarCheckListDocumentacionVisada()


                'Mostramos o ocultamos los TiposObra en funcion de la tabla DocumentosTitulos
                If CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Ocultar_Tipo_Obra")) = 1 Then

                    ' Hiding Tipo Obra adds the design gap between it and Superficies.
                    Me.m_oFrm.GroupBoxTipoObra.Visible = False
                    iDesplazamientoComprobadas = iDesplazamientoComprobadas + m_GroupBoxSuperficiesLocationYOriginal - m_GroupBoxTipoObraLocationYOriginal
                Else

                    Me.m_oFrm.GroupBoxTipoObra.Visible = True
                End If

                'Rellenamos los tiposObra
                If Not Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA) Is Nothing Then
                    If Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows.Count > 0 Then

                        ' Every type-of-work column read here must be non-null for CInt.
                        ' Cambio_uso is read only when the title allows change of use.
                        If CInt(Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0)("Edificacion")) = 1 Then

                            Me.m_oFrm.chkEdificacion.Checked = True

                            If CInt(Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0)("Obra_nueva")) = 1 Then
                                Me.m_oFrm.chkObraNueva.Checked = True
                            Else
                                Me.m_oFrm.chkObraNueva.Checked = False
                            End If
                            If CInt(Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0)("Reforma_Completa")) = 1 Then
                                Me.m_oFrm.chkReformaCompleta.Checked = True
                            Else
                                Me.m_oFrm.chkReformaCompleta.Checked = False
                            End If
                            If CInt(Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0)("Reforma_Parcial")) = 1 Then
                                Me.m_oFrm.chkReformaParcial.Checked = True
                            Else
                                Me.m_oFrm.chkReformaParcial.Checked = False
                            End If
                            If CInt(Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0)("Demolicion_Parcial")) = 1 Then
                                Me.m_oFrm.chkDemolicionParcial.Checked = True
                            Else
                                Me.m_oFrm.chkDemolicionParcial.Checked = False
                            End If

                            If CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Permite_Cambio_uso")) = 1 Then
                                m_oFrm.chkCambioUso.Visible = True
                                If CInt(Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0)("Cambio_uso")) = 1 Then
                                    Me.m_oFrm.chkCambioUso.Checked = True
                                Else
                                    Me.m_oFrm.chkCambioUso.Checked = False
                                End If
                            Else
                                m_oFrm.chkCambioUso.Visible = False
                            End If

                        Else
                            ' Without building work, the sub-options and the partial reform
                            ' and installation lists are hidden, not just unchecked.
                            Me.m_oFrm.chkEdificacion.Checked = False

                            Me.m_oFrm.chkObraNueva.Visible = False
                            Me.m_oFrm.chkReformaCompleta.Visible = False
                            Me.m_oFrm.chkReformaParcial.Visible = False
                            Me.m_oFrm.chkDemolicionParcial.Visible = False

                            Me.m_oFrm.chkCambioUso.Visible = False

                            Me.m_oFrm.checkedListReformasParciales.Visible = False
                            Me.m_oFrm.LabelTipoReformaParcial.Visible = False

                            Me.m_oFrm.CheckedListTiposInstalaciones.Visible = False
                            Me.m_oFrm.LabeltipoInstalaciones.Visible = False

                        End If
                    Else
                        ' No stored type-of-work row means no earlier technical data, so the
                        ' defaults are applied instead.
                        ControlesTiposObraValoresIniciales()
                    End If
                Else
                    ControlesTiposObraValoresIniciales()
                End If

                CargarCheckListReformasParciales()
                CargarCheckListReformasParcialesInstalaciones()

                'Rellenamos los elementos singulares
                CargarCheckListElementosSingulares()

                If Not Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES) Is Nothing Then
                    If Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Rows.Count > 0 Then

                        ' Only the first row with Valor = 1 selects the combo value; any
                        ' further marked rows are ignored. The list is loaded above before
                        ' SelectedValue is set.
                        If Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Select("Valor = 1").Length > 0 Then

                            Me.m_oFrm.chkElementosSingulares.Checked = True
                            m_oFrm.cmbElementosSingulares.SelectedValue = CInt(Me.m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Select("Valor = 1")(0)("Id_Elemento_Singular"))

                        Else
                            Me.m_oFrm.chkElementosSingulares.Checked = False

                            ' With no marked singular element the combo is hidden, not just
                            ' left empty.
                            m_oFrm.cmbElementosSingulares.Visible = False

                        End If
                    Else
                        Me.m_oFrm.chkElementosSingulares.Checked = False

                        m_oFrm.cmbElementosSingulares.Visible = False

                    End If
                Else
                    Me.m_oFrm.chkElementosSingulares.Checked = False

                    m_oFrm.cmbElementosSingulares.Visible = False

                End If

                'Ocultamos o mostramos el grupo de datos de superficies

                If Not bRequiereSuperficies() Then
                    'no requiere superficies, quitamos el Groupboxsuperficies
                    iDesplazamientoComprobadas = iDesplazamientoComprobadas + m_oFrm.groupDatos.Location.y - Me.m_oFrm.groupboxsuperfcies.Location.y
                    Me.m_oFrm.groupboxsuperfcies.Visible = False
                Else
                    m_oFrm.groupboxsuperfcies.Visible = True

                    '20130404 Se comprueba si se ha introducido alguna fila en el Grid de superficies de Esta Solicitud con TituloAlegacion_Documento con valor 11=ST
                    'SUPERFICIES QUE NO REQUIEREN REVISION NORMATIVA
                    m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Checked = ComprobarFilaGridSuperficiesNoRequierenRevisionNormativaIntroducidas()
                    MostrarOcultarColumnaGridEsSupNoRequiereRevNormativa()


                End If

            End If

            ' Id 1 is the visado work type. For it the rule comes from the case file typology,
            ' read from the first column of the first row of Expediente_Tipologia, which must
            ' have at least one row.
            If m_iIdTipoTrabajoDocumento = 1 Then 'Visado
                m_bObligatorioEspecificarViviendas = bCompruebaEsObligatorioNumViviendasSegunTipologia(
                                                         CInt(m_dSetDatosTecnicos.Tables("Expediente_Tipologia").Rows(0).Item(0)))
            Else
                m_bObligatorioEspecificarViviendas = bCompruebaEsObligatorioViviendasSegunTitulo(m_iIdTipoDocumentoTitulo)
            End If

            'Por si acaso estuviesemos en el caso de una modificacion cuyo documento NO afecta a la edificacion
            m_bObligatorioEspecificarPEM = bCompruebaEsObligatorioPEMSegunTitulo(m_oFrm.IdTituloDocumento)

            If m_bObligatorioEspecificarViviendas Then
                ' Edition mode 0 is set when the field is mandatory and 1 when it is optional.
                ' The same convention is used for the PEM and affected dwellings fields below.
                m_oFrm.txtNumeroViviendas.CurrentEditionMode = 0
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then m_oFrm.txtPEM.Currenteditionmode = 0
            Else
                m_oFrm.txtNumeroViviendas.CurrentEditionMode = 1
            End If


            ' The affected dwelling count is required only for a modification that affects the
            ' building while the dwelling count itself is mandatory.
            If Not m_dSetDatosTecnicos Is Nothing AndAlso
               Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES) Is Nothing AndAlso
               m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0 AndAlso
               CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Modificaciones")) = 1 AndAlso
               CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Afectan_Edificacion")) = 1 AndAlso
               m_bObligatorioEspecificarViviendas Then

                m_oFrm.txtNumeroViviendasAfectadas.CurrentEditionMode = 0

            Else
                m_oFrm.txtNumeroViviendasAfectadas.CurrentEditionMode = 1
            End If

            If m_bObligatorioEspecificarPEM Then
                m_oFrm.txtPEM.Currenteditionmode = 0
            Else
                m_oFrm.txtPEM.Currenteditionmode = 1
            End If

            ' Apply the accumulated shift only after every group box's visibility has been
            ' decided, so the boxes left visible close up over the hidden ones in a single
            ' move.
            ModificarEmplazamientosOriginales(iDesplazamientoComprobadas)

            Me.m_oFrm.Refresh()

            '20130208 Se comprueba si se ha introducido alguna fila en el Grid de Técnicos Intervinientes con rol de redactor(ID_VISADOROLES=1) o Firma_Titular=1 para mostrar chkDireccionVisada
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' The direction certificate check applies only to title ids 7 and 74 or to
                ' final-of-works certificate titles. When TORNERA is set it is always
                ' hidden and unchecked.
                If m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Id_Tipo_Documento_Titulo") = 7 _
                OrElse m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Id_Tipo_Documento_Titulo") = 74 _
                OrElse SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Id_Tipo_Documento_Titulo")) Then

                    '20150417 **********************************************************************************************************************************
                    'Nuevos datos tecnicos asociados a certificados de Fin de Obra DF, DP, DE y DRA
                    'No queremos que muestre la opcion de poder hacer certificado de fin de obra de direccion o parcial si el que se esta emitiendo ahora
                    'ya tiene certificado final de una direccion con el mismo fin que se esta haciendo, por lo que no requieres superficies
                    Dim oDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                    ' Only the results 0, 1 and 2 change chkDireccionVisada. Any other value
                    ' leaves its checked state, text and visibility untouched.
                    Select Case oDocumento.bExisteDocumentoDeDireccionConEfectosFacturadosOGeneradosEnExpediente(m_iIdExpediente)
                        Case 1 'El expediente ya tiene un certificado final de una direccion y se han generado efectos facturados
                            Me.m_oFrm.chkDireccionVisada.Checked = True
                            Me.m_oFrm.chkDireccionVisada.Text = ResourcesPool.GetString("TextDireccionVisadaEfectosFacturados") 'Es un CERTIFICADO DE DIRECCION Y SE HAN FACTURADO EFECTOS POR OTRO CERTIFICADO
                            Me.m_oFrm.chkDireccionVisada.Visible = True
                        Case 2 'El expediente ya tiene un certificado final de una direccion y se han generado efectos pendientes de facturar
                            Me.m_oFrm.chkDireccionVisada.Checked = True
                            Me.m_oFrm.chkDireccionVisada.Text = ResourcesPool.GetString("TextDireccionVisadaEfectosGenerados") 'Es un CERTIFICADO DE DIRECCION Y NO SE HAN FACTURADO EFECTOS PERO TAMPOCO CORRESPONDE
                            Me.m_oFrm.chkDireccionVisada.Visible = True
                        Case 0 'El expediente no ya tiene un certificado final de una direccion por lo que se podrá hacer un FIN DE OBRA DE DIRECCION
                            Me.m_oFrm.chkDireccionVisada.Checked = False
                            Me.m_oFrm.chkDireccionVisada.Visible = False
                    End Select
                    'La gestion seria asi:
                    'Al emitir un certificado de direccion y definir los datos de emplazamientos:
                    'Si no se han generado efectos, porque no ha ocurrido que se haya empezado el expediente con un certificado parcial, nos realizara todos los efectos
                    'Si se ha generado certificado parcial facturado y certificados parciales sin facturar, nos calculara efectos tal y com se ha desarrollado en el reparto de efectos, y nos generara efectos para lo que nos falte en la direccion tratada. En este caso si solicita facturar los efectos que se generen realizara efectos a haber o debe.
                    'Si se ha generado certificado parcial facturado pero no existen certificados parciales sin facturar, nos realizara una regularizacion de efectos pero no nos facturar ni nos generara efectos sin facturar.

                Else
                    Me.m_oFrm.chkDireccionVisada.Visible = False
                    Me.m_oFrm.chkDireccionVisada.Checked = False
                End If
            Else
                Me.m_oFrm.chkDireccionVisada.Visible = False
                Me.m_oFrm.chkDireccionVisada.Checked = False
            End If

        Catch generatedExceptionName As LogSavedException
            'Se relanza la Excepcion
            Throw generatedExceptionName
        Catch ex As Exception
            ' Every other error is logged once and replaced by LogSavedException. The catch
            ' above lets an already logged LogSavedException pass through, so it is not logged
            ' again.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            'En este caso se desea lanzar una excepcion del Log
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Devuelve si requiere superficies
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function bRequiereSuperficies()

        ' Any failure reading the flag counts as requiring surfaces, including a missing
        ' table, no rows or a null value. The Superficies box is then shown rather than
        ' hidden.
        Try
            Try
                Return CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Requiere_Superficies")) = 1
            Catch ex As Exception
                'Return True si entra por error
                Return True
            End Try

        Catch generatedExceptionName As LogSavedException
            'Se relanza la Excepcion
            Throw generatedExceptionName
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            'En este caso se desea lanzar una excepcion del Log
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Only called with False in this file, which hides the group and clears both options
    ''' together.
    ''' </summary>
    Private Sub OcultarMostrarGroupBoxSustancial(ByVal bVisible As Boolean)
        Try
            Me.m_oFrm.GroupBoxSustanciales.Visible = bVisible
            Me.m_oFrm.rbtModificacionesNoSustanciales.Checked = bVisible
            Me.m_oFrm.rbtModificacionesSustanciales.Checked = bVisible
            Me.m_oFrm.rbtModificacionesNoSustanciales.Visible = bVisible
            Me.m_oFrm.rbtModificacionesSustanciales.Visible = bVisible

        Catch generatedExceptionName As LogSavedException
            'Se relanza la Excepcion
            Throw generatedExceptionName
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            'En este caso se desea lanzar una excepcion del Log
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    'Pone unos valores iniciales en los que no existe Datos tecnicos anteriores
    Private Sub ControlesTiposObraValoresIniciales()
        ' Defaults to building work with new construction. The call at the end may then
        ' override these values for one specific title.
        Try
            'Marcamos Edificacion y obra nueva
            Me.m_oFrm.chkEdificacion.Checked = True
            Me.m_oFrm.chkObraNueva.Checked = True

            'Si el numero de datos tecnicos anteriores es cero, quiere decir que se pre-seleccionan estos valores de inicio: Obra nueva
            If CInt(Me.m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Permite_Cambio_uso")) = 1 Then
                m_oFrm.chkCambioUso.Visible = True
                Me.m_oFrm.chkCambioUso.Checked = False
            Else
                m_oFrm.chkCambioUso.Visible = False
            End If

            Me.m_oFrm.chkReformaParcial.Checked = False
            Me.m_oFrm.chkReformaCompleta.Checked = False

            ' Must run after the defaults above so its own checked and enabled states are the
            ' ones that remain.
            ControlesTiposObraInicialesMemoriaObrasMenores()

        Catch generatedExceptionName As LogSavedException
            'Se relanza la Excepcion
            Throw generatedExceptionName
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            'En este caso se desea lanzar una excepcion del Log
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Private Sub ControlesTiposObraInicialesMemoriaObrasMenores()
        Try
            ' Only title id 53 disables every option except partial reform and forces partial
            ' reform checked.
            If m_iIdTipoDocumentoTitulo = 53 Then

                m_oFrm.chkObraNueva.Enabled = False
                m_oFrm.chkObraNueva.Checked = False

                m_oFrm.chkReformaCompleta.Enabled = False
                m_oFrm.chkCambioUso.Enabled = False

                m_oFrm.chkDemolicionParcial.Enabled = False

                m_oFrm.chkReformaParcial.Enabled = True
                m_oFrm.chkReformaParcial.Checked = True

            End If

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The result is the current dwelling count minus the last positive count found in the
    ''' earlier technical data. For example, earlier rows 10, null and 12 with 15 typed in give
    ''' 15 - 12 = 3. A lower count gives a negative result, and an empty text box gives 0.
    ''' </summary>
    Private Function CalculoViviendasAfectadasEnModificado() As Integer
        Dim iViviendaOriginal As Double
        Dim i As Integer
        Dim iResto As Integer

        Try
            ' Each positive value overwrites the previous one, so the last row with a positive
            ' count is the one used, not the largest.
            For i = 0 To m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Rows.Count - 1
                If m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Rows(i).Item("Numero_Viviendas") IsNot DBNull.Value Then
                    If m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Rows(i).Item("Numero_Viviendas") > 0 Then
                        iViviendaOriginal = CDbl(m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Rows(i).Item("Numero_Viviendas"))
                    End If

                End If
                'Coger Numero viviendas Originales
            Next

            If Me.m_oFrm.txtNumeroViviendas.Text.Trim <> "" Then
                ' CShort throws on non-numeric text or values outside -32768..32767. The
                ' exception is logged and rethrown as LogSavedException.
                iResto = CInt(CShort(Me.m_oFrm.txtNumeroViviendas.Text) - iViviendaOriginal)
            End If

            Return iResto

        Catch generatedExceptionName As LogSavedException
            'Se relanza la Excepcion
            Throw generatedExceptionName
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            'En este caso se desea lanzar una excepcion del Log
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' With no stored modifications row the document is treated as new, and the modification
    ''' sub-checkboxes stay hidden.
    ''' </summary>
    Private Sub RellenarCheckBoxTiposDocumentoModificaciones()

        Try
            If Not m_dSetDatosTecnicos Is Nothing AndAlso Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES) Is Nothing AndAlso m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0 Then
                Me.m_oFrm.CheckBoxNuevoDocumento.Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("nuevo_documento") = 1, True, False)
                Me.m_oFrm.CheckBoxModificacions.Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("modificaciones") = 1, True, False)
                'Rellenar Modificaciones.
                If Me.m_oFrm.CheckBoxModificacions.Checked Then

                    ' Si Titulo seleccionado Si Complejidad o Es Precio Fijo
                    If bTieneComplejidadOPrecioFijo() Then
                        'Dejar oculto
                        OcultarCheckBoxesTipoModificaciones()
                    Else
                        ' The sub-checkboxes are shown only for a modification whose title has
                        ' neither complexity nor a fixed price.
                        m_oFrm.CheckBoxAdicional.Visible = True
                        m_oFrm.CheckBoxCambiosEdif.Visible = True
                        m_oFrm.CheckBoxCambiosNonEdif.Visible = True

                        Me.m_oFrm.CheckBoxAdicional.Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("documentacion_adicional") = 1, True, False)
                        Me.m_oFrm.CheckBoxCambiosEdif.Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("afectan_edificacion") = 1, True, False)
                        Me.m_oFrm.CheckBoxCambiosNonEdif.Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("no_afectan_edificacion") = 1, True, False)

                    End If

                Else
                    m_oFrm.CheckBoxAdicional.Visible = False
                    m_oFrm.CheckBoxCambiosEdif.Visible = False
                    m_oFrm.CheckBoxCambiosNonEdif.Visible = False

                End If
            Else
                Me.m_oFrm.CheckBoxNuevoDocumento.Checked = True

                m_oFrm.CheckBoxAdicional.Visible = False
                m_oFrm.CheckBoxCambiosEdif.Visible = False
                m_oFrm.CheckBoxCambiosNonEdif.Visible = False
            End If

        Catch generatedExceptionName As LogSavedException
            'Se relanza la Excepcion
            Throw generatedExceptionName
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            'En este caso se desea lanzar una excepcion del Log
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Clears the checks before hiding, so hidden boxes never keep a checked state from earlier
    ''' data.
    ''' </summary>
    Private Sub OcultarCheckBoxesTipoModificaciones()
        Try
            'Ocultar checkBoxes Tipos Modificaciones.
            Me.m_oFrm.CheckBoxAdicional.Checked = False
            Me.m_oFrm.CheckBoxCambiosEdif.Checked = False
            Me.m_oFrm.CheckBoxCambiosNonEdif.Checked = False

            m_oFrm.CheckBoxAdicional.Visible = False
            m_oFrm.CheckBoxCambiosEdif.Visible = False
            m_oFrm.CheckBoxCambiosNonEdif.Visible = False

        Catch generatedExceptionName As LogSavedException
            'Se relanza la Excepcion
            Throw generatedExceptionName
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            'En este caso se desea lanzar una excepcion del Log
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

#End Region

End Class
