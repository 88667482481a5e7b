' Assembles DataSets of technical data and baremo (scale-based fee) inputs for a web component,
' running Consultas commands against the "DBCentral" database and loading each result into a named
' table. WebCeDameDatosTecnicosGuia works on a DataSet the caller supplies. It reads the first
' "Trabajos" row, picks a calculation method, adds that method's parameter tables and can append a
' price breakdown. The two public functions build a new DataSet from several queries. They then
' reshape it: id columns become localized names, helper tables are dropped and fee price columns
' are removed. Every method logs an unexpected exception and rethrows it as LogSavedException.
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log
Imports System.Data
Imports SolteVan.ComponentesDeServidor.Seguridad
Partial Public Class DatosTecnicos
    Inherits System.MarshalByRefObject
#Region "Constantes para el componente Web"

    'Nombre de Columnas

#End Region
#Region "Utilidades para el componente Web"

    ''' <summary>
    ''' Fills the caller's DataSet, which must already hold a "Trabajos" table with at least one
    ''' row. It stamps Id_Tipo_Calculo and Tipo_Calculo on that row and adds a "Parametros" table
    ''' whose columns depend on the method. It may replace Superficies, and when bCalcularPrecio is
    ''' True it appends the DetallesCalculo table from DatosTecnicosCalcularPrecio. The locals read
    ''' in each branch are later passed to pricing; branches that do not load a value leave it at 0.
    ''' </summary>
    Friend Sub WebCeDameDatosTecnicosGuia(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByRef dSet As DataSet, ByVal iIdIdioma As Byte, ByVal bCalcularPrecio As Boolean)
        Dim oDoc As New Documento
        Dim oCmd As IDbCommand
        Dim oDroDocumento As DataRow
        Dim oDrosElementosSingulares As DataRow()
        Dim sMetodoCalculoDatosTecnicos As String = Nothing
        Dim sNombreParametros As String = "Parametros"
        Dim oDtSuperficies As New DataTable
        Dim oTT As New TablasTipos
        Dim oDSet_Precios As New DataSet
        Dim dVariableUrbanismo_Edificabilidad As Double
        Dim dVariableUrbanismo_Superficie As Double
        Dim dDemolicion_Volumen As Double
        Dim bUrbanismo_Codigo_Uso_Caracteristico As Byte
        Dim bDocumentacionParcialInstalacionesVisada As Byte = 0
        Dim bElementoSinguarQueNoPermiteExcluirSuperficies_1 As Byte = 0
        Dim bElementoSinguarQueNoPermiteExcluirSuperficies_2 As Byte = 0
        Dim bMejorasEnvolventeSiempreAdicionales As Byte
        Try

            ' Only row 0 of Trabajos is read, and all later reads and writes of document fields go
            ' through this reference, so every change lands in the caller's DataSet.
            oDroDocumento = dSet.Tables("Trabajos").Rows(0)
            sMetodoCalculoDatosTecnicos = WebceDameMetodoCalculoGuia(oDroDocumento)

            ' An expediente id of 8 overrides whatever method was returned and forces the -1
            ' branch.
            If iIdExpediente = 8 Then
                sMetodoCalculoDatosTecnicos = -1
            End If
            ' The method is held as a String but compared with numbers, so these tests rely on
            ' implicit conversion. A method of 0 only stamps the row and adds no Parametros table.
            If sMetodoCalculoDatosTecnicos = 0 Then
                oDroDocumento("Id_Tipo_Calculo") = 0
                oDroDocumento("Tipo_Calculo") = "Fijo"
            Else
                ' A method outside 1, 2, 3, 4 and -1 matches no Case, so the row keeps its
                ' previous Tipo_Calculo values and no Parametros table is added.
                Select Case sMetodoCalculoDatosTecnicos
                    Case 1
                        'CalculoDeDatosTecnicos=EDIFICACION
                        oDroDocumento("Id_Tipo_Calculo") = 1
                        oDroDocumento("Tipo_Calculo") = "Variable-Edificacion-Obras ordinarias"
                        ' Surfaces are loaded under "Superficies" and reshaped by
                        ' dtPreparaSuperficiesParaCliente using the entry date, or the current
                        ' time when fecha_entrada is null.
                        oCmd = Consultas.dbCmdSelectDocumentoSuperficiesNuevoCalculoWebCe(iIdExpediente, iIdTrabajo, iIdIdioma)

                        Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSet, "Superficies")

                        oDtSuperficies = dtPreparaSuperficiesParaCliente(dSet.Tables("superficies"), IIf(oDroDocumento("fecha_entrada") Is DBNull.Value, Now(), oDroDocumento("fecha_entrada")))
                        ' The raw table is removed before the prepared one is added. The Copy has
                        ' no owning DataSet, which Tables.Add requires.
                        dSet.Tables.Remove("Superficies")
                        dSet.Tables.Add(oDtSuperficies.Copy)

                        oCmd = Consultas.dbCmdSelectDocumentoDocumentacionParcialVisada(iIdExpediente, iIdTrabajo)
                        Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSet, "DocumentacionParcialInstalacionesVisada")

                        ' Parametros always starts with the partial-documentation flag column; any
                        ' further columns depend on the entry year.
                        dSet.Tables.Add(sNombreParametros)
                        dSet.Tables(sNombreParametros).Columns.Add("Documentacion_Parcial_Instalaciones_Visada", Type.GetType("System.Byte"))

                        ' The flag becomes 1 only if some row has valor=1 for
                        ' id_documentacion_parcial 8. The helper table is then dropped so it does
                        ' not reach the caller.
                        If dSet.Tables("DocumentacionParcialInstalacionesVisada").Select("valor=1 and id_documentacion_parcial = " & 8).Length > 0 Then
                            bDocumentacionParcialInstalacionesVisada = 1
                        End If
                        dSet.Tables.Remove("DocumentacionParcialInstalacionesVisada")
                        ' Entries from year AN0_ENTRADA_GUIA_2019 onwards get two more Byte
                        ' columns, filled from the singular-elements query. Earlier entries get a
                        ' one-column row.
                        If IIf(oDroDocumento("fecha_entrada") Is DBNull.Value, Now(), oDroDocumento("fecha_entrada")).Year >= AN0_ENTRADA_GUIA_2019 Then
                            dSet.Tables(sNombreParametros).Columns.Add("Mejoras_Envolvente", Type.GetType("System.Byte"))
                            dSet.Tables(sNombreParametros).Columns.Add("Acondicionamientos_Elementos", Type.GetType("System.Byte"))
                            oCmd = Consultas.dbCmdSelectDocumentoElementosSingulares(iIdExpediente, iIdTrabajo)
                            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSet, "ElementosSingulares")
                            If dSet.Tables("ElementosSingulares").Select("valor=1 and id_elemento_singular = " & ID_ELEMENTO_SINGULAR_QUE_PERMITE_NO_INCLUIR_SUPERFICIES_1).Length > 0 Then
                                bElementoSinguarQueNoPermiteExcluirSuperficies_1 = 1
                            End If
                            If dSet.Tables("ElementosSingulares").Select("valor=1 and id_elemento_singular  = " & ID_ELEMENTO_SINGULAR_QUE_PERMITE_NO_INCLUIR_SUPERFICIES_2).Length > 0 Then
                                bElementoSinguarQueNoPermiteExcluirSuperficies_2 = 1
                            End If
                            dSet.Tables.Remove("ElementosSingulares")
                            ' Values are placed by position. The documentation flag goes first,
                            ' the flag for
                            ' ID_ELEMENTO_SINGULAR_QUE_PERMITE_NO_INCLUIR_SUPERFICIES_1 goes into
                            ' Mejoras_Envolvente, and the one for _2 goes into
                            ' Acondicionamientos_Elementos. For example, visada documentation plus
                            ' only element _2 marked valor=1 gives the row (1, 0, 1).
                            dSet.Tables(sNombreParametros).Rows.Add(bDocumentacionParcialInstalacionesVisada, bElementoSinguarQueNoPermiteExcluirSuperficies_1, bElementoSinguarQueNoPermiteExcluirSuperficies_2)
                        Else
                            dSet.Tables(sNombreParametros).Rows.Add(bDocumentacionParcialInstalacionesVisada)
                        End If

                    Case 2
                        'CalculoDeDatosTecnicos=DEMOLICION
                        oDroDocumento("Id_Tipo_Calculo") = 2
                        oDroDocumento("Tipo_Calculo") = "Variable-Demolicion"
                        ' This branch adds an empty row first. If the parameters query returns
                        ' nothing, Demolicion_Volumen stays null in Parametros and
                        ' dDemolicion_Volumen stays 0 for pricing.
                        dSet.Tables.Add(sNombreParametros)
                        dSet.Tables(sNombreParametros).Columns.Add("Demolicion_Volumen", Type.GetType("System.Double"))
                        dSet.Tables(sNombreParametros).Rows.Add()
                        oCmd = Consultas.dbCmdSelectDocumentoOtrosTrabajosParametrosWebce(iIdExpediente, iIdTrabajo, iIdIdioma)

                        Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSet, "ParametrosDemolicion")
                        If dSet.Tables("ParametrosDemolicion").Rows.Count > 0 Then
                            ' The volume is the VALOR of the first returned row, with no filter on
                            ' which parameter that row holds.
                            dDemolicion_Volumen = dSet.Tables("ParametrosDemolicion").Rows(0).Item(VALOR)
                            dSet.Tables(sNombreParametros).Rows(0)("Demolicion_Volumen") = dDemolicion_Volumen
                        End If
                        dSet.Tables.Remove("ParametrosDemolicion")

                    Case 3
                        'CalculoDeDatosTecnicos= Variable-Urbanizacion
                        oDroDocumento("Id_Tipo_Calculo") = 3
                        oDroDocumento("Tipo_Calculo") = "Variable-Urbanizacion"
                        ' The urbanization and planning branches build the same three-column
                        ' Parametros row. Both read parameter ids 185, 186 and 187 into gross
                        ' surface, buildability and characteristic-use code. They differ only in
                        ' the labels and the name of the temporary table.
                        dSet.Tables.Add(sNombreParametros)
                        dSet.Tables(sNombreParametros).Columns.Add("Superficie_Bruta", Type.GetType("System.Double"))
                        dSet.Tables(sNombreParametros).Columns.Add("Edificabilidad", Type.GetType("System.Double"))
                        dSet.Tables(sNombreParametros).Columns.Add("Id_Uso_Caracteristico", Type.GetType("System.Byte"))
                        dSet.Tables(sNombreParametros).Rows.Add()
                        oCmd = Consultas.dbCmdSelectDocumentoOtrosTrabajosParametrosWebce(iIdExpediente, iIdTrabajo, iIdIdioma)

                        Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSet, "ParametrosUrbanizacion")
                        ' Each Select takes the first matching row. A missing id leaves the
                        ' Parametros cell null and the local value at 0. The use code passes
                        ' through a Byte, so its VALOR must fit 0 to 255 or the conversion fails
                        ' and ends in a LogSavedException.
                        oDrosElementosSingulares = dSet.Tables("ParametrosUrbanizacion").Select("id_parametro = " & 185)
                        If oDrosElementosSingulares.Length > 0 Then
                            dVariableUrbanismo_Superficie = oDrosElementosSingulares(0).Item(VALOR)
                            dSet.Tables(sNombreParametros).Rows(0)("superficie_bruta") = dVariableUrbanismo_Superficie
                        End If
                        oDrosElementosSingulares = dSet.Tables("ParametrosUrbanizacion").Select("id_parametro = " & 186)
                        If oDrosElementosSingulares.Length > 0 Then
                            dVariableUrbanismo_Edificabilidad = oDrosElementosSingulares(0).Item(VALOR)
                            dSet.Tables(sNombreParametros).Rows(0)("Edificabilidad") = dVariableUrbanismo_Edificabilidad
                        End If
                        oDrosElementosSingulares = dSet.Tables("ParametrosUrbanizacion").Select("id_parametro = " & 187)
                        If oDrosElementosSingulares.Length > 0 Then
                            bUrbanismo_Codigo_Uso_Caracteristico = oDrosElementosSingulares(0).Item(VALOR)
                            dSet.Tables(sNombreParametros).Rows(0)("Id_Uso_Caracteristico") = bUrbanismo_Codigo_Uso_Caracteristico
                        End If
                        dSet.Tables.Remove("ParametrosUrbanizacion")

                    Case 4
                        'CalculoDeDatosTecnicos= Variable_Planeamiento
                        oDroDocumento("Id_Tipo_Calculo") = 4
                        oDroDocumento("Tipo_Calculo") = "Variable-Planeamiento"
                        dSet.Tables.Add(sNombreParametros)
                        dSet.Tables(sNombreParametros).Columns.Add("Superficie_Bruta", Type.GetType("System.Double"))
                        dSet.Tables(sNombreParametros).Columns.Add("Edificabilidad", Type.GetType("System.Double"))
                        dSet.Tables(sNombreParametros).Columns.Add("Id_Uso_Caracteristico", Type.GetType("System.Byte"))
                        dSet.Tables(sNombreParametros).Rows.Add()
                        oCmd = Consultas.dbCmdSelectDocumentoOtrosTrabajosParametrosWebce(iIdExpediente, iIdTrabajo, iIdIdioma)
                        ' The planning parameters use their own temporary table name, which is
                        ' removed once the three values are copied into Parametros.
                        Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSet, "ParametrosPlaneamiento")
                        oDrosElementosSingulares = dSet.Tables("ParametrosPlaneamiento").Select("id_parametro = " & 185)
                        If oDrosElementosSingulares.Length > 0 Then
                            dVariableUrbanismo_Superficie = oDrosElementosSingulares(0).Item(VALOR)
                            dSet.Tables(sNombreParametros).Rows(0)("superficie_bruta") = dVariableUrbanismo_Superficie
                        End If
                        oDrosElementosSingulares = dSet.Tables("ParametrosPlaneamiento").Select("id_parametro = " & 186)
                        If oDrosElementosSingulares.Length > 0 Then
                            dVariableUrbanismo_Edificabilidad = oDrosElementosSingulares(0).Item(VALOR)
                            dSet.Tables(sNombreParametros).Rows(0)("Edificabilidad") = dVariableUrbanismo_Edificabilidad
                        End If
                        oDrosElementosSingulares = dSet.Tables("ParametrosPlaneamiento").Select("id_parametro = " & 187)
                        If oDrosElementosSingulares.Length > 0 Then
                            bUrbanismo_Codigo_Uso_Caracteristico = oDrosElementosSingulares(0).Item(VALOR)
                            dSet.Tables(sNombreParametros).Rows(0)("Id_Uso_Caracteristico") = bUrbanismo_Codigo_Uso_Caracteristico
                        End If
                        dSet.Tables.Remove("ParametrosPlaneamiento")
                    ' The -1 branch sets Id_Tipo_Calculo but not Tipo_Calculo, and loads surfaces
                    ' the same way as the building branch. It creates a Parametros table with
                    ' every column the other branches use but adds no row, so the caller receives
                    ' it empty.
                    Case -1
                        oDroDocumento("Id_Tipo_Calculo") = -1

                        oCmd = Consultas.dbCmdSelectDocumentoSuperficiesNuevoCalculoWebCe(iIdExpediente, iIdTrabajo, iIdIdioma)

                        Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSet, "Superficies")

                        oDtSuperficies = dtPreparaSuperficiesParaCliente(dSet.Tables("superficies"), IIf(oDroDocumento("fecha_entrada") Is DBNull.Value, Now(), oDroDocumento("fecha_entrada")))
                        dSet.Tables.Remove("Superficies")
                        dSet.Tables.Add(oDtSuperficies.Copy)
                        dSet.Tables.Add(sNombreParametros)
                        dSet.Tables(sNombreParametros).Columns.Add("Documentacion_Parcial_Instalaciones_Visada", Type.GetType("System.Byte"))
                        dSet.Tables(sNombreParametros).Columns.Add("Mejoras_Envolvente", Type.GetType("System.Byte"))
                        dSet.Tables(sNombreParametros).Columns.Add("Acondicionamientos_Elementos", Type.GetType("System.Byte"))
                        dSet.Tables(sNombreParametros).Columns.Add("Demolicion_Volumen", Type.GetType("System.Double"))
                        dSet.Tables(sNombreParametros).Columns.Add("Superficie_Bruta", Type.GetType("System.Double"))
                        dSet.Tables(sNombreParametros).Columns.Add("Edificabilidad", Type.GetType("System.Double"))
                        dSet.Tables(sNombreParametros).Columns.Add("Id_Uso_Caracteristico", Type.GetType("System.Byte"))

                End Select
            End If

            ' Pricing uses fields of the Trabajos row and the locals gathered above;
            ' oDtSuperficies is a new empty table unless branch 1 or -1 ran. The three
            ' modification flags become Booleans by comparing with 1, and the substantial and
            ' administration-required flags treat null as 0.
            If bCalcularPrecio Then
                oDSet_Precios = DatosTecnicosCalcularPrecio(oDroDocumento("id_tipo_grupo_tematico"), oDroDocumento("id_Tipo_Autorizacion_Municipal"), oDroDocumento("Id_Tipo_Fase"), oDroDocumento("id_Tipo_Trabajo"), oDroDocumento("id_Tipo_Tramite"), IIf(oDroDocumento(FECHA_ENTRADA) Is DBNull.Value, Now(), oDroDocumento(FECHA_ENTRADA)), oDroDocumento("es_trabajo_nuevo"), IIf(oDroDocumento("es_trabajo_modificado_correcion_Basica") = 1, True, False), IIf(IsNull(oDroDocumento("es_trabajo_modificado_sustancial"), 0) = 1, True, False), IIf(IsNull(oDroDocumento("es_trabajo_modificado_requerido_administracion"), 0) = 1, True, False), oDroDocumento("Id_Tipo_Calculo"), oDtSuperficies, IIf(bDocumentacionParcialInstalacionesVisada = 1, True, False), dVariableUrbanismo_Edificabilidad, dVariableUrbanismo_Superficie, bUrbanismo_Codigo_Uso_Caracteristico, dDemolicion_Volumen, iIdIdioma)
                ' The renames apply to the copy held in dSet, after pricing has read
                ' oDtSuperficies. Pricing therefore sees the Mayor_ column names and the caller
                ' sees the short ones. Methods without a Superficies table skip the renames.
                If Not dSet.Tables("Superficies") Is Nothing Then
                    dSet.Tables("Superficies").Columns("Mayor_Estructura").ColumnName = "Estructura"
                    dSet.Tables("Superficies").Columns("Mayor_Envolvente").ColumnName = "Envolvente"
                    dSet.Tables("Superficies").Columns("Mayor_Reforma_Interior").ColumnName = "Reforma_Interior"
                End If

                ' Copy is needed because a DataTable cannot belong to two DataSets at once.
                dSet.Tables.Add(oDSet_Precios.Tables("DetallesCalculo").Copy())
            End If
        Catch LogE As LogSavedException
            Throw LogE
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new DataSet for a document's building baremo. It holds a Tipo_Calculo summary row
    ''' and transformed surfaces with localized names. It also holds budgets with module names,
    ''' phases, technical data and fees trimmed of their price and difficulty columns.
    ''' </summary>
    Public Function WebCedSetGetDatosTecnicosCalculoBasesDeFasesEdificacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Byte) As DataSet
        Dim oCmd, oCmdTipoFase, oCmdPresupuestos, oCmdHonorarios, oCmdDatosTecnicos, oCmdComboTipoModulos, oCmdConfirmacion, oCmdVPO, oCmdSuperficies As IDbCommand
        Dim oDSet As DataSet
        Dim oDroSuperficie As System.Data.DataRow
        Dim oSt As New SuperficiesTransformacion("DBCentral")
        Dim oTT As New TablasTipos
        Try
            oDSet = New DataSet


