#Region " Imports "

Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Server

#End Region
Partial Public Class ConceptosEconomicos
    Inherits MarshalByRefObject

#Region " Constantes "

    ' Datos de Conceptos_Economicos_Documento
#End Region

#Region " Atributos "

    ' DataSet que almacena los datos de información de conceptos económicos.
    ' DataSet que almacena los datos de documentos de conceptos económicos.

#End Region

#Region " Métodos Privados "

    ' Crea una tabla con los datos origen y el nuevo importe para cada entidad receptora
    Private Function CreaYRellenaTablaMinutasInfo(ByVal dTableSource As DataTable) As DataTable

        Try

            Dim dTableMinutasInfo As Object = New DataTable

            Dim dRowSource As DataRow
            Dim dRowDestiny As DataRow

            ' The source table must contain every column copied below. A missing one throws, and
            ' the error is logged and rethrown as LogSavedException. Column lookups by name ignore
            ' case, so "id_irpf" finds the "Id_Irpf" column.
            dTableMinutasInfo.Columns.Add("id_entidad_emisora", System.Type.GetType("System.Int32"))
            dTableMinutasInfo.Columns.Add("id_entidad_destino", System.Type.GetType("System.Int32"))
            dTableMinutasInfo.Columns.Add("importe", System.Type.GetType("System.Double"))
            dTableMinutasInfo.Columns.Add(ID_IRPF, System.Type.GetType("System.Byte"))
            dTableMinutasInfo.Columns.Add("estatus", System.Type.GetType("System.String"))
            dTableMinutasInfo.Columns.Add("id_concepto", System.Type.GetType("System.Int32"))
            dTableMinutasInfo.Columns.Add(IVA, System.Type.GetType("System.Double"))
            dTableMinutasInfo.Columns.Add("Irpf", System.Type.GetType("System.Double"))
            dTableMinutasInfo.Columns.Add(DESCRIPCION, System.Type.GetType("System.String"))
            dTableMinutasInfo.Columns.Add("id_tipo_concepto", System.Type.GetType("System.Int32"))
            dTableMinutasInfo.Columns.Add("id_expediente", System.Type.GetType("System.Int32"))
            dTableMinutasInfo.Columns.Add("id_documento", System.Type.GetType("System.Int32"))

            With dTableSource
                Dim i As Integer
                ' Rows are copied in source order, one destination row per source row. An empty
                ' source yields an empty table with the full schema.
                For i = 0 To .Rows.Count - 1
                    dRowDestiny = dTableMinutasInfo.NewRow()

                    dRowDestiny("id_entidad_emisora") = .Rows(i)("id_entidad_emisora")
                    dRowDestiny("id_entidad_destino") = .Rows(i)("id_entidad_destino")
                    dRowDestiny("importe") = .Rows(i)("importe")
                    ' The IRPF identifier is always set to 0 and is never copied from the source
                    ' row. The IRPF value itself is copied.
                    dRowDestiny("id_irpf") = 0
                    dRowDestiny("estatus") = .Rows(i)("estatus")
                    dRowDestiny("id_concepto") = .Rows(i)("id_concepto")
                    dRowDestiny("iva") = .Rows(i)("iva")
                    dRowDestiny("irpf") = .Rows(i)("irpf")
                    dRowDestiny(DESCRIPCION) = .Rows(i)(DESCRIPCION)
                    dRowDestiny("id_tipo_concepto") = .Rows(i)("id_tipo_concepto")
                    dRowDestiny("id_expediente") = .Rows(i)("id_expediente")
                    dRowDestiny("id_documento") = .Rows(i)("id_documento")

                    dTableMinutasInfo.Rows.Add(dRowDestiny)
                Next
            End With

            Return dTableMinutasInfo

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Any other error is logged here and replaced by LogSavedException, and callers only
            ' ever see that type.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Función que obtiene el dataSet con los datos de información de conceptos económicos.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <returns>DataSet que almacena los datos de información de conceptos económicos.</returns>
    Private Function dSetGetConceptosEconomicosGeneracionInfo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet

        Dim dbCmdGetConceptosEconomicosInfoColegiados As IDbCommand
        Dim dbCmdGetConceptosEconomicosInfoProfesionales As IDbCommand
        Dim dbCmdGetConceptosEconomicosInfoDocumento As IDbCommand
        Dim dbCmdGetConceptosEconomicosInfoDescPersonales As IDbCommand
        Dim dbCmdGetConceptosEconomicosInfoEncargantes As IDbCommand
        Dim dbCmdGetConceptosEconomicosInfoHonorarios As IDbCommand
        Dim dbCmdGetConceptosEconomicosInfoExpAtributos As IDbCommand
        Dim dbCmdGetConceptosEconomicosInfoParametros As IDbCommand
        Dim dbCmdGetConceptosEconomicosInfoEstadoTramite As IDbCommand

        ' Añadimos sus consultas para gestionar el CFO de cada C.E.
        Dim dbCmdGetConceptosEconomicosInfoCfoTramite As IDbCommand
        Dim dbCmdGetConceptosEconomicosInfoCfoDiligencia As IDbCommand

        Try

            Dim dSetConceptosEconomicosGeneracionInfo As New DataSet

            Dim dateFechaEntrada As Date

            ' Se obtienen los datos de información de conceptos económicos
            dbCmdGetConceptosEconomicosInfoHonorarios = Consultas.dbCmdSelectConceptosEconomicosInfoDocumento(iIdExpediente, iIdDocumento)
            ' Each query fills its own named table in the same DataSet. Later steps find the
            ' results by these constant names.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdGetConceptosEconomicosInfoHonorarios, dSetConceptosEconomicosGeneracionInfo, CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO)

            ' The entry date must be read before the personal discounts query, because that query
            ' takes it as a filter. If the document query returns no rows, Rows(0) throws here,
            ' and the error is logged and rethrown as LogSavedException.
            dateFechaEntrada = CDate(dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0)(FECHA_ENTRADA))

            dbCmdGetConceptosEconomicosInfoHonorarios = Consultas.dbCmdSelectConceptosEconomicosInfoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdGetConceptosEconomicosInfoHonorarios, dSetConceptosEconomicosGeneracionInfo, CONCEPTOS_ECONOMICOS_INFO_HONORARIOS)

            dbCmdGetConceptosEconomicosInfoColegiados = Consultas.dbCmdSelectConceptosEconomicosInfoColegiadosNombre(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdGetConceptosEconomicosInfoColegiados, dSetConceptosEconomicosGeneracionInfo, CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS)

            ' The professionals and CFO tables exist only when TORNERA is False. Code
            ' that reads the returned DataSet must check that these tables are present.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                dbCmdGetConceptosEconomicosInfoProfesionales = Consultas.dbCmdSelectConceptosEconomicosInfoProfesionalesNombre(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdGetConceptosEconomicosInfoProfesionales, dSetConceptosEconomicosGeneracionInfo, CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES)
            End If

            ' Se obtienen los datos de información de descuentos personales
            dbCmdGetConceptosEconomicosInfoDescPersonales = Consultas.dbCmdSelectConceptosEconomicosInfoDescuentosPersonales(iIdExpediente, iIdDocumento, dateFechaEntrada)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdGetConceptosEconomicosInfoDescPersonales, dSetConceptosEconomicosGeneracionInfo, CONCEPTOS_ECONOMICOS_INFO_DESCUENTOS_PERSONALES)

            ' Se obtienen los datos de información de encargantes
            dbCmdGetConceptosEconomicosInfoEncargantes = Consultas.dbCmdSelectConceptosEconomicosInfoEncargantesNombre(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdGetConceptosEconomicosInfoEncargantes, dSetConceptosEconomicosGeneracionInfo, CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES)

            ' Se obtienen los datos de información de atributos del expediente
            dbCmdGetConceptosEconomicosInfoExpAtributos = Consultas.dbCmdSelectExpedienteAtributoValor(iIdExpediente, 2)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdGetConceptosEconomicosInfoExpAtributos, dSetConceptosEconomicosGeneracionInfo, CONCEPTOS_ECONOMICOS_INFO_EXPEDIENTE_ATRIBUTOS)

            ' Se obtienen los datos de información del estado del trámite
            dbCmdGetConceptosEconomicosInfoEstadoTramite = Consultas.dbCmdSelectEstadoDocumento(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.Tramitado)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdGetConceptosEconomicosInfoEstadoTramite, dSetConceptosEconomicosGeneracionInfo, CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE)

            ' Añadimos la obtención del CFO del documento
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                dbCmdGetConceptosEconomicosInfoCfoTramite = Consultas.dbCmdSelectCFOTramite(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdGetConceptosEconomicosInfoCfoTramite, dSetConceptosEconomicosGeneracionInfo, CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE)

                dbCmdGetConceptosEconomicosInfoCfoDiligencia = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdGetConceptosEconomicosInfoCfoDiligencia, dSetConceptosEconomicosGeneracionInfo, CONCEPTOS_ECONOMICOS_INFO_CFO_DILIGENCIA)
            End If

            ' Añadimos todas las entidades colegiadas (tabla id_colegiado,id_Entidad del eco para el trabajo actual)
            ObtenerDelEcoColegiadosDocumento(dSetConceptosEconomicosGeneracionInfo)

            Return dSetConceptosEconomicosGeneracionInfo

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmdGetConceptosEconomicosInfoParametros = Nothing
            dbCmdGetConceptosEconomicosInfoColegiados = Nothing
            dbCmdGetConceptosEconomicosInfoProfesionales = Nothing
            dbCmdGetConceptosEconomicosInfoDescPersonales = Nothing
            dbCmdGetConceptosEconomicosInfoEncargantes = Nothing
            dbCmdGetConceptosEconomicosInfoExpAtributos = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Función que obtiene el código del documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    Private Sub GetCodigoDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        Dim dbCmdGetCodigoExpediente As IDbCommand

        Try
            ' Se obtiene el código del expediente
            m_sCodigoExpediente = CStr(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectCodigoExpediente(iIdExpediente)))

            ' When the query yields no code, the file identifier is used instead. For example,
            ' file 42 and document 3 give "42, 3".
            If m_sCodigoExpediente Is Nothing Then
                m_sCodigoExpediente = CStr(iIdExpediente)
            End If

            ' The document code is the file code, a comma and a space, then the document
            ' identifier. File code "X" with document 3 gives "X, 3".
            m_sCodigoDocumento = (m_sCodigoExpediente & ", " & CStr(iIdDocumento))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmdGetCodigoExpediente = Nothing
        End Try
    End Sub

    ' Función que recupera los colegiados del documento
    Private Sub ObtenerDelEcoColegiadosDocumento(ByRef dsetInfo As DataSet)

        Try

            Dim tbldelEcoColegiados As DataTable

            Dim rRow As DataRow
            ' These three values come from the first document row only. Null or missing columns
            ' throw here and are logged as LogSavedException.
            Dim iIdTratamientoFormato As Integer = CInt(dsetInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0)("id_tratamiento_formato"))
            Dim iIdDelEco As Integer = CInt(dsetInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0)("id_delegacion_economica"))

            Dim i As Integer

            Dim oArqDatos As Arquitectos.Arquitecto

            Dim iIdDelegacion As Integer
            Dim iIdDelTramite As Integer = CInt(dsetInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0)("id_delegacion_tramite"))

            tbldelEcoColegiados = New DataTable
            tbldelEcoColegiados.Columns.Add(ID_COLEGIADO, Type.GetType("System.Int32"))
            tbldelEcoColegiados.Columns.Add(ID_ENTIDAD, Type.GetType("System.Int32"))
            tbldelEcoColegiados.Columns.Add(ID_DELEGACION_ECONOMICA, Type.GetType("System.Int32"))
            tbldelEcoColegiados.TableName = CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS_DEL_ECO

            ' With format treatment 1, every member gets the same economic office. Otherwise each
            ' member's office comes from their last residence.
            If iIdTratamientoFormato = 1 Then
                'e.1-Establece el eco que prevalece si el tramitador y el aportador son de distinta la delegacion
                If iIdDelTramite = 1 And (iIdDelEco = 6 Or iIdDelEco = 7) Then
                    iIdDelEco = 1
                End If
                If iIdDelTramite = 6 And (iIdDelEco = 1 Or iIdDelEco = 7) Then
                    iIdDelEco = 6
                End If
                If iIdDelTramite = 7 And (iIdDelEco = 6 Or iIdDelEco = 1) Then
                    iIdDelEco = 7
                End If

                For i = 0 To dsetInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows.Count - 1
                    rRow = tbldelEcoColegiados.NewRow()
                    rRow(ID_COLEGIADO) = dsetInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i)("id_colegiado")
                    rRow(ID_ENTIDAD) = dsetInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i)("id_entidad")
                    rRow(ID_DELEGACION_ECONOMICA) = iIdDelEco
                    tbldelEcoColegiados.Rows.Add(rRow)
                Next

            Else
                'Alternativa: Establecer el eco que prevalece si el tramitador y el aportador son de distinta delegacion
                'Cogera siempre el eco asociado al colegiado firmante, en caso de no estar bien se puede obtener el eco del trámite
                oArqDatos = New Arquitectos.Arquitecto()

                For i = 0 To dsetInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows.Count - 1
                    rRow = tbldelEcoColegiados.NewRow()
                    rRow(ID_COLEGIADO) = dsetInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i)("id_colegiado")
                    rRow(ID_ENTIDAD) = dsetInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i)("id_entidad")

                    ' The document's office is the fallback in two cases: a non-resident member,
                    ' or a residence of 0. In this branch the office has not been through the
                    ' 1/6/7 adjustment above.
                    iIdDelegacion = oArqDatos.DameUltimaResidencia(dsetInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(i)("id_colegiado"))

                    If (iIdDelegacion = SolteVan.ComponentesDeServidor.Constantes.DELEGACION_NO_RESIDENTE) Then 'Coagti
                        rRow(ID_DELEGACION_ECONOMICA) = iIdDelEco

                    Else
                        rRow(ID_DELEGACION_ECONOMICA) = iIdDelegacion
                        ' A stored residence of 0 is treated as having no delegation.
                        If (rRow(ID_DELEGACION_ECONOMICA) = 0) Then
                            rRow(ID_DELEGACION_ECONOMICA) = iIdDelEco
                        End If

                    End If

                    tbldelEcoColegiados.Rows.Add(rRow)
                Next i

            End If

            ' The table is added under CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS_DEL_ECO. A second call
            ' on the same DataSet would fail with a duplicate table name.
            dsetInfo.Tables.Add(tbldelEcoColegiados)


        Catch ex As LogSavedException
            ' Si la excepcion ya ha sido capturada, es necesario simplemente lanzarla de nuevo.
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

