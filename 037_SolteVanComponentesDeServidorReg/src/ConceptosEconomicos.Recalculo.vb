' Recalculates a document's economic concepts and sends the result to ResumenesEconomicos for
' saving. dSetGeneraConceptosEconomicosDocumentoRecalculo is the entry point. It stores the
' expediente and document ids in fields and fills the shared m_dSetConceptosEconomicosDocumento
' through dSetGetConceptosEconomicosDocumentoParaRecalculo, which must run first. It then adds a
' negated copy of the existing concepts from dtableGetConceptosEconomicosDocumentoEnNegativo and
' keeps only rows whose destination is a colegiado. RestaConceptosEconomicosRecalculo combines
' both tables before saving and reloading. Every method except CreaTablaConceptos logs an
' unexpected error once and rethrows it as LogSavedException, so an error already logged lower
' down passes through untouched.
Imports Generic
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica


Partial Public Class ConceptosEconomicos
    Inherits MarshalByRefObject


#Region "Declaración de Variables"

#End Region


    ''' <summary>
    ''' Builds an empty DataTable named CONCEPTOS_ECONOMICOS_DOCUMENTO that belongs to no DataSet,
    ''' with the column layout the concept rows use.
    ''' </summary>
    Private Function CreaTablaConceptos() As DataTable
        Try
            Dim dTableConceptos As New DataTable
            dTableConceptos.TableName = CONCEPTOS_ECONOMICOS_DOCUMENTO
            dTableConceptos.Columns.Add(ID_EXPEDIENTE, Type.GetType("System.Int32"))
            dTableConceptos.Columns.Add(ID_DOCUMENTO, Type.GetType("System.Int32"))
            dTableConceptos.Columns.Add(ID_CONCEPTO, Type.GetType("System.Int32"))
            dTableConceptos.Columns.Add(ID_TIPO_CONCEPTO, Type.GetType("System.Int32"))
            dTableConceptos.Columns.Add(ID_ENTIDAD_EMISORA, Type.GetType("System.Int32"))
            dTableConceptos.Columns.Add(ID_ENTIDAD_DESTINO, Type.GetType("System.Int32"))
            dTableConceptos.Columns.Add(ID_ENTIDAD_EMISORA_NOMBRE, Type.GetType("System.String"))
            dTableConceptos.Columns.Add(ID_ENTIDAD_DESTINO_NOMBRE, Type.GetType("System.String"))
            dTableConceptos.Columns.Add(DESCRIPCION, Type.GetType("System.String"))
            dTableConceptos.Columns.Add(IMPORTE, Type.GetType("System.Double"))
            ' The IRPF column is named with the literal "Irpf", and the negation code below
            ' indexes rows with the same literal, so the two spellings must stay equal.
            dTableConceptos.Columns.Add("Irpf", Type.GetType("System.Double"))
            dTableConceptos.Columns.Add(IVA, Type.GetType("System.Double"))
            dTableConceptos.Columns.Add(IMPORTETOTAL, Type.GetType("System.Double"))
            dTableConceptos.Columns.Add(ESTATUS_CONCEPTO, Type.GetType("System.String"))
            dTableConceptos.Columns.Add(FECHA, Type.GetType("System.DateTime"))
            dTableConceptos.Columns.Add(ID_DELEGACION_CONCEPTO, Type.GetType("System.Int32"))
            dTableConceptos.Columns.Add(ID_CONCEPTO_RELACIONADO, Type.GetType("System.Int32"))
            ' Identifier and ID_IRPF are Int16, while AUTOMATICO and ID_DELEGACION_ECONOMICA are
            ' Byte. Assigning a value outside those ranges raises an exception, which lands in the
            ' general catch.
            dTableConceptos.Columns.Add(IDENTIFICADOR, Type.GetType("System.Int16"))
            dTableConceptos.Columns.Add(AUTOMATICO, Type.GetType("System.Byte"))
            dTableConceptos.Columns.Add(ID_DELEGACION_ECONOMICA, Type.GetType("System.Byte"))
            dTableConceptos.Columns.Add(ID_IRPF, Type.GetType("System.Int16"))
            dTableConceptos.Columns.Add(ID_INFORMACION, Type.GetType("System.Int32"))
            dTableConceptos.Columns.Add(TIPO_ENTIDAD_PARA_NAVISION, Type.GetType("System.Int32"))
            Return dTableConceptos
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Unlike the other methods here, this one logs through the client log. The caller gets
            ' only the LogSavedException marker, and the details are in the log.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex) : Throw New LogSavedException
        End Try
    End Function


    ''' 20171016 tarea 7. Ajuste en desarrollo. Fase IV e integraciones. 
    Public Function bHayConceptosCobradosEnDocumentoNav(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidadEmisora As Integer, _
                                                                ByVal iIdEntidadDestino As Integer, Optional ByVal bSoloCobrados As Boolean = False, Optional ByVal bESHabilitado As Boolean = False, Optional ByVal bESPagoContado As Boolean = False) As Boolean
        Dim dtConceptos As DataTable
        Dim ResumenesEconomicos As ResumenesEconomicos

        ' Returns True when the document has concepts in status C, Z or T (or billed ones, unless
        ' bSoloCobrados is set) that match the entity filters. When the emisora is 0, it also
        ' needs a non-zero confirmed billable effects amount.
        Try
            ResumenesEconomicos = New ResumenesEconomicos

            ' Worked example with bSoloCobrados=False, both flags False, emisora 0 and destino -1.
            ' The filter becomes "( [Estatus Concepto] in ('C','Z','T') OR [Facturado]=1  ) And
            ' [Id Entidad Emisora]= 0 And [Identificador Concepto]<> 6".
            Dim psWhere As String = "( [Estatus Concepto] in ("
            psWhere += "'C','Z','T')"
            If Not bSoloCobrados Then psWhere += " OR [Facturado]=1  "

            ' This bracket closes the status/Facturado group, so the OR cannot escape the AND
            ' conditions added after it.
            psWhere += ")"
            ' Either flag limits the match to rows whose payment method is 'PASARELA'.
            If bESHabilitado Or bESPagoContado Then
                psWhere += " And ([Forma de pago]='PASARELA' ) "
            End If

            ' -1 means "no filter" for either entity. 0 is a real value and is filtered like any
            ' other.
            If iIdEntidadEmisora <> -1 Then psWhere += " And  [Id Entidad Emisora]= " + iIdEntidadEmisora.ToString
            If iIdEntidadDestino <> -1 Then psWhere += " And  [Id Entidad Destino]= " + iIdEntidadDestino.ToString

            psWhere += " And [Identificador Concepto]<> " & 6

            dtConceptos = ResumenesEconomicos.dTableGetConceptosEconomicosDocumentoFiltroNav(iIdExpediente, iIdDocumento, psWhere, Nothing)
            ' If no rows match, the function's return variable keeps its default of False.
            If dtConceptos.Rows.Count > 0 Then
                bHayConceptosCobradosEnDocumentoNav = True
                ' When the emisora is 0, matching rows are not enough on their own. If the
                ' confirmed billable effects amount for the document (entity argument -1) is
                ' exactly 0, the answer goes back to False.
                If iIdEntidadEmisora = 0 Then ' Si es el documento
                    If ResumenesEconomicos.dGetImporteEfectosFacturablesEntidadConfirmadosEnDocumento(iIdExpediente, iIdDocumento, -1) = 0 Then
                        bHayConceptosCobradosEnDocumentoNav = False
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        Finally
            ResumenesEconomicos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills the shared field m_dSetConceptosEconomicosDocumento and returns it. The recalculation
    ''' entry point ignores the return value and reads the field instead.
    ''' </summary>
    Private Function dSetGetConceptosEconomicosDocumentoParaRecalculo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet

        Try

            ' Loads the concepts already stored for the document, passing both flags as False.
            m_dSetConceptosEconomicosDocumento = dSetGetConceptosEconomicosDocumentoExistentesParaRecalculo(iIdExpediente, iIdDocumento, False, False)

            'Modificar el conjunto de datos para que tenga aceptar nulos en el IRPF para cuando se des el caso tenga que inventarnos uno
            m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns.Add(ID_IRPF, Type.GetType("System.Int16"))
            ' The added columns start as DBNull on every existing row. If the loaded table already
            ' had any of these names, Columns.Add would raise a DuplicateNameException.
            m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns.Add(ID_INFORMACION, Type.GetType("System.Int32"))
            m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns.Add(TIPO_ENTIDAD_PARA_NAVISION, Type.GetType("System.Int32"))
            ' IMPORTETOTAL arrives read-only, so it is unlocked here before later steps write to
            ' it.
            m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns(IMPORTETOTAL).ReadOnly = False
            ' This field lives only for the rest of this method, because the Finally block clears
            ' it. Anything that reads it must therefore be called inside this method.
            m_dSetConceptosEconomicosGeneracionInfo = dSetGetConceptosEconomicosGeneracionInfo(iIdExpediente, iIdDocumento)

            ' The info-colegiados table loaded here is swapped for the one from
            ' GetColsConEfectosEnDoc. It is added as a Copy because the original still belongs to
            ' another DataSet, and a DataTable can sit in only one DataSet.
            m_dSetConceptosEconomicosGeneracionInfo.Tables.Remove(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS)
            m_dSetConceptosEconomicosGeneracionInfo.Tables.Add(GetColsConEfectosEnDoc(iIdExpediente, iIdDocumento).Copy)

            ' These steps work on the shared fields in the order shown: remove the automatic
            ' concepts, read the document code, then generate the automatic prices.
            EliminaConceptosEconomicosAutomaticosDataSet()

            'Obtener el código del documento  
            GetCodigoDocumento(iIdExpediente, iIdDocumento)


            GeneraPreciosAutomaticos()

            Return m_dSetConceptosEconomicosDocumento

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        Finally
            m_dSetConceptosEconomicosGeneracionInfo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a table with the document's existing concepts turned into negative amounts with
    ''' status "A". Rows of type REPERCUSION_COSTE and SELLO_PROVISIONAL are dropped.
    ''' </summary>
    Public Function dtableGetConceptosEconomicosDocumentoEnNegativo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable
        Dim i As Integer
        Dim dSetGeneraConceptosEconomicos As New DataSet
        Dim Arquitecto As New Arquitecto
        Dim dblIvaColegiado As Double
        Dim dSetInfoDescuento As New DataSet

        Try

            'Obtener los conceptos económicos existentes 
            dSetGeneraConceptosEconomicos = dSetGetConceptosEconomicosDocumentoExistentesParaRecalculo(iIdExpediente, iIdDocumento, False, False)

            ' The rename lets this table later sit beside the CONCEPTOS_ECONOMICOS_DOCUMENTO table
            ' in the same DataSet, since table names in a DataSet must be unique.
            dSetGeneraConceptosEconomicos.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).TableName = "Negativos_Conceptos_Economicos_Documento"

            'Modificar el conjunto de datos para que tenga aceptar nulos en el IRPF para cuando se des el caso tenga que inventarnos uno
            dSetGeneraConceptosEconomicos.Tables("Negativos_Conceptos_Economicos_Documento").Columns.Add(ID_IRPF, Type.GetType("System.Int16"))
            dSetGeneraConceptosEconomicos.Tables("Negativos_Conceptos_Economicos_Documento").Columns.Add(ID_INFORMACION, Type.GetType("System.Int32"))
            dSetGeneraConceptosEconomicos.Tables("Negativos_Conceptos_Economicos_Documento").Columns.Add(TIPO_ENTIDAD_PARA_NAVISION, Type.GetType("System.Int32"))
            ' These columns are unlocked because the loop below overwrites them on every kept row.
            dSetGeneraConceptosEconomicos.Tables("Negativos_Conceptos_Economicos_Documento").Columns(IMPORTETOTAL).ReadOnly = False
            dSetGeneraConceptosEconomicos.Tables("Negativos_Conceptos_Economicos_Documento").Columns(ESTATUS_CONCEPTO).ReadOnly = False
            dSetGeneraConceptosEconomicos.Tables("Negativos_Conceptos_Economicos_Documento").Columns(TIPO_ENTIDAD_PARA_NAVISION).ReadOnly = False

            Dim dTable As DataTable

            dTable = dSetGeneraConceptosEconomicos.Tables("Negativos_Conceptos_Economicos_Documento")

            'Taraea#4305 - 20181106 - Tema cuentas ajustes 1420 y 2560
            dSetInfoDescuento = dSetGetInfoDescuentoFromDb(15, Now.Year, 9, 2)
            dblIvaColegiado = dSetInfoDescuento.Tables(0).Rows(0)(PORCENTAJEIVA)

            ' Delete on a loaded, unchanged row only marks it as Deleted, so Rows.Count and the
            ' indexes stay stable for the whole loop.
            For i = 0 To dTable.Rows.Count - 1
                If Not dTable.Rows(i)(IDENTIFICADOR) = ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.REPERCUSION_COSTE AndAlso Not dTable.Rows(i)(IDENTIFICADOR) = ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.SELLO_PROVISIONAL Then
                    ' Every negated row gets -1 as its concept id instead of its stored one.
                    dTable.Rows(i)(ID_CONCEPTO) = -1
                    dTable.Rows(i)(IMPORTE) = -dTable.Rows(i)(IMPORTE)
                    ' VAT is recalculated from the already-negated amount. Example: an amount of
                    ' 100 becomes -100, and with a 21 percentage the VAT is Round(-2100/100, 2) =
                    ' -21.
                    dTable.Rows(i)(IVA) = Generic.ServiceComponents.Utilities.Round((dTable.Rows(i)(IMPORTE) * dblIvaColegiado) / 100, 2)
                    ' The IRPF column is negated directly rather than recalculated; in the same
                    ' example, 15 becomes -15.
                    dTable.Rows(i)("Irpf") = -dTable.Rows(i)("Irpf")
                    ' The total is amount + VAT - IRPF. In the example that is -100 + (-21) -
                    ' (-15) = -106.
                    dTable.Rows(i)(IMPORTETOTAL) = dTable.Rows(i)(IMPORTE) + dTable.Rows(i)(IVA) - dTable.Rows(i)("Irpf")
                    dTable.Rows(i)(ESTATUS_CONCEPTO) = "A"
                    ' A destination with a colegiado id greater than 0 is tagged COLEGIADO, and
                    ' any other destination is tagged DIRECCION.
                    dTable.Rows(i)(TIPO_ENTIDAD_PARA_NAVISION) = IIf(Arquitecto.GetIdColegiadoFromIdEntidad(dTable.Rows(i)(ID_ENTIDAD_DESTINO)) > 0, ComponentesDeServidor.Constantes.TiposEntidadesParaNavision.COLEGIADO, ComponentesDeServidor.Constantes.TiposEntidadesParaNavision.DIRECCION)
                Else
                    dTable.Rows(i).Delete()
                End If
            Next
            ' AcceptChanges removes the rows marked as deleted and leaves every kept row
            ' Unchanged.
            dTable.AcceptChanges()
            dTable = Nothing

            ' The table returned still belongs to dSetGeneraConceptosEconomicos, which is why the
            ' caller adds a Copy of it.
            Return dSetGeneraConceptosEconomicos.Tables("Negativos_Conceptos_Economicos_Documento")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        Finally
            dSetGeneraConceptosEconomicos = Nothing
            Arquitecto = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Obtener las columnas con efectos y el numero de colegiado y su identificador con efectos
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetColsConEfectosEnDoc(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable

        ' Gathers colegiado info for the document from DBCentral. It then adds a second query for
        ' any colegiado that appears in the concepts from DBCentralNavision but is not yet in that
        ' info table.
        Dim dbCommand As IDbCommand
        Dim dSet As New DataSet
        Dim dRowConceptos As DataRow
        Dim sListaColegiadosIdConEfectos As String

        Try

            '20171012 Tarea 2. Ajuste en desarrollo. Correcciones Bugzilla.

            'Primero accedemos a mdb para obtener los conceptos económicos de negativos y a tablas de conceptos del documento
            'de sql para obtener los código de los colegiados que tienen efectos generales.
            '---------------------------------------------------------------------------
            dbCommand = Consultas.dbCmdSelectConceptosEconomicosInfoColegiadosNombreConEfectos(iIdExpediente, iIdDocumento)
            ' The first query fills CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS, the table this method
            ' returns.
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSet, CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS)

            'Obtener los conceptos económicos de negativos (Conceptos_Economicos_Documento)
            dbCommand = Consultas.dbCmdSelectDocumentoConceptosEconomicosNav(iIdExpediente, iIdDocumento, False, False, "")
            ' The concepts query runs against a different connection, DBCentralNavision, and is
            ' passed both flags False and an empty filter.
            Generic.Databases.Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCommand, dSet, CONCEPTOS_ECONOMICOS_DOCUMENTO)

            'Iremos añadiendo los códigos de colegiados con efectos generales
            sListaColegiadosIdConEfectos = ""
            ' Collects a comma-terminated list of id_colegiado values that are neither already
            ' listed nor present in the info table. Each missing id is added only once.
            For Each dRowConceptos In dSet.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows
                'Si no es una info de colegiado ya accedida y guardada en el -Selloweb_Nav_Mdb-> innerjoin en el dataSet. 
                If ("," & sListaColegiadosIdConEfectos).IndexOf("," & dRowConceptos.Item("id_colegiado") & ",") = -1 And _
                    dSet.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Select("Id_Colegiado=" & dRowConceptos.Item("id_colegiado")).GetLength(0) = 0 Then

                    sListaColegiadosIdConEfectos &= dRowConceptos.Item("id_colegiado") & ","

                End If

            Next

            '---------------------------------------------------------------------------
            'Eliminar la última coma
            If sListaColegiadosIdConEfectos.Length > 1 Then
                ' Drops the trailing comma, so "12,34," becomes "12,34". Any non-empty list has at
                ' least one digit and a comma, which is why the test is Length > 1.
                sListaColegiadosIdConEfectos = sListaColegiadosIdConEfectos.Substring(0, sListaColegiadosIdConEfectos.Length - 1)
                dbCommand = Consultas.dbCmdSelectInfoColegiadoNombreEnDocumentoDeColegiadosConEfectos(iIdExpediente, iIdDocumento, sListaColegiadosIdConEfectos)

                ' The extra colegiados are loaded under the same table name that is returned
                ' below.
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSet, CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS)
            End If
            '------------------------------------------------------------------------------------
            Return dSet.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        Finally
            ' Clearing dSet drops only the local reference; the table already handed back as the
            ' return value is unaffected.
            dSet = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Entry point of the recalculation. It builds the recalculated concepts in the shared fields,
    ''' passes them to ResumenesEconomicos.ActualizaConceptosEconomicosCalculadosDocumento, and
    ''' returns the document's concepts reloaded with their summary.
    ''' </summary>
    Public Function dSetGeneraConceptosEconomicosDocumentoRecalculo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As DataSet
        Dim ResumenesEconomicos As ResumenesEconomicos
        Dim dTableConceptosDocumentoRecalculo As DataTable
        Dim Navision As Navision
        Dim drConceptos As DataRow
        Dim Arquitecto As New Arquitecto
        Dim drConceptoDelete() As DataRow
        Dim j As Byte
        Try

            ' Stores the ids in fields so that other members of the class can see which document
            ' is being recalculated.
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento

            'Tarea 3596 - 20170530 - Ejecucion del codigo para todas las bases de datos

            'Obtener los conceptos económicos existentes en el documento original
            dSetGetConceptosEconomicosDocumentoParaRecalculo(iIdExpediente, iIdDocumento)

            'Tarea 80390: Añdir en las bases de gestión, los conceptos con importes negativos

            'Tarea 4466 - 20180208 - Grabar los ajustes negativos para todos los documentos que no son derivados
            'Obtener lso conceptos económicos existentes para el documento actual que tengan el importe negativo (iva y irpf tambien), con el fin de poder obtener los conceptos a facturar en navision - Solo si el documemto de gestion es dcoumento y NO derivado
            'Todos los conceptos Abonados en el mismo trimestre se deben facturar en negativo en Nav. (los que se anulan y hayan sido facturados)

            m_dSetConceptosEconomicosDocumento.Tables.Add(dtableGetConceptosEconomicosDocumentoEnNegativo(iIdExpediente, iIdDocumento).Copy)

            '''20170929 1. Tarea. Ajuste en desarrollo. Fase IV e integraciones.
            '''Tarea 9699 - 20170403 - Los conceptos economicos generados solo se pueden crear para colegiados
            'Se filtran los conceptos creados que no son de colegiado (no se puede crear ninguno mas)
            m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Columns.Add("es_colegiado")

            ' Only rows whose destination is not a colegiado get "0" in the new es_colegiado
            ' column. All other rows stay DBNull and are not matched by the Select below.
            For Each drConceptos In m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows
                If Not Arquitecto.GetEsColegiado(drConceptos("id_entidad_destino")) Then
                    drConceptos("es_colegiado") = "0"
                End If
            Next
            drConceptoDelete = m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Select("es_Colegiado=0")
            If drConceptoDelete.Length > 0 Then
                For j = 0 To drConceptoDelete.Length - 1
                    ' Deleting through the array from Select avoids changing the Rows collection
                    ' while a For Each is still walking it.
                    drConceptoDelete(j).Delete()
                Next
            End If
            ' This commits the deletions and marks every remaining row in the table as Unchanged.
            m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).AcceptChanges()

            ' The same colegiado filter is applied to the negated table, so both inputs of the
            ' subtraction hold colegiado destinations only.
            m_dSetConceptosEconomicosDocumento.Tables("Negativos_Conceptos_Economicos_Documento").Columns.Add("es_colegiado")
            For Each drConceptos In m_dSetConceptosEconomicosDocumento.Tables("Negativos_Conceptos_Economicos_Documento").Rows
                If Not Arquitecto.GetEsColegiado(drConceptos("id_entidad_destino")) Then
                    drConceptos("es_colegiado") = "0"
                End If
            Next
            drConceptoDelete = m_dSetConceptosEconomicosDocumento.Tables("Negativos_Conceptos_Economicos_Documento").Select("es_Colegiado=0")
            If drConceptoDelete.Length > 0 Then
                For j = 0 To drConceptoDelete.Length - 1
                    drConceptoDelete(j).Delete()
                Next
            End If
            m_dSetConceptosEconomicosDocumento.Tables("Negativos_Conceptos_Economicos_Documento").AcceptChanges()


            ' Passes the negated table first and the recalculated table second, which is the order
            ' RestaConceptosEconomicosRecalculo expects.
            dTableConceptosDocumentoRecalculo = RestaConceptosEconomicosRecalculo(m_dSetConceptosEconomicosDocumento.Tables("Negativos_Conceptos_Economicos_Documento"), m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO))
            ResumenesEconomicos = New ResumenesEconomicos()
            ' Saves the combined table along with the extra info from RellenaTablaInfoAdicional,
            ' passing True and the user name.
            ResumenesEconomicos.ActualizaConceptosEconomicosCalculadosDocumento(iIdExpediente, iIdDocumento, dTableConceptosDocumentoRecalculo, RellenaTablaInfoAdicional(), True, sUsuario)

            ' After saving, the dataset is reloaded from the database with its summary, so the
            ' caller sees what was stored rather than the working tables.
            m_dSetConceptosEconomicosDocumento = dSetGetConceptosEconomicosDocumentoConResumen(iIdExpediente, iIdDocumento, False, False, "")

            ' The return value is taken before the Finally block clears the field, so the caller
            ' still gets the reloaded dataset.
            Return m_dSetConceptosEconomicosDocumento
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        Finally
            ResumenesEconomicos = Nothing
            m_dSetConceptosEconomicosDocumento = Nothing
            dTableConceptosDocumentoRecalculo = Nothing
            Navision = Nothing
        End Try
    End Function


    ''' <summary>
    ''' For each eligible destination entity, this passes the matching negated and recalculated
    ''' rows, one concept identifier at a time, to RestarEfectosEntidadColegiado, which writes into
    ''' a fresh result table. If nothing qualifies, the result is a copy of the negated rows.
    ''' </summary>
    Private Function RestaConceptosEconomicosRecalculo(ByVal dTableConceptosNegativosExistentes As DataTable, ByVal dTableConceptosRecalculados As DataTable) As DataTable
        Dim i As Integer
        Dim j As Integer
        Dim drRowsConceptosNegativosConcretos() As DataRow
        Dim drRowsConceptosRecalculadosConcretos() As DataRow
        Dim IdEntidadDestino As Integer
        Dim Contador As Integer

        Dim aListadoEntidadesDestinoConceptosNegativos As New ArrayList
        Dim dtTableConceptosEconomicosRecalculados As DataTable

        Try
            IdEntidadDestino = 0

            ' Clone copies only the schema, so this is an empty table with the same columns that
            ' the calls below fill.
            dtTableConceptosEconomicosRecalculados = dTableConceptosRecalculados.Clone.Copy()
            dtTableConceptosEconomicosRecalculados.TableName = "Conceptos_Economicos_Recalculados"
            dtTableConceptosEconomicosRecalculados.AcceptChanges()
            'Nota: 01/07/2014 - Obtener todos los conceptos económicos calculados que tengan id_entidad_emisora=0 porque estos son los conceptos económicos del Total A facturar COL' que son los únicos conceptos para los que _

            'se pueden efectuar anulaciones (de los otros se les solicita que se cambie el estatus del concepto a nuevo-rechazado o provisional con sello). Los conceptos a los que se les va a hacer una anulación son los siguientes: __
            '-Anticipos de Factura (emitidos en el trimestre actual o anteriores)  __
            '- Sello de las facturas (emitidas en el trimestre actual o anteriores)  __
            '-Tasas NO Concertadas (emitidas en el trimestre actual o anteriores)  _____
            '-Derechos de examen (emitidas en el trimestre actual o anteriores)  _____
            '-Tasas SI Concertadas (emitidas en el trimestre actual o anteriores)  _____
            '-Provisiones y descarte de provisiones (emitidas en el trimestre actual o anteriores)  _____
            With dTableConceptosRecalculados
                ' With no recalculated rows, the else branch returns the negated existing concepts
                ' as they are.
                If .Rows.Count > 0 Then

                    For i = 0 To .Rows.Count - 1

                        ' A row qualifies only when its emisora is 0, its destination has not been
                        ' handled yet, and its type is neither REPERCUSION_COSTE nor
                        ' SELLO_PROVISIONAL.
                        IdEntidadDestino = .Rows(i)(ID_ENTIDAD_DESTINO)
                        If .Rows(i)(ID_ENTIDAD_EMISORA) = 0 And Not aListadoEntidadesDestinoConceptosNegativos.Contains(IdEntidadDestino) AndAlso _
                           .Rows(i)(IDENTIFICADOR) <> ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.REPERCUSION_COSTE AndAlso _
                           .Rows(i)(IDENTIFICADOR) <> ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.SELLO_PROVISIONAL Then

                            ' Contador counts the destinations that were handled. If it stays at
                            ' 0, the result falls back to the negated rows.
                            Contador = Contador + 1
                            '20130506-Para cuando no haya conceptos a refacturar, no se debe duplicar conceptos en negativo
                            aListadoEntidadesDestinoConceptosNegativos.Add(IdEntidadDestino)

                            ' Each pair of Select calls takes one entity's rows for a single
                            ' identifier, as in "id_entidad_destino=12 and identificador=2". The
                            ' identifiers are handled in the order 2, 4, 1, 3, 7, 13, 6, 15, 16,
                            ' and each call passes the last argument exactly as written.
                            drRowsConceptosNegativosConcretos = dTableConceptosNegativosExistentes.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 2)
                            drRowsConceptosRecalculadosConcretos = dTableConceptosRecalculados.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 2)
                            RestarEfectosEntidadColegiado(dtTableConceptosEconomicosRecalculados, drRowsConceptosNegativosConcretos, drRowsConceptosRecalculadosConcretos, 2)

                            drRowsConceptosNegativosConcretos = dTableConceptosNegativosExistentes.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 4)
                            drRowsConceptosRecalculadosConcretos = dTableConceptosRecalculados.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 4)
                            RestarEfectosEntidadColegiado(dtTableConceptosEconomicosRecalculados, drRowsConceptosNegativosConcretos, drRowsConceptosRecalculadosConcretos, 1)

                            drRowsConceptosNegativosConcretos = dTableConceptosNegativosExistentes.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 1)
                            drRowsConceptosRecalculadosConcretos = dTableConceptosRecalculados.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 1)
                            RestarEfectosEntidadColegiado(dtTableConceptosEconomicosRecalculados, drRowsConceptosNegativosConcretos, drRowsConceptosRecalculadosConcretos, 4)

                            drRowsConceptosNegativosConcretos = dTableConceptosNegativosExistentes.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 3)
                            drRowsConceptosRecalculadosConcretos = dTableConceptosRecalculados.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 3)
                            RestarEfectosEntidadColegiado(dtTableConceptosEconomicosRecalculados, drRowsConceptosNegativosConcretos, drRowsConceptosRecalculadosConcretos, 3)

                            drRowsConceptosNegativosConcretos = dTableConceptosNegativosExistentes.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 7)
                            drRowsConceptosRecalculadosConcretos = dTableConceptosRecalculados.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 7)
                            RestarEfectosEntidadColegiado(dtTableConceptosEconomicosRecalculados, drRowsConceptosNegativosConcretos, drRowsConceptosRecalculadosConcretos, 7)

                            'Tarea 9699 - 20170404 - El concepto 2800_18 solo se genera en recalculo si es por actuacion
                            drRowsConceptosNegativosConcretos = dTableConceptosNegativosExistentes.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 13)
                            drRowsConceptosRecalculadosConcretos = dTableConceptosRecalculados.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 13)
                            RestarEfectosEntidadColegiado(dtTableConceptosEconomicosRecalculados, drRowsConceptosNegativosConcretos, drRowsConceptosRecalculadosConcretos, 13)

                            drRowsConceptosNegativosConcretos = dTableConceptosNegativosExistentes.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 6)
                            drRowsConceptosRecalculadosConcretos = dTableConceptosRecalculados.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 6)
                            RestarEfectosEntidadColegiado(dtTableConceptosEconomicosRecalculados, drRowsConceptosNegativosConcretos, drRowsConceptosRecalculadosConcretos, 6)

                            drRowsConceptosNegativosConcretos = dTableConceptosNegativosExistentes.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 15)
                            drRowsConceptosRecalculadosConcretos = dTableConceptosRecalculados.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 15)
                            RestarEfectosEntidadColegiado(dtTableConceptosEconomicosRecalculados, drRowsConceptosNegativosConcretos, drRowsConceptosRecalculadosConcretos, 15)


                            'Tarea #9621 - Tema IPSI
                            drRowsConceptosNegativosConcretos = dTableConceptosNegativosExistentes.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 16)
                            drRowsConceptosRecalculadosConcretos = dTableConceptosRecalculados.Select("id_entidad_destino=" + IdEntidadDestino.ToString + " and identificador=" & 16)
                            RestarEfectosEntidadColegiado(dtTableConceptosEconomicosRecalculados, drRowsConceptosNegativosConcretos, drRowsConceptosRecalculadosConcretos, 16)

                        End If

                    Next

                    ' Even with recalculated rows, if none qualified, the empty clone is replaced
                    ' by a copy of the negated table.
                    If Contador = 0 Then
                        dtTableConceptosEconomicosRecalculados = dTableConceptosNegativosExistentes.Copy()
                    End If

                Else
                    'Si no hay conceptosRecalculados, copiamos los conceptos existentes
                    dtTableConceptosEconomicosRecalculados = dTableConceptosNegativosExistentes.Copy()

                End If
            End With

            ' The returned table is either the filled clone or an independent copy of the negated
            ' rows. It is never one of the input tables themselves.
            Return dtTableConceptosEconomicosRecalculados

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        Finally

        End Try
    End Function

End Class
