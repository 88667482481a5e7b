' Copies what the user entered on the technical-data form into the shared dataset
' m_dSetDatosTecnicos, then saves that dataset with a single call. The method goes through the
' form one group at a time. Visible groups become flag rows set to 1 or 0, while hidden or
' unchecked sections are reset. The one-row technical-data and fees tables are either updated in
' place or created. Only after every table is filled does it refresh the surface rows and pass the
' whole dataset, with the file and document ids and the connected user, to DatosTecnicos. Any
' failure reaches the caller as a LogSavedException once it has been logged.
Imports Gui
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Avisos
Imports Syncfusion.Grid
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Exceptions
Imports Generic.Log
Imports MRG.Controls.UI
Imports Generic.Security.Session
Imports Generic.Security.Permissions
Imports SolteVan.EvlaRex.Seguridad

Partial Public Class FormDatosTecnicosNuevoCalculoCode

#Region "Atributos"
    'DataSet a actualizar con los valores de la BBDD.

    'DataTable que guarda los datos tecnicos en formato adaptado para mostrar en el formulario
    'Se utiliza en la actualizacion de números de viviendas y unidades minimas que hace otro formulario

    'Identificador del expediente

    'Identificador del documento

#End Region

#Region "Atributos privados"
    'Si se ha fijado manualmente el precio se guarda a True

    'Si se ha fijado manualmente la dificultad final se guarda a True
#End Region

#Region "Constantes"

    ' Tablas auxiliares que contienes TODOS los tipos posibles de un determinado tipo. 
    ' Su objetivo es meramente cargar en pantalla
#End Region

