' Fills the technical-data form's controls from the tables in m_dSetDatosTecnicos and stacks its
' group boxes vertically according to which ones end up visible. RellenarControles drives the
' work. It reloads the original box positions, sets the substantial-modification radio buttons and
' fills the modification-type checkboxes. It then takes one of two layout paths depending on
' bTieneComplejidadOPrecioFijo, adds a vertical offset for each hidden box and passes that total
' to ModificarEmplazamientosOriginales. Finally it decides which dwellings and PEM fields can be
' edited, and whether the direction checkbox appears, using a server-side document query.
' Unexpected exceptions are logged remotely and rethrown as LogSavedException, and most handlers
' pass an existing LogSavedException through as is so it is not logged twice.
Imports System.Windows.Forms
Imports System.Drawing
Imports Gui
Imports Generic.Resources
Imports Generic.Log
Imports SolteVan.EvlaRex.Seguridad

Partial Public Class FormDatosTecnicosNuevoCalculoCode

#Region " Métodos Friend "

    ''' <summary>
    ''' Order matters here. The original positions must be loaded first because every offset below
    ''' is computed from them. RellenarCheckBoxTiposDocumentoModificaciones must run before the
    ''' partial-documentation block, because that block reads CheckBoxNuevoDocumento.Checked, which
    ''' is set there.
    ''' </summary>
    Private Sub RellenarControles()
        ' Campos 185, 181, 190 y 191.
        Try
            'Hay que obtener los emplazamientos originales para poder
            'modificar el formulario y luego restaurar  los emplazamientos originales
            CargarEmplazamientosOriginales()
            'No se muestran los controles del sustancial cuando no es una auxiliar:
            'Se actualiza además, la CU_DR_TPDO-DTEC-CAMPOS
            If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES) Is Nothing Then
                ' Rows.Count is used directly as a condition: a nonzero count converts to True, so
                ' an empty table takes the branch that hides the box.
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count Then
                    ' The substantial box is shown only when row 0 has both Modificaciones = 1 and
                    ' Afectan_Edificacion = 1. Every other combination, including a missing or
                    ' empty table, ends in OcultarMostrarGroupBoxSustancial(False).
                    If CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Modificaciones")) = 1 Then
                        If CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Afectan_Edificacion")) = 1 Then

                            m_oFrm.GroupBoxSustanciales.Visible = True
                            m_oFrm.rbtModificacionesNoSustanciales.Visible = True
                            m_oFrm.rbtModificacionesSustanciales.Visible = True
                            ' A null Sustancial leaves both radio buttons unchecked so the user
                            ' has to choose. A value other than 0 or 1 leaves them as they were.
                            If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Sustancial") Is DBNull.Value Then
                                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Sustancial") = 1 Then
                                    m_oFrm.rbtModificacionesSustanciales.Checked = True
                                ElseIf m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Sustancial") = 0 Then
                                    m_oFrm.rbtModificacionesNoSustanciales.Checked = True
                                End If
                            Else
                                m_oFrm.rbtModificacionesNoSustanciales.Checked = False
                                m_oFrm.rbtModificacionesSustanciales.Checked = False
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
            Else
                OcultarMostrarGroupBoxSustancial(False)
            End If

            'Se pone el segmento del documento en el groupbox
            m_oFrm.GroupBoxTiposModificaciones.Text = _
            Generic.Resources.ResourcesPool.GetString("TextTipoDocumentoReg") & " " _
            & m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("titulo")


            ' When there is no modification row, this call forces CheckBoxNuevoDocumento to
            ' checked, which keeps the partial-documentation box visible further down whenever the
            ' title allows it.
            RellenarCheckBoxTiposDocumentoModificaciones()
            ' Running total of the vertical distance the lower boxes must move up: the sum of the
            ' original gaps below each box that gets hidden.
            Dim iAjusteGroupBoxs As Integer


            ' Fixed-price/complexity path: partial documentation and work type are both hidden, so
            ' the offset is the whole distance from the partial-documentation box down to the
            ' surfaces box. For example, boxes at Y 120 and 310 give an offset of 190.
            If bTieneComplejidadOPrecioFijo() Then
                'Titulos ATELIER y Prestacion de servicios no se rellena opciones con checkBoxes 
                'o Control expediente PSS
                m_oFrm.GroupBoxDocumentacionParcial.Visible = False
                m_oFrm.GroupBoxTipoObra.Visible = False
                iAjusteGroupBoxs = m_oFrm.groupboxsuperfcies.Location.Y - m_oFrm.GroupBoxDocumentacionParcial.Location.Y
                ' If surfaces are not required, the gap from the surfaces box down to groupDatos
                ' is added as well, so groupDatos moves up by both distances. On this path the
                ' offset is applied exactly once, whichever branch runs.
                If Not bRequiereSuperficies() Then
                    iAjusteGroupBoxs += (m_oFrm.groupDatos.Location.Y - m_oFrm.groupboxsuperfcies.Location.Y)
                    m_oFrm.groupboxsuperfcies.Visible = False
                Else
                    m_oFrm.groupboxsuperfcies.Visible = True
                End If
                ModificarEmplazamientosOriginales(iAjusteGroupBoxs)
            Else

                'Problema: Si no hay GroupBoxTiposModif , no hay modifs y los grupoboxs se juntan. 
                iAjusteGroupBoxs = 0
                ' The offset starts at the original gap between the modification-types box and the
                ' partial-documentation box. For example, Y 80 and 200 give 120. The title row is
                ' then found by m_iIdTipoDocumentoTitulo; if no row matches, indexing the empty
                ' Select result throws, and the error ends up logged and rethrown as
                ' LogSavedException.
                If Not m_oFrm.GroupBoxTiposModificaciones.Visible Then
                    iAjusteGroupBoxs = m_GroupBoxDocumentacionParcialLocationYOriginal - _
                        m_GroupBoxTiposModificacionesLocationYOriginal
                End If
                'Documentación parcial
                If CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS) _
                   .Select("Id_Tipo_Documento_Titulo = " & m_iIdTipoDocumentoTitulo)(0) _
                   .Item("Permite_Documentacion_Previa_Visada")) = 1 Then

                    'Compromiso 384
                    m_oFrm.GroupBoxDocumentacionParcial.Visible = True
                    ' Even when the title permits previous documentation, the box stays visible
                    ' only for a document marked as new. Otherwise it is hidden and its original
                    ' gap down to the work-type box is added to the offset.
                    If Not m_oFrm.CheckBoxNuevoDocumento.Checked Then
                        If m_oFrm.GroupBoxDocumentacionParcial.Visible Then
                            m_oFrm.GroupBoxDocumentacionParcial.Visible = False
                            iAjusteGroupBoxs = iAjusteGroupBoxs + _
                             (m_GroupBoxTipoObraLocationYOriginal - _
                             m_GroupBoxDocumentacionParcialLocationYOriginal)
                        End If
                    Else
                        m_oFrm.GroupBoxDocumentacionParcial.Visible = True
                    End If
                Else
                    ' Titles that do not allow previous documentation always hide the box and
                    ' reclaim the same gap as in the branch above.
                    m_oFrm.GroupBoxDocumentacionParcial.Visible = False
                    iAjusteGroupBoxs = iAjusteGroupBoxs + _
                     (m_GroupBoxTipoObraLocationYOriginal - _
                     m_GroupBoxDocumentacionParcialLocationYOriginal)
                End If
                ' The checklist is loaded whether or not its box ended up visible.
                CargarCheckListDocumentacionVisada()
                ' Hiding the work-type box adds its original gap down to the surfaces box. With
                ' boxes at 200, 300 and 420, and both partial documentation and work type hidden,
                ' the offset grows by 100 + 120 = 220.
                If CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("Ocultar_Tipo_Obra")) = 1 Then

                    m_oFrm.GroupBoxTipoObra.Visible = False

                    iAjusteGroupBoxs = iAjusteGroupBoxs + _
                     (m_GroupBoxSuperficiesLocationYOriginal - _
                     m_GroupBoxTipoObraLocationYOriginal)
                Else

                    m_oFrm.GroupBoxTipoObra.Visible = True

                End If
                ' The offset is applied here only when surfaces are shown. When they are not, the
                ' call in the surfaces block further down applies it after adding the surfaces
                ' gap, so it is applied exactly once on either branch.
                If bRequiereSuperficies() Then
                    ModificarEmplazamientosOriginales(iAjusteGroupBoxs)
                End If
                ' An existing work-type row drives the checkboxes. A null table resets them to
                ' defaults through ControlesTiposObraValoresIniciales, while an empty table leaves
                ' them as they are.
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA) Is Nothing Then
                    If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows.Count Then
                        ' With Edificacion = 1, each sub-type checkbox mirrors its column: 1
                        ' checks it and any other number clears it. CInt throws on DBNull, which
                        ' surfaces as a logged LogSavedException.
                        If CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0).Item("Edificacion")) = 1 Then
                            m_oFrm.chkEdificacion.Checked = True
                            If CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0).Item("Obra_nueva")) = 1 Then
                                m_oFrm.chkObraNueva.Checked = True
                            Else
                                m_oFrm.chkObraNueva.Checked = False
                            End If
                            If CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0).Item("Reforma_Completa")) = 1 Then
                                m_oFrm.chkReformaCompleta.Checked = True
                            Else
                                m_oFrm.chkReformaCompleta.Checked = False
                            End If
                            If CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0).Item("Reforma_Parcial")) = 1 Then
                                m_oFrm.chkReformaParcial.Checked = True
                            Else
                                m_oFrm.chkReformaParcial.Checked = False
                            End If
                            If CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0).Item("Demolicion_Parcial")) = 1 Then
                                m_oFrm.chkDemolicionParcial.Checked = True
                            Else
                                m_oFrm.chkDemolicionParcial.Checked = False
                            End If
                            ' Cambio_uso is read only when the title permits change of use.
                            ' Otherwise the checkbox is hidden and the stored value is ignored.
                            If CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("Permite_Cambio_uso")) = 1 Then
                                If CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0).Item("Cambio_uso")) = 1 Then
                                    m_oFrm.chkCambioUso.Checked = True
                                Else
                                    m_oFrm.chkCambioUso.Checked = False
                                End If
                            Else
                                m_oFrm.chkCambioUso.Visible = False
                            End If

                        Else
                            ' Non-building work hides every sub-type checkbox as well as the
                            ' reform and installation lists and their labels. Apart from
                            ' Edificación, the checked states are not reset here.
                            m_oFrm.chkEdificacion.Checked = False
                            m_oFrm.chkObraNueva.Visible = False
                            m_oFrm.chkReformaCompleta.Visible = False
                            m_oFrm.chkReformaParcial.Visible = False
                            m_oFrm.chkDemolicionParcial.Visible = False
                            m_oFrm.chkCambioUso.Visible = False
                            m_oFrm.checkedListReformasParciales.Visible = False
                            m_oFrm.LabelTipoReformaParcial.Visible = False
                            m_oFrm.CheckedListTiposInstalaciones.Visible = False
                            m_oFrm.LabeltipoInstalaciones.Visible = False
                        End If
                    End If
                Else
                    ControlesTiposObraValoresIniciales()
                End If
                ' The reform and installation lists are loaded on every route through this branch,
                ' even when the non-building case above has hidden them.
                CargarCheckListReformasParciales()

                'Composición de Instalaciones en Reforma Parcial
                CargarCheckListReformasParcialesInstalaciones()

                CargarCheckListElementosSingulares()

                'Si no hay seleccionado ningún elemento singular no muestra el combo
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES) Is Nothing Then
                    ' The checkbox is set, and the combo selects an item, only when at least one
                    ' row has Valor = 1. Only the first such row's Id_Elemento_Singular is used;
                    ' further rows with Valor = 1 are ignored. A null table, an empty table or no
                    ' selected row all clear the checkbox and hide the combo.
                    If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Rows.Count Then
                        'cons 160
                        If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Select("Valor = 1").Length > 0 Then
                            m_oFrm.chkElementosSingulares.Checked = True
                            m_oFrm.cmbElementosSingulares.SelectedValue = CInt(m_dSetDatosTecnicos.Tables( _
                                TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Select("Valor = 1")(0)("Id_Elemento_Singular"))
                        Else
                            m_oFrm.chkElementosSingulares.Checked = False
                            m_oFrm.cmbElementosSingulares.Visible = False
                        End If
                    Else
                        m_oFrm.chkElementosSingulares.Checked = False
                        m_oFrm.cmbElementosSingulares.Visible = False
                    End If
                Else
                    m_oFrm.chkElementosSingulares.Checked = False
                    m_oFrm.cmbElementosSingulares.Visible = False
                End If

                ' This uses the current on-screen Y values rather than the stored originals. The
                ' surfaces gap is added to everything collected so far, and the total is applied
                ' in a single ModificarEmplazamientosOriginales call.
                If Not bRequiereSuperficies() Then
                    iAjusteGroupBoxs = iAjusteGroupBoxs + _
                     (m_oFrm.groupDatos.Location.Y - _
                     m_oFrm.groupboxsuperfcies.Location.Y)
                    m_oFrm.groupboxsuperfcies.Visible = False

                    ModificarEmplazamientosOriginales(iAjusteGroupBoxs)
                Else
                    m_oFrm.groupboxsuperfcies.Visible = True
                    ' When surfaces are shown, the "no normative revision" checkbox reflects
                    ' whether the grid already holds such rows, and the matching grid column is
                    ' shown or hidden to agree with it.
                    m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Checked = ComprobarFilaGridSuperficiesNoRequierenRevisionNormativaIntroducidas()
                    MostrarOcultarColumnaGridEsSupNoRequiereRevNormativa()
                End If
            End If
            ' Comprueba si el nº de viviendas es obligatorio
            If m_iIdTipoTrabajoDocumento = 1 Then
                ' For work type 1, the requirement comes from the expediente typology, read from
                ' the first column of the first Expediente_Tipologia row. For any other work type
                ' it depends on the document title.
                m_bObligatorioEspecificarViviendas = bCompruebaEsObligatorioNumViviendasSegunTipologia(CInt(m_dSetDatosTecnicos.Tables("Expediente_Tipologia").Rows(0).Item(0)))
            Else
                m_bObligatorioEspecificarViviendas = bCompruebaEsObligatorioViviendasSegunTitulo(m_iIdTipoDocumentoTitulo)
            End If
            ' Comprueba si el PEM es obligatorio
            m_bObligatorioEspecificarPEM = bCompruebaEsObligatorioPEMSegunTitulo(m_oFrm.IdTituloDocumento)
            ' The dwellings field switches to NotMandatory only when dwellings are required and to
            ' None otherwise.
            If m_bObligatorioEspecificarViviendas Then
                m_oFrm.txtNumeroViviendas.CurrentEditionMode = EditionModes.NotMandatory
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    m_oFrm.txtPEM.CurrentEditionMode = EditionModes.NotMandatory
                End If
            Else
                m_oFrm.txtNumeroViviendas.CurrentEditionMode = EditionModes.None
            End If

            ' Affected dwellings use the same Modificaciones and Afectan_Edificacion condition
            ' that shows the substantial box, plus the dwellings requirement. AndAlso stops at the
            ' first false term, so an empty table never reaches Rows(0).
            If Not m_dSetDatosTecnicos Is Nothing AndAlso _
                m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count _
                AndAlso CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Modificaciones")) = 1 _
                AndAlso CInt(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Afectan_Edificacion")) = 1 _
                AndAlso m_bObligatorioEspecificarViviendas Then
                m_oFrm.txtNumeroViviendasAfectadas.CurrentEditionMode = EditionModes.NotMandatory
            Else
                m_oFrm.txtNumeroViviendasAfectadas.CurrentEditionMode = EditionModes.None
            End If
            'CU_DR_TPDO-044 
            If m_bObligatorioEspecificarPEM Then
                m_oFrm.txtPEM.CurrentEditionMode = EditionModes.NotMandatory
            Else
                m_oFrm.txtPEM.CurrentEditionMode = EditionModes.None
            End If


            ' Se refresca el formulario
            m_oFrm.Refresh()

            'Se comprueba si aparece el control de dirección visada
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' The double negation reduces to this: the title id is 7 or 74, or the title is a
                ' final-work certificate. Only those titles can show the direction checkbox, and
                ' only outside TORNERA.
                If Not (Not m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("Id_Tipo_Documento_Titulo") = 7 _
                    AndAlso Not m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("Id_Tipo_Documento_Titulo") = 74) _
                    OrElse _
                    SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra( _
                        CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("Id_Tipo_Documento_Titulo"))) Then

                    Dim oDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                    ' A result of 1 or 2 checks and shows the box and picks the label for invoiced
                    ' or generated effects. A result of 0 clears and hides it. Any other value
                    ' leaves the checkbox untouched.
                    Select Case oDocumento.bExisteDocumentoDeDireccionConEfectosFacturadosOGeneradosEnExpediente(m_iIdExpediente)
                        Case 1
                            'Rellenaremos los efectos superficie facturado y no incrementar 
                            m_oFrm.chkDireccionVisada.Checked = True
                            m_oFrm.chkDireccionVisada.Text = ResourcesPool.GetString("TextDireccionVisadaEfectosFacturados")
                            m_oFrm.chkDireccionVisada.Visible = True
                        Case 2
                            'Rellenaremos los efectos superficie generados y no incrementar 
                            m_oFrm.chkDireccionVisada.Checked = True
                            m_oFrm.chkDireccionVisada.Text = ResourcesPool.GetString("TextDireccionVisadaEfectosGenerados")
                            m_oFrm.chkDireccionVisada.Visible = True
                        Case 0
                            'El control estara tambien oculto
                            m_oFrm.chkDireccionVisada.Checked = False
                            m_oFrm.chkDireccionVisada.Visible = False
                    End Select
                Else
                    m_oFrm.chkDireccionVisada.Visible = False
                    m_oFrm.chkDireccionVisada.Checked = False
                End If
            Else
                'Tornera
                m_oFrm.chkDireccionVisada.Visible = False
                m_oFrm.chkDireccionVisada.Checked = False
            End If

        Catch ex As LogSavedException
            ' An already-logged exception is rethrown as is so that it is not written to the
            ' remote log a second time.
            Throw ex
        Catch ex As Exception
            ' Any other exception is logged remotely and replaced by a new LogSavedException. The
            ' original exception is not passed to the new one, so callers only know that something
            ' was logged.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' True when the first title row has Requiere_Superficies = 1. Any failure reading that value
    ''' (missing table, row or column, or DBNull) is caught by the inner Try and yields True, so
    ''' surfaces stay shown when the data is incomplete.
    ''' </summary>
    Private Function bRequiereSuperficies()
        ' Comprueba si para Tipo Documento Modificado y
        ' Tipo Documento Título se requieren Superficies
        Try
            Try
                bRequiereSuperficies = CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS) _
                    .Rows(0).Item("Requiere_Superficies")) = 1
            Catch ex As Exception
                bRequiereSuperficies = True
            End Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Sets the box and both radio buttons to the same visibility and sets both Checked values to
    ''' that same flag. With False, both end up unchecked, which clears any stored substantial
    ''' choice.
    ''' </summary>
    Private Sub OcultarMostrarGroupBoxSustancial(ByVal bVisible As Boolean)
        Try

            m_oFrm.GroupBoxSustanciales.Visible = bVisible
            m_oFrm.rbtModificacionesNoSustanciales.Checked = bVisible
            m_oFrm.rbtModificacionesSustanciales.Checked = bVisible
            m_oFrm.rbtModificacionesNoSustanciales.Visible = bVisible
            m_oFrm.rbtModificacionesSustanciales.Visible = bVisible

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Defaults used when there is no work-type table. Building and new work are checked; change of
    ''' use is cleared when permitted and hidden otherwise; both reforms are cleared. Partial
    ''' demolition is not touched here. Title-specific overrides are applied last.
    ''' </summary>
    Private Sub ControlesTiposObraValoresIniciales()
        Try
            ' Campos 181, 190, 191 y 185.
            ' Nota: 183 es opcional
            m_oFrm.chkEdificacion.Checked = True
            m_oFrm.chkObraNueva.Checked = True
            If CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("Permite_Cambio_uso")) = 1 Then
                m_oFrm.chkCambioUso.Checked = False
            Else
                m_oFrm.chkCambioUso.Visible = False
            End If

            m_oFrm.chkReformaParcial.Checked = False

            m_oFrm.chkReformaCompleta.Checked = False

            ControlesTiposObraInicialesMemoriaObrasMenores()
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other handlers, this catch also takes LogSavedException, so an error that was
    ''' already logged is logged again and wrapped in a new LogSavedException.
    ''' </summary>
    Private Sub ControlesTiposObraInicialesMemoriaObrasMenores()
        ' Solo rellena los Controles de Tipos de Obra correspondientes
        ' a un Tipo de Documento Título de Memoria de Obras Menores
        ' con los checks correspondientes
        Try
            ' For title 53, new work is disabled and cleared, complete reform, change of use and
            ' partial demolition are disabled, and partial reform is enabled and checked. This
            ' overrides the defaults set just before.
            If m_iIdTipoDocumentoTitulo = 53 Then
                'Obra Nueva solo para Viviendas Aisladas y Pareadas, por lo que en principio, para memoria de obras
                'menores de tipo edificación, cuya tipología lleva asociada la de Viviendas Aisladas y Pareadas,
                'label 66
                m_oFrm.chkObraNueva.Enabled = False
                m_oFrm.chkObraNueva.Checked = False

                'Reforma Completa no estará habilitado(no afectan a estructura) labe 68
                m_oFrm.chkReformaCompleta.Enabled = False


                'El control CambioUso no estará habilitado label 76
                m_oFrm.chkCambioUso.Enabled = False

                'El control Demoliciones Parciales no estará habilitado label 40
                m_oFrm.chkDemolicionParcial.Enabled = False

                'Reforma Parcial aparecerá seleccionado labe 67
                m_oFrm.chkReformaParcial.Enabled = True
                m_oFrm.chkReformaParcial.Checked = True
            End If

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region " Métodos Private "

    ''' <summary>
    ''' Walks all previous documents in table order and keeps Numero_Viviendas from the last row
    ''' whose value is non-null and greater than zero, then subtracts it from the form's dwellings
    ''' count. For example, rows 10, null and 12 with a form value of 15 give 15 - 12 = 3. With no
    ''' qualifying row the baseline stays 0; with an empty text box the function returns Integer's
    ''' default of 0.
    ''' </summary>
    Private Function CalculoViviendasAfectadasEnModificado() As Integer
        'Calcula la diferencia del numero de viviendas entre este y el último modificado
        Try
            Dim iContador As Integer
            Dim iNumeroViviendasUltimoModificado As Double
            For iContador = 0 To m_dSetDatosTecnicos.Tables( _
                "Documentos_Datos_Tecnicos_Anteriores").Rows.Count - 1

                ' The empty first branch skips null values, so the greater-than-zero comparison is
                ' only made on real numbers.
                If m_dSetDatosTecnicos.Tables( _
                    "Documentos_Datos_Tecnicos_Anteriores").Rows(iContador).Item( _
                    "Numero_Viviendas") Is DBNull.Value Then
                ElseIf m_dSetDatosTecnicos.Tables( _
                        "Documentos_Datos_Tecnicos_Anteriores").Rows(iContador).Item( _
                        "Numero_Viviendas") > 0 Then
                    iNumeroViviendasUltimoModificado = CDbl(m_dSetDatosTecnicos.Tables( _
                        "Documentos_Datos_Tecnicos_Anteriores").Rows(iContador).Item( _
                        "Numero_Viviendas"))
                End If
            Next

            If m_oFrm.txtNumeroViviendas.Text.Trim <> "" Then
                ' CShort throws on non-numeric or out-of-range text, and that error ends up logged
                ' and rethrown as LogSavedException.
                Return CShort(m_oFrm.txtNumeroViviendas.Text) - iNumeroViviendasUltimoModificado
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' With a modification row, the new-document and modifications checkboxes mirror its flags. The
    ''' three sub-type checkboxes show only when modifications = 1 and the work type is not
    ''' fixed-price or complexity. Without a row, the document is treated as new and the sub-types
    ''' are hidden. The lowercase column names still resolve, because DataRow lookup by column name
    ''' is case-insensitive.
    ''' </summary>
    Private Sub RellenarCheckBoxTiposDocumentoModificaciones()
        Try
            If Not m_dSetDatosTecnicos Is Nothing AndAlso Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES) Is Nothing _
            AndAlso m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count Then
                m_oFrm.CheckBoxNuevoDocumento.Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("nuevo_documento") = 1, True, False)
                m_oFrm.CheckBoxModificacions.Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("modificaciones") = 1, True, False)

                If m_oFrm.CheckBoxModificacions.Checked Then
                    'El tipo de trabajo de ATELIER no presenta CheckBox para marcar modificado
                    'asi que no puede tener tampoco cambios
                    If bTieneComplejidadOPrecioFijo() Then
                        OcultarCheckBoxesTipoModificaciones()
                    Else
                        m_oFrm.CheckBoxAdicional.Visible = True
                        m_oFrm.CheckBoxCambiosEdif.Visible = True
                        m_oFrm.CheckBoxCambiosNonEdif.Visible = True
                        m_oFrm.CheckBoxAdicional.Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("documentacion_adicional") = 1, True, False)
                        m_oFrm.CheckBoxCambiosEdif.Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("afectan_edificacion") = 1, True, False)
                        m_oFrm.CheckBoxCambiosNonEdif.Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("no_afectan_edificacion") = 1, True, False)
                    End If
                Else
                    m_oFrm.CheckBoxAdicional.Visible = False
                    m_oFrm.CheckBoxCambiosEdif.Visible = False
                    m_oFrm.CheckBoxCambiosNonEdif.Visible = False

                End If
            Else
                m_oFrm.CheckBoxNuevoDocumento.Checked = True
                m_oFrm.CheckBoxAdicional.Visible = False
                m_oFrm.CheckBoxCambiosEdif.Visible = False
                m_oFrm.CheckBoxCambiosNonEdif.Visible = False
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Clears the three sub-type checkboxes before hiding them, so no modification type stays
    ''' selected while it cannot be seen or changed.
    ''' </summary>
    Private Sub OcultarCheckBoxesTipoModificaciones()
        'Esta función inhabilita ams hábilita los checkboxes en funcion del tipo de trabajo
        '.- seleccionado, ya que para ATELIER y PScon cotro de expediente no los presenta
        ' así que dejamos incintos sus checkedboxesde tipo de modificaciones
        Try
            m_oFrm.CheckBoxAdicional.Checked = False
            m_oFrm.CheckBoxCambiosEdif.Checked = False
            m_oFrm.CheckBoxCambiosNonEdif.Checked = False

            m_oFrm.CheckBoxAdicional.Visible = False
            m_oFrm.CheckBoxCambiosEdif.Visible = False
            m_oFrm.CheckBoxCambiosNonEdif.Visible = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub



#End Region

End Class
