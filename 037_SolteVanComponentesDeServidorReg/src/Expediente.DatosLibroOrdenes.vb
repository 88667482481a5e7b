Imports System.Data.SqlClient
Imports Generic
Imports Generic.Log.Server
Imports Generic.Log
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.ExpedienteTypes
Imports SolteVan.ComponentesDeServidor.Comunes
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Funciones generadoras de archivos"

    ''' <summary>
    ''' Vuelca los datos de un libro de ordenes en un dataset preparado para imprimir el libro de ordenes
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Documento del que se toman promotores y colegiados (-1 para tomar el último visado)</param>
    ''' <param name="iIdioma">Idioma de los datos</param>
    ''' <remarks></remarks>
    Public Function GetDatosLibroOrdenes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Integer) As DataSet
        Dim dSetResultado As DataSet
        Dim dSetDatos As DataSet
        Dim dtSrcPrin As DataTable
        Dim dtrow As DataRow
        Dim dtrowNuevo As DataRow
        Dim sDireccion As String
        Dim sTrozos(), sTrozo, sTablaColegiados, sTablaEncargantes As String
        Dim iIdColegiadoObra As Integer
        Dim bEsDirectorDeObra, bEsColegiadoDireccionObra As Boolean
        Dim iIdDocumentoColegiados, iIdDocumentoEncargantes, iIdDocumento2 As Integer
        Dim objDocumentos As New Documento
        Dim objConceptosEconomicos As New ConceptosEconomicos


        Try
            dSetDatos = GetDatosLibroOrdenesBBDD(iIdExpediente, iIdioma)

            ' Output tables, in order: LibrosOrdenes (when loaded), DatosObra, Promotores,
            ' DirectoresObra, DirectoresEjecucion, Constructores, CoordinadoresSS, proyectistas,
            ' InfoEncomenda, Colegiados. DirectoresEjecucion, Constructores and CoordinadoresSS
            ' are always empty.
            dSetResultado = New DataSet
            If Not dSetDatos.Tables("LibrosOrdenes") Is Nothing Then
                dSetResultado.Tables.Add(dSetDatos.Tables("LibrosOrdenes").Copy)
            End If

            ' Datos de la obra
            dtSrcPrin = New DataTable("DatosObra")
            dtSrcPrin.Columns.Add("Codigo_Expediente", System.Type.GetType("System.String"))
            dtSrcPrin.Columns.Add("Descripcion", System.Type.GetType("System.String"))
            dtSrcPrin.Columns.Add("Emplazamiento", System.Type.GetType("System.String"))
            '"Fing": Fecha de inicio.                            En blanco, se llena manualmente.                    No puede estar en blanco.
            dtSrcPrin.Columns.Add("Fecha_Inicio")
            '“Fpe”: fecha de presentación del encargo en el servicio técnico.    Se llena automáticamente en la base de datos.     El libro de órdenes no lo requiere, pero el libro del edificio sí.
            dtSrcPrin.Columns.Add("Fecha_Licencia")
            '“Fcerre”: fecha del final de la obra.               Se llena manualmente.                               En el final de la obra se rellena pero no al inicio
            dtSrcPrin.Columns.Add("Fecha_Finalizacion")
            '“Objeto”: motivo por el que se efectúa la solicitud     Texto    (no está en nuestra base de datos)
            dtSrcPrin.Columns.Add("Motivo_Solicitud", System.Type.GetType("System.String"))
            '9. Fecha de visado del último Proyecto de ejecución (si se ha producido).
            dtSrcPrin.Columns.Add("Fecha_Visado_Ultimo_Proyecto_Ejecucion")

            dtrowNuevo = dtSrcPrin.NewRow
            dtrowNuevo.Item("Codigo_Expediente") = DameExpedienteCodigo(iIdexpediente)
            ' The Expediente and Direcciones tables must each have at least one row; only the
            ' first is read.
            dtrowNuevo.Item("Descripcion") = dSetDatos.Tables(TABLA_EXPEDIENTE).Rows(0).Item(TITULO)

            ' Calle "Mayor 3", Cp "28001", Municipio "Ciudad" and Georeferencia "X1" give "Mayor 3
            ' 28001 Ciudad - Ref. Cat X1". A null or blank Cp is left out.
            sDireccion = dSetDatos.Tables(TABLA_DIRECCIONES).Rows(0).Item("Calle")
            If dSetDatos.Tables(TABLA_DIRECCIONES).Rows(0).Item("Cp") IsNot System.DBNull.Value AndAlso dSetDatos.Tables(TABLA_DIRECCIONES).Rows(0).Item("Cp").trim <> "" Then
                sDireccion = sDireccion & " " & dSetDatos.Tables(TABLA_DIRECCIONES).Rows(0).Item("Cp")
            End If
            sDireccion = sDireccion & " " & dSetDatos.Tables(TABLA_DIRECCIONES).Rows(0).Item("Municipio")
            If dSetDatos.Tables(TABLA_DIRECCIONES).Rows(0).Item("Georeferencia").ToString <> "" Then
                sDireccion = sDireccion & " - Ref. Cat " & dSetDatos.Tables(TABLA_DIRECCIONES).Rows(0).Item("Georeferencia")
            End If
            dtrowNuevo.Item("Emplazamiento") = sDireccion
            dtrowNuevo.Item("Fecha_Inicio") = System.DBNull.Value
            dtrowNuevo.Item("Fecha_Licencia") = System.DBNull.Value
            dtrowNuevo.Item("Fecha_Finalizacion") = System.DBNull.Value
            '24/01/2013. Motivo de solicitud (ha de permanecer en blanco)
            dtrowNuevo.Item("Motivo_Solicitud") = ""

            ' Si está nulo consideramos si la fecha de visado estuviera informada
            If dSetDatos.Tables(TABLA_COLEGIADOS).Select("Not Fecha_Visado Is NULL And Ordinal_Fase = " & ExpedienteSubfases.Proyecto_ejecucion).Length > 0 Then
                ' With DESC ordering, rows whose Fecha_Visado is null sort after dated ones, so
                ' row 0 holds the latest visa date. The guard above ensures at least one dated row
                ' exists.
                dtrowNuevo.Item("Fecha_Visado_Ultimo_Proyecto_Ejecucion") = dSetDatos.Tables(TABLA_COLEGIADOS).Select("Ordinal_Fase = " & ExpedienteSubfases.Proyecto_ejecucion, "Fecha_Visado DESC")(0)("Fecha_Visado")
            ElseIf dSetDatos.Tables(Expediente.TABLA_COLEGIADOS_ANTECEDENTE) IsNot Nothing Then
                If dSetDatos.Tables(TABLA_COLEGIADOS_ANTECEDENTE).Select("Not Fecha_Visado Is NULL And Ordinal_Fase = " & ExpedienteSubfases.Proyecto_ejecucion).Length > 0 Then
                    dtrowNuevo.Item("Fecha_Visado_Ultimo_Proyecto_Ejecucion") = dSetDatos.Tables(TABLA_COLEGIADOS_ANTECEDENTE).Select("Ordinal_Fase = " & ExpedienteSubfases.Proyecto_ejecucion, "Fecha_Visado DESC")(0)("Fecha_Visado")
                End If
            Else
                dtrowNuevo.Item("Fecha_Visado_Ultimo_Proyecto_Ejecucion") = System.DBNull.Value
            End If
            '---------------------------------------------------

            dtSrcPrin.Rows.Add(dtrowNuevo)
            dSetResultado.Tables.Add(dtSrcPrin)

            ' Promotores
            dtSrcPrin = New DataTable("Promotores")
            dtSrcPrin.Columns.Add(NOMBRE, System.Type.GetType("System.String"))
            dtSrcPrin.Columns.Add("Nif", System.Type.GetType("System.String"))
            dtSrcPrin.Columns.Add("Id_Entidad", System.Type.GetType("System.Int32"))

            iIdDocumentoEncargantes = -1
            iIdDocumento2 = -1
            ' -1 means take the latest visaed commission document, first from the current
            ' promoters and then from the antecedent ones. Any other value is used as given,
            ' against the current table only.
            If iIdDocumento = -1 Then
                If dSetDatos.Tables(TABLA_ENCARGANTES).Select("Not Fecha_Visado Is NULL And Ordinal_Fase = " & ExpedienteSubfases.Encomiendas).Length > 0 Then
                    iIdDocumentoEncargantes = dSetDatos.Tables(TABLA_ENCARGANTES).Select("Ordinal_Fase = " & ExpedienteSubfases.Encomiendas, "Fecha_Visado DESC")(0)("Id_Documento")
                Else
                    If dSetDatos.Tables(Expediente.TABLA_ENCARGANTES_ANTECEDENTE) IsNot Nothing Then
                        If dSetDatos.Tables(TABLA_ENCARGANTES_ANTECEDENTE).Select("Not Fecha_Visado Is NULL And Ordinal_Fase = " & ExpedienteSubfases.Encomiendas).Length > 0 Then
                            iIdDocumento2 = dSetDatos.Tables(TABLA_ENCARGANTES_ANTECEDENTE).Select("Ordinal_Fase = " & ExpedienteSubfases.Encomiendas, "Fecha_Visado DESC")(0)("Id_Documento")
                        End If
                    End If
                End If
            Else
                iIdDocumentoEncargantes = iIdDocumento
            End If

            ' Resolution order: explicit or current document, then antecedent document, then
            ' document id 1 in the current table.
            If iIdDocumentoEncargantes <> -1 Then
                sTablaEncargantes = TABLA_ENCARGANTES
                iIdDocumento2 = iIdDocumentoEncargantes
            Else
                If iIdDocumento2 <> -1 Then
                    sTablaEncargantes = TABLA_ENCARGANTES_ANTECEDENTE
                    iIdDocumento2 = iIdDocumento2
                Else
                    sTablaEncargantes = TABLA_ENCARGANTES
                    If iIdDocumentoEncargantes <> -1 Then
                        iIdDocumento2 = iIdDocumentoEncargantes
                    Else
                        ' Reached only when no visaed commission document exists in either table.
                        iIdDocumento2 = 1
                    End If
                End If
            End If

            For Each dtrow In dSetDatos.Tables(sTablaEncargantes).Select("Id_Documento = " & iIdDocumento2)

                ' Promoters are deduplicated by name. Apostrophes are doubled to keep the filter
                ' expression valid, so a name D'Or is searched as 'D''Or'.
                If Not dtSrcPrin.Select("Nombre = '" & Replace(dtrow.Item(NOMBRE).ToString, "'", "''") & "'").Length > 0 Then
                    dtrowNuevo = dtSrcPrin.NewRow

                    dtrowNuevo(NOMBRE) = dtrow(NOMBRE)
                    dtrowNuevo("Nif") = dtrow("Nif")
                    dtrowNuevo("Id_Entidad") = dtrow("Id_Entidad")

                    dtSrcPrin.Rows.Add(dtrowNuevo)
                End If
            Next
            dSetResultado.Tables.Add(dtSrcPrin)

            '25/02/2013. Se resetean variables.
            iIdDocumentoColegiados = -1
            iIdDocumento2 = -1

            ' Directores de Obra
            dtSrcPrin = New DataTable("DirectoresObra")
            dtSrcPrin.Columns.Add(NOMBRE, System.Type.GetType("System.String"))
            dtSrcPrin.Columns.Add("Id_Colegiado", System.Type.GetType("System.Int32"))
            If iIdDocumento = -1 Then
                If dSetDatos.Tables(TABLA_COLEGIADOS).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & ExpedienteSubfases.Encomiendas).Length > 0 Then
                    iIdDocumentoColegiados = dSetDatos.Tables(TABLA_COLEGIADOS).Select("Ordinal_Fase = " & ExpedienteSubfases.Encomiendas, "Fecha_Visado DESC")(0)("Id_Documento")
                Else
                    If dSetDatos.Tables(TABLA_COLEGIADOS_ANTECEDENTE) IsNot Nothing Then
                        If dSetDatos.Tables(TABLA_COLEGIADOS_ANTECEDENTE).Select("NOT Fecha_Visado IS NULL AND Ordinal_Fase = " & ExpedienteSubfases.Encomiendas).Length > 0 Then
                            iIdDocumento2 = dSetDatos.Tables(TABLA_COLEGIADOS_ANTECEDENTE).Select("Ordinal_Fase = " & ExpedienteSubfases.Encomiendas, "Fecha_Visado DESC")(0)("Id_Documento")
                        End If
                    End If
                End If
            Else
                iIdDocumentoColegiados = iIdDocumento
            End If

            If iIdDocumentoColegiados <> -1 Then
                sTablaColegiados = TABLA_COLEGIADOS
                iIDDocumento2 = iIdDocumentoColegiados
            Else
                If iIdDocumento2 <> -1 Then
                    sTablaColegiados = TABLA_COLEGIADOS_ANTECEDENTE
                    iIDDocumento2 = iIdDocumento2
                Else
                    sTablaColegiados = TABLA_COLEGIADOS
                    If iIdDocumentoColegiados <> -1 Then
                        iIDDocumento2 = iIdDocumentoColegiados
                    Else
                        iIDDocumento2 = 1
                    End If
                End If
            End If
            ' Only colegiados who signed (Firma = 1) and have an assigned function are considered.
            For Each dtrow In dSetDatos.Tables(sTablaColegiados).Select("Firma = 1 AND id_funcion is not null and Id_Documento = " & iIDDocumento2)

                bEsDirectorDeObra = False
                bEsColegiadoDireccionObra = False

                If Not dtSrcPrin.Select("Nombre = '" & Replace(dtrow.Item(NOMBRE).ToString, "'", "''") & "'").Length > 0 Then

                    ' The DirectorObra function qualifies directly. Any other function qualifies
                    ' only if the comma-separated Codigo contains the token "D": "A, D" qualifies,
                    ' "AD" does not.
                    If dtrow("Id_Funcion") = NuevasFuncionesDeColegiado.DirectorObra Then
                        bEsDirectorDeObra = True
                        ' A director who belongs to a firm (id_sociedad > 0) also brings the firm
                        ' into the list.
                        If dtrow("id_sociedad") > 0 Then
                            bEsColegiadoDireccionObra = True
                        End If
                    Else
                        If dtrow("Codigo") IsNot System.DBNull.Value Then
                            sTrozos = dtrow("Codigo").ToString.Split(",")

                            For Each sTrozo In sTrozos
                                If sTrozo.Trim = "D" Then
                                    bEsDirectorDeObra = True
                                End If
                            Next
                        End If
                    End If
                    ' Mira si el director de ejecucion es de la misma sociedad que el director de obra
                    If bEsColegiadoDireccionObra And (Not dtSrcPrin.Select("id_colegiado=" & dtrow("id_sociedad")).Length > 0) Then
                        dtrowNuevo = dtSrcPrin.NewRow

                        ' The firm's name comes from its own row in the same colegiados table,
                        ' found by id_colegiado = id_sociedad. That row must be present for index
                        ' 0 to exist.
                        dtrowNuevo(NOMBRE) = dSetDatos.Tables(sTablaColegiados).Select("id_colegiado=" & dtrow("id_sociedad"))(0)("nombre")
                        dtrowNuevo("Id_Colegiado") = dtrow("id_sociedad")
                        dtSrcPrin.Rows.Add(dtrowNuevo)
                    End If

                    ' Unlike the proyectistas below, a director is listed even when their firm was
                    ' added as well.
                    If bEsDirectorDeObra Then
                        dtrowNuevo = dtSrcPrin.NewRow

                        dtrowNuevo(NOMBRE) = dtrow(NOMBRE)
                        dtrowNuevo("Id_Colegiado") = dtrow("Id_Colegiado")

                        dtSrcPrin.Rows.Add(dtrowNuevo)
                    End If
                End If
            Next
            dSetResultado.Tables.Add(dtSrcPrin)

            ' Directores de Ejecución (vacío)
            dtSrcPrin = New DataTable("DirectoresEjecucion")
            dtSrcPrin.Columns.Add(NOMBRE, System.Type.GetType("System.String"))
            dSetResultado.Tables.Add(dtSrcPrin)

            ' Constructores (vacío)
            dtSrcPrin = New DataTable("Constructores")
            dtSrcPrin.Columns.Add(NOMBRE, System.Type.GetType("System.String"))
            dSetResultado.Tables.Add(dtSrcPrin)

            ' Coordinadores SS (vacío)
            dtSrcPrin = New DataTable("CoordinadoresSS")
            dtSrcPrin.Columns.Add(NOMBRE, System.Type.GetType("System.String"))
            dSetResultado.Tables.Add(dtSrcPrin)

            ' Proyectistas
            dtSrcPrin = New DataTable("proyectistas")
            dtSrcPrin.Columns.Add(NOMBRE, System.Type.GetType("System.String"))
            dtSrcPrin.Columns.Add("Id_Colegiado", System.Type.GetType("System.Int32"))

            iIdDocumentoColegiados = -1
            iIdDocumento2 = -1
            If iIdDocumento = -1 Then
                If dSetDatos.Tables(TABLA_COLEGIADOS).Select("Not Fecha_Visado Is NULL And Ordinal_Fase = " & ExpedienteSubfases.Encomiendas).Length > 0 Then
                    iIdDocumentoColegiados = dSetDatos.Tables(TABLA_COLEGIADOS).Select("Ordinal_Fase = " & ExpedienteSubfases.Encomiendas, "Fecha_Visado DESC")(0)("Id_Documento")
                Else
                    If dSetDatos.Tables(TABLA_COLEGIADOS_ANTECEDENTE) IsNot Nothing Then
                        If dSetDatos.Tables(TABLA_COLEGIADOS_ANTECEDENTE).Select("Not Fecha_Visado Is NULL And Ordinal_Fase = " & ExpedienteSubfases.Encomiendas).Length > 0 Then
                            iIdDocumento2 = dSetDatos.Tables(TABLA_COLEGIADOS_ANTECEDENTE).Select("Ordinal_Fase = " & ExpedienteSubfases.Encomiendas, "Fecha_Visado DESC")(0)("Id_Documento")
                        End If
                    End If
                End If
            Else
                iIdDocumentoColegiados = iIdDocumento
            End If

            If iIdDocumentoColegiados <> -1 Then
                sTablaColegiados = TABLA_COLEGIADOS
                iIDDocumento2 = iIdDocumentoColegiados
            Else
                If iIdDocumento2 <> -1 Then
                    sTablaColegiados = TABLA_COLEGIADOS_ANTECEDENTE
                    iIDDocumento2 = iIdDocumento2
                Else
                    sTablaColegiados = TABLA_COLEGIADOS
                    If iIdDocumentoColegiados <> -1 Then
                        iIDDocumento2 = iIdDocumentoColegiados
                    Else
                        iIDDocumento2 = 1
                    End If
                End If
            End If
            ' Type 2 colegiados are excluded. Ordering by Id_Colegiado descending decides which
            ' row is kept when two rows share a name.
            For Each dtrow In dSetDatos.Tables(sTablaColegiados).Select("Id_Tipo_Colegiado <> 2 And Id_funcion Is Not null And Id_Documento = " & iIDDocumento2, "Id_Colegiado DESC")

                ' 19/06/2014. Mantis #8166 Incluir los colegiados relacionados con el documento auxiliar, siempre y cuando su sociedad esta relacionada con la auxiliar y la dos capas.
                If dtrow("Id_Tipo_Colegiado") = 1 AndAlso dtrow("Firma") = 0 Then
                    Continue For
                End If

                bEsDirectorDeObra = False
                bEsColegiadoDireccionObra = False

                If Not dtSrcPrin.Select("Nombre = '" & Replace(dtrow.Item(NOMBRE).ToString, "'", "''") & "'").Length > 0 Then

                    ' The Proyectista function qualifies directly. Otherwise the Codigo list must
                    ' contain the token "A".
                    If dtrow("Id_Funcion") = NuevasFuncionesDeColegiado.Proyectista Then
                        bEsDirectorDeObra = True
                        If dtrow("id_sociedad") > 0 Then
                            bEsColegiadoDireccionObra = True
                        End If
                    Else
                        If dtrow("Codigo") IsNot System.DBNull.Value Then
                            sTrozos = dtrow("Codigo").ToString.Split(",")

                            For Each sTrozo In sTrozos
                                If sTrozo.Trim = "A" Then
                                    bEsDirectorDeObra = True
                                    If dtrow("id_sociedad") > 0 Then
                                        bEsColegiadoDireccionObra = True
                                    End If
                                End If
                            Next
                        End If
                    End If
                    ' Mira si el director de ejecucion es de la misma sociedad que el director de obra
                    If bEsColegiadoDireccionObra And (Not dtSrcPrin.Select("id_colegiado=" & dtrow("id_sociedad")).Length > 0) Then
                        dtrowNuevo = dtSrcPrin.NewRow

                        dtrowNuevo(NOMBRE) = dSetDatos.Tables(sTablaColegiados).Select("id_colegiado=" & dtrow("id_sociedad"))(0)("nombre")
                        dtrowNuevo("Id_Colegiado") = dtrow("id_sociedad")
                        dtSrcPrin.Rows.Add(dtrowNuevo)
                    End If

                    ' Members of a firm are not listed individually; the firm row added above
                    ' stands for them.
                    If bEsDirectorDeObra And dtrow("id_sociedad") = 0 Then
                        dtrowNuevo = dtSrcPrin.NewRow

                        dtrowNuevo(NOMBRE) = dtrow(NOMBRE)
                        dtrowNuevo("Id_Colegiado") = dtrow("Id_Colegiado")

                        dtSrcPrin.Rows.Add(dtrowNuevo)
                    End If

                End If
            Next
            dSetResultado.Tables.Add(dtSrcPrin)

            ' Built with bEncomendaVisada True, so only a visaed commission document counts.
            dSetResultado.Tables.Add(GetTablaComprobacionEncomendaEdificacion(iIdExpediente).Copy)
            ' A full copy of the current colegiados table is appended under its own name,
            ' Colegiados.
            dSetResultado.Tables.Add(dSetDatos.Tables(TABLA_COLEGIADOS).Copy)

            ' DataSet table names match case-insensitively, so "librosordenes" finds the
            ' LibrosOrdenes copy added at the start. This step runs only when that table is present.
            If dSetResultado.Tables("librosordenes") IsNot Nothing Then
            dSetResultado.Tables("librosordenes").Columns.Add("RequisitosEcoSatisfechos", System.Type.GetType("System.Boolean"))
            For Each dtRow In dSetResultado.Tables("librosordenes").Rows
                dtRow("RequisitosEcoSatisfechos") = False
                ' A book with no document, or whose document has no visa date, keeps
                ' RequisitosEcoSatisfechos False. Economic amounts are checked only for visaed
                ' documents.
                If dtRow("id_documento") IsNot System.DBNull.Value Then
                    If objDocumentos.DameValorCampoEnDocumento(Nothing, iIdExpediente, dtRow("id_documento"), "Fecha_Visado") IsNot Nothing Then
                        dtRow("RequisitosEcoSatisfechos") = objConceptosEconomicos.bCantidadesEconomicasSatisfechasDocumento(iIdExpediente, dtRow("id_documento"), False)
                    End If
                End If
            Next
            End If

            GetDatosLibroOrdenes = dSetResultado

        Catch exSQL As LogSavedException
            Throw exSQL
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSetDatos = Nothing
            objConceptosEconomicos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Devuelve un datatable con una sola fila que indica si el expediente dispone elementos 
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <remarks>
    ''' Indica si en un libro de ordenes de edificacion (o grupo temático de edificación) se 
    ''' comprueba si existe una comunicación de encomienda que esté firmada por algún colegiado 
    ''' que haya ejercido la funcion de director de obra y/o de seguridad y salud. Se devuelve 
    ''' los datos del último documento encomienda de edificación que incluya a un colegiado con 
    ''' la funcion de director de obra. 
    ''' </remarks>
    Public Function GetTablaComprobacionEncomendaEdificacion(ByVal iIdExpediente As Integer) As DataTable
        Try
            Return GetTablaComprobacionEncomendaEdificacion(iIdExpediente, True)
        Catch exSQL As LogSavedException
            Throw exSQL
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Returns a one-row table. bEncomendaVisada is passed as the issued flag when looking up the
    ''' commission document.
    ''' </summary>
    Public Function GetTablaComprobacionEncomendaEdificacion(ByVal iIdExpediente As Integer, ByVal bEncomendaVisada As Boolean) As DataTable
        Dim dtResultados As New DataTable("InfoEncomenda")
        Dim dtrowResultados As DataRow
        Dim objDocumentos As New Documento
        Dim iIdDocumentoEncomienda As Integer

        Try
            dtResultados.Columns.Add("HayEncomenda", System.Type.GetType("System.Boolean"))
            dtResultados.Columns.Add("Id_Documento_Encomenda", System.Type.GetType("System.Int32"))
            dtResultados.Columns.Add("EsEncomendaEdificacion", System.Type.GetType("System.Boolean"))
            dtResultados.Columns.Add("EsEncomendaEdificacionRegistrada", System.Type.GetType("System.Boolean"))
            dtResultados.Columns.Add("EsEncomendaconDO", System.Type.GetType("System.Boolean"))
            dtResultados.Columns.Add("EsEncomendaconSS", System.Type.GetType("System.Boolean"))

            ' The norm-only and exclude-cancelled filters are fixed to False here.
            Dim bSoloAyUSegunNorma As Boolean = False
            Dim bEmitida As Boolean = bEncomendaVisada
            Dim bExcluirAnuladas As Boolean = False
            Dim iIdEncomendaEmitida As Integer = 0

            iIdDocumentoEncomienda = ComprobarExisteComunicacionEncomenda(Nothing, iIdExpediente, bSoloAyUSegunNorma, bEmitida, bExcluirAnuladas, iIdEncomendaEmitida)

            dtrowResultados = dtResultados.NewRow
            ' An id of 0 or less means no commission document was found. The other columns are
            ' still computed with that id.
            dtrowResultados("HayEncomenda") = IIf(iIdDocumentoEncomienda > 0, True, False)
            dtrowResultados("Id_Documento_Encomenda") = iIdDocumentoEncomienda

            ' Determinar si es una encomienda de edificacion o grupo tematico.
            dtrowResultados("EsEncomendaEdificacion") = IIf(objDocumentos.DameValorCampoEnDocumento(Nothing, iIdExpediente, iIdDocumentoEncomienda, "id_tipo_grupo_obra") = tiposGrupostematicos.GT_EDIFICACION, True, False)

            ' Determina si la encomienda está firmada por el promotor
            dtrowResultados("EsEncomendaEdificacionRegistrada") = IIf(objDocumentos.DameValorCampoEnDocumento(Nothing, iIdExpediente, iIdDocumentoEncomienda, "fecha_visado") IsNot Nothing, True, False)

            ' Determina si la encomienda de edificacion contiene firmas de la funcion de director de obra.
            dtrowResultados("EsEncomendaconDO") = IIf(objDocumentos.DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumentoEncomienda, True).Tables(TABLA_COLEGIADOS).Select("ids_funciones Like '%" & NuevasFuncionesDeColegiado.DirectorObra & "%'").GetLength(0) > 0, True, False)

            ' Determina si la encomienda de edificacion contiene firmas de la funcion de coordinador de seguridad.
            dtrowResultados("EsEncomendaconSS") = IIf(objDocumentos.DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumentoEncomienda, True).Tables(TABLA_COLEGIADOS).Select("ids_funciones Like '%" & NuevasFuncionesDeColegiado.CoordinadorSeguridadSalud & "%'").GetLength(0) > 0, True, False)

            dtResultados.Rows.Add(dtrowResultados)

            GetTablaComprobacionEncomendaEdificacion = dtResultados

        Catch exSQL As LogSavedException
            Throw exSQL
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Crea el archivo pdf correspondiente al libro de ordenes a partir de la información pasada en un DataSet.
    ''' ( Para el caso de edificación el libro de ordenes no oficial segun ixmevio)
    ''' </summary>
    ''' <param name="iIdExpediente">Expediente al que pertence el libro</param>
    ''' <param name="iIdOrden">Libro de ordenes o edificio devuelto</param>
    ''' <param name="dSetDatos">Información a incluir en el libro</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLibroOrdenesPrevisualizacion(ByVal iIdExpediente As Integer, ByVal iIdOrden As Integer, ByVal dSetDatos As DataSet) As Byte()
        Try
            ' Preview goes through the same generator with -1 as the second argument and True as
            ' the last. This method writes no record itself.
            GetLibroOrdenesPrevisualizacion = GenerarArchivoLibroOrdenes(iIdExpediente, -1, iIdOrden, dSetDatos, True)
        Catch exSQL As LogSavedException
            Throw exSQL
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    '24/09/2012. Se crea para separar la logica de emitir documento de su inserción en la bbdd.
    Public Function EmitirLibroOrdenes(ByVal iIdExpediente As Integer, ByVal iIdOrden As Integer, ByVal dSetDatos As DataSet, ByVal bBorrador As Boolean, ByVal sUsuario As String) As Byte()
        ' Returns the file bytes. Issuance and the download mark are separate steps.
        Dim abtArchivo As Byte() = Nothing
        Dim iIdDocumento As Integer = -1

        Try
            ' An empty user name is recorded as "Web".
            If sUsuario = "" Then sUsuario = "Web"
            ' iIdDocumento starts at -1 and is read after the call. The book is marked downloaded
            ' only when a file came back and the id is no longer -1.
            abtArchivo = EmitirLibroOrdenes(iIdExpediente, -1, iIdOrden, TiposFormatos.Pdf, dSetDatos, bBorrador, sUsuario, iIdDocumento)
            If abtArchivo IsNot Nothing AndAlso iIdDocumento <> -1 Then
                ActualizarDescargadoArchivoLibroOrdenes(iIdDocumento, sUsuario)
            End If
            EmitirLibroOrdenes = abtArchivo
        Catch exSQL As LogSavedException
            Throw exSQL
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Se crea c2 y c3. No se generan informes.
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdOrden"></param>
    ''' <param name="dSetDatos"></param>
    ''' <param name="bBorrador"></param>
    ''' <param name="sUsuario"></param>
    ''' <returns></returns>
    ''' <remarks>29/02/2016 Mantis #68588. Cuando se da de alta la obra es necesario que se generen los C2 y C3 para el libro de ordenes</remarks>
    Public Function EmitirLibroOrdenesIXMEVIO(ByVal iIdExpediente As Integer, ByVal iIdOrden As Integer, ByVal dSetDatos As DataSet, ByVal bBorrador As Boolean, ByVal sUsuario As String) As Byte
        Dim iIdDocumento As Integer
        Dim iCodificacion As Integer
        Dim iOrden As Integer
        Dim sCVE As String
        Dim oManager As New PdfManager
        Dim oTrans As System.Data.IDbTransaction = Nothing

        Try
            ' An empty user name is recorded as "Web".
            If sUsuario = "" Then sUsuario = "Web"

            ' The dSetDatos argument is not used. Data is reloaded for the latest visaed documents
            ' (-1) in language 2.
            dSetDatos = GetDatosLibroOrdenes(iIdExpediente, -1, 2)

            ' Provides iOrden, which is passed below as both order values of the new record.
            GetDatosNuevoLibroOrdenes(iIdExpediente, iCodificacion, iOrden, 0, "")

            'Se crea documento C2 y C3
            EmitirLibroOrdenesIXMEVIO = CrearDocumentoLO(iIdExpediente, dSetDatos, True, sUsuario)

            'Se crea registro en Libros de ordenes
            sCVE = oManager.GetCodigoSerie(TiposCVESeries.LibroOrdenes)
            ' The insert on DBCentral is committed only if it succeeds. Any exception rolls it
            ' back, and the Finally block always closes an opened transaction.
            oTrans = Generic.Databases.Database.Item("DBCentral").OpenTransaction
            ' The new record stores the created document's value in the Emitido state. The
            ' iIdOrden argument is overwritten here and not returned to the caller.
            iIdOrden = InsertarLibroOrdenes(oTrans, iIdExpediente, EmitirLibroOrdenesIXMEVIO, iOrden, iOrden, sCVE, dSetDatos, TiposEstadosLibroOrdenes.Emitido, 3, sUsuario)

            oTrans.Commit()

        Catch exSQL As LogSavedException
            If oTrans IsNot Nothing Then oTrans.Rollback()
            Throw exSQL
        Catch ex As Exception
            If oTrans IsNot Nothing Then oTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If oTrans IsNot Nothing Then
                Generic.Databases.Database.Item("DBCentral").CloseTransaction(oTrans)
                oTrans = Nothing
            End If
        End Try
    End Function

#End Region


End Class