#Region "Calculo automático por complejidad"
    ''' <summary>
    ''' Fills the tables in a fixed order and calls the save only at the end, so a failure in any
    ''' step means nothing is sent to the database. The order matters in two places: the
    ''' affected-dwellings field must be filled in before its value is read into the technical-data
    ''' row, and the surface must be recalculated before it is stored.
    ''' </summary>
    Private Sub GuardarCalculoDatosTecnicosComplejidad()
        Dim oDatosTecnicosBD As New DatosTecnicos
        Dim oDocumento As New Documento

        Try

            'Miramos si se ha modificado el número de viviendas afectadas
            If m_oFrm.txtNumeroViviendasAfectadas.CurrentEditionMode = EditionModes.None Then
                ' Fills in the affected-dwellings count only when that field is not being edited,
                ' is blank, and the total dwellings field has a value. A value the user typed is
                ' never overwritten.
                If m_oFrm.txtNumeroViviendasAfectadas.Text.Trim() = "" AndAlso m_oFrm.txtNumeroViviendas.Text.Trim() <> "" Then
                    m_oFrm.txtNumeroViviendasAfectadas.Text = CalculoViviendasAfectadasEnModificado()
                End If
            End If

            ' GUARDADO ====================================================================================================================================================================================

            ' "MODIFICACIONES SUSTANCIALES"
            If m_oFrm.GroupBoxSustanciales.Visible Then
                ' Existe fila
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0 Then
                    ' Start CheckBox
                    If m_oFrm.rbtModificacionesSustanciales.Checked Then
                        ' Only the first row of the modifications table is written. If that table
                        ' has no rows, nothing is stored for this group, because no row is created
                        ' here.
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Sustancial") = 1
                    Else
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Sustancial") = 0
                    End If
                End If
            Else
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0 Then
                    ' When the group is hidden, the flag is stored as null instead of 0, so "not
                    ' applicable" stays distinct from "not substantial".
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Sustancial") = DBNull.Value
                End If
            End If

            ' "DOCUMENTACIÓN PARCIAL VISADA"
            If m_oFrm.GroupBoxDocumentacionParcial.Visible Then
                Dim iIdTipoActual As Integer
                ' Runs before the loop. The Select(...)(0) lookups in the loop expect a row for
                ' every id shown in the list. An empty result would raise an exception, which the
                ' catch block turns into a LogSavedException.
                CompletarTablaDatosConTodosLosTipos(TABLA_DOCUMENTO_DOC_PARCIAL_VISADA, TABLA_TIPOS_DOCUMENTACION_PARCIAL, "Id_Documentacion_Parcial")

                ' Walks the list by position. The id comes from the item's own column, and the
                ' checked state comes from whether that position appears in CheckedIndices. For
                ' example, with items whose ids are 3, 5 and 8 and only position 1 checked, the
                ' row for id 5 gets Valor 1 and the rows for 3 and 8 get 0.
                For iRowListActual As Integer = 0 To m_oFrm.checkedListDocumentacionVisada.Items.Count - 1
                    iIdTipoActual = m_oFrm.checkedListDocumentacionVisada.Items(iRowListActual)("Id_Documentacion_Parcial")
                    ' Start CheckBox
                    If m_oFrm.checkedListDocumentacionVisada.CheckedIndices.IndexOf(iRowListActual) > -1 Then
                        ' The filter is built by joining the column name and the integer id,
                        ' giving a string such as "Id_Documentacion_Parcial = 5". The first
                        ' matching row is the one updated.
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_DOC_PARCIAL_VISADA).Select("Id_Documentacion_Parcial = " & iIdTipoActual)(0)("Valor") = 1
                    Else
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_DOC_PARCIAL_VISADA).Select("Id_Documentacion_Parcial = " & iIdTipoActual)(0)("Valor") = 0
                    End If     ' End CheckBox
                Next        ' Next
            End If

            ' "TIPO DE OBRA"
            If m_oFrm.GroupBoxTipoObra.Visible Then
                Dim oRowTipoObra As DataRow
                ' Existe fila
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows.Count > 0 Then
                    oRowTipoObra = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0)
                Else
                    ' The new row stays detached until it is added further down. This is what lets
                    ' the later Rows.Count = 0 check recognise it as new.
                    oRowTipoObra = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).NewRow()
                End If

                ' Start CheckBox
                If m_oFrm.chkEdificacion.Checked Then
                    oRowTipoObra.Item("Edificacion") = IIf(m_oFrm.chkEdificacion.Checked, 1, 0)
                    oRowTipoObra.Item("Obra_nueva") = IIf(m_oFrm.chkObraNueva.Checked, 1, 0)
                    oRowTipoObra.Item("Reforma_Completa") = IIf(m_oFrm.chkReformaCompleta.Checked, 1, 0)
                    oRowTipoObra.Item("Reforma_Parcial") = IIf(m_oFrm.chkReformaParcial.Checked, 1, 0)
                    oRowTipoObra.Item("Demolicion_Parcial") = IIf(m_oFrm.chkDemolicionParcial.Checked, 1, 0)
                    oRowTipoObra.Item("Cambio_Uso") = IIf(m_oFrm.chkCambioUso.Checked, 1, 0)

                    ' "TIPO DE REFORMA PARCIAL"  =================================================================================================================================================================                    
                    If m_oFrm.chkReformaParcial.Checked Then
                        Dim iIdTipoActual As Integer
                        ' Partial-reform rows are written from the list only while partial reform
                        ' is ticked. Otherwise every existing row is set to 0 in the Else branch
                        ' below.
                        CompletarTablaDatosConTodosLosTipos(TABLA_DOCUMENTO_REFORMAS_PARCIALES, TABLA_TIPOS_REFORMAS_PARCIALES, "Id_Reforma_Parcial")

                        For iRowListActual As Integer = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1
                            iIdTipoActual = m_oFrm.checkedListReformasParciales.Items(iRowListActual)("Id_Reforma_Parcial")
                            ' Start CheckBox
                            If m_oFrm.checkedListReformasParciales.CheckedIndices.IndexOf(iRowListActual) > -1 Then
                                m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Select("Id_Reforma_Parcial = " & iIdTipoActual)(0)("Valor") = 1
                            Else
                                m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Select("Id_Reforma_Parcial = " & iIdTipoActual)(0)("Valor") = 0
                            End If  ' End CheckBox
                        Next    ' Next
                        ' ====================================================================================================================================================================================                       
                        ' "TIPO DE INSTALACIONES PARCIALES"
                        CompletarTablaDatosConTodosLosTipos(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES, TABLA_TIPOS_REFORMAS_PARCIALES_INSTALACIONES, "Id_Reforma_Parcial_instalacion")
                        ' The installations table is completed with all types either way. When the
                        ' list is hidden, every row gets Valor 0 instead of reflecting checked
                        ' items.
                        If m_oFrm.CheckedListTiposInstalaciones.Visible Then
                            For iRowListActual As Integer = 0 To m_oFrm.CheckedListTiposInstalaciones.Items.Count - 1
                                iIdTipoActual = m_oFrm.CheckedListTiposInstalaciones.Items(iRowListActual)("Id_Reforma_Parcial_Instalacion")
                                ' Start CheckBox
                                If m_oFrm.CheckedListTiposInstalaciones.CheckedIndices.IndexOf(iRowListActual) > -1 Then
                                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Select("Id_Reforma_Parcial_Instalacion = " & iIdTipoActual)(0)("Valor") = 1
                                Else
                                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Select("Id_Reforma_Parcial_Instalacion = " & iIdTipoActual)(0)("Valor") = 0
                                End If  ' End CheckBox
                            Next    ' Next
                        Else

                            For Each drInstalaciones As System.Data.DataRow In m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Rows
                                drInstalaciones.Item("Valor") = 0
                            Next
                        End If

                    Else

                        ' Clears every partial-reform flag when partial reform is not ticked, so
                        ' earlier selections are not kept.
                        For Each drInstalaciones As System.Data.DataRow In m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Rows
                            drInstalaciones.Item("Valor") = 0
                        Next
                    End If
                Else
                    oRowTipoObra.Item("Edificacion") = 0
                    oRowTipoObra.Item("Obra_nueva") = 0
                    oRowTipoObra.Item("Reforma_Completa") = 0
                    oRowTipoObra.Item("Reforma_Parcial") = 0
                    oRowTipoObra.Item("Demolicion_Parcial") = 0
                    oRowTipoObra.Item("Cambio_Uso") = 0
                End If

                ' Si es una row nueva hay que incluir los identificadores del expediente/documento
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows.Count = 0 Then
                    oRowTipoObra.Item("Id_Expediente") = m_iIdExpediente
                    oRowTipoObra.Item("Id_Documento") = m_iIdDocumento
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows.Add(oRowTipoObra)
                End If

                ' "ELEMENTOS SINGULARES"
                If m_oFrm.chkElementosSingulares.Checked Then
                    Dim iIdTipoActual As Integer
                    CompletarTablaDatosConTodosLosTipos(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES, TABLA_TIPOS_ELEMENTOS_SINGULARES, "Id_Elemento_Singular")

                    For iRowListActual As Integer = 0 To m_oFrm.CheckedListElementosSingulares.Items.Count - 1
                        iIdTipoActual = m_oFrm.CheckedListElementosSingulares.Items(iRowListActual)("Id_elemento_singular")
                        ' Start CheckBox
                        If m_oFrm.CheckedListElementosSingulares.CheckedIndices.IndexOf(iRowListActual) > -1 Then
                            m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Select("Id_elemento_singular = " & iIdTipoActual)(0)("Valor") = 1
                        Else
                            m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Select("Id_elemento_singular = " & iIdTipoActual)(0)("Valor") = 0
                        End If     ' End CheckBox
                    Next        ' Next
                Else
                    For Each drTipoSigular As DataRow In m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Rows
                        drTipoSigular.Item("Valor") = 0
                    Next
                End If
            End If

            ' 'SUPERFICIE' Y 'PRESUPUESTO'
            If m_bPrecioFijo Or m_bDificultadFija Then
                ' When the price or the final difficulty was set by hand, the surface field is
                ' recalculated with CalculaSuperficie. That value is the one written to the
                ' Superficie column below.
                m_oFrm.txtSuperficie.DecimalNumber = CalculaSuperficie()
            End If

            'Datos Técnicos ==============================================================================================================================================================================

            'Revisamos si existe
            Dim oRowDatosTecnicos As DataRow
            'Si existe obtengo la fila de la tabla Datos Tecnicos. 
            If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows.Count > 0 Then
                ' For the existing row, each column is written only when it is null or differs
                ' from the form. OrElse stops the late-bound <> comparison from being evaluated
                ' against DBNull.
                oRowDatosTecnicos = m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)
                'Miramos que no haya que actualizar datos
                If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas") <> m_oFrm.txtNumeroViviendas.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas") = m_oFrm.txtNumeroViviendas.DecimalNumber
                End If
                If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas_Afectadas") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas_Afectadas") <> m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Numero_Viviendas_Afectadas") = m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber
                End If
                If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Pem") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Pem") <> m_oFrm.txtPEM.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Pem") = m_oFrm.txtPEM.DecimalNumber
                End If
                If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Superficie") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Superficie") <> m_oFrm.txtSuperficie.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0).Item("Superficie") = m_oFrm.txtSuperficie.DecimalNumber
                End If
            Else
                'Si no existe fila en Datos Técnicos hay que instanciar una row y tomar los valores de pantalla
                oRowDatosTecnicos = m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).NewRow
                ' A new technical-data row takes all four values straight from the form. For
                ' example, an empty table with 12 dwellings, 4 affected, a PEM of 150000 and an
                ' area of 980 produces one row holding exactly those numbers.
                oRowDatosTecnicos.Item("Numero_Viviendas") = m_oFrm.txtNumeroViviendas.DecimalNumber
                oRowDatosTecnicos.Item("Numero_Viviendas_Afectadas") = m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber
                oRowDatosTecnicos.Item("Pem") = m_oFrm.txtPEM.DecimalNumber
                oRowDatosTecnicos.Item("Superficie") = m_oFrm.txtSuperficie.DecimalNumber
                m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows.Add(oRowDatosTecnicos)
            End If

            'Honorarios =======================================================================================================================================================================
            If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Count > 0 Then
                ' Follows the same null-or-different pattern for the base and final difficulty and
                ' price, comparing each stored value with its form field.
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad") <> m_oFrm.txtCdv.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad") = m_oFrm.txtCdv.DecimalNumber
                End If

                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final") <> m_oFrm.txtCdvFinal.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final") = m_oFrm.txtCdvFinal.DecimalNumber
                End If

                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio") <> m_oFrm.txtPrecio.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio") = m_oFrm.txtPrecio.DecimalNumber
                End If

                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final") <> m_oFrm.txtPrecioFinal.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final") = m_oFrm.txtPrecioFinal.DecimalNumber
                End If

                ' Se ha cambiado el Honorario de referencia asi que ponemos a DBNull los Honorarios pactados, ya que el actual es irrelevante
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Referencia") Is DBNull.Value Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Referencia") = DBNull.Value
                End If

                ' Se ha cambiado el Honorario de referencia asi que ponemos a DBNull los Honorarios pactados, ya que el actual es irrelevante
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Finales") Is DBNull.Value Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Finales") = DBNull.Value
                End If

                ' Null is tested first so the comparison never runs against DBNull. A combo with
                ' no selection returns Nothing, which is stored as null.
                If (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") <> m_oFrm.comboMotivo.SelectedValue) Then
                    If m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") = DBNull.Value
                    Else
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue
                    End If
                End If
            Else
                ' A new fees row gets the file and document keys and the form's difficulty and
                ' price values. Both fee totals start as null, matching the reset applied to an
                ' existing row.
                Dim oRow As DataRow
                oRow = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).NewRow
                oRow.Item("Id_Expediente") = m_iIdExpediente
                oRow.Item("Id_Documento") = m_iIdDocumento

                oRow.Item("Honorarios_Referencia") = DBNull.Value
                oRow.Item("Honorarios_Finales") = DBNull.Value

                oRow.Item("Dificultad") = m_oFrm.txtCdv.DecimalNumber
                oRow.Item("Dificultad_Final") = m_oFrm.txtCdvFinal.DecimalNumber

                oRow.Item("Precio") = m_oFrm.txtPrecio.DecimalNumber
                oRow.Item("Precio_Final") = m_oFrm.txtPrecioFinal.DecimalNumber

                If Not m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                    oRow.Item("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue
                Else
                    oRow.Item("Id_Motivo") = DBNull.Value
                End If

                m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Add(oRow)
            End If


            ' Actualizar el dataset con la superficie del SIG seleccionada en el grid para ser grabadas
            ActualizarDatasetSuperficiesParaGrabacion()

            ' The whole dataset is saved in one call. Only after it returns are the surfaces table
            ' and the adapted display table marked unchanged. An exception leaves their pending
            ' changes in place.
            oDatosTecnicosBD.GuardarDatosSupervisionTecnica(m_iIdExpediente, m_iIdDocumento, m_dSetDatosTecnicos, EstadoDeUsuario.UsuarioConectado)

            'si llega aqui es que guardo correctamente -> aceptamos cambios en los dataset de entrada

            ' Se aceptan los cambios del Dataset de Datos Tecnicos para el origen
            m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).AcceptChanges()

            ' Se acepta el cambio del Dataset que contiene las unidades de superficies y el resultado del SIG formateado para pantalla
            Me.m_dtDatosTecnicosAdaptado.AcceptChanges()

        Catch duplicada As LogSavedException
            ' An exception that has already been logged is passed on as it is, so it is not logged
            ' a second time.
            Throw duplicada
        Catch ex As Exception
            ' Any other exception is written to the remote log and replaced by a
            ' LogSavedException. Callers therefore receive the same exception type for every
            ' failure of this save.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Runs after success and after failure alike, releasing the local references.
            oDatosTecnicosBD = Nothing
            oDocumento = Nothing
        End Try
    End Sub
#End Region

End Class
