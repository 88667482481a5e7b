' Builds and shows a document's economic concepts in the economic-data form, and turns the
' document's stored state into flags that drive its menus and labels. Concepts are generated or
' recalculated through ConceptosEconomicos, then split by Id_Entidad_Emisora (zero versus
' non-zero) into two tables with identical layouts. TotalizaTabla groups and subtotals each table
' before it fills its grid. The Comprobar methods read the first row of
' Conceptos_Economicos_Info_Documento in m_dSetConceptosInfo into m_b flags, and ComprobarEstados
' must run before the menu and generated-concepts checks that read those flags. The methods log
' unexpected errors remotely and rethrow them as LogSavedException, letting already-logged ones
' pass through unchanged.
Imports Generic.DataManager
Imports Generic.ServiceComponents
Imports Generic.Security
Imports Generic.UtilityForms.TransactionLogger
Imports Generic.UtilityForms
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.Log


Partial Public Class FormDatosEconomicosCode
    ' private members

    ' condiciones necesarias para actualizar tornera



    Private Sub ReGenerar()
        Try
            ' Generar los conceptos economicos de un documento
            Dim oConceptos As ConceptosEconomicos
            ' A new ConceptosEconomicos is created on each call, so nothing from an earlier
            ' generation is reused.
            oConceptos = New ConceptosEconomicos()

            ' The recalculation checkbox picks the server call. When checked, the document's
            ' concepts are recalculated; otherwise its economic operations are generated. Both
            ' calls return a DataSet that replaces m_dSetConceptosCalculados.
            If CType(m_oForm.checkBoxRecalculo, System.Windows.Forms.CheckBox).Checked Then
                m_dSetConceptosCalculados = oConceptos.dSetGeneraConceptosEconomicosDocumentoRecalculo(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
            Else
                m_dSetConceptosCalculados = oConceptos.dSetGeneraOperacionesEconomicasDocumento(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
            End If
            ' Marking every row unchanged means later change tracking on this DataSet only sees
            ' edits made after this generation.
            m_dSetConceptosCalculados.AcceptChanges()
            ' The flag is set only after generation has succeeded, so a failed call leaves it at
            ' its previous value.
            m_bConceptosEconomicosGenerados = True
            PresentarEfectos(m_dSetConceptosCalculados)
            ModoConsulta()
        Catch exLoaded As LogSavedException

            ' An exception that was already written to the remote log is rethrown as is, so it is
            ' not logged a second time further up.
            Throw exLoaded
        Catch ex As Exception

            ' Any other failure is logged once here and replaced by a LogSavedException. The
            ' original exception object does not reach the caller.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Copies values by ordinal position from index 0 through iNumColumnsCopiar inclusive. Callers
    ''' therefore pass the last index (Columns.Count - 1), not the column count. Both rows must have
    ''' at least that many columns, with compatible types at each position.
    ''' </summary>
    Private Function CopiaDataRow(ByVal dRowOriginal As DataRow, ByVal dRowNuevo As DataRow, ByVal iNumColumnsCopiar As Integer) As DataRow
        Try
            For i As Integer = 0 To iNumColumnsCopiar
                dRowNuevo.Item(i) = dRowOriginal.Item(i)
            Next

        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Filters the concept rows into m_dTableConceptos, groups them by "Recibe" with a subtotal of
    ''' "Total" per group, and hands the result to the concepts grid.
    ''' </summary>
    Private Sub MostrarConceptos(ByVal dTableConceptos As DataTable)
        Dim sColumnNameToTotal(0) As String
        Try
            ' The single-element array is passed as the ParamArray of TotalizaTabla, so "Total" is
            ' the only summed column.
            sColumnNameToTotal(0) = "Total"
            Dim strTituloPrefacura As String
            Dim strTituloTotal As String
            Dim dtablePrefacturas As DataTable
            strTituloPrefacura = ""
            strTituloTotal = ""

            RellenaDatatableConceptos(dTableConceptos)
            ' Both titles are empty strings, so subtotal and grand-total rows show an empty
            ' "Recibe" cell.
            RellenarGridConceptos(TotalizaTabla(m_dTableConceptos, "Recibe", strTituloPrefacura, strTituloTotal, sColumnNameToTotal))

        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as MostrarConcepts, but applied to the rows whose emitting entity is non-zero.
    ''' These rows are grouped by "Emite" and sent to the minutas grid.
    ''' </summary>
    Private Sub MostrarMinutas(ByVal dTableMinutas As DataTable)
        Dim sColumnNameToTotal(0) As String
        Try
            sColumnNameToTotal(0) = "Total"
            Dim strTituloPrefacura As String
            Dim strTituloTotal As String
            Dim dtablePrefacturas As DataTable
            strTituloPrefacura = ""
            strTituloTotal = ""

            RellenaDatatableMinutas(dTableMinutas)
            RellenarGridConceptosMinutas(TotalizaTabla(m_dTableMinutas, "Emite", strTituloPrefacura, strTituloTotal, sColumnNameToTotal))


        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
    ''' <summary>
    ''' Replaces m_dTableConceptos with a new empty table of 19 columns on each call.
    ''' RellenaDatatableConceptos copies into these columns by position, so their order must match
    ''' the source table's first 19 columns.
    ''' </summary>
    Private Sub CreaTablaConceptos()
        Try
            m_dTableConceptos = New DataTable
            m_dTableConceptos.TableName = "TablaConceptos"
            m_dTableConceptos.Columns.Add("Id_Expediente ", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Id_Documento", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Id_Concepto", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Id_Entidad_Emisora", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Id_Entidad_destino", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Entidad", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Emite", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Recibe", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Descripcion", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Importe", Type.GetType("System.Double"))
            m_dTableConceptos.Columns.Add("Irpf", Type.GetType("System.Double"))
            m_dTableConceptos.Columns.Add("Iva", Type.GetType("System.Double"))
            m_dTableConceptos.Columns.Add("Total", Type.GetType("System.Double"))
            m_dTableConceptos.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            m_dTableConceptos.Columns.Add("Estatus", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Resumen", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Facturado", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Identificador", Type.GetType("System.String"))
            m_dTableConceptos.Columns.Add("Nav", Type.GetType("System.String"))

        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds m_dTableMinutas with the same 19-column layout as the concepts table. The two must
    ''' stay aligned because both are filled by positional copy and totalled by the same routine.
    ''' </summary>
    Private Sub CreaTablaMinutas()
        Try
            m_dTableMinutas = New DataTable
            m_dTableMinutas.TableName = "TablaMinutas"
            m_dTableMinutas.Columns.Add("Id_Expediente ", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Id_Documento", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Id_Concepto", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Id_Entidad_Emisora", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Id_Entidad_destino", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Entidad", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Emite", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Recibe", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Descripcion", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Importe", Type.GetType("System.Double"))
            m_dTableMinutas.Columns.Add("Irpf", Type.GetType("System.Double"))
            m_dTableMinutas.Columns.Add("Iva", Type.GetType("System.Double"))
            m_dTableMinutas.Columns.Add("Total", Type.GetType("System.Double"))
            m_dTableMinutas.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            m_dTableMinutas.Columns.Add("Estatus", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Resumen", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Facturado", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Identificador", Type.GetType("System.String"))
            m_dTableMinutas.Columns.Add("Nav", Type.GetType("System.String"))

        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <remarks>
    ''' Almacena en dTableConceptos sólo los conceptos en los que el colegio emite la factura
    ''' </remarks>
    Private Function RellenaDatatableConceptos(ByVal dTableConceptos As DataTable)
        Try
            ' The target table is recreated first, so rows from an earlier call never accumulate.
            CreaTablaConceptos()

            Dim i, j As Int32
            Dim dRow As DataRow
            Dim dView As DataView
            Dim sFiltroConceptos As Object
            ' este filtro solo lo tienen los que concretamente se facturan
            sFiltroConceptos = "Id_Entidad_Emisora = " & 0

            dView = New Data.DataView(dTableConceptos)
            dView.RowFilter = sFiltroConceptos
            ' Rows are ordered by destination entity. TotalizaTabla then subtotals consecutive
            ' runs of equal "Recibe" values, so equal values that are not adjacent form separate
            ' groups.
            dView.Sort = "Id_Entidad_Destino"
            With dView
                For i = 0 To .Count - 1
                    dRow = Me.m_dTableConceptos.NewRow
                    ' Copies by column index, not by name. The source table must list its columns
                    ' in the same order as the layout built in CreaTablaConceptos.
                    For j = 0 To Me.m_dTableConceptos.Columns.Count - 1
                        dRow(j) = .Item(i)(j)
                    Next
                    Me.m_dTableConceptos.Rows.Add(dRow)
                Next
            End With
            ' The extra column "F" is added after the rows are filled, so every copied row holds
            ' DBNull in it. Because the column is added last, it sits beyond the positional copy
            ' above.
            m_dTableConceptos.Columns.Add("F", Type.GetType("System.String"))


        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Function

    ''' <remarks>
    ''' Almacena en m_dTableMinutas sólo los conceptos en los que NO emite el colegio la factura
    ''' </remarks>
    Private Function RellenaDatatableMinutas(ByVal dTableMinutas As DataTable)
        Try
            ' As with the concepts table, the minutas table is rebuilt before filling.
            CreaTablaMinutas()

            Dim i, j As Int32
            Dim dRow As DataRow
            Dim dView As DataView
            Dim sFiltroConceptos As String
            ' este filtro solo lo tienen los que concretamente se facturan
            sFiltroConceptos = "Id_Entidad_Emisora <> " & 0

            dView = New Data.DataView(dTableMinutas)
            dView.RowFilter = sFiltroConceptos
            ' Sorting by emitting entity places rows with the same emitter next to each other.
            ' This adjacency is what the later grouping on "Emite" needs.
            dView.Sort = "Id_Entidad_Emisora"
            With dView
                For i = 0 To .Count - 1
                    dRow = Me.m_dTableMinutas.NewRow
                    For j = 0 To Me.m_dTableMinutas.Columns.Count - 1
                        dRow(j) = .Item(i)(j)
                    Next
                    Me.m_dTableMinutas.Rows.Add(dRow)
                Next

            End With


        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Function

    ''' <summary>
    ''' Returns a copy of dTable with a subtotal row inserted after each run of consecutive rows
    ''' that share the same sColumnAgrupar value. It also adds a grand-total row when there are two
    ''' or more runs. Example with "Recibe"/"Total" rows A 10, A 5, B 7, the output is: A 10; (null)
    ''' 5; subtotal 15; B 7; subtotal 7; grand total 22.
    ''' </summary>
    Private Function TotalizaTabla(ByVal dTable As DataTable, ByVal sColumnAgrupar As String, _
ByVal sTituloAgrupadoParcial As String, ByVal sTituloAgrupadoTotal As String, ByVal ParamArray sColumnsTotalizar() As String) As DataTable
        Try
            Dim iColumnsTotalizar(sColumnsTotalizar.GetLength(0) - 1) As Integer
            Dim iValoresTipo As Integer
            Dim iColumnAgrupar As Integer
            Dim dRow As DataRow
            Dim dRowNuevo As DataRow
            Dim i, j, iNumRowsGrupos As Integer
            Dim sValorAgrupar As String
            Dim bEsTotalParcial As Boolean
            Dim dValoresTotalesParcial(dTable.Columns.Count - 1) As Double
            Dim dValoresTotalesAcumulados(dTable.Columns.Count - 1) As Double
            Dim dTableTotalizado As DataTable
            Dim iRow As Integer
            ' Clone copies only the schema, so the result starts with no rows.
            dTableTotalizado = dTable.Clone
            'Almacenamos los indices de las columnas a totalizar
            For i = 0 To sColumnsTotalizar.GetLength(0) - 1
                ' IndexOf returns -1 for an unknown name. Such an entry matches no column, so it
                ' is never summed.
                iColumnsTotalizar(i) = dTable.Columns.IndexOf(sColumnsTotalizar(i))
            Next
            iColumnAgrupar = dTable.Columns.IndexOf(sColumnAgrupar)
            ' For an empty input the loop is skipped and an empty table with the same schema is
            ' returned, with no total rows.
            If dTable.Rows.Count > 0 Then
                sValorAgrupar = dTable.Rows(0).Item(iColumnAgrupar)
                ' The loop runs one step past the last row (i = Rows.Count). That extra pass
                ' reuses the last dRow and only closes the final group with its subtotal.
                For i = 0 To dTable.Rows.Count
                    If i < dTable.Rows.Count Then
                        dRow = dTable.Rows(i)
                    End If
                    ' A subtotal is emitted when the grouping value changes or on the extra final
                    ' pass. The tracked value then moves to the new group.
                    If sValorAgrupar <> dRow.Item(iColumnAgrupar) Or i = dTable.Rows.Count Then
                        sValorAgrupar = dRow.Item(iColumnAgrupar)
                        iNumRowsGrupos = iNumRowsGrupos + 1

                        dRowNuevo = dTableTotalizado.NewRow
                        For j = 0 To dTable.Columns.Count - 1
                            iValoresTipo = Array.IndexOf(iColumnsTotalizar, j)
                            If iValoresTipo <> -1 Then
                                ' Each summed column gets the rounded running sum, which is then
                                ' reset to zero for the next group. All other columns are left
                                ' null.
                                dRowNuevo.Item(j) = Utilities.Round(dValoresTotalesParcial(j), 2)
                                dValoresTotalesParcial(j) = 0
                            Else

                                dRowNuevo.Item(j) = DBNull.Value
                            End If
                        Next
                        dRowNuevo.Item(iColumnAgrupar) = sTituloAgrupadoParcial
                        dTableTotalizado.Rows.Add(dRowNuevo)
                        bEsTotalParcial = False

                    Else
                        ' Rows after the first in a group have their grouping cell blanked below,
                        ' so only the first row of each run shows the group value. In the example,
                        ' the second A row appears as (null) 5.
                        If i > 0 Then
                            bEsTotalParcial = True
                        End If
                    End If

                    If i <= dTable.Rows.Count - 1 Then
                        dRowNuevo = dTableTotalizado.NewRow
                        ' The last index is passed, so CopiaDataRow copies every column of the
                        ' cloned schema.
                        CopiaDataRow(dRow, dRowNuevo, dTableTotalizado.Columns.Count - 1)
                        If bEsTotalParcial Then
                            dRowNuevo.Item(iColumnAgrupar) = DBNull.Value
                        End If

                        For j = 0 To dTable.Columns.Count - 1
                            iValoresTipo = Array.IndexOf(iColumnsTotalizar, j)
                            If iValoresTipo <> -1 Then
                                dRowNuevo.Item(j) = Utilities.Round(dRowNuevo.Item(j), 2)
                            End If
                        Next
                        dTableTotalizado.Rows.Add(dRowNuevo)
                        For j = 0 To dTable.Columns.Count - 1
                            iValoresTipo = Array.IndexOf(iColumnsTotalizar, j)
                            If iValoresTipo <> -1 Then
                                ' The partial and overall sums add the already-rounded values. The
                                ' totals therefore equal the sum of the figures displayed: 10 + 5
                                ' = 15, and 15 + 7 = 22.
                                dValoresTotalesParcial(j) += Utilities.Round(dTable.Rows(i).Item(j), 2)
                                dValoresTotalesAcumulados(j) += Utilities.Round(dTable.Rows(i).Item(j), 2)
                            Else
                                dValoresTotalesParcial(j) = 0
                            End If
                        Next
                    End If

                Next
                ' With a single group, the grand total would repeat the only subtotal, so it is
                ' added only when iNumRowsGrupos is 2 or more.
                If iNumRowsGrupos > 1 Then
                    dRowNuevo = dTableTotalizado.NewRow
                    For j = 0 To dTable.Columns.Count - 1
                        iValoresTipo = Array.IndexOf(iColumnsTotalizar, j)
                        If iValoresTipo <> -1 Then
                            dRowNuevo.Item(j) = Utilities.Round(dValoresTotalesAcumulados(j), 2)
                        Else
                            dRowNuevo.Item(j) = DBNull.Value
                        End If
                    Next
                    dRowNuevo.Item(iColumnAgrupar) = sTituloAgrupadoTotal
                    dTableTotalizado.Rows.Add(dRowNuevo)

                End If
            End If
            Return dTableTotalizado

        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Sub Refrescar()
        Dim oConceptos As ConceptosEconomicos
        Try


            'Obtenemos los datos economicos
            Me.m_oForm.GroupInformacion.ChangeDisplayMode(Gui.DisplayModes.Edit)
            ' Loads the economic information before presenting it. PresentarInformacion depends on
            ' the data this call fills.
            Me.DameInformacionEconomica()

            Me.PresentarInformacion()

            ModoConsulta()


            ' Uses the delegation id from row 0 of the "DelegacionTramite" table, so that table
            ' must hold at least one row whenever TORNERA is false.
            If Not TORNERA Then
                'Comprobar la delegación y poner el modo edición si se tiene permisos
                ' no es dependiente de visado ni nada semejante depende de si el usuario pertenece o no al grupo
                'Administradores de Proyectos
                'Grupo de tecnicos puede editar
                If Not Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(Me.m_dSetConceptosInfo.Tables("DelegacionTramite").Rows(0).Item("id_delegacion_tramite")) Then
                    ControlesModoConsultaDelegacion()
                End If
            End If

            ' Menu enabling runs last, after the display mode and the permission check have set
            ' the controls.
            HabilitacionMenu()
        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oConceptos = Nothing

        End Try

    End Sub


    ''' <summary>
    ''' Shows or hides the confirmation picture and label together, based on m_bInfoConfirmada. That
    ''' flag is set by ComprobarEstados.
    ''' </summary>
    Private Sub MostrarConfirmacionEconomica()
        Try

            If m_bInfoConfirmada = False Then
                CType(m_oForm.pictureConfirmacion, System.Windows.Forms.Control).Visible = False
                CType(m_oForm.labelConfirmacion, System.Windows.Forms.Control).Visible = False

            Else
                CType(m_oForm.pictureConfirmacion, System.Windows.Forms.Control).Visible = True
                CType(m_oForm.labelConfirmacion, System.Windows.Forms.Control).Visible = True

            End If


        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try


    End Sub


    ''' <summary>
    ''' Comprobamos los estados para actualizar tornera
    ''' </summary>
    Private Sub ComprobarEstados()
        Try
            ' With no info row, m_bInfoConfirmada and m_bAprobadoTecnico keep whatever values they
            ' held before.
            If m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows.Count > 0 Then
                If Not m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0).Item("Documento_Datos_Economicos_Introducidos") Then
                    m_bInfoConfirmada = False
                Else
                    m_bInfoConfirmada = True
                End If

                ' A null Fecha_Visado means not approved. Any stored date sets m_bAprobadoTecnico.
                If m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0).Item("Fecha_Visado") Is DBNull.Value Then
                    m_bAprobadoTecnico = False
                Else
                    m_bAprobadoTecnico = True
                End If

            End If

            'recogemos el estado de baremado de la tabla, leido previamente
            If Not TORNERA Then

                ' The sealed and processed flags are reset to False before being set. Only a true
                ' column value can turn them on, so stale values from earlier documents are not
                ' carried over.
                m_bHayEstado = True
                m_bSellado = False
                m_bTramitado = False
                ' If any of the three state columns is absent, m_bHayEstado is False.
                ' ComprobarConceptosGenerados then falls back to inspecting the concept rows.
                If Not m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Columns.Contains("Documento_Aprobado_Tecnico") Or _
                   Not m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Columns.Contains("Documento_Tramitado") Or _
                   Not m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Columns.Contains("Documento_Certificaciones_Realizadas") Then
                    m_bHayEstado = False
                Else
                    ' This branch reads Rows(0) without the row-count check used above, so the
                    ' info table must have a row when these columns exist. m_bBaremado is assigned
                    ' only here, so it keeps its previous value when the columns are missing.
                    If Not m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0).Item("Documento_Baremado") Then
                        m_bBaremado = False
                    Else
                        m_bBaremado = True
                    End If
                    If m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0).Item("Documento_Certificaciones_Realizadas") Then
                        m_bSellado = True
                    End If
                    If m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0).Item("Documento_Tramitado") Then
                        m_bTramitado = True
                    End If
                End If
            End If


        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try


    End Sub

    ''' <summary>
    ''' Mirrors m_bBaremado and m_bAprobadoTecnico onto the two menu pictures, so it must run after
    ''' ComprobarEstados. Refresh repaints each menu at once so the picture change shows.
    ''' </summary>
    Private Sub ComprobarMenuDatosEconomicosVisado()
        Try

            If Not TORNERA Then

                If Me.m_bBaremado Then
                    Me.m_oForm.WinMenuBaremacion.PictureVisible = True
                    CType(Me.m_oForm.WinMenuBaremacion, System.Windows.Forms.Control).Refresh()
                Else
                    Me.m_oForm.WinMenuBaremacion.PictureVisible = False
                    CType(Me.m_oForm.WinMenuBaremacion, System.Windows.Forms.Control).Refresh()
                End If

                If Me.m_bAprobadoTecnico Then
                    Me.m_oForm.WinMenuVisado.PictureVisible = True
                    CType(Me.m_oForm.WinMenuVisado, System.Windows.Forms.Control).Refresh()
                Else
                    Me.m_oForm.WinMenuVisado.PictureVisible = False
                    CType(Me.m_oForm.WinMenuVisado, System.Windows.Forms.Control).Refresh()
                End If
            End If

        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try


    End Sub

    ''' <summary>
    ''' The generated flag starts False and is only ever switched on. When state columns exist, it
    ''' follows m_bTramitado alone. Otherwise it is True if any row of
    ''' Conceptos_Economicos_Documento has Automatico=1 or a non-null Resumen. For example, a
    ''' document with only manual concepts and a Resumen still counts as generated.
    ''' </summary>
    Private Sub ComprobarConceptosGenerados()
        Try
            m_bConceptosEconomicosGenerados = False
            If m_bHayEstado Then
                If m_bTramitado Then
                    m_bConceptosEconomicosGenerados = True
                End If
            Else
                ' Select returns an array of matching rows. Its length above zero means at least
                ' one row matched.
                If m_dSetConceptosInfo.Tables("Conceptos_Economicos_Documento").Select("Automatico=1").GetLength(0) > 0 Then
                    m_bConceptosEconomicosGenerados = True

                Else 'la segunda condicion es para los documentos que no van a generar factura pero comp que hay informacion para ver datos economicos
                    If m_dSetConceptosInfo.Tables("Conceptos_Economicos_Documento").Select("Resumen is not null").GetLength(0) > 0 Then
                        m_bConceptosEconomicosGenerados = True
                    End If
                End If
            End If
        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Private Sub ComprobarDocumento()
        Try
            'LO PRIMERO QUE HACEMOS ES PONER AL DOCUMENTO con el tipo de formato QUE TODAVÍA TIENE EL EXPEDIENTE
            If m_dSetConceptosInfo IsNot Nothing AndAlso _
               m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento") IsNot Nothing AndAlso _
               m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows.Count > 0 Then

                ' CInt on a DBNull field raises an exception, which is logged and rethrown as
                ' LogSavedException. These three fields must therefore be filled whenever the info
                ' row exists.
                m_iIdEnvioCompleto = CInt(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0)("enviocompleto"))

                m_iIdTipoFormato = CInt(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0)("id_tratamiento_formato"))

                m_iIdTipoTrabajoDocumento = CInt(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0)("id_tipo_trabajo"))

                If m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0)("id_tipo_documento_titulo") IsNot DBNull.Value Then
                    m_iIdTituloDocumento = CStr(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0)("id_tipo_documento_titulo"))
                Else
                    ' A null title type is stored as the string "-1". This keeps
                    ' m_iIdTituloDocumento a string in both branches.
                    m_iIdTituloDocumento = CStr(-1)
                End If
            End If
        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <remarks>
    ''' Para la fecha de entrada del documento en vigencia se comprueba el modo de restar importes
    ''' y se setea la variable de la clase m_bModoPreciosNoBases a True si el documento es ECueneta no Bases
    ''' </remarks>
    Private Sub ComprobarModoPreciosOModoBases()
        Dim oDatosTecnicos As DatosTecnicos
        oDatosTecnicos = New DatosTecnicos
        Try

            Dim bDocumentoModoCalculoPreciosNoBases As Boolean
            ' The decision comes from DatosTecnicos, using the form's expediente, document and
            ' entry date. The same document can therefore switch mode if its entry date changes.
            bDocumentoModoCalculoPreciosNoBases = oDatosTecnicos.bDocumentoModoCalculoPrecioYNoBases(m_oForm.IdExpediente, m_oForm.IdDocumento, m_oForm.FechaEntradaDocumento)

            ' Exactly one of the two labels is visible: the final-price label in price mode, and
            ' the final-fees label otherwise.
            If bDocumentoModoCalculoPreciosNoBases Then
                Me.m_bModoPreciosNoBases = True
                CType(m_oForm.labelPrecioFinal, System.Windows.Forms.Control).Visible = True
                CType(m_oForm.labelHonorariosFinales, System.Windows.Forms.Control).Visible = False
            Else
                CType(m_oForm.labelPrecioFinal, System.Windows.Forms.Control).Visible = False
                CType(m_oForm.labelHonorariosFinales, System.Windows.Forms.Control).Visible = True
                Me.m_bModoPreciosNoBases = False
            End If

        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDatosTecnicos = Nothing
        End Try

    End Sub

    Private Sub ComprobarRetiradaAceptada()
        Try

            If Not TORNERA Then

                ' Reset first, so a missing column leaves retirada as not accepted rather than
                ' keeping an earlier value.
                m_bRetiradaAceptada = False
                If Not m_dSetConceptosInfo Is Nothing AndAlso _
                   Not m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento") Is Nothing AndAlso _
                   m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Columns.Contains("Documento_Retirada_Aceptada") Then
                    ' Reads Rows(0) once the column exists. The info table must therefore hold a
                    ' row, and the field must not be DBNull, or CBool raises an exception.
                    m_bRetiradaAceptada = CBool(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0)("Documento_Retirada_Aceptada"))
                End If

                ' The accept-menu picture is updated only when that menu exists on the form.
                If Not m_oForm.WinMenuAceptar Is Nothing Then
                    If m_bRetiradaAceptada Then
                        m_oForm.WinMenuAceptar.PictureVisible = True
                    Else
                        m_oForm.WinMenuAceptar.PictureVisible = False

                    End If
                End If
            End If

        Catch exLoaded As LogSavedException

            Throw exLoaded
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


End Class