#End Region

#Region " Metodos Publicos "

    ''' <summary>
    ''' Función que devuelve el DataSet con los datos de los conceptos económicos.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <returns>DataSet que almacena los datos de conceptos económicos.</returns>
    Public Function dSetPrevisualizaConceptosEconomicosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet

        Try
            ' The document data is loaded before the generation info. The steps that follow take
            ' no arguments, so they work only on the member fields set here, and this order must
            ' be kept.
            m_dSetConceptosEconomicosDocumento = dSetGetConceptosEconomicosDocumento(iIdExpediente, iIdDocumento, False, False)

            m_dSetConceptosEconomicosGeneracionInfo = dSetGetConceptosEconomicosGeneracionInfo(iIdExpediente, iIdDocumento)

            ' Se almacenan los identificadores del expediente y documento.
            m_iIdExpediente = CStr(iIdExpediente)
            m_iIdDocumento = CStr(iIdDocumento)

            ' Se eliminan los conceptos económicos automáticos del DataSet.
            EliminaConceptosEconomicosAutomaticosDataSet()

            ' The document code is computed after the automatic concepts are removed and before
            ' prices are generated.
            GetCodigoDocumento(iIdExpediente, iIdDocumento)

            ' Se generan los precios automáticos y se añaden al DataSet de conceptos económicos.
            GeneraPreciosAutomaticos()

            ' Los clientes no quieren que se muestre esta columna, solo debe utilizarla NAVISION
            If Not m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO) Is Nothing Then
                If m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns.Contains(TIPO_ENTIDAD_PARA_NAVISION) Then
                    m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns.Remove(TIPO_ENTIDAD_PARA_NAVISION)
                End If
            End If

            Return m_dSetConceptosEconomicosDocumento

        Catch ex As LogSavedException
            ' Si la excepcion ya ha sido capturada, es necesario simplemente lanzarla de nuevo.
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            ' Se libera el recurso del DataSet de Conceptos Económicos.
            m_dSetConceptosEconomicosDocumento = Nothing
            m_dSetConceptosEconomicosGeneracionInfo = Nothing

        End Try

    End Function

#End Region

    Private Sub GeneraDescuentosEconomicosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String)
        Dim oEconomic As SolteVan.ComponentesDeServidor.GestionEconomica.ResumenesEconomicos

        Try

            ' Se almacenan los identificadores del expediente y documento.
            m_iIdExpediente = CStr(iIdExpediente)
            m_iIdDocumento = CStr(iIdDocumento)
            ' Se obtiene el código del expediente y documento
            GetCodigoDocumento(iIdExpediente, iIdDocumento)
            ' Se generan los precios automáticos y se añaden al DataSet de conceptos económicos.
            GeneraPreciosAutomaticos()


        Catch ex As LogSavedException
            ' Si la excepcion ya ha sido capturada, es necesario simplemente lanzarla de nuevo.
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

End Class