#Region "Query Documentos"
            oCmd = Consultas.dbCmdSelectBaremacionDocumentos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDSet, BAREMACION_DOCUMENTOS)
#End Region

            ' Tipo_Calculo holds one summary row. VPO "0" and the confirmation "1" are
            ' placeholders, overwritten once their queries have run.
            oDSet.Tables.Add(New DataTable("Tipo_Calculo"))
            oDSet.Tables("Tipo_Calculo").Columns.Add("Tipo_Calculo")
            oDSet.Tables("Tipo_Calculo").Columns.Add("Tipo_Baremacion")
            oDSet.Tables("Tipo_Calculo").Columns.Add("VPO")
            oDSet.Tables("Tipo_Calculo").Columns.Add("Datos_Tecnicos_Precio_Confirmados_En_TORTAFEN")
            ' Reads row 0 of the documents table, so the document must exist. A null
            ' id_tipo_baremacion is looked up as 0.
            oDSet.Tables("Tipo_Calculo").Rows.Add("Baremo - Edificación", oTT.DameValorEnTablaDeTipos("Tipos_Baremacion_Idiomas", "Nombre", "id_Idioma= " & iIdIdioma.ToString() & " And id_Tipo_Baremacion = " & (IsNull(oDSet.Tables(BAREMACION_DOCUMENTOS).Rows(0)("id_tipo_baremacion"), 0))), "0", "1")


            oCmdSuperficies = Consultas.dbCmdSelectDocumentos_Superficies_Baremar(iIdExpediente, iIdDocumento, False)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmdSuperficies, oDSet, "Superficies")
            ' SuperficiesTransformacion works inside oDSet, reading the table named by
            ' NombreTablaInicial. The lines after it expect "TablaIntermedia" and "TablaFinal" to
            ' be left in the same DataSet.
            oSt.dSetSuperficies = oDSet
            oSt.NombreTablaInicial = "Superficies"
            oSt.TransformaVistaSuperficies(iIdIdioma)
            ' The source table must be removed before TablaFinal is renamed, because a DataSet
            ' cannot hold two tables with the same name.
            oDSet.Tables.Remove("Superficies")
            oDSet.AcceptChanges()
            oDSet.Tables.Remove("TablaIntermedia")
            oDSet.Tables("TablaFinal").TableName = "Superficies"

