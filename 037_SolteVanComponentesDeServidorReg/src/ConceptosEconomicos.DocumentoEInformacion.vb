#Region "Imports"

Imports System
Imports System.Data
Imports System.Collections.Generic
Imports Generic
Imports Generic.Resources
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Server

Imports itextsharp.text
Imports itextsharp.text.pdf
Imports Generic.Reports.PDFSharp

Imports SolteVan.ComponentesDeServidor.Seguridad.Arquitecto
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas

#End Region 'Imports

Partial Public Class ConceptosEconomicos
    Inherits MarshalByRefObject

#Region "Private Methods"

    ''' <summary>
    ''' Elimina los conceptos económicos con identificadores distintos a '5' del dataSetConceptosEconDocumento
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EliminaConceptosEconomicosDataSet()
        Try
            Dim iFilaEliminada As Integer
            Dim dTable As DataTable

            ' Works on the class field, which must already hold a table named
            ' CONCEPTOS_ECONOMICOS_DOCUMENTO. Only rows of the Editable_por_el_Colegiado type
            ' are kept.
            dTable = m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO)
            ' The upper bound is taken once, before the loop. Deleting by index works because
            ' Delete() on an Unchanged or Modified row only marks it Deleted and leaves it in
            ' Rows, so later indices keep pointing at the same rows. Rows in the Added state
            ' are removed at once and would shift the indices.
            For iFilaEliminada = 0 To (dTable.Rows.Count - 1)
                If m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(iFilaEliminada)(IDENTIFICADOR) <> iTiposConceptosEconomicos.Editable_por_el_Colegiado Then
                    m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(iFilaEliminada).Delete()
                End If
            Next 'iFilaEliminada
            ' Removes the rows marked Deleted for good and leaves every remaining row
            ' Unchanged, so the dataset no longer carries these deletions as pending changes.
            m_dSetConceptosEconomicosDocumento.AcceptChanges()

            dTable = Nothing
        Catch exLog As LogSavedException
            ' An exception already wrapped as LogSavedException passes through. Any other is
            ' first written to the log file and then replaced by a new LogSavedException built
            ' without arguments. Every method in this class follows this pattern.
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Returns the first column of the first row the entity-name query yields for iIdEntidad,
    ''' or "" when no row matches.
    ''' </summary>
    Private Function sGetConceptoEconomicoEntidadNombre(ByVal iIdEntidad As Integer) As String
        Try
            Dim ds As New DataSet
            Dim dbCmdSelect As IDbCommand = dbCmdSelectConceptosEconomicosEntidadNombre(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, ds, "Documento")
            If ds.Tables(0).Rows.Count > 0 Then
                Return ds.Tables(0).Rows(0).Item(0)
            End If
            Return ""
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Function dSetGetInfoDescuentoFromDb(ByVal iIdIdentificador As Integer, ByVal iAno As Integer, ByVal iId_Delegacion As Integer) As DataSet
        Try
            ' Runs the same query with iIdTratamientoFormato fixed at -1.
            Return dSetGetInfoDescuentoFromDb(iIdIdentificador, iAno, iId_Delegacion, -1)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    Private Function dSetGetInfoDescuentoFromDb(ByVal iIdIdentificador As Integer, ByVal iAno As Integer, ByVal iId_Delegacion As Integer, ByVal iIdTratamientoFormato As Integer) As DataSet
        Dim dbCmdSelect As IDbCommand
        Dim ds As DataSet
        Try
            ds = New DataSet

            ' Lee de la base de datos la tabla con informacion asociada al tipo de concepto economico
            dbCmdSelect = dbCmdSelectTiposConceptosEconomicos(iIdIdentificador, iAno, iId_Delegacion, iIdTratamientoFormato)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, ds, TABLA_TIPOS_CONCEPTOS_ECONOMICOS)

            Return ds
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmdSelect = Nothing
            ' Return has already taken the reference to ds before Finally runs, so clearing
            ' the local here does not affect the caller.
            ds = Nothing
        End Try
    End Function

#End Region 'Private Methods

#Region "Public Methods"


