' Backs the economic-data form with column layouts for its grids, IRPF propagation from the fee
' notes to the grids, the load sequence, numeric input checks, menu and button states for edit and
' consult modes, and language refresh. Methods share state through m_oForm and flags such as
' m_bInfoConfirmada, m_bConceptosEconomicosGenerados, m_bHayEstado, m_bTramitado and
' m_bAprobadoTecnico, so a mode method's result depends on those flags being set first.
' ModoEdicion and ModoConsulta switch the information group's display mode, then hand off to their
' Controles routine. Each method rethrows LogSavedException as it is, and logs any other error
' remotely before throwing a new LogSavedException.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports EstadoDeUsuario = SolteVan.EvlaRex.EstadoDeUsuario
Imports Gui
Imports Gui.Forms
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports SolteVan.EvlaRex.RegistroDocumental.FormDatosEconomicos
Imports SolteVan.EvlaRex.RegistroDocumental.UtilidadesWordRegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Text


Partial Public Class FormDatosEconomicosCode

    'Indican los diferentes estados de la ficha

    Public Delegate Sub FormShowEventHandler(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' Widths for a subset of the colegiados grid columns, keyed by member name; columns without an
    ''' entry here get no width from this enum.
    ''' </summary>
    Private Enum iColumnsColegiadosInfoWidth
        id_Colegiado = 37
        Nombre = 180
        Porcentaje = 40
        Gestion_cobro = 73
        Irpf = 40
        id_canal = 90
        Resena = 350
    End Enum

    ''' <summary>
    ''' Ordinals 0 to 11 are column positions in the colegiados rows, so the member order must match
    ''' the table's column order; inserting a member shifts every later index, e.g. Nombre is 5 and
    ''' Porcentaje_Irpf is 9.
    ''' </summary>
    Friend Enum iColumnsColegiadosInfo
        id_expediente
        id_Documento
        id_entidad
        id_tipo_Colegiado
        id_Colegiado
        Nombre
        Porcentaje
        id_Gestion_cobro
        Id_Irpf
        Porcentaje_Irpf
        id_canal
        Resena
    End Enum

    ''' <summary>
    ''' Widths for the visible encargantes columns only; the id columns have no entry.
    ''' </summary>
    Private Enum iColumnsEncargantesInfoWidth
        NIF = 70
        Nombre = 120
        Porcentaje = 40
        Irpf = 35
    End Enum

    ''' <summary>
    ''' Column positions 0 to 6 in the encargantes rows, with NIF at 2 after the three id columns.
    ''' </summary>
    Private Enum iColumnsEncargantesInfo
        id_expediente
        id_Documento
        id_entidad
        NIF
        Nombre
        Porcentaje
        Irpf
    End Enum

    ''' <summary>
    ''' Column positions in m_dTableMinutasInfo rows: id_entidad_colegiado is 0,
    ''' id_entidad_encargante is 1 and Id_Irpf is 3, the three read by
    ''' ActualizaIrpfColegiadosEncargantes.
    ''' </summary>
    Friend Enum iColumnsMinutasInfo
        id_entidad_colegiado
        id_entidad_encargante
        ImporteMinuta
        Id_Irpf
        EstatusMinuta
        id_concepto
        ImporteIva
        ImporteIrpf
        Descripcion
        id_tipo_concepto
        id_expediente
        id_documento
    End Enum

    ''' <summary>
    ''' Widths for the fee-note grid, keyed by name; irpf has no matching member in
    ''' iColumnsMinutasInfo, which spells it Id_Irpf.
    ''' </summary>
    Private Enum iColumnsMinutasInfoWidth
        id_entidad_colegiado = 200
        id_entidad_encargante = 195
        irpf = 40
        ImporteMinuta = 80
        EstatusMinuta = 17
    End Enum

    ''' <summary>
    ''' Twenty column positions in the concepts table, from Id_Expediente at 0 to ImagenFacturado at
    ''' 19; the trailing '= n notes mark some of them.
    ''' </summary>
    Private Enum iColumnsConceptos
        Id_Expediente '= 0
        Id_Documento '= 1
        Id_Concepto
        Id_Entidad_Emisora
        Id_Entidad_destino
        Entidad '= 5
        Emite
        Recibe
        Descripcion
        Importe
        ImporteIRPF
        Iva
        Total
        Fecha
        Estatus_Concepto
        Resumen
        Facturado
        Identificador
        nav
        ImagenFacturado
    End Enum

    ''' <summary>
    ''' Concept column widths for the general concepts view; iColumnsConceptosMinutasWidth holds a
    ''' second set for the same columns.
    ''' </summary>
    Private Enum iColumnsConceptosWidth
        Emite = 120
        Recibe = 190
        Descripcion = 185
        Fecha = 50
        Estatus_Concepto = 20
        Importe = 65
        ImporteIRPF = 60
        Iva = 60
        Total = 85
        resumen = 70
    End Enum

    ''' <summary>
    ''' Alternative widths for the same concept columns, with Emite wider and Descripcion much
    ''' narrower than in iColumnsConceptosWidth.
    ''' </summary>
    Private Enum iColumnsConceptosMinutasWidth
        Emite = 130
        Recibe = 120
        Descripcion = 85
        Fecha = 50
        Estatus_Concepto = 20
        Importe = 70
        ImporteIRPF = 60
        Iva = 60
        Total = 80
        resumen = 70
    End Enum

    ''' <summary>
    ''' Column positions for the editable concepts, which insert Id_Colegiado at 5 and drop the
    ''' display-only columns, so Estatus_Concepto lands at 11.
    ''' </summary>
    Private Enum iColumnsConceptosEditables

        Id_Expediente '= 0
        Id_Documento '= 1
        Id_concepto
        Id_Entidad_Emisora
        Id_Entidad_Destino
        Id_Colegiado
        Descripcion
        Importe
        ImporteIRPF
        Iva
        Fecha
        Estatus_Concepto '= 11
    End Enum

    ''' <summary>
    ''' Widths for the three editable concept columns that set one.
    ''' </summary>
    Private Enum iColumnsConceptosEditablesWidth
        Id_Colegiado = 37
        Descripcion = 63
        Importe = 65
    End Enum


    ''' <summary>
    ''' Walks the fee notes and pushes IRPF state to the grids: for each colegiado first seen with a
    ''' non-zero IRPF id, looks up the percentage in the TIPOS_IRPF type table, updates that
    ''' colegiado's row and flags its encargante with 1. A zero IRPF id flags the encargante with 0
    ''' only if that encargante has not appeared in an earlier row. Example: rows (colegiado 5, IRPF
    ''' 2, encargante 9) then (colegiado 6, IRPF 0, encargante 9): the first sets 9 to 1, the second
    ''' is skipped, so 9 stays 1. In the reverse order, 9 is set to 0 and then to 1.
    ''' </summary>
    Private Sub ActualizaIrpfColegiadosEncargantes()
        Try
            Dim iRow As Integer
            Dim iIdIrpfColegiado As Integer
            Dim iIdColegiado, iIdEncargante As Integer
            Dim nPorcentajeIrpfNuevo As Double
            Dim aColegiados As New ArrayList
            Dim aEncargantes As New ArrayList
            Dim dRowsEncargantes As DataRow()

            For iRow = 0 To m_dTableMinutasInfo.Rows.Count - 1
                ' Fields of a deleted DataRow cannot be read and would throw, so those rows are
                ' passed over.
                If m_dTableMinutasInfo.Rows(iRow).RowState = DataRowState.Deleted Then Continue For
                ' A DBNull in any of these three columns makes CInt throw, which ends the loop
                ' through the catch below.
                iIdColegiado = CInt(m_dTableMinutasInfo.Rows(iRow)(iColumnsMinutasInfo.id_entidad_colegiado))
                iIdIrpfColegiado = CInt(m_dTableMinutasInfo.Rows(iRow)(iColumnsMinutasInfo.Id_Irpf))
                iIdEncargante = CInt(m_dTableMinutasInfo.Rows(iRow)(iColumnsMinutasInfo.id_entidad_encargante))

                ' The aColegiados check means a colegiado's grid row is updated only for its first
                ' non-zero row; later rows for the same colegiado are ignored.
                If iIdIrpfColegiado <> 0 And Not aColegiados.Contains(iIdColegiado) Then

                    ' The filter is built as text, for example "Id_Irpf=2", against the IRPF type
                    ' table loaded with the other type tables.
                    dRowsEncargantes = m_dSetTipos.Tables(TIPOS_IRPF).Select("Id_Irpf=" & iIdIrpfColegiado.ToString)

                    ' Only the first matching type row supplies the percentage.
                    If dRowsEncargantes.GetLength(0) > 0 Then
                        nPorcentajeIrpfNuevo = dRowsEncargantes(0).Item(IRPF)
                    End If
                    aColegiados.Add(iIdColegiado)
                    Me.ActualizaIrpfColegiadoEnGrid(iIdColegiado, iIdIrpfColegiado, nPorcentajeIrpfNuevo)
                    Me.ActualizaIrpfEncarganteEnGrid(iIdEncargante, 1)
                ElseIf iIdIrpfColegiado = 0 AndAlso Not aEncargantes.Contains(iIdEncargante) Then
                    Me.ActualizaIrpfEncarganteEnGrid(iIdEncargante, 0)
                End If
                ' Every encargante is recorded here, whichever branch ran, so that a later
                ' zero-IRPF row for it does not reset it to 0.
                aEncargantes.Add(iIdEncargante)

            Next

        Catch ex As LogSavedException
            ' An already logged exception passes through unchanged so it is not logged a second
            ' time; anything else is logged below and replaced.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


#Region "Presentacion de datos."
    ''' <summary>
    ''' Runs the whole screen load in a fixed sequence: display flags and document checks first,
    ''' then price/base mode, the fee-note table, fees and state checks, and only after those the
    ''' four grids and the concepts.
    ''' </summary>
    Private Sub PresentarInformacion()
        Try
            ' The final-price label is shown and the final-fees label hidden before the checks
            ' run, so any later call that changes them takes precedence.
            Me.m_oForm.labelPrecioFinal.Visible = True
            Me.m_oForm.labelHonorariosFinales.Visible = False
            Me.ComprobarDocumento()
            Me.ComprobarModoPreciosOModoBases()
            Me.CreaYRellenaTablaMinutasInfo()
            Me.RellenarHonorarios()
            Me.ComprobarEstados()
            Me.ComprobarRetiradaAceptada()
            Me.ComprobarMenuDatosEconomicosVisado()
            Me.MostrarConfirmacionEconomica()

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then

            End If
            ' Runs after the state and confirmation steps and before the grids are filled.
            Me.ComprobarConceptosGenerados()

            Me.RellenarGridColegiadosInfo()
            Me.RellenarGridEncargantesInfo()
            Me.RellenarGridConceptosEditables()
            Me.RellenarGridMinutasInfo()
            Me.PresentarEfectos(m_dSetConceptosInfo)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Both the concepts list and the fee-note list are drawn from the same
    ''' "Conceptos_Economicos_Documento" table of the given set; when no table has that name, the
    ''' lookup yields Nothing.
    ''' </summary>
    Private Sub PresentarEfectos(ByVal dSetEfectos As DataSet)
        Try
            Me.m_oForm.groupConceptosEconomicos.Visible = True
            Me.MostrarConceptos(dSetEfectos.Tables("Conceptos_Economicos_Documento"))
            Me.MostrarMinutas(dSetEfectos.Tables("Conceptos_Economicos_Documento"))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region


#Region "Validacion de Datos"


    ''' <summary>
    ''' Returns False when the text is not numeric or falls outside ValorMinimo..ValorMaximo; any
    ''' TipoValidacion other than "Integer" or "Double" returns True without checking.
    ''' </summary>
    Public Function ValidaDatos(ByVal TextoValidar As String, _
                                ByVal TipoValidacion As String, _
                                ByVal ValorMinimo As Integer, _
                                ByVal ValorMaximo As Integer) As Boolean
        Try
            Dim ValidacionIncorrecta As String = ""
            Dim bOk As Boolean = True

            Select Case TipoValidacion

                ' The value is rounded before the range test, so with ValorMaximo 10 the text
                ' "10.4" rounds to 10 and passes, while "10.6" rounds to 11 and fails. Math.Round
                ' rounds halves to even, so "10.5" also becomes 10.
                Case "Integer"

                    If Not IsNumeric(TextoValidar) Then
                        bOk = False
                    ElseIf Math.Round(CDbl(TextoValidar)) > ValorMaximo Or Math.Round(CDbl(TextoValidar)) < ValorMinimo Then
                        bOk = False
                    End If

                ' No rounding here, so with ValorMaximo 10 the text "10.4" fails.
                Case "Double"
                    If Not IsNumeric(TextoValidar) Then
                        bOk = False
                    ElseIf CDbl(TextoValidar) > ValorMaximo Or CDbl(TextoValidar) < ValorMinimo Then
                        bOk = False
                    End If

            End Select

            Return bOk

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#End Region

#Region "Modos formulario"

    ''' <summary>
    ''' Only ever disables items, or in one case enables preview; when neither condition holds,
    ''' every menu keeps its current state.
    ''' </summary>
    Friend Sub HabilitacionMenu()

        Dim bExiste As Boolean = True

        Try

            Select Case SolteVan.ComponentesDeServidor.Constantes.TORNERA
                Case False

                    ' A paper-format document whose sending is not complete (EnvioCompleto 0) gets
                    ' generation, editing, fee-note and confirmation menus disabled.
                    If Me.m_oForm.EnvioCompleto = 0 AndAlso _
                      Me.m_oForm.TipoFormato = SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Papel Then

                        Me.m_oForm.WinMenuGenerarConceptos.Enabled = False

                        Me.m_oForm.WinMenuEditarInfo.Enabled = False
                        Me.m_oForm.WinMenuPorcentajesColegiadosEquitativos.Enabled = False
                        Me.m_oForm.WinMenuEliminarMinuta.Enabled = False
                        Me.m_oForm.WinMenuEditarResena.Enabled = False


                        Me.m_oForm.WinMenuPrevisualizarConceptos.Enabled = False
                        Me.m_oForm.WinMenuInfoConfirmar.Enabled = False
                        Me.m_oForm.WinMenuAvisosColegiado.Enabled = False

                    End If


                Case True
                    ' With TORNERA set, a completed send (EnvioCompleto 1) locks editing for every
                    ' user except "userwebcall" but still allows previewing concepts.
                    If Me.m_oForm.EnvioCompleto = 1 And EstadoDeUsuario.UsuarioConectado <> "userwebcall" Then
                        Me.m_oForm.WinMenuEditarInfo.Enabled = False
                        Me.m_oForm.WinMenuPorcentajesColegiadosEquitativos.Enabled = False
                        Me.m_oForm.WinMenuEliminarMinuta.Enabled = False
                        Me.m_oForm.WinMenuEditarResena.Enabled = False
                        Me.m_oForm.WinMenuPrevisualizarConceptos.Enabled = True
                    End If

            End Select

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when any data-source column that disallows nulls shows blank or
    ''' whitespace-only text in the given row. The grid cell is read one column to the right of the
    ''' data column, e.g. data column 0 is checked against grid column 1, so the grid carries one
    ''' leading column not in the data source.
    ''' </summary>
    Private Function ComprobarFilaGridIntroducida(ByVal iIdFila As Integer,
                                                  ByRef grid As WinDataGrid) As Boolean
        Try
            Dim iColumna As Integer
            Dim bIntroducidaFila As Boolean = True
            ' DataSource is reached late-bound, so Columns and AllowDBNull are resolved at run
            ' time and require the source to expose them.
            For iColumna = 0 To grid.DataSource.columns.count - 1
                With grid.DataSource.Columns(iColumna)
                    If Not .AllowDBNull AndAlso grid.Item(iIdFila, iColumna + 1).Text.Trim = "" Then bIntroducidaFila = False
                End With
            Next
            Return bIntroducidaFila
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Layout is suspended while the group and menus change, then resumed with an immediate layout
    ''' pass.
    ''' </summary>
    Private Sub ModoEdicion()
        Try
            Me.m_oForm.SuspendLayout()
            Me.m_oForm.GroupInformacion.ChangeDisplayMode(DisplayModes.Edit)

            ' Runs after the group switch, so the final-fees text box it sets to view ends
            ' read-only even when the group switch put it in edit.
            Me.ControlesModoEdicion()
            Me.m_oForm.ResumeLayout(True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Enables the editing menus and the Aceptar/Cancelar buttons while disabling confirmation,
    ''' preview, generation and scale menus; once info is confirmed, only the equal-percentages
    ''' option stays off.
    ''' </summary>
    Private Sub ControlesModoEdicion()
        Try
            Me.m_oForm.textBoxHonorariosFinales.ChangeDisplayMode(DisplayModes.View)

            If Me.m_bInfoConfirmada Then
                Me.m_oForm.WinMenuEditarInfo.Enabled = True
                Me.m_oForm.WinMenuPorcentajesColegiadosEquitativos.Enabled = False

                Me.m_oForm.WinMenuEliminarMinuta.Enabled = True

                Me.m_oForm.WinMenuEditarResena.Enabled = True
            Else
                Me.m_oForm.WinMenuEditarInfo.Enabled = True
                Me.m_oForm.WinMenuPorcentajesColegiadosEquitativos.Enabled = True

                Me.m_oForm.WinMenuEliminarMinuta.Enabled = True
                Me.m_oForm.WinMenuEditarResena.Enabled = True
            End If
            ' The confirm and generate menus may not exist on every form, so they are null-checked
            ' before use.
            If Not Me.m_oForm.WinMenuInfoConfirmar Is Nothing Then Me.m_oForm.WinMenuInfoConfirmar.Enabled = False
            Me.m_oForm.WinMenuPrevisualizarConceptos.Enabled = False
            If Not Me.m_oForm.WinMenuGenerarConceptos Is Nothing Then Me.m_oForm.WinMenuGenerarConceptos.Enabled = False

            Me.m_oForm.WinMenuBaremacion.Enabled = False

            ' Without TORNERA, navigation, visado, refresh and record menus are disabled during
            ' editing.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then
                Me.m_oForm.WinMenuVisado.Enabled = False
                Me.m_oForm.WinMenuRefrescar.Enabled = False
                Me.m_oForm.WinMenuSiguiente.Enabled = False
                Me.m_oForm.WinMenuAnterior.Enabled = False

                Me.m_oForm.WinMenuExpediente.Enabled = False
                Me.m_oForm.WinMenuDocumento.Enabled = False

                ' Acceptance and withdrawal menus are touched only when they exist and the
                ' document format is Numérico.
                If Not Me.m_oForm.WinMenuAceptar Is Nothing Then
                    If Me.m_oForm.TipoFormato = SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Numérico Then
                        Me.m_oForm.WinMenuAceptar.Enabled = False
                        Me.m_oForm.WinMenuRetirar.Enabled = False
                        Me.m_oForm.WinMenuRetirarAceptar.Enabled = False
                        Me.m_oForm.WinMenuDesAceptar.Enabled = False

                        Me.m_oForm.WinMenuverAcepta.Enabled = False
                        Me.m_oForm.WinMenuImprimirAcepta.Enabled = False
                    End If
                End If
            End If

            If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then
                Me.m_oForm.WinMenuAvisosColegiado.Enabled = False
            End If

            Me.m_oForm.GridColegiadosInfo.ShowHandCursor = False

            Me.m_oForm.labelinfominutas.Visible = True

            Me.m_oForm.ButtonAceptar.Enabled = True
            Me.m_oForm.buttonCancelar.Enabled = True

            Me.m_oForm.textBoxHonorariosReales.Visible = False
            Me.m_oForm.labelHonorariosReales.Visible = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Puts the whole group and both fee text boxes in view mode before ControlesModoConsulta sets
    ''' menus, inside one suspended layout pass.
    ''' </summary>
    Private Sub ModoConsulta()
        Try
            Me.m_oForm.SuspendLayout()
            Me.m_oForm.GroupInformacion.ChangeDisplayMode(DisplayModes.View)

            Me.m_oForm.textBoxHonorariosFinales.ChangeDisplayMode(DisplayModes.View)
            Me.m_oForm.textBoxHonorariosReales.ChangeDisplayMode(DisplayModes.View)

            Me.ControlesModoConsulta()

            Me.m_oForm.ResumeLayout(True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Decides consult-mode menus from the flags. Without TORNERA: confirmed info with generated
    ''' concepts disables preview and generation; confirmed without generated concepts enables
    ''' preview, and enables generation only when there is no state and technical approval is set;
    ''' unconfirmed info enables confirmation and disables generation.
    ''' </summary>
    Private Sub ControlesModoConsulta()

        Try
            Me.m_oForm.ButtonAceptar.Enabled = False
            Me.m_oForm.buttonCancelar.Enabled = False
            Me.m_oForm.buttonFinalizar.Enabled = True

            ' Without TORNERA, the recalculation box is cleared each time consult mode is entered.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then Me.m_oForm.checkBoxRecalculo.Checked = False

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If Me.m_bInfoConfirmada Then
                    If Not Me.m_oForm.WinMenuInfoConfirmar Is Nothing Then Me.m_oForm.WinMenuInfoConfirmar.Enabled = False
                    If Me.m_bConceptosEconomicosGenerados Then
                        Me.m_oForm.WinMenuPrevisualizarConceptos.Enabled = False
                        If Not Me.m_oForm.WinMenuGenerarConceptos Is Nothing Then Me.m_oForm.WinMenuGenerarConceptos.Enabled = False
                    Else
                        Me.m_oForm.WinMenuPrevisualizarConceptos.Enabled = True
                        If Not Me.m_oForm.WinMenuGenerarConceptos Is Nothing And Not m_bHayEstado And m_bAprobadoTecnico Then
                            Me.m_oForm.WinMenuGenerarConceptos.Enabled = True
                        ElseIf Not Me.m_oForm.WinMenuGenerarConceptos Is Nothing Then
                            Me.m_oForm.WinMenuGenerarConceptos.Enabled = False
                        End If
                    End If
                Else
                    If Not Me.m_oForm.WinMenuInfoConfirmar Is Nothing Then Me.m_oForm.WinMenuInfoConfirmar.Enabled = True
                    If Not Me.m_oForm.WinMenuGenerarConceptos Is Nothing Then Me.m_oForm.WinMenuGenerarConceptos.Enabled = False
                End If

                ' With a state present, colegiado notices and the Numérico acceptance menus follow
                ' m_bTramitado; with no state, notices stay available.
                If Me.m_bHayEstado Then
                    If Me.m_bTramitado Then
                        Me.m_oForm.WinMenuAvisosColegiado.Enabled = True

                        If Not Me.m_oForm.WinMenuAceptar Is Nothing Then
                            If Me.m_oForm.TipoFormato = SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Numérico Then
                                Me.m_oForm.WinMenuAceptar.Enabled = True
                                Me.m_oForm.WinMenuRetirar.Enabled = True
                                Me.m_oForm.WinMenuRetirarAceptar.Enabled = True
                                Me.m_oForm.WinMenuDesAceptar.Enabled = True

                                Me.m_oForm.WinMenuverAcepta.Enabled = True
                                Me.m_oForm.WinMenuImprimirAcepta.Enabled = True
                            End If
                        End If
                    Else
                        Me.m_oForm.WinMenuAvisosColegiado.Enabled = False

                        If Not Me.m_oForm.WinMenuAceptar Is Nothing Then
                            If Me.m_oForm.TipoFormato = SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Numérico Then
                                Me.m_oForm.WinMenuAceptar.Enabled = False
                                Me.m_oForm.WinMenuRetirar.Enabled = False
                                Me.m_oForm.WinMenuRetirarAceptar.Enabled = False
                                Me.m_oForm.WinMenuDesAceptar.Enabled = False

                                Me.m_oForm.WinMenuverAcepta.Enabled = False
                                Me.m_oForm.WinMenuImprimirAcepta.Enabled = False
                            End If
                        End If
                    End If
                Else
                    Me.m_oForm.WinMenuAvisosColegiado.Enabled = True
                End If

                ' Resets preview purely from m_bConceptosEconomicosGenerados, overriding whatever
                ' the confirmation branch above set; e.g. unconfirmed info with no generated
                ' concepts ends with preview enabled.
                If Me.m_bConceptosEconomicosGenerados Then
                    Me.m_oForm.WinMenuPrevisualizarConceptos.Enabled = False
                Else
                    Me.m_oForm.WinMenuPrevisualizarConceptos.Enabled = True

                End If

            Else
                Me.m_oForm.WinMenuPrevisualizarConceptos.Enabled = True
            End If

            ' Editing is always reachable from consult mode, in both values of
            ' TORNERA.
            Me.m_oForm.WinMenuEditarInfo.Enabled = True

            ' Scale and, without TORNERA, navigation and record menus are re-enabled here after
            ' edit mode turned them off.
            Me.m_oForm.WinMenuBaremacion.Enabled = True

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                Me.m_oForm.WinMenuVisado.Enabled = True
                Me.m_oForm.WinMenuRefrescar.Enabled = True
                Me.m_oForm.WinMenuSiguiente.Enabled = True
                Me.m_oForm.WinMenuAnterior.Enabled = True
                Me.m_oForm.WinMenuExpediente.Enabled = True
                Me.m_oForm.WinMenuDocumento.Enabled = True
            End If

            Me.m_oForm.GridColegiadosInfo.ShowHandCursor = True

            ' Edit-only menus go off in consult mode whatever the flags say.
            Me.m_oForm.WinMenuPorcentajesColegiadosEquitativos.Enabled = False
            Me.m_oForm.WinMenuEliminarMinuta.Enabled = False
            Me.m_oForm.WinMenuEditarResena.Enabled = False

            Me.m_oForm.labelinfominutas.Visible = False

            Me.m_oForm.textBoxHonorariosReales.Visible = False
            Me.m_oForm.labelHonorariosReales.Visible = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Only disables the edit menus and, without TORNERA, confirmation, preview and generation;
    ''' every other item keeps the state the last mode call left it in.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()
        Try
            Me.m_oForm.WinMenuEditarInfo.Enabled = False
            Me.m_oForm.WinMenuPorcentajesColegiadosEquitativos.Enabled = False
            Me.m_oForm.WinMenuEliminarMinuta.Enabled = False

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then

                If Not Me.m_oForm.WinMenuInfoConfirmar Is Nothing Then Me.m_oForm.WinMenuInfoConfirmar.Enabled = False
                Me.m_oForm.WinMenuPrevisualizarConceptos.Enabled = False
                If Not Me.m_oForm.WinMenuGenerarConceptos Is Nothing Then Me.m_oForm.WinMenuGenerarConceptos.Enabled = False
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Cambio de idioma"
    ''' <summary>
    ''' Reloads the type tables and grid descriptions only when the active language differs from the
    ''' cached one, or on the first call, since m_bLenguajeCargado starts unset. The title is
    ''' rebuilt on every call.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            If Me.m_iCurrentLanguage <> ResourcesPool.ActualLanguage OrElse Not Me.m_bLenguajeCargado Then
                'Realiza las acciones pertinentes para el cambio de idioma
                Me.CargarTablasTipos()
                Me.CambiarIdiomaDescripcionesGrid()
                Me.m_iCurrentLanguage = ResourcesPool.ActualLanguage
                Me.m_bLenguajeCargado = True
            End If
            ' Title is the resource text, a space and the document code.
            Me.m_oForm.Text = ResourcesPool.GetString("TextDocConceptosEconomicos") + " " + Me.m_oForm.DocumentoCodigo

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

End Class