#Region "Query Presupuestos"
            oCmdPresupuestos = Consultas.dbCmdSelectBaremacionPresupuestos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmdPresupuestos, oDSet, BAREMACION_PRESUPUESTOS)
#End Region

#Region "Query  Fases"
            oCmdTipoFase = Consultas.dbCmdSelectBaremacionFasesSqlServerWebCe(iIdExpediente, iIdDocumento, iIdIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmdTipoFase, oDSet, BAREMACION_FASES)
#End Region

#Region "Query Datos Técnicos"
            oCmdDatosTecnicos = Consultas.dbCmdSelectDocumentoDatosTecnicos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosTecnicos, oDSet, DOCUMENTOS_DATOS_TECNICOS)
#End Region


#Region "Query Honorarios"
            oCmdHonorarios = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmdHonorarios, oDSet, BAREMACION_HONORARIOS)
#End Region

#Region "Query Confirmación"
            oCmdConfirmacion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.Baremado})
            Database.Item("DBCentral").GetDataSetFromQuery(oCmdConfirmacion, oDSet, BAREMACION_CONFIRMACION)
#End Region

#Region "Query Expediente_Atributo_Valor"
            oCmdVPO = Consultas.dbCmdSelectExpedienteAtributoValor(iIdExpediente, 1)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmdVPO, oDSet, EXPEDIENTE_VPO)
