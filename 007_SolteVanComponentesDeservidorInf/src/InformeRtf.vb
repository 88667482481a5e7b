' Builds the text of a report for one workflow object: it gathers database rows into a DataSet,
' serialises that to XML and runs the XML through an XSL template whose path is stored per report
' type. Constructing an InformeRtf does all the work. CommonNew calls DameDatosParainforme, which
' picks one of four loaders by report type. Each loader resolves the expedient and document ids,
' runs its queries inside one DBCentral transaction and may add tables computed in memory.
' CommonNew then looks up the template path and calls CrearMensaje, storing the text in m_sRtf for
' TextoRtf. Every method handles errors the same way: a LogSavedException is rethrown untouched,
' and any other exception is written to the log file and replaced by a new LogSavedException, so
' each failure is logged once.
Imports Generic.Databases
Imports Generic.ServiceComponents


''' <summary>
''' Instances are results rather than services: every query and the transformation run inside the
''' constructor, and afterwards the object only exposes the finished text and the report type.
''' </summary>
Public Class InformeRtf

#Region "Atributos"

    ''' <summary>
    ''' Report type id; it selects both the loader in DameDatosParainforme and the template row
    ''' looked up in CommonNew.
    ''' </summary>
    Private m_iIdTipoInformeRtf As Integer
    ''' <summary>
    ''' Workflow object id from which each loader derives the expedient and document ids through
    ''' scalar queries.
    ''' </summary>
    Private m_iIdObjetoUnicoWorkFlow As Integer
    ''' <summary>
    ''' Entity id, assigned only by the three-argument constructor; the two-argument constructor
    ''' leaves it at 0.
    ''' </summary>
    Private m_iIdentidad As Integer

#End Region

#Region "Constantes"
    ''' <summary>
    ''' Config key whose value gives the template directory; CommonNew appends a backslash and then
    ''' the file name stored in the database.
    ''' </summary>
    Const KEY_RUTA_PLANTILLAS = "RutaPlantillasXslInformesRtf"
    ''' <summary>
    ''' Message of the BusinessException built when no template path is available; that exception is
    ''' logged, not thrown, and the raw XML is kept as the text instead.
    ''' </summary>
    Const ERROR_PLANTILLA_NO_EXISTE = "La XSL para componer el aviso está vacía o no existe."
#End Region


#Region "Propiedades"
    ''' <summary>
    ''' Text produced in the constructor: either the XSL output or the untransformed XML when the
    ''' template path was null.
    ''' </summary>
    Public ReadOnly Property TextoRtf As String
        Get
            Return m_sRtf
        End Get
    End Property

    ''' <summary>
    ''' Setting a new type after construction does not rebuild TextoRtf; the text stays the one
    ''' generated for the type given to the constructor.
    ''' </summary>
    Public Property TipoInformeRtf As Integer
        Get
            Return m_iIdTipoInformeRtf
        End Get
        Set(value As Integer)
            m_iIdTipoInformeRtf = value
        End Set
    End Property

#End Region

#Region "Constructores"
    ''' <summary>
    ''' Two-argument form: -1 is passed on as the entity id, and the only loader that receives an
    ''' entity id is the type 22 one.
    ''' </summary>
    Public Sub New(ByVal iIdTipoInformeRtf As Integer, ByVal iIdObjetoUnicoWorkFlow As Integer)
        Try
            m_iIdObjetoUnicoWorkFlow = iIdObjetoUnicoWorkFlow
            m_iIdTipoInformeRtf = iIdTipoInformeRtf
            CommonNew(iIdTipoInformeRtf, iIdObjetoUnicoWorkFlow, -1)
        Catch LogEx As Generic.Log.LogSavedException
            ' This exception was already logged further down, so it is rethrown as is to avoid a
            ' second log entry.
            Throw LogEx
        Catch ex As Exception
            ' The replacement exception carries no inner exception, so callers only learn that a
            ' logged failure happened; the details are in the log file.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same as the two-argument form, but it stores the entity id and passes it on; the type 22
    ''' loader uses it for the colegiados and phone queries.
    ''' </summary>
    Public Sub New(iIdTipoInformeRtf As Integer, iIdObjetoUnicoWorkFlow As Integer, iidEntidad As Integer)
        Try
            m_iIdObjetoUnicoWorkFlow = iIdObjetoUnicoWorkFlow
            m_iIdTipoInformeRtf = iIdTipoInformeRtf
            m_iIdentidad = iidEntidad
            CommonNew(iIdTipoInformeRtf, iIdObjetoUnicoWorkFlow, iidEntidad)
        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region


