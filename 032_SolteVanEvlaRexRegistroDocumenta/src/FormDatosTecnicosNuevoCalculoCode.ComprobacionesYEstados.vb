Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.RegistroDocumental.Utilidades
Imports Gui.Forms
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.UtilityForms
Imports System.Data.Common
Imports System.Configuration
Imports Generic.Security
Imports Generic.Resources
Imports Generic.Databases
Imports Gui
Imports Gui.FormsC
Imports Generic.DataManager

Partial Public Class FormDatosTecnicosNuevoCalculoCode


#Region "Declaraciones Variables Globales"
    '---------------
    'Indica si se esta refrescando el formulario.
    '---------------


#End Region


#Region "Declaraciones Constantes Globales"




#End Region

#Region "Funciones auxiliares y propiedades relacionadas"

    ''' <summary>
    ''' Recomputes complexity and price, rounds both to 2 decimals and compares them with the
    ''' text boxes. In TORNERA mode no comparison is made and True is returned.
    ''' </summary>
    Private Function CompruebaCalculoConValoresControles() As Boolean
        Dim dCdv As Double
        Dim dPrecio As Double
        Dim dictTicoFicticio As New Dictionary(Of String, Double)

        Try
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                dictTicoFicticio = CalculaComplejidad()
                dCdv = Utilities.Round(dictTicoFicticio("Complejidad"), 2)
                dPrecio = Utilities.Round(dictTicoFicticio("Precio"), 2)

                ' Complexity must match exactly. A differing price is accepted only when a
                ' reason is selected in comboMotivo, which ActualizarDatosComplejidad clears
                ' on every recalculation. Example: a computed 1.234 rounds to 1.23, so a box
                ' holding 1.23 passes.
                If m_oFrm.txtCdv.DecimalNumber <> dCdv _
                OrElse (m_oFrm.txtPrecio.DecimalNumber <> dPrecio AndAlso _
                    m_oFrm.comboMotivo.SelectedValue Is Nothing) Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageCalculoComplejidadNoConcuerda"))
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If

        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it is passed on as is. Any other
            ' exception is logged remotely once and replaced by LogSavedException, so callers
            ' only ever see that type.
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

    Private Function ComprobarDatos() As Boolean
        Dim iNumPlantasAnormalmenteElevado As Integer
        Dim bDichoDocumentoNoTieneComplejidadOPrecioFijo As Boolean
        Try
            ' The type of modification is only required when the group and both radio buttons
            ' are visible.
            If m_oFrm.GroupBoxTiposModificaciones.Visible Then
                'comprobamos si se ha producido modificación en la complejidad
                If m_oFrm.GroupBoxSustanciales.Visible _
            And m_oFrm.rbtModificacionesSustanciales.Visible _
            And m_oFrm.rbtModificacionesNoSustanciales.Visible Then
                    If Not m_oFrm.rbtModificacionesSustanciales.Checked _
               AndAlso Not m_oFrm.rbtModificacionesNoSustanciales.Checked Then
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorTiposModificaciones"))
                        Return False
                    End If
                End If
            End If
            'si se ha marcado como edificación, se comprueban las casillas
            If m_oFrm.GroupBoxTipoObra.Visible Then

                If m_oFrm.chkEdificacion.Checked Then

                    ' bCompruebaMemoriaObrasMenores may already have rewritten the work type
                    ' checkboxes when it returns False, so the user sees the corrected state
                    ' and must save again.
                    If Not bCompruebaMemoriaObrasMenores() Then
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageComprobacionTipoObraMemoriaObrasMenores"))
                        'ya que la función anterior genera el aviso "Datos modificados", lo borramos.
                        m_oFrm.Refresh()
                        Return False
                    End If

                    ' Partial demolition on its own is not accepted as a building work type.
                    If Not m_oFrm.chkObraNueva.Checked _
                    And Not m_oFrm.chkReformaCompleta.Checked _
                    And Not m_oFrm.chkReformaParcial.Checked _
                    And Not m_oFrm.chkCambioUso.Checked Then

                        If Not m_oFrm.chkDemolicionParcial.Checked Then

                            WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorEdificacion"))
                            Return False
                        Else
                            'en vez de mostrar mensaje de "Error de Edificación" mostramos 
                            'este otro mensaje, y automáticamente marcamos obra nueva.
                            WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorDemolicionParcial"))
                            ' New construction is ticked for the user, but validation still
                            ' fails, so the corrected data is checked on the next save.
                            m_oFrm.chkObraNueva.Checked = True

                            Return False
                        End If
                    Else
                        If m_oFrm.chkReformaParcial.Checked Then
                            'se comprueba que se haya marcado 
                            'un tipo de reforma parcial
                            If m_oFrm.checkedListReformasParciales.CheckedItems.Count = 0 Then
                                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorReformasParciales"))
                                Return False
                            End If

                            'se comprueba que se haya marcado un tipo de instalación
                            If m_oFrm.chkReformaParcial.Checked And m_oFrm.CheckedListTiposInstalaciones.Visible Then
                                If m_oFrm.CheckedListTiposInstalaciones.CheckedItems.Count = 0 Then
                                    WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorTipoinstalaciones"))
                                    Return False
                                End If
                            End If

                        End If

                    End If

                    'se comprueba si se ha rellenado los elementos singulares
                    If m_oFrm.chkElementosSingulares.Checked Then
                        'Comprobamos que haya alguno marcado
                        If m_oFrm.CheckedListElementosSingulares.CheckedItems.Count = 0 Then
                            WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorElementosSingulares"))
                            Return False
                        End If
                    End If

                    'Si no se trata de una edificación
                Else
                    'Obligamos a marcar elementos singulares
                    If Not m_oFrm.chkElementosSingulares.Checked Then

                        ' Outside building work, singular elements are mandatory and the
                        ' document type must be listed in the singular-elements setting.
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorTipoObra"))
                        Return False
                    Else

                        'Miramos si el documento permite elementos singulares
                        If bIdEnLista(ConfigurationSettings _
                    .AppSettings.Item(KEY_DOCUMENTOS_PERMITEN_ELEMENTOS_SINGULARES).ToString, _
                    CStr(m_iIdTipoDocumentoTitulo)) Then
                            'Están en la key, se tiene que comprobar si se ha marcado algún 
                            'elemento singular
                            If Not m_oFrm.CheckedListElementosSingulares.CheckedItems.Count > 0 Then
                                'No hay ningún elemento, se muestra mensaje
                                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorElementosSingulares"))
                                Return False
                            End If

                        Else
                            'No están en la key, se muestra mensaje de error

                            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageDocumentoNoPermiteElementosSingulares"))
                            ' The type id is searched followed by a comma, so every id in this
                            ' setting, the last included, must end with a comma. A missing
                            ' setting throws and is logged as LogSavedException.
                            Return False
                        End If
                    End If

                End If
            End If

            'Si el tipo de documento tiene proporción de PE, se comprueban las superficies
            If m_dSetDatosTecnicos.Tables( _
                TABLA_TIPOS_DOCUMENTOS_TITULOS).Select( _
                "Id_Tipo_Documento_Titulo = " & m_iIdTipoDocumentoTitulo)(0).Item("Proporcion_Pe") > 0 Then
                ' Reached only when the document type row has Proporcion_Pe above zero, and
                ' Select(...)(0) needs a row for m_iIdTipoDocumentoTitulo in the titles table.
                ' Surfaces are demanded for a new document, or for a modification that changes
                ' the building and is marked substantial.
                If CType(m_oFrm.CheckBoxNuevoDocumento.Checked, Boolean) _
                Or (CType(m_oFrm.CheckBoxModificacions.Checked, Boolean) _
                AndAlso CType(m_oFrm.CheckBoxCambiosEdif.Checked, Boolean) _
                AndAlso CType(m_oFrm.rbtModificacionesSustanciales.Checked, Boolean)) Then
                    bDichoDocumentoNoTieneComplejidadOPrecioFijo = True
                End If

                'Obtengo el estado del checkbox y de la dificultad fija del elemento seleccionado en el Grid    
                If bDichoDocumentoNoTieneComplejidadOPrecioFijo _
                And (Not m_oFrm.chkObraNueva.Checked _
                AndAlso Not m_oFrm.chkCambioUso.Checked _
                AndAlso dCalculoSoloReformasParcialesDeElementosConDificultadFija(Nothing) > 0) Then

                    ' Not demanded when neither new construction nor change of use is checked
                    ' and the partial reforms with fixed difficulty already give a value above
                    ' zero.
                    bDichoDocumentoNoTieneComplejidadOPrecioFijo = False
                End If

                If bDichoDocumentoNoTieneComplejidadOPrecioFijo _
                AndAlso (m_oFrm.chkElementosSingulares.Checked AndAlso Not m_oFrm.chkEdificacion.Checked) Then

                    ' Nor when only singular elements are declared without building work.
                    bDichoDocumentoNoTieneComplejidadOPrecioFijo = False
                End If

                ' Both an empty grid and a grid whose surfaces add up to 0 are rejected.
                If bDichoDocumentoNoTieneComplejidadOPrecioFijo AndAlso _
                (CType(m_oFrm.GridSuperficies.Binder.RecordCount, Integer) = 0 _
                OrElse CalculaSuperficie() = 0) Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorIntroducirSuperficies"))
                    Return False
                End If

            End If
            If CType(m_oFrm.chkObraNueva.Checked, Boolean) _
            AndAlso (CType(m_oFrm.chkReformaCompleta.Checked, Boolean) _
            Or CType(m_oFrm.chkReformaParcial.Checked, Boolean)) Then
                ' New construction combined with a reform needs at least one live surface not
                ' marked as reform. Rows with Fecha_Eliminacion set are ignored in both
                ' counts.
                If m_dtDatosTecnicosAdaptado.Select( _
                "Es_Reforma = 0 AND Fecha_Eliminacion IS NULL").Length > 0 Then
                    'Dado que hay tipos de documentos que permiten que se introduzcan 
                    'reformas parciales sin dificultades fijas dentro de obras nuevas, 
                    'al documento podrán tener registros marcados con reforma pero ser 
                    'obra nueva. Y con este control en el momento en el que se marque
                    'reforma parcial no es posible porque se continúa con obra nueva sin 
                    'reforma.
                    If m_dtDatosTecnicosAdaptado.Select("Es_Reforma = 1 AND Fecha_Eliminacion IS NULL").Length = 0 AndAlso _
                    dCalculoSoloReformasParcialesDeElementosConDificultadFija(Nothing) = 0 Then
                        ' It also needs one live surface marked as reform, unless
                        ' fixed-difficulty partial reforms already give a value above zero.
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorMarcarEsReforma"))
                        Try
                            ' Column 12 is the Es_Reforma column shown by
                            ' MostrarOcultarColumnaGridEsReforma. Any failure moving the
                            ' cursor is ignored, so the method still returns False after the
                            ' message.
                            m_oFrm.GridSuperficies.CurrentCell.MoveTo(1, 12)
                        Catch ex As Exception
                        End Try
                        Return False
                    End If
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorMarcarObraNueva"))
                    Try
                        m_oFrm.GridSuperficies.CurrentCell.MoveTo(1, 12)
                    Catch ex As Exception
                    End Try
                    Return False
                End If
            End If
            ' Se comprueba que al menos una superficie esté marcada como que no requiere revisión normativa
            If CType(m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Checked, Boolean) Then

                ' When the checkbox is ticked, at least one live surface must carry
                ' Es_sup_no_requiere_rev_normativa = 1. The cursor is then sent to column 13.
                If m_dtDatosTecnicosAdaptado.Select("Es_sup_no_requiere_rev_normativa = 1 AND Fecha_Eliminacion IS NULL").Length = 0 Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorMarcarNoRequierenRevisionNormativa"))
                    Try
                        m_oFrm.GridSuperficies.CurrentCell.MoveTo(1, 13)
                    Catch ex As Exception
                    End Try
                    Return False
                End If
            End If

            ' A nonzero result only raises a question. Answering Yes moves to that row's
            ' column 10 and fails validation; answering No lets validation pass.
            iNumPlantasAnormalmenteElevado = iCompruebaEnGridValorNumPlantasAnormalmenteElevado()

            If iNumPlantasAnormalmenteElevado <> 0 Then

                If WinMsgForm.ShowQuestion( _
           ResourcesPool.GetString("TextMessageNumeroMaximoComunPlantasLineaSuperficieSuperado"), _
           MessageBoxButtons.YesNo) = DialogResult.Yes Then

                    m_oFrm.GridSuperficies.CurrentCell.MoveTo(iNumPlantasAnormalmenteElevado, 10)
                    m_oFrm.GridSuperficies.Focus()

                    Return False
                End If

            End If

            Return True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

    ''' <summary>
    ''' Returns the 1-based grid row of the last surface record whose column 10 cell holds a
    ''' number above 10, or 0 when none does. Grid rows start at 1, so record i is row i + 1.
    ''' With values 4, 12 and 15 in records 0 to 2, the result is 3.
    ''' </summary>
    Private Function iCompruebaEnGridValorNumPlantasAnormalmenteElevado() As Integer
        Dim iAux As Integer, iNumPlantasAnormalmenteElevado As Integer
        Try

            With m_oFrm.GridSuperficies
                For iAux = 0 To CType(.Binder.RecordCount - 1, Integer)

                    ' Non-numeric or empty cells are skipped rather than converted, so they
                    ' never trigger the warning.
                    If IsNumeric(.Item(iAux + 1, 10).CellValue) _
                    AndAlso .Item(iAux + 1, 10).CellValue > 10 Then
                        iNumPlantasAnormalmenteElevado = iAux + 1
                    End If

                Next
            End With

            Return iNumPlantasAnormalmenteElevado
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try

    End Function

    ''' <summary>
    ''' Only document type 53 with building work checked is examined; every other case returns
    ''' True. It returns False when demolition, new construction, full reform or change of use
    ''' is checked, when partial reform is not checked, or when any checked partial reform is in
    ''' the disallowed setting.
    ''' </summary>
    Private Function bCompruebaMemoriaObrasMenores() As Boolean
        Dim encontrado As Boolean
        Dim sTipoReformaParcial As String
        Dim iTipoReformaParcial As Integer
        Dim i As Integer
        Try
            encontrado = True
            'Sólo comprobará si mantiene, si se marca la opción de edificación, el tipo de 
            'documento sigue siendo un memoria de obras menores, y si se intenta marcar
            'una reforma parcial que es de las que no aparecen reflejadas en la key

            If (m_iIdTipoDocumentoTitulo = 53) AndAlso CType(m_oFrm.chkEdificacion.Checked, Boolean) Then

                ' A missing setting leaves Nothing here. bIdEnLista then fails only if a partial
                ' reform is checked, and the error is logged and rethrown as
                ' LogSavedException.
                sTipoReformaParcial = ConfigurationSettings.AppSettings( _
                KEY_REFORMAS_PARCIALES_NO_PERMITIDAS_EN_MEMORIAS_OBRA_MENORES)

                'Se han marcado opciones contradictorias con Memoria de obras menores
                'Demolición parcial, reforma completa ó cambio de uso.
                If CType(m_oFrm.chkDemolicionParcial.Checked, Boolean) Or _
                CType(m_oFrm.chkObraNueva.Checked, Boolean) Or _
                CType(m_oFrm.chkReformaCompleta.Checked, Boolean) Or _
                CType(m_oFrm.chkCambioUso.Checked, Boolean) Then

                    encontrado = False
                Else

                    'Comprobamos si es reforma parcial
                    If m_oFrm.chkReformaParcial.Checked Then

                        For i = 0 To m_oFrm.checkedListReformasParciales.CheckedItems.Count - 1

                            'cargamos la variable iTipoReformaParcial con el código de 
                            'la reforma parcial 
                            iTipoReformaParcial = CType(m_oFrm.checkedListReformasParciales. _
                            CheckedItems(i).Item("Id_Reforma_Parcial"), Integer)
                            'comprobamos que la reforma parcial marcada no es una de las no permitidas
                            If bIdEnLista(sTipoReformaParcial, iTipoReformaParcial.ToString) Then
                                ' The id is searched followed by a comma, so every id in the
                                ' setting, the last included, must end with a comma. One
                                ' disallowed reform is enough, and later items never set the
                                ' flag back.
                                encontrado = False
                            End If

                        Next

                    Else
                        encontrado = False
                    End If
                End If

                ' On failure the checkboxes are rewritten to partial reform only. Setting
                ' Checked raises the controls' change events, which is why the caller
                ' refreshes the form.
                If encontrado = False Then

                    m_oFrm.chkObraNueva.Checked = False
                    m_oFrm.chkReformaCompleta.Checked = False
                    m_oFrm.chkDemolicionParcial.Checked = False
                    m_oFrm.chkCambioUso.Checked = False
                    m_oFrm.chkReformaParcial.Checked = True
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try


        Return encontrado
    End Function

    Private Function bIdEnLista(ByVal sLista As String, ByVal sId As String) As Boolean
        Dim sPartes() As String = sLista.Split(","c)
        For j As Integer = 0 To sPartes.Length - 2
            If sPartes(j).Trim() = sId Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Reads only the first row of the titles table and treats DBNull as not fixed. If the data
    ''' set or the table is Nothing, no Return runs and the function returns False.
    ''' </summary>
    Private Function bTieneComplejidadOPrecioFijo() As Boolean
        Dim oRowTipoDocumentoTitulo As DataRow
        Try
            If m_dSetDatosTecnicos IsNot Nothing Then
                If m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS) IsNot Nothing Then
                    oRowTipoDocumentoTitulo = m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)
                    If (oRowTipoDocumentoTitulo.Item("Precio_Fijo") IsNot DBNull.Value AndAlso _
                    oRowTipoDocumentoTitulo.Item("Precio_Fijo") = 1) _
                    Or (oRowTipoDocumentoTitulo.Item("Dificultad_Fija") IsNot DBNull.Value AndAlso _
                    oRowTipoDocumentoTitulo.Item("Dificultad_Fija") = 1) Then

                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function


    ''' <summary>
    ''' Reads the first row of the titles table, where any value other than 1 clears the
    ''' matching flag.
    ''' </summary>
    Private Sub ComprobarComplejidadYPrecioFijos()
        Dim oRow As DataRow ' Fila del DataTable que contiene los datos del tipo de título
        Try
            oRow = m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)
            'Compruebo si es un tipo de título sólo con precio, sin complejidad

            If oRow("Precio_Fijo") = 1 Then
                m_bPrecioFijo = True
            Else
                m_bPrecioFijo = False
            End If
            'Compruebo si es o no un tipo de título con complejidad fija
            If oRow("Dificultad_Fija") = 1 Then

                m_bDificultadFija = True
            Else
                m_bDificultadFija = False
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    ''' <summary>
    ''' Records the BaremacionConfir state for this document and file under the connected user,
    ''' so m_iIdDocumento and m_iIdExpediente must already be set.
    ''' </summary>
    Private Sub InsertarEstadoBaremacionConfirmada()
        Dim oDocumento As Documento

        Try
            oDocumento = New Documento
            oDocumento.InsertarEstadoDocumento(m_iIdDocumento, m_iIdExpediente, _
            ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Baremado, _
            New Object() {EstadoDeUsuario.UsuarioConectado})

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        Finally
            oDocumento = Nothing
        End Try
    End Sub


    Private Sub MostrarConfirmacionBaremacion(ByVal bMostrar As Boolean)

        Try
            m_oFrm.labelConfirmacion.Visible = bMostrar
            m_oFrm.pictureConfirmacion.Visible = bMostrar
            If Not ComponentesDeServidor.Constantes.TORNERA Then

                ' In TORNERA mode the label and picture still change but the confirm
                ' command is left as it is. While the confirmation is shown, confirming again
                ' is disabled.
                m_oFrm.m_oWCMConfirmarBaremacion.Enabled = Not bMostrar
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    ''' <summary>
    ''' The first cell decides: 0 means not confirmed and any other value means confirmed. An
    ''' empty table leaves the flag and the menus unchanged.
    ''' </summary>
    Private Sub ComprobarConfirmacionBaremacion()

        Try
            With m_dSetDatosTecnicos
                If .Tables("Baremacion_Confirmacion").Rows.Count > 0 Then
                    'La Baremacion se ha confirmado o todavia no ?
                    If .Tables("Baremacion_Confirmacion").Rows(0).Item(0) = 0 Then
                        m_bBaremacionConfirmada = False
                        'deshabilitamos opciones
                        MostrarConfirmacionBaremacion(False)
                    Else
                        m_bBaremacionConfirmada = True
                        'habilitamos opciones
                        MostrarConfirmacionBaremacion(True)
                        ' Confirmation also disables surface editing, and an unconfirmed
                        ' result does not enable it again.
                        m_oFrm.m_oWCMEditarSuperficies.Enabled = False
                    End If

                End If

            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    ''' <summary>
    ''' Each state table follows the same rule: an empty table keeps the previous flag, 0 clears
    ''' it and any other value sets it.
    ''' </summary>
    Private Sub ComprobarConfirmacionDatosEconomicosYVisado()

        Try
            With m_dSetDatosTecnicos
                If .Tables("Documento_Visado").Rows.Count > 0 Then
                    'El Documento ha sido Visado o todavia no ?
                    If .Tables("Documento_Visado").Rows(0).Item(0) = 0 Then
                        m_bDocumentoVisado = False
                    Else
                        m_bDocumentoVisado = True
                    End If
                End If

                If .Tables("Documento_DatosEconomicos_Introducidos").Rows.Count > 0 Then
                    'El Documento tiene introducidos los datos económicos ?
                    If .Tables("Documento_DatosEconomicos_Introducidos").Rows(0).Item(0) = 0 Then
                        m_bDocumentoDatosEconomicos = False
                    Else
                        m_bDocumentoDatosEconomicos = True
                    End If

                End If
                If .Tables("Documento_EnTramite").Rows.Count > 0 Then
                    'El Documento está en trámite o todavia no ?
                    If .Tables("Documento_EnTramite").Rows(0).Item(0) = 0 Then
                        m_bDocumentoEnTramite = False
                    Else
                        m_bDocumentoEnTramite = True
                    End If
                End If

                If .Tables("Documento_Tramitado").Rows.Count > 0 Then
                    'El Documento ha sido tramitado o todavia no ?
                    If .Tables("Documento_Tramitado").Rows(0).Item(0) = 0 Then
                        m_bDocumentoTramitado = False
                    Else
                        m_bDocumentoTramitado = True

                    End If
                End If

                ' Rows(0) is read without a count check, so this table must hold a row. The
                ' value is converted to Boolean, so any nonzero value counts as charged.
                If CType(.Tables("Baremacion_Conceptos_Cobrados").Rows(0).Item(0), Boolean) Then
                    m_bDocumentoCobrado = True
                Else
                    m_bDocumentoCobrado = False
                End If

                If .Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Count > 0 Then
                    m_bHayBaremacion = True
                Else
                    m_bHayBaremacion = False
                End If

                ' Must run after the flags above are set, since the menu indicators are drawn
                ' from them.
                ComprobarMenuDatosEconomicosVisado()


            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    Private Sub ComprobarMenuDatosEconomicosVisado()
        Try
            ' si estamos en el tortafen estudio no hacemos nada
            If Not ComponentesDeServidor.Constantes.TORNERA Then

                ' comprobamos si el documento ha sido tratado, para mostrar el menu datos econo-
                ' micos en negro pq quiere decir que ya estan rellenos
                If m_bDocumentoDatosEconomicos Then
                    m_oFrm.m_oWCMDatosEconomicos.PictureVisible = True
                    m_oFrm.m_oWCMDatosEconomicos.Refresh()
                Else
                    m_oFrm.m_oWCMDatosEconomicos.PictureVisible = False
                    m_oFrm.m_oWCMDatosEconomicos.Refresh()
                End If
                ' comprobamos si el documento esta visado, para mostrar el menu visar en negro
                ' pq quiere decir que esta visado
                If m_bDocumentoVisado Then
                    m_oFrm.m_oWCMVisar.PictureVisible = True
                    m_oFrm.m_oWCMVisar.Refresh()
                Else
                    m_oFrm.m_oWCMVisar.PictureVisible = False
                    m_oFrm.m_oWCMVisar.Refresh()
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try

    End Sub
    ''' <summary>
    ''' Actualiza la complejidad y el precio ficticios para incorporar las 
    ''' modificaciones al documento y/o al grid con datos técnicos (sólo ocurre
    ''' con cálculos de arquitectura)
    ''' </summary>
    Friend Sub ActualizarDatosComplejidad()
        Dim dictTicoFicticio As New Dictionary(Of String, Double)
        Try
            'Únicamente se realiza el cálculo si el control no se está refrescando
            If Not m_bRefrescando _
                And Not m_bCambiandoAModoConsulta _
                And Not m_bEditandoCalculo Then

                ' Skipped while refreshing, while switching to consultation mode or while
                ' editing the calculation, so values loaded into the form are not overwritten.
                dictTicoFicticio = CalculaComplejidad()

                m_oFrm.txtCdv.DecimalNumber = Utilities.Round(dictTicoFicticio("Complejidad"), 2)
                m_oFrm.txtPrecio.DecimalNumber = Utilities.Round(dictTicoFicticio("Precio"), 2)
                ' Final complexity and price are reset to the computed values, which discards
                ' any manual adjustment.
                m_oFrm.txtCdvFinal.DecimalNumber = m_oFrm.txtCdv.DecimalNumber
                m_oFrm.txtPrecioFinal.DecimalNumber = m_oFrm.txtPrecio.DecimalNumber

                'Eliminamos la selección del combo de motivos
                m_oFrm.comboMotivo.SelectedValue = Nothing
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try

    End Sub

    ''' <summary>
    ''' The Es_Reforma column 12 is visible only for new construction combined with a reform,
    ''' because then each surface is marked one by one.
    ''' </summary>
    Private Sub MostrarOcultarColumnaGridEsReforma()
        Dim drSuperficie As DataRow

        Try
            If CType(m_oFrm.chkObraNueva.Checked, Boolean) _
                AndAlso (CType(m_oFrm.chkReformaCompleta.Checked, Boolean) _
                Or CType(m_oFrm.chkReformaParcial.Checked, Boolean)) Then

                m_oFrm.GridSuperficies.SetColHidden(12, 12, False)

            Else
                m_oFrm.GridSuperficies.SetColHidden(12, 12, True)

                ' Si no se están editando las superficies y el grupo de complejidad está en modo consulta
                If Not m_oFrm.m_oWCMEditarSuperficies.Enabled AndAlso m_oFrm.GroupBoxComplejidad.DisplayMode = DisplayModes.View Then

                    ' Se marca o desmarca Es_Reforma en cada superficie según el tipo de reforma
                    For Each drSuperficie In m_dtDatosTecnicosAdaptado.Rows
                        ' Deleted rows are skipped because reading or writing their items
                        ' throws DeletedRowInaccessibleException.
                        If drSuperficie.RowState <> DataRowState.Deleted Then
                            If CType(m_oFrm.chkReformaCompleta.Checked, Boolean) Or _
                                (CType(m_oFrm.chkReformaParcial.Checked, Boolean)) Then
                                ' Every live surface gets the same value: 1 if full or partial
                                ' reform is checked, otherwise 0.
                                drSuperficie.Item("Es_Reforma") = 1
                            Else
                                drSuperficie.Item("Es_Reforma") = 0
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

#End Region

End Class