#End Region
            ' Both reads take row 0, so the confirmation query and the expediente attribute 1
            ' query must each return at least one row. Otherwise the error is logged and a
            ' LogSavedException is thrown.
            oDSet.Tables("Tipo_Calculo").Rows(0)("Datos_Tecnicos_Precio_Confirmados_En_TORTAFEN") = oDSet.Tables(BAREMACION_CONFIRMACION).Rows(0).Item(0)
            oDSet.Tables("Tipo_Calculo").Rows(0)("VPO") = oDSet.Tables(EXPEDIENTE_VPO).Rows(0).Item(VALOR)

            ' Each id column is swapped for its localized name the same way. A text column is
            ' added and filled by one lookup per row, filtered by id and language. It is then
            ' moved to the id column's ordinal and the id column is dropped. For example, with
            ' id_coeficiente_uso_ct at ordinal 3, the name column takes ordinal 3, the id shifts
            ' to 4 and is removed, so the name sits where the id was.
            oDSet.Tables("Superficies").Columns.Add("Coeficiente_uso_Ct")
            For Each oDroSuperficie In oDSet.Tables("Superficies").Rows
                oDroSuperficie("coeficiente_uso_ct") = oTT.DameValorEnTablaDeTipos("TIPOS_Baremacion_Coeficientes_Uso_Valores_Idiomas", "Nombre", "Id_Coeficiente_uso=" & oDroSuperficie("id_coeficiente_uso_ct").ToString() & " And id_idioma=" & iIdIdioma.ToString())
            Next
            oDSet.Tables("Superficies").Columns("coeficiente_uso_ct").SetOrdinal(oDSet.Tables("Superficies").Columns("id_coeficiente_uso_ct").Ordinal)
            oDSet.Tables("Superficies").Columns.Remove("id_coeficiente_uso_ct")

            oDSet.Tables("Superficies").Columns.Add("Tipo_Planta")
            For Each oDroSuperficie In oDSet.Tables("Superficies").Rows
                oDroSuperficie("Tipo_Planta") = oTT.DameValorEnTablaDeTipos("TIPOS_Baremacion_Plantas_Idiomas", "Nombre", "Id_Tipo_Planta=" & oDroSuperficie("id_tipo_planta").ToString() & " And id_idioma=" & iIdIdioma.ToString())

            Next
            oDSet.Tables("Superficies").Columns("Tipo_Planta").SetOrdinal(oDSet.Tables("Superficies").Columns("Id_Tipo_Planta").Ordinal)
            oDSet.Tables("Superficies").Columns.Remove("Id_Tipo_Planta")

            oDSet.Tables("Superficies").Columns.Add("Tipo_Superficie")
            For Each oDroSuperficie In oDSet.Tables("Superficies").Rows
                oDroSuperficie("Tipo_Superficie") = oTT.DameValorEnTablaDeTipos("tipos_expedientes_superficies_idiomas", "nombre_corto_baremacion", "Id_Tipo_superficie=" & oDroSuperficie("id_tipo_superficie").ToString() & " And id_idioma=" & iIdIdioma.ToString())

            Next
            oDSet.Tables("Superficies").Columns("Tipo_Superficie").SetOrdinal(oDSet.Tables("Superficies").Columns("Id_Tipo_superficie").Ordinal)
            oDSet.Tables("Superficies").Columns.Remove("Id_Tipo_superficie")

            ' Module names are looked up by Id_Modulo only, with no language filter.
            oDSet.Tables(BAREMACION_PRESUPUESTOS).Columns.Add("Modulo")
            For Each oDroSuperficie In oDSet.Tables(BAREMACION_PRESUPUESTOS).Rows
                oDroSuperficie("Modulo") = oTT.DameValorEnTablaDeTipos("tipos_baremacion_modulos", "ModuloAno", "Id_Modulo=" & oDroSuperficie("id_modulo").ToString())

            Next
            oDSet.Tables(BAREMACION_PRESUPUESTOS).Columns("Modulo").SetOrdinal(oDSet.Tables(BAREMACION_PRESUPUESTOS).Columns("Id_Modulo").Ordinal)
            oDSet.Tables(BAREMACION_PRESUPUESTOS).Columns.Remove("Id_Modulo")
            ' Difficulty, price and motive columns are removed from the fees before returning.
            ' Columns.Remove throws if any of them is missing, which ends in a logged
            ' LogSavedException.
            oDSet.Tables(BAREMACION_HONORARIOS).Columns.Remove("DIFICULTAD")
            oDSet.Tables(BAREMACION_HONORARIOS).Columns.Remove("PRECIO")
            oDSet.Tables(BAREMACION_HONORARIOS).Columns.Remove("DIFICULTAD_FINAL")
            oDSet.Tables(BAREMACION_HONORARIOS).Columns.Remove("PRECIO_FINAL")
            oDSet.Tables(BAREMACION_HONORARIOS).Columns.Remove("ID_MOTIVO")
            ' The documents, confirmation and VPO tables are read only to fill Tipo_Calculo, so
            ' they are dropped before the DataSet is returned.
            oDSet.Tables.Remove(BAREMACION_DOCUMENTOS)

            oDSet.Tables.Remove(BAREMACION_CONFIRMACION)
            oDSet.Tables.Remove(EXPEDIENTE_VPO)

            Return oDSet
        Catch LogE As LogSavedException
            Throw LogE
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' A command is disposed only if it was created. Commands not reached before an
            ' exception stay Nothing and are skipped.
            If Not oCmdTipoFase Is Nothing Then
                oCmdTipoFase.Dispose()
                oCmdTipoFase = Nothing
            End If
            If Not oCmdHonorarios Is Nothing Then
                oCmdHonorarios.Dispose()
                oCmdHonorarios = Nothing
            End If
            If Not oCmdPresupuestos Is Nothing Then
                oCmdPresupuestos.Dispose()
                oCmdPresupuestos = Nothing
            End If
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            If Not oCmdComboTipoModulos Is Nothing Then
                oCmdComboTipoModulos.Dispose()
                oCmdComboTipoModulos = Nothing
            End If
            If Not oCmdSuperficies Is Nothing Then
                oCmdSuperficies.Dispose()
                oCmdSuperficies = Nothing
            End If
            If Not oCmdDatosTecnicos Is Nothing Then
                oCmdDatosTecnicos.Dispose()
                oCmdDatosTecnicos = Nothing
            End If
            If Not oCmdConfirmacion Is Nothing Then
                oCmdConfirmacion.Dispose()
                oCmdConfirmacion = Nothing
            End If
            If Not oCmdVPO Is Nothing Then
                oCmdVPO.Dispose()
                oCmdVPO = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Builds a new DataSet for a document baremed as "Otros trabajos" before the guide. It holds a
    ''' Tipo_Calculo summary row, the other-works table and its parameters, technical data, and fees
    ''' without their price and difficulty columns.
    ''' </summary>
    Public Function WebCedSetGetDatosTecnicosBasesDeOtrosTrabajos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Byte) As DataSet
        Dim oDSet As DataSet
        Dim oCmd As IDbCommand
        Dim oDoc As New Documento
        Dim oTT As New TablasTipos
        Try
            oDSet = New DataSet
            oDSet.Tables.Add(New DataTable("Tipo_Calculo"))
            oDSet.Tables("Tipo_Calculo").Columns.Add("Tipo_Calculo")
            oDSet.Tables("Tipo_Calculo").Columns.Add("Datos_Tecnicos_Precio_Confirmados_En_TORTAFEN")
            ' "1" is a placeholder for the confirmation value, later overwritten from the first
            ' row of the confirmation query.
            oDSet.Tables("Tipo_Calculo").Rows.Add("Baremo - Otros trabajos", "1")


#Region "BAREMACION_OTROSTRABAJOS "
            ' oCmd is reused for every query and disposed right after each one. The last command,
            ' for fees, is left to the Finally block.
            oCmd = Consultas.dbCmdSelectDocumentoOtrosTrabajosAntesGuiaWebCe(iIdExpediente, iIdDocumento, iIdIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDSet, TABLA_BAREMACION_OTROSTRABAJOS)
            oCmd.Dispose()
#End Region
#Region "BAREMACION_OTROSTRABAJOS_Parámetros"
            oCmd = Consultas.dbCmdSelectDocumentoOtrosTrabajosAntesGuiaParametrosWebCe(iIdExpediente, iIdDocumento, iIdIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDSet, TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS)
            oCmd.Dispose()
#End Region

#Region "Query Confirmación"
            oCmd = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.Baremado})
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDSet, BAREMACION_CONFIRMACION)
            oCmd.Dispose()
#End Region

#Region "Query Datos Técnicos"
            oCmd = Consultas.dbCmdSelectDocumentoDatosTecnicos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDSet, DOCUMENTOS_DATOS_TECNICOS)
            oCmd.Dispose()
#End Region
            oCmd = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            ' Fees are stored under the name "Honorarios" and trimmed the same way as in the
            ' building method.
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDSet, "Honorarios")

            ' The confirmation query must return at least one row, or the read fails and ends in a
            ' logged LogSavedException.
            oDSet.Tables("Tipo_Calculo").Rows(0)("Datos_Tecnicos_Precio_Confirmados_En_TORTAFEN") = oDSet.Tables(BAREMACION_CONFIRMACION).Rows(0).Item(0)
            oDSet.Tables("Honorarios").Columns.Remove("DIFICULTAD")
            oDSet.Tables("Honorarios").Columns.Remove("PRECIO")
            oDSet.Tables("Honorarios").Columns.Remove("DIFICULTAD_FINAL")
            oDSet.Tables("Honorarios").Columns.Remove("PRECIO_FINAL")
            oDSet.Tables("Honorarios").Columns.Remove("ID_MOTIVO")
            ' The confirmation table only feeds Tipo_Calculo and is removed; the technical-data
            ' table stays in the returned DataSet.
            oDSet.Tables.Remove(BAREMACION_CONFIRMACION)
            Return oDSet
        Catch LogE As LogSavedException
            Throw LogE
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            oDoc = Nothing
        End Try
    End Function
#End Region

End Class