#Region "Metodos Publicos"
    ''' <summary>
    ''' Runs in three steps: load the report data, look up the template file name for the report
    ''' type, then transform. The template query must return at least one row; with none, Rows(0)
    ''' throws, and the failure is logged and surfaces from the constructor as a LogSavedException.
    ''' </summary>
    Protected Sub CommonNew(iIdTipoInformeRtf As Integer, iIdObjetoUnicoWorkFlow As Integer, iidEntidad As Integer)
        Try
            Dim dbCmdSelectRuta As IDbCommand
            Dim DSet As DataSet
            Dim dsetDatosInforme As New DataSet
            dsetDatosInforme = DameDatosParainforme(iIdObjetoUnicoWorkFlow, iIdTipoInformeRtf, iidEntidad)
            ' The configured directory plus "\" forms a prefix, and the Ruta value from the
            ' database is appended to it as a file name to give the full template path.
            Dim sRutaPlantillas As String = String.Concat(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_RUTA_PLANTILLAS), "\")
            DSet = New DataSet
            ' The template row is always looked up with the fixed language galego and group
            ' administration, whatever the caller passes.
            dbCmdSelectRuta = Consultas.dbCmdSelectRutaInformeidiomaGrupo(iIdTipoInformeRtf, eLanguage.galego, eGroup.administration)
            ' DSet is freshly created, so the "Ruta" table filled here is the Tables(0) read
            ' below.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectRuta, DSet, "Ruta")
            Dim XML As String
            ' GetXml names the root element after the DataSetName set in DameDatosParainforme and
            ' each row element after a table name given in the loaders, so renaming a table
            ' changes the XML the template receives.
            XML = dsetDatosInforme.GetXml

            ' A null Ruta is not fatal: the error is logged together with the XML and both ids,
            ' and the unformatted XML becomes the text, so construction still succeeds.
            If IsDBNull(DSet.Tables(0).Rows(0)("Ruta")) Then
                Dim ex As Exception = New Generic.ServiceComponents.BusinessException(ERROR_PLANTILLA_NO_EXISTE)
                Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, XML, m_iIdTipoInformeRtf, m_iIdObjetoUnicoWorkFlow)
                m_sRtf = XML
            Else
                ' The Ruta column is cast to String and appended to the directory prefix before
                ' the combined path goes to CrearMensaje.
                m_sRtf = CrearMensaje(XML, String.Concat(sRutaPlantillas, CType(DSet.Tables(0).Rows(0)("Ruta"), String)))
            End If
        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new DataSet filled by the loader for the report type, with DataSetName set to the
    ''' report's name. A type that matches no Case (anything but 21 to 24) returns an empty DataSet
    ''' with no tables and the default name, which CommonNew still serialises and transforms.
    ''' </summary>
    Public Function DameDatosParainforme(ByVal iIdObjetoUnico As Integer, ByVal iIdTipoInforme As Integer, ByVal iidEntidad As Integer) As DataSet
        Try
            DameDatosParainforme = New DataSet
            Select Case iIdTipoInforme
                ' This is the only case whose loader receives the entity id.
                Case 22
                    DameDatosParainforme.DataSetName = "DeclaracionCompatibilidad"
                    ObtenDataSetXMLDeclaracionCompatibilidad(iIdObjetoUnico, iidEntidad, DameDatosParainforme)
                Case 21
                    DameDatosParainforme.DataSetName = "OficioDireccion"
                    ObtenDataSetXMLOficioDireccion(iIdObjetoUnico, DameDatosParainforme)

                Case 23
                    DameDatosParainforme.DataSetName = "HojaValoracion"
                    ObtenDataSetXMLHojaValoracion(iIdObjetoUnico, DameDatosParainforme)
                Case 24
                    DameDatosParainforme.DataSetName = "ComunicacionEncargo"
                    ObtenDataSetXMLComunicacionEncargo(iIdObjetoUnico, DameDatosParainforme)

            End Select

        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Result text. It is written only in CommonNew, and if CommonNew fails the constructor throws,
    ''' so every constructed instance has had it assigned.
    ''' </summary>
    Private m_sRtf As String

    Private m_iIdExpediente As Integer



#End Region

