' Moves the modification-type and technical-documentation state of the technical data form between
' its controls (through m_oFrm) and the tables of m_dSetDatosTecnicos, and checks that data before
' the form goes on. The Rellenar methods copy table values into checkboxes and radios. The
' Actualizar methods write control and flag state back into the tables. The Comprueba methods
' validate, show a message and return False to stop the caller. Two lookups in m_dSetTipos, keyed
' by the current combo and title selections, decide whether complexity and price are fixed and
' which calculation method applies. Every method logs unexpected exceptions through
' SaveErrorInRemoteLogFile and rethrows them as LogSavedException, while an incoming
' LogSavedException passes straight through, so callers using the same pattern do not log it
' again.
#Region "Imports"

Imports Gui.Forms
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports Generic.DataManager
Imports Generic.DataManager.DataHelper
Imports Tools = Generic.ServiceComponents.Utilities
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Constantesgest = SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.Avisos
#End Region

Partial Public Class FormDatosTecnicosNuevoCalculo2016Code
    Inherits Object

#Region "Atributos"
#End Region

#Region "Controles"
    ''' <summary>
    ''' Oculta o muestra el GroupBox de la selección de tipo de modificación
    ''' </summary>
    Private Sub OcultarMostrarGroupBoxSustancial(ByVal bVisible As Boolean)
        ' True checks the substantial radio and shows both radios, the municipal checkbox and the group. False clears
        ' both radios before hiding everything.
        Try
            m_oFrm.rbtModificacionesSustanciales.Checked = bVisible
            m_oFrm.rbtModificacionesSustanciales.Visible = bVisible
            ' Showing the group also discards an earlier basic choice, since that radio is cleared
            ' on True as well.
            m_oFrm.rbtModificacionesBasicas.Checked = False
            m_oFrm.rbtModificacionesBasicas.Visible = bVisible
            m_oFrm.CheckBoxRequerimientoMunicipal.Visible = bVisible
            m_oFrm.GroupBoxSustanciales.Visible = bVisible
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Returns how many dwellings the modified document adds or removes against the earlier
    ''' technical data. The loop keeps the Numero_Viviendas of the last previous row whose value is
    ''' non-null and positive, with later rows overwriting earlier ones. Example: previous rows 12,
    ''' null and 8 give 8, so a text box holding 10 returns 2 and one holding 5 returns -3. An empty
    ''' text box leaves the result at 0, and with no qualifying previous row the full text box count
    ''' is returned.
    ''' </summary>
    Private Function CalculoViviendasAfectadasEnModificado() As Integer
        Dim iViviendasAnterior As Double
        Dim iConta As Integer
        Dim resultado As Integer
        Try
            For iConta = 0 To m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Rows.Count - 1
                If m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Rows(iConta).Item("Numero_Viviendas") IsNot DBNull.Value AndAlso m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Rows(iConta).Item("Numero_Viviendas") > 0 Then
                    iViviendasAnterior = m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Rows(iConta).Item("Numero_Viviendas")
                End If
            Next

            If m_oFrm.txtNumeroViviendas.Text.Trim <> "" Then
                ' CShort throws for text that is not a number or lies outside the Short range;
                ' that exception is logged and rethrown as LogSavedException like any other.
                resultado = CInt(CShort(m_oFrm.txtNumeroViviendas.Text) - iViviendasAnterior)
            End If
            Return resultado
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Keeps the modifications box and the new-document box opposite each other, and drives the
    ''' visibility of the modification-type controls from the modifications box.
    ''' </summary>
    Friend Sub CheckBoxModificacions_CheckedChanged()
        Try
            If CType(m_oFrm.CheckBoxModificacions, CheckBox).Checked Then
                CType(m_oFrm.CheckBoxNuevoDocumento, CheckBox).Checked = False

                ' When modifications is turned on with neither radio chosen, substantial becomes
                ' the default, so a type is always selected while the group is visible.
                If Not CType(m_oFrm.rbtModificacionesSustanciales, RadioButton).Checked And Not CType(m_oFrm.rbtModificacionesBasicas, RadioButton).Checked Then
                    CType(m_oFrm.rbtModificacionesSustanciales, RadioButton).Checked = True
                End If
                CType(m_oFrm.rbtModificacionesSustanciales, RadioButton).Refresh()
                CType(m_oFrm.rbtModificacionesBasicas, RadioButton).Refresh()

                m_oFrm.rbtModificacionesSustanciales.Visible = True
                m_oFrm.rbtModificacionesBasicas.Visible = True
                m_oFrm.CheckBoxRequerimientoMunicipal.Visible = True
                m_oFrm.GroupBoxSustanciales.Visible = True

            Else
                ' Turning modifications off forces new document on, so the form is never left with
                ' neither box checked. Unlike OcultarMostrarGroupBoxSustancial(False), this branch
                ' clears only the substantial radio; the basic radio keeps its checked state while
                ' hidden.
                CType(m_oFrm.CheckBoxNuevoDocumento, CheckBox).Checked = True
                m_oFrm.rbtModificacionesSustanciales.Visible = False
                CType(m_oFrm.rbtModificacionesSustanciales, RadioButton).Checked = False
                m_oFrm.rbtModificacionesBasicas.Visible = False
                m_oFrm.CheckBoxRequerimientoMunicipal.Visible = False
                m_oFrm.GroupBoxSustanciales.Visible = False

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of CheckBoxModificacions_CheckedChanged: whatever state new document takes,
    ''' modifications is set to the opposite. In Windows Forms, assigning Checked its current value
    ''' raises no CheckedChanged, so if the two handlers run from each other's events they stop
    ''' after one round.
    ''' </summary>
    Friend Sub CheckBoxNuevoCalculoNuevodocumento_CheckedChanged()
        Try
            If CType(m_oFrm.CheckBoxNuevoDocumento, CheckBox).Checked Then
                CType(m_oFrm.CheckBoxModificacions, CheckBox).Checked = False
            Else
                CType(m_oFrm.CheckBoxModificacions, CheckBox).Checked = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Loads the stored modification choices from the first row of
    ''' TABLA_DOCUMENTO_TIPOS_MODIFICACIONES; a flag counts as set only when its column equals 1,
    ''' and later rows are ignored. When the dataset, the table or its rows are missing, the form
    ''' falls back to a new document.
    ''' </summary>
    Private Sub RellenarCheckBoxTiposDocumentoModificaciones()
        Try
            Try
                If m_dSetDatosTecnicos IsNot Nothing AndAlso m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES) IsNot Nothing AndAlso m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0 Then
                    CType(m_oFrm.CheckBoxNuevoDocumento, CheckBox).Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("nuevo_documento") = 1, True, False)
                    CType(m_oFrm.CheckBoxModificacions, CheckBox).Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("modificaciones") = 1, True, False)
                    If CType(m_oFrm.CheckBoxModificacions, CheckBox).Checked Then
                        ' comprueba los checkbox de modificaciones
                        If bTieneComplejidadOPrecioFijo() Then
                            OcultarCheckBoxesTipoModificaciones()
                        Else

                        End If
                        CType(m_oFrm.rbtModificacionesBasicas, RadioButton).Checked = IIf(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("no_afectan_edificacion") = 1, True, False)
                        ' sustancial and requerido_administracion treat a null as 0 through
                        ' IsNull, so a missing value leaves those controls unchecked.
                        CType(m_oFrm.rbtModificacionesSustanciales, RadioButton).Checked = IIf(IsNull(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("sustancial"), 0) = 1, True, False)
                        CType(m_oFrm.CheckBoxRequerimientoMunicipal, CheckBox).Checked = IIf(IsNull(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("requerido_administracion"), 0) = 1, True, False)
                    Else

                    End If
                Else
                    CType(m_oFrm.CheckBoxNuevoDocumento, CheckBox).Checked = True
                End If

            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        Finally

        End Try
    End Sub
    Private Sub OcultarCheckBoxesTipoModificaciones()
        Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Sets the previously-visada checkbox from the DocumentacionParcialVisada row whose
    ''' id_documentacion_parcial is 8: valor 1 checks it and any other value clears it. With no such
    ''' row the checkbox keeps its current state; with several such rows, the last one decides.
    ''' </summary>
    Private Sub RellenarCheckBoxDocumentacionTecnicaInstPreviamenteVisada()
        Try
            Try
                If m_dSetDatosTecnicos IsNot Nothing AndAlso m_dSetDatosTecnicos.Tables("DocumentacionParcialVisada") IsNot Nothing AndAlso m_dSetDatosTecnicos.Tables("DocumentacionParcialVisada").Rows.Count > 0 Then
                    Dim row As DataRow
                    For Each row In m_dSetDatosTecnicos.Tables("DocumentacionParcialVisada").Rows
                        If row("id_documentacion_parcial") = 8 Then
                            If row("valor") = 1 Then
                                CType(m_oFrm.checkboxDocumentacionParcialVisada, CheckBox).Checked = True
                            Else
                                CType(m_oFrm.checkboxDocumentacionParcialVisada, CheckBox).Checked = False
                            End If
                        End If
                    Next
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Writes the previously-visada checkbox back as valor 1 or 0, the inverse of
    ''' RellenarCheckBoxDocumentacionTecnicaInstPreviamenteVisada. Every row with id 8 is updated,
    ''' which marks it Modified in the DataTable. When the table has rows but none with id 8,
    ''' nothing is written.
    ''' </summary>
    Private Sub ActualizarDocumentacionTecnicaInstPreviamenteVisada()
        Try
            Try
                If m_dSetDatosTecnicos IsNot Nothing AndAlso m_dSetDatosTecnicos.Tables("DocumentacionParcialVisada") IsNot Nothing Then
                    If m_dSetDatosTecnicos.Tables("DocumentacionParcialVisada").Rows.Count > 0 Then
                        Dim row As DataRow
                        For Each row In m_dSetDatosTecnicos.Tables("DocumentacionParcialVisada").Rows
                            If row("id_documentacion_parcial") = 8 Then
                                If CType(m_oFrm.checkboxDocumentacionParcialVisada, CheckBox).Checked Then
                                    row("valor") = 1
                                Else
                                    row("valor") = 0
                                End If
                            End If
                        Next
                    Else
                        ' An empty table gets a single new row for id 8; Rows.Add gives it the
                        ' Added row state.
                        Dim row As DataRow
                        row = m_dSetDatosTecnicos.Tables("DocumentacionParcialVisada").NewRow
                        If CType(m_oFrm.checkboxDocumentacionParcialVisada, CheckBox).Checked Then
                            row("valor") = 1
                        Else
                            row("valor") = 0
                        End If
                        row("id_documentacion_parcial") = 8
                        m_dSetDatosTecnicos.Tables("DocumentacionParcialVisada").Rows.Add(row)
                    End If
                End If


            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Records in ElementosSingulares which of the two solo-envolvente element kinds apply, using
    ''' m_bSoloEnvolventeTipo1 for id 14 and m_bSoloEnvolventeTipo2 for id 15, so those flags must
    ''' be set before this runs.
    ''' </summary>
    Private Sub ActualizarElementosSingularesSoloEnvolvente()
        Try
            Try
                'Elementos Singulares
                If m_dSetDatosTecnicos IsNot Nothing AndAlso m_dSetDatosTecnicos.Tables("ElementosSingulares") IsNot Nothing Then
                    If m_dSetDatosTecnicos.Tables("ElementosSingulares").Rows.Count > 0 Then

                        Dim row As DataRow
                        For Each row In m_dSetDatosTecnicos.Tables("ElementosSingulares").Rows

                            ' Every row is first reset to 0, including ids other than 14 and 15,
                            ' so only the two flagged ids can end as 1. Example: Tipo1 True and
                            ' Tipo2 False leave row 14 at 1 and every other row at 0.
                            row("valor") = 0
                            If row("id_elemento_singular") = 14 Then
                                If m_bSoloEnvolventeTipo1 Then
                                    row("valor") = 1
                                End If
                            End If
                            If row("id_elemento_singular") = 15 Then
                                If m_bSoloEnvolventeTipo2 Then
                                    row("valor") = 1
                                End If
                            End If
                        Next

                    Else
                        ' An empty table is seeded with exactly two rows, ids 14 and 15, each
                        ' starting at 0 and set to 1 when its flag is True.
                        Dim row As DataRow
                        row = m_dSetDatosTecnicos.Tables("ElementosSingulares").NewRow
                        row("id_elemento_singular") = 14
                        row("valor") = 0
                        If m_bSoloEnvolventeTipo1 Then
                            row("valor") = 1
                        End If
                        m_dSetDatosTecnicos.Tables("ElementosSingulares").Rows.Add(row)

                        row = m_dSetDatosTecnicos.Tables("ElementosSingulares").NewRow
                        row("id_elemento_singular") = 15
                        row("valor") = 0
                        If m_bSoloEnvolventeTipo2 Then
                            row("valor") = 1
                        End If
                        m_dSetDatosTecnicos.Tables("ElementosSingulares").Rows.Add(row)

                    End If
                End If

            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Comprueba que la complejidad y el precio de los controles coinciden con los calculados
    ''' </summary>
    ''' <returns>False si los valores no concuerdan con el cálculo</returns>
    Private Function CompruebaCalculoConValoresControles() As Boolean
        ' CalculaComplejidad must return a dictionary with the keys "Complejidad" and "Precio"; a
        ' missing key throws and is rethrown as LogSavedException. Both values are rounded to two
        ' decimals and then compared for exact equality with the control values.
        Dim complejidadBBDD As Double
        Dim precioBBDD As Double
        Dim dicDatosCalculos As New Dictionary(Of String, Double)
        Try
            ' The check is skipped, and the method reports success, when the TORNERA
            ' constant is set or the title is 219.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA And Not m_oFrm.IdTituloDocumento = 219 Then
                dicDatosCalculos = CalculaComplejidad()
                complejidadBBDD = Generic.ServiceComponents.Utilities.Round(dicDatosCalculos.Item("Complejidad"), 2)
                precioBBDD = Generic.ServiceComponents.Utilities.Round(dicDatosCalculos.Item("Precio"), 2)

                ' A complexity mismatch always fails. A price mismatch fails only when nothing is
                ' selected in comboMotivo, so a chosen reason lets a manually changed price
                ' through. Example: a computed price of 100 with 90 in txtPrecio passes with a
                ' reason and fails without one.
                If m_oFrm.txtCdv.DecimalNumber <> complejidadBBDD _
                OrElse (m_oFrm.txtPrecio.DecimalNumber <> precioBBDD AndAlso m_oFrm.comboMotivo.SelectedValue Is Nothing) Then
                    'mostrar pantalla de error y evitar continuar
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageCalculoComplejidadNoConcuerda"))
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Runs its checks in order, surfaces first and then plant counts in the surfaces grid, and
    ''' returns False at the first check that stops the user, after showing its message. The title
    ''' row for m_iIdTipoDocumentoTitulo must exist in TABLA_TIPOS_DOCUMENTOS_TITULOS; if Select
    ''' finds none, indexing the empty array throws and the call ends in LogSavedException.
    ''' </summary>
    Private Function ComprobarDatos() As Boolean
        Try
            If m_oFrm.GroupBoxTiposModificaciones.Visible = True Then
            End If
            'comprueban que se hayan incluido las superficies soledo si la actividad tipo 1 requiere superficies
            Dim bObligadoIntroducirSuperficies As Boolean
            ' Surfaces are mandatory only when the title's Requiere_superficies is above 0 and the
            ' document is either new or a substantial modification; basic modifications never
            ' require them.
            If m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Select("Id_Tipo_Documento_Titulo = " & m_iIdTipoDocumentoTitulo)(0).Item("Requiere_superficies") > 0 Then
                If CType(m_oFrm.CheckBoxNuevoDocumento, CheckBox).Checked = True OrElse (CType(m_oFrm.CheckBoxModificacions, CheckBox).Checked AndAlso CType(m_oFrm.rbtModificacionesSustanciales, RadioButton).Checked = True) Then
                    bObligadoIntroducirSuperficies = True
                End If
                ' An empty grid or a total surface of 0 is an error, except when the
                ' solo-envolvente checkbox is checked.
                If bObligadoIntroducirSuperficies AndAlso (CType(m_oFrm.GridSuperficies, WinDataGrid).Binder.RecordCount = 0 OrElse CalculaSuperficie() = 0) Then
                    If CType(m_oFrm.CheckBoxHayElementosSoloEnvolvente, CheckBox).Checked = False Then
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorIntroducirSuperficies") & " " & ResourcesPool.GetString("TextErrorIntroducirSuperficies2"))
                        Return False
                    End If
                End If
                ' Surfaces combined with the solo-envolvente checkbox also stop the check: an
                ' explanation dialog is shown and False is returned. Any failure while showing the
                ' dialog is ignored, and False is still returned.
                If bObligadoIntroducirSuperficies AndAlso (CalculaSuperficie() > 0 And CType(m_oFrm.CheckBoxHayElementosSoloEnvolvente, CheckBox).Checked = True) Then
                    Try
                        Dim informacion As New Generic.UtilityForms.FormInformacion("Superficie de cálculo", ResourcesPool.GetString("TextExplicacionSuperficiesActuaciones"))

                        informacion.ShowCheck = False
                        informacion.ShowIcon = True
                        informacion.ChangeLanguage(ResourcesPool.Manager)
                        informacion.Width = 500
                        informacion.Height = 300
                        informacion.ChangeColor()
                        informacion.ShowDialog()
                    Catch ex As Exception

                    End Try

                    Return False
                End If
            End If
            ' 0 means no row was flagged; any other value is the 1-based grid row to revisit.
            Dim iNumFilaErr As Integer = iCompruebaEnGridValorNumPlantasAnormalmenteElevado()
            If iNumFilaErr <> 0 Then
                ' Answering Yes moves the cursor to the flagged cell, at the same grid coordinates
                ' the scan read, and returns False. Answering No accepts the value and lets the
                ' check pass.
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageNumeroMaximoComunPlantasLineaSuperficieSuperado"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    With m_oFrm.GridSuperficies
                        CType(.CurrentCell, GridCurrentCell).MoveTo(iNumFilaErr, 10)
                        .Focus()
                        Return False
                    End With
                End If
            End If
            Return True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' Analiza si se ha puesto un valor no usual para determinado concepto del Tab de Superficies
    Private Function iCompruebaEnGridValorNumPlantasAnormalmenteElevado() As Integer
        ' Scans column 10 of every record in the surfaces grid, at grid row record index + 1, and
        ' flags values greater than 10; non-numeric cells are skipped and exactly 10 passes. The
        ' last flagged row wins. Example: values 3, 12 and 15 in the first three records return 3,
        ' and values of 10 everywhere return 0.
        Dim iFila As Integer
        Dim iNumFilaErr As Integer
        Try
            With m_oFrm.GridSuperficies
                For iFila = 0 To CType(.Binder, GridDataBinder).RecordCount - 1
                    'NUM PLANTAS comunes al edificio
                    If IsNumeric(.Item(iFila + 1, 10).CellValue) AndAlso .Item(iFila + 1, 10).CellValue > 10 Then
                        iNumFilaErr = iFila + 1
                    End If
                Next
                Return iNumFilaErr
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Determina si se tiene que rellenar el valor del complejidad y precio o se tiene que quedar fijo
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Fecha: 18/03/2010
    ''' </remarks>
    Private Function bTieneComplejidadOPrecioFijo() As Boolean
        ' Filters TABLA_TIPOS_WIZARD_DOCUMENTOS_GRUPOS_TEMATICOS by comboboxTipoGrupoObra,
        ' comboTipoTramiteMunicipal, IdTituloDocumento and ComboFaseDocumentacion, then reads only
        ' the first match. With no match, or a comboTipoTramite value other than rexistro or
        ' visado, the result is False. A selection that is Nothing leaves an empty operand in the
        ' filter, so Select throws and the call ends in LogSavedException.
        Dim drArray() As DataRow
        Dim strBuscar As String
        bTieneComplejidadOPrecioFijo = False
        Try
            strBuscar = "id_tipo_grupo_tematico=" & m_oFrm.comboboxTipoGrupoObra.SelectedValue
            strBuscar &= " And id_tipo_autorizacion_municipal=" & m_oFrm.comboTipoTramiteMunicipal.SelectedValue
            strBuscar &= " And id_tipo_documento_titulo=" & m_oFrm.IdTituloDocumento
            strBuscar &= " And id_tipo_fase=" & m_oFrm.ComboFaseDocumentacion.SelectedValue
            drArray = m_dSetTipos.Tables(TABLA_TIPOS_WIZARD_DOCUMENTOS_GRUPOS_TEMATICOS).Select(strBuscar)
            If drArray.Length > 0 Then
                'Caso de un documento tipo minutas en archivo tramitado en Vigor
                If m_oFrm.comboTipoTramite.SelectedValue = ComponentesDeServidor.Constantes.tiposTramite.rexistro Then
                    'devolverá 1(tiene precio o complejidad fija) en un documento tipo rexistro de precio 0 
                    If drArray(0).Item("rexistro") IsNot DBNull.Value AndAlso drArray(0).Item("rexistro") <> 0 Or m_oFrm.IdTituloDocumento = 219 Then
                        ' AndAlso binds tighter than Or, so title 219 makes the rexistro case
                        ' fixed even when the rexistro column is null or 0.
                        bTieneComplejidadOPrecioFijo = True
                    End If
                End If

                'caso de un documento tipo minutas en archivo tramitado en visado(se requiere visado)
                If m_oFrm.comboTipoTramite.SelectedValue = ComponentesDeServidor.Constantes.tiposTramite.visado Then
                    'devolverá 0(tiene precio o complejidad fijas) sólo cuando es 0 y por tanto permitimos su modificación
                    If drArray(0).Item("visado") IsNot DBNull.Value AndAlso drArray(0).Item("visado") <> 0 Then
                        ' For visado, only the visado column counts; title 219 has no special
                        ' effect here.
                        bTieneComplejidadOPrecioFijo = True
                    End If
                End If
            End If
            Return bTieneComplejidadOPrecioFijo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el tipo de cálculo del combo seleccionado, si no hay selección devuelve 0
    ''' </summary>
    ''' <returns>Objeto del tipo ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos</returns>
    ''' <remarks>
    ''' Fecha: 19/03/2010
    ''' </remarks>
    Private Function bObtenerTipoCalculo() As ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos
        ' Uses the same four-part filter as bTieneComplejidadOPrecioFijo, so any change to the
        ' lookup keys must be made in both. Returns the first match's id_metodo_calculo, with a
        ' null value or no match giving 0, converted to Tipo_Calculo_Grupos_Tematicos on return.
        Try
            Dim drArray() As DataRow
            Dim strBuscar As String
            strBuscar = "id_tipo_grupo_tematico=" & m_oFrm.comboboxTipoGrupoObra.SelectedValue
            strBuscar &= " And id_tipo_autorizacion_municipal=" & m_oFrm.comboTipoTramiteMunicipal.SelectedValue
            strBuscar &= " And id_tipo_documento_titulo=" & m_oFrm.IdTituloDocumento
            strBuscar &= " And id_tipo_fase=" & m_oFrm.ComboFaseDocumentacion.SelectedValue
            drArray = m_dSetTipos.Tables(TABLA_TIPOS_WIZARD_DOCUMENTOS_GRUPOS_TEMATICOS).Select(strBuscar)
            If drArray.Length > 0 Then
                Return IsNull(drArray(0).Item("id_metodo_calculo"), 0)
            Else
                Return 0
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Class