#Region "Gestión conceptos económicos realizada por el colegio"

    ''' <summary>
    ''' Obtiene los datos de los conceptos económicos ya generados para el documento indicado
    ''' </summary>
    ''' <param name="iIdExpediente">identificador del expediente</param>
    ''' <param name="iIdDocumento">identificador del documento</param>
    ''' <param name="bSoloAutomaticos">'true' si sólo se quieren conceptos que se han generado cón calculo automático; 'false' si se quieren también los de cálculo manual</param>
    ''' <returns>Dataset con los datos de los conceptos económicos ya calculados</returns>
    ''' <remarks></remarks>
    Public Function dSetGetConceptosEconomicosDocumento(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer, _
                                                        ByVal bSoloAutomaticos As Boolean, _
                                                        ByVal bSoloEditables As Boolean) As DataSet
        Dim ds As DataSet
        Dim dbCmdSelect As IDbCommand

        Try
            ds = New DataSet()
            dbCmdSelect = dbCmdSelectConceptosEconomicosDocumento(iIdExpediente, iIdDocumento, _
                                                                  bSoloAutomaticos, bSoloEditables)

            'Guarda  los conceptos en un Dataset
            If Not TORNERA Then
                ' The same command goes to either connection depending on TORNERA, so
                ' its SQL has to run on both databases.
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelect, ds, CONCEPTOS_ECONOMICOS_DOCUMENTO)
            Else
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, ds, CONCEPTOS_ECONOMICOS_DOCUMENTO)
            End If

            Return ds

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmdSelect = Nothing
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Obtiene los datos de los conceptos económicos ya generados para el documento indicado
    ''' </summary>
    ''' <param name="iIdExpediente">identificador del expediente</param>
    ''' <param name="iIdDocumento">identificador del documento</param>
    ''' <param name="bSoloAutomaticos">'true' si sólo se quieren conceptos que se han generado cón calculo automático; 'false' si se quieren también los de cálculo manual</param>
    ''' <param name="bSoloEditables">'true' si sólo se quieren conceptos que se pueden editar con el formulario de actualización: no se pueden editar 
    ''' los conceptos de pago, los de cálculo automático y los agrupados</param>
    ''' <returns>Dataset con los datos de los conceptos económicos ya calculados</returns>
    ''' <remarks>Aquí se incluyen además la información de la entidad receptora del concepto, la descripción del calculo hecho, y si hay descuento, el
    ''' importe del concepto sobre el que se ha aplicado el descuento</remarks>
    Public Function dSetGetConceptosEconomicosDocumentoConResumen(ByVal iIdExpediente As Integer, _
                                                                  ByVal iIdDocumento As Integer, _
                                                                  ByVal bSoloAutomaticos As Boolean, _
                                                                  ByVal bSoloEditables As Boolean, Optional ByVal sFiltro As String = "") As DataSet
        Dim ds As DataSet
        Dim dbCmdSelect As IDbCommand
        Try
            ds = New DataSet()

            ' With TORNERA set, only the central database is read. Otherwise the
            ' Navision rows are read first and then merged into the central table.
            If TORNERA Then

                ' TORTAFEN
                dbCmdSelect = dbCmdSelectConceptosEconomicosDocumentoConResumen(iIdExpediente, iIdDocumento, _
                                                                  bSoloAutomaticos, bSoloEditables)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, ds, CONCEPTOS_ECONOMICOS_DOCUMENTO)
            Else

                'Obtenemos Conceptos economicos Navision
                dbCmdSelect = dbCmdSelectConceptosEconomicosDocumentoConResumenSqlServernav(iIdExpediente, iIdDocumento, sFiltro)
                ' sFiltro only narrows the Navision query, and the two flags only narrow the
                ' central one. The flags have no effect on the Navision rows, and the filter
                ' has none on the central rows.
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelect, ds, "Conceptos_Economicos_DocumentoNavision")

                'Obtenemos Conceptos economicos Tortafen 
                dbCmdSelect = dbCmdSelectConceptosEconomicosDocumentoConResumen(iIdExpediente, iIdDocumento, _
                                                                 bSoloAutomaticos, bSoloEditables)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, ds, CONCEPTOS_ECONOMICOS_DOCUMENTO)

                'Concatenamos los conceptos Navision con los de TORTAFEN
                Generic.ServiceComponents.Utilities.AppendRowsToDataTable(ds.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO), ds.Tables("Conceptos_Economicos_DocumentoNavision"))

            End If

            Return ds

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmdSelect = Nothing
            ds = Nothing
        End Try
    End Function

    Public Function dSetGetConceptosEconomicosDocumentoConResumen(ByVal iIdExpediente As Integer, _
                                                                  ByVal iIdDocumento As Integer) As DataSet
        Try
            ' Both flags are false and there is no filter, so every concept of the document is
            ' read from both sources.
            Return dSetGetConceptosEconomicosDocumentoConResumen(iIdExpediente, iIdDocumento, False, False)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    Public Function dSetGetConceptosEconomicosDocumentoConResumen(ByVal iIdExpediente As Integer, _
                                                                  ByVal iIdDocumento As Integer, ByVal sFiltro As String) As DataSet
        Try
            ' Both flags are false, so only sFiltro narrows the result, and only for the
            ' Navision rows.
            Return dSetGetConceptosEconomicosDocumentoConResumen(iIdExpediente, iIdDocumento, False, False, sFiltro)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Obtiene la información del documento necesaria para la gestión de sus conceptos económicos
    ''' </summary>
    ''' <param name="iIdExpediente">identificador del expediente</param>
    ''' <param name="iIdDocumento">identificador del documento</param>
    ''' <returns>Dataset con los datos necesarios del documento par alos calculos de los conceptos economicos</returns>
    ''' <remarks></remarks>
    Public Function dSetGetConceptosEconomicosInformacion(ByVal iIdExpediente As Integer,
                                                    ByVal iIdDocumento As Integer) As DataSet
        Dim ds As DataSet
        Dim dbcmdSelect As IDbCommand
        Dim dbCmdSelectDelegColegiados As IDbCommand
        Dim dbCmdSelectDelegEncargantes As IDbCommand
        Dim dbCmdSelectConceptosHonorarios As IDbCommand
        Dim dbCmdSelectInfoDocumento As IDbCommand
        Dim dbCmdSelectConceptosEconomicosDocumento As IDbCommand
        Dim dbCmdSelectDocHonorarios As IDbCommand
        Dim dbCmdUpdateDelegEcon As IDbCommand
        Dim dbcmdSelectMinutas As IDbCommand

        Dim dFechaEntrada As DateTime
        Dim iIdDelegacionEconomica As Integer
        Dim objDocumento As Documento
        Dim oWsNavision As GestionEconomica.Navision

        Try

            ' Tables are filled in order. The document info table must be loaded before the
            ' delegation check, and the members table before the editable-concepts table is
            ' built from it.
            ds = New DataSet()
            objDocumento = New Documento

            'Obtenemos los colegiados del documento
            dbCmdSelectDelegColegiados = dbCmdSelectConceptosEconomicosInfoColegiadosNombre(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDelegColegiados, ds, CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS)

            'Obtenemos los encargantes del encargo (peritaciones)
            dbCmdSelectDelegEncargantes = dbCmdSelectConceptosEconomicosInfoEncargantesNombre(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDelegEncargantes, ds, CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES)

            'Obtenemos la información del documento acrual
            dbCmdSelectInfoDocumento = dbCmdSelectConceptosEconomicosInfoDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectInfoDocumento, ds, CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO)

            'Cogemos las minutas
            If Not TORNERA Then
                dbcmdSelectMinutas = dbCmdSelectConceptosEconomicosInfoMinutasNavision(iIdExpediente, iIdDocumento)
                ' Both sources are read under the same table name, the Navision minutes first
                ' and the central ones after.
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbcmdSelectMinutas, ds, CONCEPTOS_ECONOMICOS_INFO_MINUTAS)
            End If
            dbcmdSelectMinutas = dbCmdSelectConceptosEconomicosInfoMinutas(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectMinutas, ds, CONCEPTOS_ECONOMICOS_INFO_MINUTAS)

            'Comprobamos el identificador  de la delegación económica, y si no tuviera, se cogería el último colegiado del documento
            dFechaEntrada = CType(ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(FECHA_ENTRADA), DateTime)
            ' A null economic delegation is treated the same as 0, which triggers the fallback
            ' below.
            If Not IsDBNull(ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_ECONOMICA)) Then _
                iIdDelegacionEconomica = CType(ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_ECONOMICA), Integer) _
            Else iIdDelegacionEconomica = 0
            If iIdDelegacionEconomica = 0 Then
                ' This read method writes to the database. A document with no economic
                ' delegation gets the delegation of its member's last residence stored, so
                ' later calls read it from the document row. The lookup runs with no
                ' transaction. If the document has no member it yields 0, which is stored as
                ' well and sends the next call down this path again.
                iIdDelegacionEconomica = DameDelegacionUltimaResidenciaColegiadoDeDocumento(Nothing, iIdExpediente, iIdDocumento)
                'Actualizamos la BBDD de documentos con la nueva informacion
                dbCmdSelectInfoDocumento = dbCmdUpdateDocumentoDelegacionEconomica(iIdExpediente, iIdDocumento, iIdDelegacionEconomica)
                Database.Item("DBCentral").ExecuteQuery(dbCmdSelectInfoDocumento)
                'Actualizamos el dataset
                ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_ECONOMICA) = iIdDelegacionEconomica
            End If

            'Guardamos los colegiados para los que se podrán editar los conceptos economicos
            ds.Tables.Add(dTableColegiadosConceptosEditables(iIdExpediente, iIdDocumento, ds.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS), iIdDelegacionEconomica, dFechaEntrada))

            'Obtenemos los conceptos económicos ya calculados
            If Not TORNERA Then
                dbCmdSelectConceptosEconomicosDocumento = dbCmdSelectConceptosEconomicosDocumentoConResumenSqlServernav(iIdExpediente, iIdDocumento, "")
                Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmdSelectConceptosEconomicosDocumento, ds, "Conceptos_Economicos_Documentodynamicsnav")
            End If
            ' Both flags are false here, so every concept of the document is read, manual and
            ' non-editable ones included.
            dbCmdSelectConceptosEconomicosDocumento = dbCmdSelectConceptosEconomicosDocumentoConResumen(iIdExpediente, iIdDocumento, False, False)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConceptosEconomicosDocumento, ds, CONCEPTOS_ECONOMICOS_DOCUMENTO)

            'Agregamos los conceptos de navision
            If Not TORNERA Then
                ' Runs after both fills because it needs the central table and the Navision
                ' table in ds. With TORNERA set, only the central rows are returned.
                Generic.ServiceComponents.Utilities.AppendRowsToDataTable(ds.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO), ds.Tables("Conceptos_Economicos_Documentodynamicsnav"))
            End If

            'Comprobamos si el documento ha sido ya introducido en el sistema (es decir, tiene datos economicos introducidos), y su estado para el balance economico
            ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Columns.Add(DOCUMENTO_DATOS_ECONOMICOS_INTRODUCIDOS, System.Type.GetType("System.Boolean"))
            ' The column was added after the table was filled, so the info query must not
            ' return a column with this name, since Columns.Add throws DuplicateNameException
            ' on a clash. The same holds for every column added below.
            ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(DOCUMENTO_DATOS_ECONOMICOS_INTRODUCIDOS) = _
                                        objDocumento.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.DatosEconomicosIntroducidos)

            'INICIO - CONTROL RETIRADA
            If Not TORNERA Then
                ' The four workflow-state columns exist only when every workflow state is
                ' active. The administrative review and withdrawal columns exist only outside
                ' TORNERA. Readers of this table must check that a column exists
                ' before using it.
                If objDocumento.TieneTodosLosEstadosActivosEnWorkflow(iIdExpediente, iIdDocumento) Then
                    ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Columns.Add(DOCUMENTO_APROBADO_TECNICO, System.Type.GetType("System.Boolean"))
                    ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Columns.Add(DOCUMENTO_TRAMITADO, System.Type.GetType("System.Boolean"))
                    ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Columns.Add(DOCUMENTO_CERTIFICACIONES_REALIZADAS, System.Type.GetType("System.Boolean"))
                    ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Columns.Add(DOCUMENTO_BAREMADO, System.Type.GetType("System.Boolean"))
                    ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(DOCUMENTO_APROBADO_TECNICO) = _
                                                objDocumento.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoTecnico)
                    ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(DOCUMENTO_TRAMITADO) = _
                                                objDocumento.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.Tramitado)
                    ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(DOCUMENTO_CERTIFICACIONES_REALIZADAS) = _
                                                objDocumento.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.CertificacionesRealizadas)
                    ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(DOCUMENTO_BAREMADO) = _
                                                objDocumento.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.Baremado)

                End If
                ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Columns.Add(DOCUMENTO_REV_ADM_CONFIRMADA, System.Type.GetType("System.Boolean"))
                ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(DOCUMENTO_REV_ADM_CONFIRMADA) = _
                    objDocumento.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoAdministrativo)
            End If
            'FIN - CONTROL RETIRADA


            'Obtenemos los datos de honorarios para saber si se profesionales dentro de la delegacion del colegiado o encargante
            dbCmdSelectConceptosHonorarios = dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConceptosHonorarios, ds, CONCEPTOS_ECONOMICOS_INFO_HONORARIOS)

            'Añadimos los datos del documento para controlar la entrada en peritaciones
            objDocumento = New Documento
            ' Tables.Add needs a table that belongs to no other DataSet and whose name is not
            ' already used in ds. The same applies to the editable-concepts table added
            ' earlier.
            ds.Tables.Add(objDocumento.DameDelegacionTramite(iIdExpediente, iIdDocumento))

            'SI ES UNA RETIRADA PREVIA MARCADA DESDE NAVISION , COMPROBAMOS SI SE HA ACEPTADO RETIRADA , SINO MARCAMOS EL ESTADO A RECHAZADO
            '-----------------------------------------------------------------------------------------------------------------
            If Not TORNERA Then
                oWsNavision = New GestionEconomica.Navision

                ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Columns.Add(DOCUMENTO_RETIRADA_ACEPTADA, System.Type.GetType("System.Boolean"))
                ' A failure here, as in every earlier step, ends the call with
                ' LogSavedException and no dataset. The delegation stored above stays written.
                ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(DOCUMENTO_RETIRADA_ACEPTADA) = oWsNavision.bDameEstadoAceptacionDocumento(iIdExpediente, iIdDocumento)
            End If
            'FIN RETIRADA PREVIA
            '-----------------------------------------------------------------------------------------------------------------

            Return ds

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmdSelect = Nothing
            dbCmdSelectDelegColegiados = Nothing
            dbCmdSelectDelegEncargantes = Nothing
            dbCmdSelectConceptosEconomicosDocumento = Nothing
            dbCmdSelectInfoDocumento = Nothing
            dbCmdUpdateDelegEcon = Nothing
            dbCmdSelectDocHonorarios = Nothing
            oWsNavision = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Devuelve el identificador de la delegación economica de la última residencia del colegiado asociado al documento
    ''' </summary>
    ''' <param name="dbtrans">transacción</param>
    ''' <param name="iIdExpediente">identificador del expediente</param>
    ''' <param name="iIdDocumento">identificador del documento</param>
    ''' <returns>Identificador de la delegacion economica de la última residencia del colegiado asociado al documento</returns>
    ''' <remarks></remarks>
    Private Function DameDelegacionUltimaResidenciaColegiadoDeDocumento(ByVal dbtrans As IDbTransaction, _
                                                                        ByVal iIdExpediente As Integer, _
                                                                        ByVal iIdDocumento As Integer) As Integer
        Dim dbcmdSelect As IDbCommand
        Dim ds As New DataSet

        Try
            ' Takes the first row the member query returns, so which member is used depends on
            ' the query's ordering.
            dbcmdSelect = dbCmdSelectColegiadosDeDocumentoSqlServer(iIdExpediente, iIdDocumento)
            ' dbtrans may be Nothing, in which case the query runs outside any transaction.
            dbcmdSelect.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, ds, "Colegiados")

            If ds.Tables("Colegiados").Rows.Count > 0 Then
                Dim oArquitecto As New Arquitectos.Arquitecto
                Return oArquitecto.DameUltimaResidencia(ds.Tables("Colegiados").Rows(0).Item("id_colegiado_actual"))
            End If

            ' In an Integer function Return Nothing yields 0, the same value the caller treats
            ' as no delegation.
            Return Nothing
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Devuelve los colegiados asociados al documento, para los cuales se podrán editar los conceptos económicos
    ''' </summary>
    ''' <param name="iIdExpediente">identificador del expediente</param>
    ''' <param name="iIdDocumento">identificador del documento</param>
    ''' <param name="iIdDelegacionEconomica">identificador de la delegación económica</param>
    ''' <returns>datatable con los colegiados asociados al documento, para los cuales admite referencias a los conceptos económicos,
    ''' así como los tipos de conceptos editables (Conceptos no asociados y no calculados automaticamente)</returns>
    ''' <remarks></remarks>
    Private Function dTableColegiadosConceptosEditables(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer, _
                                                        ByVal dTableColegiados As DataTable, _
                                                        ByVal iIdDelegacionEconomica As Integer, _
                                                        ByVal dtFechaEntradadoc As DateTime) As DataTable

        Dim dbCmdSelect As IDbCommand
        Dim ds As DataSet
        Dim dTable As DataTable

        Try
            ds = New DataSet
            dTable = New DataTable

            'Componemos la tabla de salida para cada identificador, para poder rellenarla
            dTable.Columns.Add(ID_EXPEDIENTE, System.Type.GetType("System.Int32"))
            dTable.Columns.Add(ID_DOCUMENTO, System.Type.GetType("System.Int32"))
            dTable.Columns.Add(ID_CONCEPTO, System.Type.GetType("System.Int32"))
            dTable.Columns.Add(ID_ENTIDAD_EMISORA, System.Type.GetType("System.Int32"))
            dTable.Columns.Add(ID_ENTIDAD_DESTINO, System.Type.GetType("System.Int32"))
            dTable.Columns.Add(ID_COLEGIADO, System.Type.GetType("System.Int32"))
            dTable.Columns.Add("Id_Tipo_concepto", System.Type.GetType("System.Int32"))
            dTable.Columns.Add(IMPORTE, System.Type.GetType("System.Double"))
            dTable.Columns.Add("Irpf", System.Type.GetType("System.Double"))
            dTable.Columns.Add(IVA, System.Type.GetType("System.Double"))
            dTable.Columns.Add(FECHA, System.Type.GetType("System.DateTime"))
            dTable.Columns.Add(ESTATUS_CONCEPTO, System.Type.GetType("System.String"))
            dTable.Columns.Add(DESCRIPCION, System.Type.GetType("System.String"))
            dTable.Columns.Add("Id_concepto_relacionado", System.Type.GetType("System.Int32"))
            dTable.Columns.Add(ID_DELEGACION_CONCEPTO, System.Type.GetType("System.Int32"))
            dTable.Columns.Add("Expediente_Codigo", System.Type.GetType("System.String"))
            dTable.Columns.Add(ID_DELEGACION_ECONOMICA, System.Type.GetType("System.String"))

            'SACAMOS EL NUMERO DE EXPEDIENTE
            Dim sNumexpedientes As String

            dbCmdSelect = dbCmdSelectExpedientes(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, ds, "Expediente")
            ' Requires the file to exist. With no row the index fails and the call ends in
            ' LogSavedException.
            sNumexpedientes = ds.Tables("Expediente").Rows(0)("Expediente_codigo")


            ' Componemos la tabla separando por filas cada identificador, entidad, colegiado y concepto
            ' Obtenemos la información de conceptos
            dbCmdSelect = dbCmdSelectTiposConceptosEconomicosEditablesVigentes(Now, iIdDelegacionEconomica)
            ' Only concept types in force at the moment of the call for the document's
            ' economic delegation are listed.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, ds, TIPOS_CONCEPTOS_ECONOMICOS_EDITABLES_VIGENTES)
            With ds
                Dim f As Integer
                Dim c As Integer
                Dim nRow As DataRow
                ' Builds one output row per member and editable concept type, and each pair
                ' costs its own query. For example, 2 members and 3 types give 6 rows and 6
                ' lookups. With no members or no types the table comes back empty but with all
                ' its columns.
                For f = 0 To (dTableColegiados.Rows.Count - 1)
                    For c = 0 To (.Tables(TIPOS_CONCEPTOS_ECONOMICOS_EDITABLES_VIGENTES).Rows.Count - 1)
                        nRow = dTable.NewRow()

                        ' The member table must have ID_COLEGIADO and ID_ENTIDAD columns. The
                        ' type table must have IDENTIFICADOR, ID_TIPO_CONCEPTO and
                        ' DESCRIPCION.
                        dbCmdSelect = dbCmdSelectConceptosEconomicosIdentificadorColegiado(iIdExpediente, iIdDocumento, _
                                                                 CType(dTableColegiados.Rows(f).Item(ID_COLEGIADO), Integer), _
                                                                 CType(.Tables(TIPOS_CONCEPTOS_ECONOMICOS_EDITABLES_VIGENTES).Rows(c).Item(IDENTIFICADOR), Integer))

                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, ds, CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO)

                        nRow(ID_EXPEDIENTE) = iIdExpediente
                        nRow(ID_DOCUMENTO) = iIdDocumento
                        nRow(ID_ENTIDAD_EMISORA) = 0
                        nRow(ID_ENTIDAD_DESTINO) = dTableColegiados.Rows(f).Item(ID_ENTIDAD)
                        nRow(ID_COLEGIADO) = dTableColegiados.Rows(f).Item(ID_COLEGIADO)
                        If .Tables(CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO).Rows.Count > 0 Then
                            nRow(ID_CONCEPTO) = .Tables(CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO).Rows(0).Item(ID_CONCEPTO)
                            nRow("Id_Tipo_concepto") = .Tables(CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO).Rows(0).Item("Id_Tipo_concepto")
                            nRow(IMPORTE) = .Tables(CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO).Rows(0).Item(IMPORTE)
                            nRow("Irpf") = .Tables(CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO).Rows(0).Item("Importe_Irpf")
                            nRow(IVA) = .Tables(CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO).Rows(0).Item(IVA)
                            nRow(FECHA) = .Tables(CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO).Rows(0).Item(FECHA)
                            nRow(ESTATUS_CONCEPTO) = .Tables(CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO).Rows(0).Item("Estatus_Concepto")
                            nRow(DESCRIPCION) = .Tables(CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO).Rows(0).Item(DESCRIPCION)
                            nRow("Id_concepto_relacionado") = .Tables(CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO).Rows(0).Item("Id_concepto_relacionado")
                            nRow(ID_DELEGACION_CONCEPTO) = .Tables(CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO).Rows(0).Item(ID_DELEGACION_CONCEPTO)
                            nRow("Expediente_Codigo") = sNumexpedientes
                            nRow(ID_DELEGACION_ECONOMICA) = DBNull.Value
                        Else
                            ' No concept of this type exists yet for this member. The row
                            ' becomes a blank template with the type's id and description, no
                            ' concept id or amounts, and the current time as its date.
                            nRow(ID_CONCEPTO) = DBNull.Value
                            nRow("Id_Tipo_concepto") = .Tables(TIPOS_CONCEPTOS_ECONOMICOS_EDITABLES_VIGENTES).Rows(c).Item(ID_TIPO_CONCEPTO)
                            nRow(IMPORTE) = DBNull.Value
                            nRow("Irpf") = DBNull.Value
                            nRow(IVA) = DBNull.Value
                            nRow(FECHA) = Now
                            nRow(ESTATUS_CONCEPTO) = DBNull.Value
                            nRow(DESCRIPCION) = .Tables(TIPOS_CONCEPTOS_ECONOMICOS_EDITABLES_VIGENTES).Rows(c).Item(DESCRIPCION)
                            nRow("Id_concepto_relacionado") = DBNull.Value
                            nRow(ID_DELEGACION_CONCEPTO) = DBNull.Value
                            nRow("Expediente_Codigo") = sNumexpedientes
                            nRow(ID_DELEGACION_ECONOMICA) = DBNull.Value
                        End If
                        ' The per-pair result table is dropped so the next lookup starts
                        ' without a table of that name. That way the count check above only
                        ' sees the current pair's rows.
                        ds.Tables.Remove(CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO)

                        ' Añadimos la fila a la tabla
                        dTable.Rows.Add(nRow)
                    Next 'c
                Next 'f
            End With

            ' The caller finds the table by this name once it is added to the caller's
            ' dataset.
            dTable.TableName = CONCEPTOS_ECONOMICOS_DOCUMENTO_EDITABLES
            ' Turns the built rows from Added into Unchanged, so only later edits show up as
            ' pending changes.
            dTable.AcceptChanges()

            Return dTable
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmdSelect = Nothing
            ds = Nothing
            dTable = Nothing

        End Try
    End Function

#End Region 'Gestión conceptos económicos realizada por el colegio


#End Region 'Public Methods

End Class