#Region "Metodos Privados"
    ''' <summary>
    ''' Applies the XSL at sRutaXSL to sXML. A null or blank path logs the business error and
    ''' returns the XML unchanged. Otherwise it returns the result of XmlUtils.XSLTransformation,
    ''' and any failure inside the transformation is logged with both the XML and the path.
    ''' </summary>
    Private Function CrearMensaje(ByVal sXML As String, ByVal sRutaXSL As String) As String
        Try
            If (sRutaXSL Is Nothing OrElse sRutaXSL.Trim = "") Then
                Dim ex As Exception = New Generic.ServiceComponents.BusinessException(ERROR_PLANTILLA_NO_EXISTE)
                Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, sXML, sRutaXSL)
                Return sXML
            Else
                Return XmlUtils.XSLTransformation(sXML, False, sRutaXSL, True)
            End If

        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, sXML, sRutaXSL)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function



    ''' <summary>
    ''' Type 22 loader. It fills the caller's DataSet in place with the Colegiado, Encargantes,
    ''' Documento and Telefonos tables. Colegiados are filtered by presenter type COLEXIADO and by
    ''' the entity, and the phone table belongs to that same entity.
    ''' </summary>
    Private Sub ObtenDataSetXMLDeclaracionCompatibilidad(ByVal iObjetoUnico As Integer, ByVal iIdEntidad As Integer, ByRef dSetResult As DataSet)
        Dim dbCmdSelectColegiados As IDbCommand
        Dim dbCmdSelectDocumento As IDbCommand
        Dim dbCmdSelectEncargantes As IDbCommand
        Dim dbCmdSelectTelefono As IDbCommand
        Dim dbCmdSelectDomicilio As IDbCommand

        Dim iIdExp As Integer
        Dim iIdDoc As Integer
        Dim dbConnLocal As IDbConnection
        Dim dbTransLocal As IDbTransaction
        Try
            ' Both ids are resolved through separate scalar queries before the transaction opens,
            ' so these two reads do not run on the transaction's connection. A null scalar makes
            ' the CType fail, and that failure is logged in the usual way.
            iIdExp = CType(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectIdExpediente(iObjetoUnico)), Integer)
            iIdDoc = CType(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectIdDocumento(iObjetoUnico)), Integer)
            dbCmdSelectColegiados = Consultas.dbCmdSelectXMLColegiadosDeDocumento(iIdExp, iIdDoc, TipoPresentador.COLEXIADO, iIdEntidad)
            dbCmdSelectEncargantes = Consultas.dbCmdSelectXMLEncargantesDeDocumento(iIdExp, iIdDoc)
            dbCmdSelectDocumento = Consultas.dbCmdSelectXMLDocumento(iIdExp, iIdDoc)

            dbCmdSelectTelefono = Consultas.dbCmdSelectXMLTelefonoEntidad(iIdEntidad)
            dbCmdSelectDomicilio = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdEntidad, TipoDomicilio.TRABAJO, -1, False)


            ' From here on, every query shares the transaction's connection. Nothing is written,
            ' so Commit only ends the transaction.
            dbTransLocal = Database.Item("DBCentral").OpenTransaction
            dbConnLocal = dbTransLocal.Connection


            ' Each command is bound to the transaction before it runs; any query added here needs
            ' the same assignment.
            dbCmdSelectColegiados.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectColegiados, dSetResult, "Colegiado")

            dbCmdSelectEncargantes.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEncargantes, dSetResult, "Encargantes")

            dbCmdSelectDocumento.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumento, dSetResult, "Documento")



            dbCmdSelectTelefono.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTelefono, dSetResult, "Telefonos")



            ' Reached only after all four fills succeed; on any error the catch blocks roll back
            ' instead.
            dbTransLocal.Commit()

        Catch LogEx As Generic.Log.LogSavedException
            ' dbTransLocal is still Nothing when the failure happened before OpenTransaction, for
            ' example in the id lookups, hence the check.
            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            Throw LogEx
        Catch ex As Exception
            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs on both success and failure, so the transaction and its connection are released
            ' either way.
            Database.Item("DBCentral").CloseTransaction(dbTransLocal)
            Database.Item("DBCentral").CloseConnection(dbConnLocal)
            dbCmdSelectColegiados = Nothing
            dbCmdSelectEncargantes = Nothing
            dbCmdSelectDomicilio = Nothing
            dbCmdSelectTelefono = Nothing
            dbCmdSelectDocumento = Nothing


        End Try
    End Sub

    ''' <summary>
    ''' Type 21 loader: fills the Director, Encargante, Proyecto and Autor tables for the workflow
    ''' object's expedient and document in one transaction. Unlike types 23 and 24, it adds no
    ''' tables computed in memory.
    ''' </summary>
    Private Sub ObtenDataSetXMLOficioDireccion(ByVal iObjetoUnico As Integer, ByRef dSetResult As DataSet)

        Dim dbCmdSelectDirectores As IDbCommand
        Dim dbCmdSelectEncargante As IDbCommand
        Dim dbCmdSelectSituacion As IDbCommand
        Dim dbCmdSelectAutores As IDbCommand
        Dim iIdExp As Integer
        Dim iIdDoc As Integer
        Dim dbConnLocal As IDbConnection
        Dim dbTransLocal As IDbTransaction

        Try
            iIdExp = CType(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectIdExpediente(iObjetoUnico)), Integer)
            iIdDoc = CType(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectIdDocumento(iObjetoUnico)), Integer)
            dbCmdSelectDirectores = Consultas.dbCmdSelectXMLColegiadosDirectores(iIdExp, iIdDoc)
            dbCmdSelectEncargante = Consultas.dbCmdSelectXMLEncargantesDeDocumento(iIdExp, iIdDoc)
            dbCmdSelectSituacion = Consultas.dbCmdSelectXMLSituacionDeDocumento(iIdExp, iIdDoc)
            dbCmdSelectAutores = Consultas.dbCmdSelectXMLColegiadosAutores(iIdExp, iIdDoc)


            dbTransLocal = Database.Item("DBCentral").OpenTransaction
            dbConnLocal = dbTransLocal.Connection


            dbCmdSelectDirectores.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDirectores, dSetResult, "Director")

            dbCmdSelectEncargante.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEncargante, dSetResult, "Encargante")

            dbCmdSelectSituacion.Transaction = dbTransLocal
            ' The document situation rows go into a table named "Proyecto", which is the element
            ' name they get in the XML.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectSituacion, dSetResult, "Proyecto")

            dbCmdSelectAutores.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAutores, dSetResult, "Autor")


            dbTransLocal.Commit()

        Catch LogEx As Generic.Log.LogSavedException
            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            Throw LogEx
        Catch ex As Exception
            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTransLocal)
            Database.Item("DBCentral").CloseConnection(dbConnLocal)
            ' Commands are disposed only if they were created; a failure in the id lookups leaves
            ' them Nothing.
            If Not dbCmdSelectAutores Is Nothing Then dbCmdSelectAutores.Dispose()
            If Not dbCmdSelectDirectores Is Nothing Then dbCmdSelectDirectores.Dispose()
            If Not dbCmdSelectEncargante Is Nothing Then dbCmdSelectEncargante.Dispose()
            If Not dbCmdSelectSituacion Is Nothing Then dbCmdSelectSituacion.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Type 23 loader, working in three stages inside one transaction: eight base tables, then four
    ''' queries keyed on the document's entry date, then two tables built in memory, Calculos and
    ''' EncargantesTelefonos.
    ''' </summary>
    Private Sub ObtenDataSetXMLHojaValoracion(ByVal iObjetoUnico As Integer, ByRef dSetResult As DataSet)

        Dim dbCmdSelectColegiadosDocumento As IDbCommand
        Dim dbCmdSelectEncargantes As IDbCommand
        Dim dbCmdSelectFases As IDbCommand
        Dim dbCmdSelectPmbSuperficie As IDbCommand
        Dim dbCmdSelectPresupuestoReferencia As IDbCommand
        Dim dbCmdSelectdomicilioLocalizacion As IDbCommand
        Dim dbCmdDocumento As IDbCommand
        Dim dbCmdDocumentoDatosAdicionales As IDbCommand
        Dim dbCmdFechaValor As IDbCommand
        Dim dbCmdModuloVigente As IDbCommand
        Dim dbCmdSelectCoeficienteActualizacion As IDbCommand
        Dim dbCmdSelectCoeficienteActualizacionDireccion As IDbCommand
        Dim iIdExp As Integer
        Dim iIdDoc As Integer
        Dim dbConnLocal As IDbConnection
        Dim dbTransLocal As IDbTransaction


        Try

            iIdExp = CType(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectIdExpediente(iObjetoUnico)), Integer)
            iIdDoc = CType(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectIdDocumento(iObjetoUnico)), Integer)
            dbCmdSelectColegiadosDocumento = RegistroDocumental.Consultas.dbCmdSelectColegiadosDeDocumento(iIdExp, iIdDoc, True)
            dbCmdSelectEncargantes = Consultas.dbCmdSelectXMLEncargantesDeDocumento(iIdExp, iIdDoc)
            ' Only phases of type FDESARROLLO are loaded.
            dbCmdSelectFases = RegistroDocumental.Consultas.dbCmdSelectFasesDocumento(TipoFase.FDESARROLLO, iIdExp, iIdDoc)
            dbCmdSelectPresupuestoReferencia = Consultas.dbCmdSelectXMLPresupuestoReferencia(iIdExp, iIdDoc)
            dbCmdSelectPmbSuperficie = Consultas.dbCmdSelectXMLPMBSuperficie(iIdExp, iIdDoc)
            dbCmdSelectdomicilioLocalizacion = SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(iIdExp, TipoDomicilio.LOCALIZACIONDOCUMENTO)
            dbCmdDocumento = RegistroDocumental.Consultas.dbCmdSelectDocumento(iIdExp, iIdDoc)
            dbCmdDocumentoDatosAdicionales = Consultas.dbCmdSelectDocumentoDatosTecnicos(iIdExp, iIdDoc)

            dbTransLocal = Database.Item("DBCentral").OpenTransaction
            dbConnLocal = dbTransLocal.Connection

            dbCmdSelectColegiadosDocumento.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectColegiadosDocumento, dSetResult, "Colegiados")

            dbCmdSelectEncargantes.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEncargantes, dSetResult, "Encargantes")

            dbCmdSelectFases.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectFases, dSetResult, "Fases")

            dbCmdSelectPresupuestoReferencia.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectPresupuestoReferencia, dSetResult, "Presupuestos")

            dbCmdSelectPmbSuperficie.Transaction = dbTransLocal
            ' The PMB surface query fills "AgregadoPresupuestos", whose presupuestototal column is
            ' read below as the budget to update.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectPmbSuperficie, dSetResult, "AgregadoPresupuestos")

            dbCmdSelectdomicilioLocalizacion.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectdomicilioLocalizacion, dSetResult, "LocalizacionObra")

            dbCmdDocumento.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDocumento, dSetResult, "Documento")

            dbCmdDocumentoDatosAdicionales.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDocumentoDatosAdicionales, dSetResult, "DOCUMENTO_PEM")

            ' The Documento table needs at least one row with a non-null fecha_entrada; otherwise
            ' the indexing or the cast throws and the whole load is rolled back. This date is the
            ' reference for the coefficient and module queries that follow.
            Dim dFechaValor As Date = CType(dSetResult.Tables("Documento").Rows(0)("fecha_entrada"), Date)
            dbCmdModuloVigente = Consultas.sSqlSelectModuloVigente(dFechaValor)
            dbCmdSelectCoeficienteActualizacion = Consultas.sSqlSelectCoeficienteActualizacionVigente(dFechaValor)
            ' The municipality and module query takes only the year of the date, together with the
            ' workflow object id rather than the document id.
            dbCmdFechaValor = Consultas.dbCmdSelectXMLDocumentoMunicipioModulo(dFechaValor.Year, iObjetoUnico)
            dbCmdSelectCoeficienteActualizacionDireccion = Consultas.SqlSelectCoeficienteActualizacionDireccion(dFechaValor)

            dbCmdFechaValor.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFechaValor, dSetResult, "DocumentoDatos")

            dbCmdSelectCoeficienteActualizacion.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectCoeficienteActualizacion, dSetResult, "CA")

            dbCmdSelectCoeficienteActualizacionDireccion.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectCoeficienteActualizacionDireccion, dSetResult, "CaActual")

            dbCmdModuloVigente.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdModuloVigente, dSetResult, "Mb")

            Dim CA As Double
            Dim CAActual As Double
            Dim PMBActualizado As Double
            ' When CA or CaActual has no rows, the Double stays 0 instead of causing an error.
            If dSetResult.Tables("CA").Rows.Count > 0 Then
                CA = CDbl(dSetResult.Tables("CA").Rows(0)("CA"))
            End If

            If dSetResult.Tables("CaActual").Rows.Count > 0 Then
                CAActual = CDbl(dSetResult.Tables("CaActual").Rows(0)("caactualizacion"))
            End If
            ' The budget is taken only when the first row's presupuestototal is not an empty
            ' string; it is then converted to Double implicitly, and otherwise it stays 0.
            If dSetResult.Tables("AgregadoPresupuestos").Rows.Count > 0 Then
                If Not (dSetResult.Tables("AgregadoPresupuestos").Rows(0)("presupuestototal") = "") Then
                    PMBActualizado = dSetResult.Tables("AgregadoPresupuestos").Rows(0)("presupuestototal")

                End If
            End If



            ' Calculos holds a single row with two string columns computed from CA, CAActual and
            ' PMBActualizado; the values are stored already formatted.
            Dim dTableCalculos As New DataTable("Calculos")
            Dim dColumnCalculos As DataColumn
            Dim dRowCalculos As DataRow

            dColumnCalculos = New DataColumn
            dColumnCalculos.DataType = System.Type.GetType("System.String")
            dColumnCalculos.ColumnName = "division"
            dTableCalculos.Columns.Add(dColumnCalculos)
            dColumnCalculos = New DataColumn
            dColumnCalculos.DataType = System.Type.GetType("System.String")
            dColumnCalculos.ColumnName = "pmbactualizado"
            dTableCalculos.Columns.Add(dColumnCalculos)

            dRowCalculos = dTableCalculos.NewRow
            ' Ratio CA / CAActual with two decimals and the current culture's separators; for
            ' example, CA 1.2 and CAActual 1.5 give 0.8, stored as "0.80". When CAActual is 0, the
            ' Double division yields Infinity (NaN if CA is also 0) rather than an exception.
            dRowCalculos("division") = ((CA / CAActual).ToString("#,##0.00"))
            ' Updated budget = ratio × PMB, with the ratio computed again here rather than read
            ' from the row; for example, 0.8 × 100000 = 80000, shown as "80,000.00" under an
            ' English culture or "80.000,00" under a Spanish one.
            dRowCalculos("pmbactualizado") = ((((CA / CAActual)) * PMBActualizado).ToString("#,##0.00"))

            dTableCalculos.Rows.Add(dRowCalculos)

            dSetResult.Tables.Add(dTableCalculos)

            ' Must come after the Encargantes fill, which it reads, and its phone queries run on
            ' the same transaction.
            ModificarTablaEncargantes(dbTransLocal, dSetResult)

            ' This commit also closes out the phone queries run in ModificarTablaEncargantes.
            dbTransLocal.Commit()

        Catch LogEx As Generic.Log.LogSavedException
            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            Throw LogEx
        Catch ex As Exception
            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTransLocal)
            Database.Item("DBCentral").CloseConnection(dbConnLocal)
            If Not dbCmdSelectColegiadosDocumento Is Nothing Then dbCmdSelectColegiadosDocumento.Dispose()
            If Not dbCmdSelectEncargantes Is Nothing Then dbCmdSelectEncargantes.Dispose()
            If Not dbCmdSelectFases Is Nothing Then dbCmdSelectFases.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Adds EncargantesTelefonos, with one row per Encargantes row: it copies nome, nif and
    ''' domicilio and adds the entity's first phone. Every encargante must have at least one phone
    ''' row; if one has none, Rows(0) throws and the whole report fails. Errors are only logged
    ''' here; rolling back is left to the caller that owns the transaction.
    ''' </summary>
    Private Sub ModificarTablaEncargantes(ByRef dbTransLocal As IDbTransaction, ByRef dSetResult As DataSet)
        Dim dbCmdSelectTelefonoPersona As IDbCommand
        Dim dColumn As DataColumn
        Dim dRow As DataRow
        Dim dSetTelefonoPersona As DataSet
        Dim dTableEncargantesTelefonos As DataTable
        Dim iNumeroEncargante As Integer

        Try

            dSetTelefonoPersona = New DataSet

            ' All four columns are strings and values are copied with ToString, so a DBNull source
            ' becomes an empty string.
            dTableEncargantesTelefonos = New DataTable("EncargantesTelefonos")
            AñadirColumnaATabla(dTableEncargantesTelefonos, "nombre", "System.String")
            AñadirColumnaATabla(dTableEncargantesTelefonos, "nif", "System.String")
            AñadirColumnaATabla(dTableEncargantesTelefonos, "domicilio", "System.String")
            AñadirColumnaATabla(dTableEncargantesTelefonos, "telefono", "System.String")

            For iNumeroEncargante = 0 To dSetResult.Tables("Encargantes").Rows.Count() - 1
                ' id_entidad must be convertible by CInt; a null value throws.
                dbCmdSelectTelefonoPersona = Consultas.dbCmdSelectXMLTelefonoEntidad(CInt(dSetResult.Tables("Encargantes").Rows(iNumeroEncargante)("id_entidad")))
                dbCmdSelectTelefonoPersona.Transaction = dbTransLocal
                ' The same DataSet is reused on every pass; Clear empties its rows so that a row
                ' from an earlier encargante cannot remain at Rows(0).
                dSetTelefonoPersona.Clear()
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTelefonoPersona, dSetTelefonoPersona, "Telefonos")

                dRow = dTableEncargantesTelefonos.NewRow

                dRow("nombre") = dSetResult.Tables("Encargantes").Rows(iNumeroEncargante)("nome").ToString()
                dRow("domicilio") = dSetResult.Tables("Encargantes").Rows(iNumeroEncargante)("domicilio").ToString()
                dRow("nif") = dSetResult.Tables("Encargantes").Rows(iNumeroEncargante)("nif").ToString()
                dRow("telefono") = dSetTelefonoPersona.Tables(0).Rows(0)("telefono").ToString()

                dTableEncargantesTelefonos.Rows.Add(dRow)
            Next iNumeroEncargante

            ' Added after the loop; with zero encargantes the table is empty and contributes no
            ' row elements to the XML.
            dSetResult.Tables.Add(dTableEncargantesTelefonos)


        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Type 24 loader: fills eight tables, then builds the Clientes and ColegiadosXML tables from
    ''' EncargantesSinTfno and Colegiados before committing.
    ''' </summary>
    Private Sub ObtenDataSetXMLComunicacionEncargo(ByVal iObjetoUnico As Integer, ByRef dSetResult As DataSet)

        Dim dbCmdSelectColegiadosDocumento As IDbCommand
        Dim dbCmdSelectEncargantes As IDbCommand
        Dim dbCmdSelectFases As IDbCommand
        Dim dbCmdSelectAtributosExpediente As IDbCommand
        Dim dbCmdSelectTrabajoEncargo As IDbCommand
        Dim dbCmdSelectDatosTecnicos As IDbCommand
        Dim dbCmdSelectSituacion As IDbCommand
        Dim dbCmdSelectGestionCobro As IDbCommand


        Dim iIdExp As Integer
        Dim iIdDoc As Integer
        Dim dbConnLocal As IDbConnection
        Dim dbTransLocal As IDbTransaction


        Try

            iIdExp = CType(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectIdExpediente(iObjetoUnico)), Integer)
            iIdDoc = CType(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectIdDocumento(iObjetoUnico)), Integer)
            dbCmdSelectColegiadosDocumento = Consultas.dbCmdSelectXMLColegiadosDeDocumento(iIdExp, iIdDoc, TipoPresentador.COLEXIADO)
            ' Encargantes come from a different query than in the other loaders, one that includes
            ' the province. They are stored as "EncargantesSinTfno" because their phones are added
            ' later, in Clientes.
            dbCmdSelectEncargantes = Consultas.dbCmdSelectXMLDocumentosEncargantesProvincia(iIdExp, iIdDoc)
            dbCmdSelectFases = RegistroDocumental.Consultas.dbCmdSelectFasesDocumento(TipoFase.FDESARROLLO, iIdExp, iIdDoc)
            dbCmdSelectAtributosExpediente = RegistroDocumental.Consultas.dbCmdSelectAtributosDeExpediente(iIdExp, TipoFase.FDESARROLLO)
            dbCmdSelectTrabajoEncargo = Consultas.dbCmdSelectXMLExpedienteTipoTrabajoClaseEncargo(iIdExp)
            dbCmdSelectDatosTecnicos = RegistroDocumental.Consultas.dbCmdSelectDocumentoDatosTecnicos(iIdExp, iIdDoc)
            dbCmdSelectSituacion = Consultas.dbCmdSelectXMLSituacionDeExpediente(iIdExp)
            dbCmdSelectGestionCobro = Consultas.dbCmdSelectXMLColegiadosGestionCobro(iIdExp, iIdDoc)


            dbTransLocal = Database.Item("DBCentral").OpenTransaction
            dbConnLocal = dbTransLocal.Connection

            dbCmdSelectColegiadosDocumento.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectColegiadosDocumento, dSetResult, "Colegiados")

            dbCmdSelectEncargantes.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEncargantes, dSetResult, "EncargantesSinTfno")

            dbCmdSelectFases.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectFases, dSetResult, "Fases")

            dbCmdSelectAtributosExpediente.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAtributosExpediente, dSetResult, "Atributos")

            dbCmdSelectTrabajoEncargo.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTrabajoEncargo, dSetResult, "TrabajoEncargo")

            dbCmdSelectDatosTecnicos.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDatosTecnicos, dSetResult, "DatosTecnicos")

            dbCmdSelectSituacion.Transaction = dbTransLocal
            ' The expedient's situation rows are stored under the table name "Domicilio".
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectSituacion, dSetResult, "Domicilio")

            dbCmdSelectGestionCobro.Transaction = dbTransLocal
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectGestionCobro, dSetResult, "GestionCobro")

            ' Both helpers read tables filled above and use the same transaction, so they must run
            ' after those fills and before Commit; neither reads the other's output.
            ModificarTablaEncargantesRepresentantes(dbTransLocal, dSetResult, iIdExp, iIdDoc)
            ModificarTablaColegiados(dbTransLocal, dSetResult)


            dbTransLocal.Commit()

        Catch LogEx As Generic.Log.LogSavedException
            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            Throw LogEx
        Catch ex As Exception
            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTransLocal)
            Database.Item("DBCentral").CloseConnection(dbConnLocal)
            If Not dbCmdSelectColegiadosDocumento Is Nothing Then dbCmdSelectColegiadosDocumento.Dispose()
            If Not dbCmdSelectEncargantes Is Nothing Then dbCmdSelectEncargantes.Dispose()
            If Not dbCmdSelectFases Is Nothing Then dbCmdSelectFases.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Builds Clientes with one row per EncargantesSinTfno row: the encargante's fields and phone
    ''' and, when one exists, the first representative found for that encargante in this expedient
    ''' and document, with the representative's phone. Each encargante, and each representative
    ''' found, must have a phone row, or Rows(0) throws and the report fails.
    ''' </summary>
    Private Sub ModificarTablaEncargantesRepresentantes(ByRef dbTransLocal As IDbTransaction, ByRef dSetResult As DataSet, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim dbCmdSelectTelefono As IDbCommand
        Dim dbCmdSelectRepresentante As IDbCommand
        Dim dColumn As DataColumn
        Dim dRow As DataRow
        Dim dSetTelefonoEncargante As DataSet
        Dim dSetTelefonoRepresentante As DataSet
        Dim dSetRepresenante As DataSet
        Dim dTableEncargantesRepresentantes As DataTable
        Dim iNumeroEncargante As Integer

        Try

            dSetTelefonoEncargante = New DataSet
            dSetRepresenante = New DataSet
            dSetTelefonoRepresentante = New DataSet

            ' These twelve string columns are everything the template receives for each client.
            dTableEncargantesRepresentantes = New DataTable("Clientes")
            AñadirColumnaATabla(dTableEncargantesRepresentantes, "nombreencargante", "System.String")
            AñadirColumnaATabla(dTableEncargantesRepresentantes, "nifencargante", "System.String")
            AñadirColumnaATabla(dTableEncargantesRepresentantes, "domicilioencargante", "System.String")
            AñadirColumnaATabla(dTableEncargantesRepresentantes, "cpencargante", "System.String")
            AñadirColumnaATabla(dTableEncargantesRepresentantes, "municipioencargante", "System.String")
            AñadirColumnaATabla(dTableEncargantesRepresentantes, "provinciaencargante", "System.String")
            AñadirColumnaATabla(dTableEncargantesRepresentantes, "telefonoencargante", "System.String")
            AñadirColumnaATabla(dTableEncargantesRepresentantes, "nombrerepresentante", "System.String")
            AñadirColumnaATabla(dTableEncargantesRepresentantes, "nifrepresentante", "System.String")
            AñadirColumnaATabla(dTableEncargantesRepresentantes, "domiciliorepresentante", "System.String")
            AñadirColumnaATabla(dTableEncargantesRepresentantes, "cprepresentante", "System.String")
            AñadirColumnaATabla(dTableEncargantesRepresentantes, "telefonorepresentante", "System.String")

            For iNumeroEncargante = 0 To dSetResult.Tables("EncargantesSinTfno").Rows.Count() - 1

                dRow = dTableEncargantesRepresentantes.NewRow

                dRow("nombreencargante") = dSetResult.Tables("EncargantesSinTfno").Rows(iNumeroEncargante)("nome").ToString()
                dRow("nifencargante") = dSetResult.Tables("EncargantesSinTfno").Rows(iNumeroEncargante)("NIF").ToString()
                dRow("domicilioencargante") = dSetResult.Tables("EncargantesSinTfno").Rows(iNumeroEncargante)("Domicilio").ToString()
                dRow("cpencargante") = dSetResult.Tables("EncargantesSinTfno").Rows(iNumeroEncargante)("cp").ToString()
                dRow("municipioencargante") = dSetResult.Tables("EncargantesSinTfno").Rows(iNumeroEncargante)("municipio").ToString()
                dRow("provinciaencargante") = dSetResult.Tables("EncargantesSinTfno").Rows(iNumeroEncargante)("provincia").ToString()

                ' dbCmdSelectTelefono is reassigned again below for the representative's phone, so
                ' each lookup gets its own command.
                dbCmdSelectTelefono = Consultas.dbCmdSelectXMLTelefonoEntidad(CInt(dSetResult.Tables("EncargantesSinTfno").Rows(iNumeroEncargante)("id_entidad")))
                dbCmdSelectTelefono.Transaction = dbTransLocal
                dSetTelefonoEncargante.Clear()
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTelefono, dSetTelefonoEncargante, "TelefonoEncargante")
                dRow("telefonoencargante") = dSetTelefonoEncargante.Tables(0).Rows(0)("telefono").ToString()

                ' The representative is looked up per encargante entity, within the expedient and
                ' document passed in.
                dbCmdSelectRepresentante = Consultas.dbCmdSelectXMLRepresentanteDeEncargante(iIdExpediente, iIdDocumento, CInt(dSetResult.Tables("EncargantesSinTfno").Rows(iNumeroEncargante)("id_entidad")))
                dbCmdSelectRepresentante.Transaction = dbTransLocal
                dSetRepresenante.Clear()
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectRepresentante, dSetRepresenante, "Representante")

                ' With no representative, the five representative columns stay DBNull; GetXml
                ' omits those, so that client's XML has no representative elements.
                If dSetRepresenante.Tables(0).Rows.Count > 0 Then
                    dRow("nombrerepresentante") = dSetRepresenante.Tables(0).Rows(0)("nome").ToString()
                    dRow("nifrepresentante") = dSetRepresenante.Tables(0).Rows(0)("NIF").ToString()
                    dRow("domiciliorepresentante") = dSetRepresenante.Tables(0).Rows(0)("domicilio").ToString()
                    dRow("cprepresentante") = dSetRepresenante.Tables(0).Rows(0)("cp").ToString()
                    dbCmdSelectTelefono = Consultas.dbCmdSelectXMLTelefonoEntidad(CInt(dSetRepresenante.Tables(0).Rows(0)("id_entidad")))
                    dbCmdSelectTelefono.Transaction = dbTransLocal
                    dSetTelefonoRepresentante.Clear()
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTelefono, dSetTelefonoRepresentante, "TelefonoRepresentante")
                    dRow("telefonorepresentante") = dSetTelefonoRepresentante.Tables(0).Rows(0)("telefono").ToString()
                Else
                End If

                dTableEncargantesRepresentantes.Rows.Add(dRow)

            Next iNumeroEncargante

            ' Added once per call; a second call on the same DataSet would throw because a table
            ' named Clientes would already exist.
            dSetResult.Tables.Add(dTableEncargantesRepresentantes)


        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Builds ColegiadosXML from Colegiados: the name, id_colegiado_actual as the number, the first
    ''' phone (which must exist), and nif, domicile and postcode from a separate domicile query when
    ''' that query returns rows.
    ''' </summary>
    Private Sub ModificarTablaColegiados(ByRef dbTransLocal As IDbTransaction, ByRef dSetResult As DataSet)
        Dim dbCmdSelectTelefono As IDbCommand
        Dim dbCmdSelectDomicilio As IDbCommand
        Dim dColumn As DataColumn
        Dim dRow As DataRow
        Dim dSetTelefonoColegiado As DataSet
        Dim dSetDomicilioColegiado As DataSet
        Dim dTableColegiado As DataTable
        Dim iNumeroEncargante As Integer

        Try

            dSetTelefonoColegiado = New DataSet
            dSetDomicilioColegiado = New DataSet

            dTableColegiado = New DataTable("ColegiadosXML")
            AñadirColumnaATabla(dTableColegiado, "nombrecolegiado", "System.String")
            AñadirColumnaATabla(dTableColegiado, "numerocolegiado", "System.String")
            AñadirColumnaATabla(dTableColegiado, "nifcolegiado", "System.String")
            AñadirColumnaATabla(dTableColegiado, "domiciliocolegiado", "System.String")
            AñadirColumnaATabla(dTableColegiado, "cpcolegiado", "System.String")
            AñadirColumnaATabla(dTableColegiado, "telefonocolegiado", "System.String")

            For iNumeroEncargante = 0 To dSetResult.Tables("Colegiados").Rows.Count() - 1

                dRow = dTableColegiado.NewRow

                dRow("nombrecolegiado") = dSetResult.Tables("Colegiados").Rows(iNumeroEncargante)("nombre").ToString()
                ' The number column is filled from id_colegiado_actual.
                dRow("numerocolegiado") = dSetResult.Tables("Colegiados").Rows(iNumeroEncargante)("id_colegiado_actual").ToString()

                dbCmdSelectTelefono = Consultas.dbCmdSelectXMLTelefonoEntidad(CInt(dSetResult.Tables("Colegiados").Rows(iNumeroEncargante)("id_entidad")))
                dbCmdSelectTelefono.Transaction = dbTransLocal
                dSetTelefonoColegiado.Clear()
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTelefono, dSetTelefonoColegiado, "TelefonoColegiado")
                dRow("telefonocolegiado") = dSetTelefonoColegiado.Tables(0).Rows(0)("telefono").ToString()

                ' The nif comes from this domicile query, not from the Colegiados table.
                dbCmdSelectDomicilio = Consultas.dbCmdSelectXMLDomiclioColegiado(CInt(dSetResult.Tables("Colegiados").Rows(iNumeroEncargante)("id_entidad")))
                dbCmdSelectDomicilio.Transaction = dbTransLocal
                dSetDomicilioColegiado.Clear()
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDomicilio, dSetDomicilioColegiado, "Domicilio")

                ' When the query finds no domicile row, nif, domicilio and cp stay DBNull and are
                ' left out of the XML.
                If dSetDomicilioColegiado.Tables(0).Rows.Count > 0 Then
                    dRow("nifcolegiado") = dSetDomicilioColegiado.Tables(0).Rows(0)("nif").ToString()
                    dRow("domiciliocolegiado") = dSetDomicilioColegiado.Tables(0).Rows(0)("domicilio").ToString()
                    dRow("cpcolegiado") = dSetDomicilioColegiado.Tables(0).Rows(0)("cp").ToString()
                Else
                End If

                dTableColegiado.Rows.Add(dRow)

            Next iNumeroEncargante

            dSetResult.Tables.Add(dTableColegiado)


        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Adds a column whose type is resolved by name with Type.GetType, so the string must be a full
    ''' type name such as "System.String". A column name already in the table makes Add throw, and
    ''' that error is logged and rethrown as a LogSavedException.
    ''' </summary>
    Private Sub AñadirColumnaATabla(ByRef dTable As DataTable, ByVal sNombreColumna As String, ByVal sTipoColumna As String)
        Try
            Dim dColumn As New DataColumn
            dColumn.DataType = System.Type.GetType(sTipoColumna)
            dColumn.ColumnName = sNombreColumna
            dTable.Columns.Add(dColumn)
        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region
End Class
