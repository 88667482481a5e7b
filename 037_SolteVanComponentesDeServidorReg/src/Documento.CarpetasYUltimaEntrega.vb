' Part of Documento that answers questions about a document's folder and its latest delivery, and
' rewrites equal percentage shares for a document's commissioning parties and professionals. Most
' lookups follow one path: a dbCmd helper builds a command, it runs against the DBCentral database
' through Database.Item, and the result is read as a DataSet, a DataTable or a scalar. The folder
' checks start from a workflow object id and resolve it to an expediente, a document and a format
' treatment. They then load the folder's documents by folder id or by folder name, and query the
' states of each other document in it. In every method, errors raised in the body are logged once
' through Server.LogServer and reach the caller as a LogSavedException, while one that was already
' logged passes straight through. The percentage updates either join a transaction the caller
' passes in or open, commit and close their own on DBCentral.
Imports System.Data
Imports System.Web
Imports Itextsharp.text
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Databases
Imports Generic.Log
Imports ZipForge
Imports Generic
Imports Generic.Reports
Imports Generic.WorkFlow
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

    ''' <summary>
    ''' Registers a workflow object in its initial process inside the caller's transaction, so the
    ''' insert commits or rolls back together with the caller's other work on that transaction.
    ''' </summary>
    Public Sub InsertarDocumentoEnWorkFlow(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdObjetoWorkFlow As Integer, ByVal iEstado As Integer, _
                                             ByVal iGrafo As Integer)
        Try
            'Llamada al WorkFlow
            Dim oWorkFlow As New WorkFlowEngine
            ' dbProvider is assigned through the type name, so it is shared by all WorkFlowEngine
            ' instances. It is set before each call so the engine targets DBCentral regardless of
            ' what another caller left there.
            WorkFlowEngine.dbProvider = "DBCentral"
            oWorkFlow.InsertObjectInitialProcess(dbTrans, iIdObjetoWorkFlow, iEstado, iGrafo)
        Catch eLogSaved As LogSavedException
            ' An exception that has already been logged is rethrown unchanged, so a failure deep
            ' in a call chain is written to the log only once.
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Any other exception is logged here and replaced by a bare LogSavedException, so the
            ' caller no longer receives the original exception object.
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same as the overload above but without a transaction argument, so the workflow engine
    ''' handles the insert on its own rather than within a caller's unit of work.
    ''' </summary>
    Public Sub InsertarDocumentoEnWorkFlow(ByVal iIdObjetoWorkFlow As Integer, ByVal iEstado As Integer, ByVal iGrafo As Integer)
        Try
            'Llamada al WorkFlow
            Dim oWorkFlow As New WorkFlowEngine
            WorkFlowEngine.dbProvider = "DBCentral"
            oWorkFlow.InsertObjectInitialProcess(iIdObjetoWorkFlow, iEstado, iGrafo)
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    'Función que devuelve el número de archivos contenidos en el último envío de un documento
    Public Function DameArchivosDeDocumentoUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        ' Counts the files recorded under the folder of the document's latest delivery, using the
        ' same path construction as the two functions that follow.
        Dim oDocumento As EstructuraDocumental = Nothing
        Dim sRutaDeUltEnvioDeDoc As String
        Dim odbCmd As IDbCommand = Nothing
        Dim sUltimaEntrega As String
        Dim sPrefijoDeCarpetas As String

        Try
            oDocumento = New EstructuraDocumental
            Dim iNumeroDeArchivos As Integer
            Dim dSet As New DataSet


            sUltimaEntrega = oDocumento.DameUltimaEntrega(iIdExpediente, iIdDocumento)
            sPrefijoDeCarpetas = sCodigoExpedienteFromIdExpediente(iIdExpediente)
            ' Paths are stored as prefix\document\delivery\ with a trailing backslash. For
            ' example, prefix X, document 45 and delivery 3 give X\45\3\, and the trailing
            ' separator stops document 4 from also matching document 45.
            sRutaDeUltEnvioDeDoc = sPrefijoDeCarpetas + "\" + CStr(iIdDocumento) + "\" + sUltimaEntrega + "\"
            ' The command already selects by this path, and the count below filters the returned
            ' rows again by prefix.
            odbCmd = dbCmdSelectArchivos(sRutaDeUltEnvioDeDoc)
            Database.Item("DBCentral").GetDataSetFromQuery(odbCmd, dSet, "Contador")

            ' The DataTable filter uses LIKE with a trailing %, so it counts every row whose Ruta
            ' starts with the delivery path, including files in subfolders. For example, rows
            ' X\45\3\a.pdf and X\45\3\planos\b.dwg both count, giving 2.
            iNumeroDeArchivos = dSet.Tables(0).Select("Ruta like '" + sRutaDeUltEnvioDeDoc + "%'").Length
            Return iNumeroDeArchivos

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oDocumento Is Nothing Then oDocumento = Nothing
            If Not odbCmd Is Nothing Then
                ' The command is disposed in Finally, so it is released whether the query
                ' succeeded or threw.
                odbCmd.Dispose()
                odbCmd = Nothing
            End If
        End Try
    End Function

    'Función que devuelve los archivos que contiene el último envío de un documento
    Public Function DameArchivosDeUltEntDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataRow()
        ' Returns the file rows of the latest delivery instead of their count. The path is built
        ' and the query runs exactly as in DameArchivosDeDocumentoUltimaEntrega.
        Dim oDocumento As EstructuraDocumental = Nothing
        Dim sRutaDeUltEnvioDeDoc As String
        Dim odbCmd As IDbCommand = Nothing
        Dim sUltimaEntrega As String
        Dim sPrefijoDeCarpetas As String

        Try
            oDocumento = New EstructuraDocumental
            Dim iNumeroDeArchivos As Integer
            Dim dSet As New DataSet

            sUltimaEntrega = oDocumento.DameUltimaEntrega(iIdExpediente, iIdDocumento)
            sPrefijoDeCarpetas = sCodigoExpedienteFromIdExpediente(iIdExpediente)
            sRutaDeUltEnvioDeDoc = sPrefijoDeCarpetas + "\" + CStr(iIdDocumento) + "\" + sUltimaEntrega + "\"
            odbCmd = dbCmdSelectArchivos(sRutaDeUltEnvioDeDoc)
            Database.Item("DBCentral").GetDataSetFromQuery(odbCmd, dSet, "Contador")

            Dim DR() As DataRow

            ' Only rows whose ruta is not the empty string are returned. The result is a plain
            ' DataRow array that is still attached to the DataSet's table.
            DR = dSet.Tables(0).Select("ruta<>''")

            Return DR

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oDocumento Is Nothing Then oDocumento = Nothing
            If Not odbCmd Is Nothing Then
                odbCmd.Dispose()
                odbCmd = Nothing
            End If
        End Try
    End Function

    'Función que devuelve los archivos que contiene el último envío de un documento en una carpeta determinada
    Public Function DameArchivosDeDocumentoUltEntregaEnDir(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                           ByVal sDirectorio As String) As DataTable
        ' Narrows the latest-delivery lookup to one subdirectory inside that delivery. The caller
        ' passes sDirectorio as a bare folder name, without separators.
        Dim oDocumento As EstructuraDocumental = Nothing
        Dim sRutaDeUltEnvioDeDoc As String
        Dim odbCmd As IDbCommand = Nothing

        Try
            oDocumento = New EstructuraDocumental
            Dim dSet As New DataSet
            Dim sUltimaEntrega As String = oDocumento.DameUltimaEntrega(iIdExpediente, iIdDocumento)
            Dim sPrefijoDeCarpetas As String = sCodigoExpedienteFromIdExpediente(iIdExpediente)
            ' For example, prefix X, document 45, delivery 3 and directory planos give
            ' X\45\3\planos\, so only files under that folder are selected.
            sRutaDeUltEnvioDeDoc = sPrefijoDeCarpetas + "\" + CStr(iIdDocumento) + "\" + sUltimaEntrega + "\" + sDirectorio + "\"
            odbCmd = dbCmdSelectArchivos(sRutaDeUltEnvioDeDoc)
            Database.Item("DBCentral").GetDataSetFromQuery(odbCmd, dSet, "Contador")

            ' The whole first table is returned with no further row filtering, unlike the two
            ' sibling functions.
            Return dSet.Tables(0)

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oDocumento Is Nothing Then oDocumento = Nothing
            If Not odbCmd Is Nothing Then
                odbCmd.Dispose()
                odbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True when some other document in the same folder as the workflow's document is
    ''' marked PreparadoParaRetirar but has no Retirado state. When the workflow id finds no row,
    ''' the function returns the default False.
    ''' </summary>
    Public Function bDimeSiHayDocsPreparadosParaRetirarSinRetirarEnCarpeta(ByVal iIdObjetoWorkflow As Integer) As Boolean
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim iIdCarpeta As Integer
        Dim dSet As DataSet = Nothing
        Dim odbCmd As IDbCommand = Nothing
        Dim bDocsRetirarSinRetirar As Boolean
        Dim sCarpeta As String
        Dim dTableDocsCarpeta As DataTable
        Dim i As Integer
        Dim odbCmdEstados As IDbCommand

        Try
            dSet = New DataSet
            odbCmd = dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(odbCmd, dSet, "InfoFromWorkflow")

            If dSet.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                ' The first row of the workflow lookup supplies the expediente, the document and
                ' the format treatment that decides how the folder is found.
                iIdExpediente = dSet.Tables("InfoFromWorkflow").Rows(0)("id_expediente")
                iIdDocumento = dSet.Tables("InfoFromWorkflow").Rows(0)("id_documento")
                Dim iIdTratamientoFormato As TiposFormatos = dSet.Tables("InfoFromWorkflow").Rows(0)("id_tratamiento_Formato")

                'Sacamos la carpeta a la que pertenece el documento
                iIdCarpeta = DameCarpetaDeDocumento(iIdExpediente, iIdDocumento)

                'y sacamos todas las páginas de la carpeta
                If iIdTratamientoFormato = TiposFormatos.Tramitado Then
                    ' Processed folders are looked up by numeric folder id.
                    dTableDocsCarpeta = DameDocumentosDeCarpeta(iIdExpediente, iIdCarpeta)
                ElseIf iIdTratamientoFormato = TiposFormatos.NoTramitado Then
                    ' Unprocessed folders are matched by folder name, so the name-based overload
                    ' of DameDocumentosDeCarpeta is used instead.
                    sCarpeta = DameNombreCarpetaDeDocumento(iIdExpediente, iIdDocumento)
                    dTableDocsCarpeta = DameDocumentosDeCarpeta(iIdExpediente, sCarpeta)
                End If
            

                'Por cada uno de los documentos miramos si está como PreparadoParaRetirar, pero no se ha Retirado
                For i = 0 To dTableDocsCarpeta.Rows.Count - 1
                    ' The document attached to the workflow object is skipped, so only its
                    ' siblings in the folder are checked.
                    If iIdDocumento <> dTableDocsCarpeta.Rows(i)("id_documento") Then
                        ' dbCmdSelectEstadosDocumentos returns a count of matching states, and a
                        ' count above zero means the document has reached PreparadoParaRetirar at
                        ' some point.
                        If Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelectEstadosDocumentos(iIdExpediente, CType(dTableDocsCarpeta.Rows(i)("id_documento"), Integer), New Constantes.EstadosDocumento() {EstadosDocumento.PreparadoParaRetirar})) > 0 Then
                            ' A zero count for Retirado means the document was prepared but never
                            ' withdrawn. The flag stays True once set, although the loop keeps
                            ' running over the remaining rows.
                            If Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelectEstadosDocumentos(iIdExpediente, CType(dTableDocsCarpeta.Rows(i)("id_documento"), Integer), New Constantes.EstadosDocumento() {EstadosDocumento.Retirado})) = 0 Then
                                bDocsRetirarSinRetirar = True
                            End If
                        End If
                    End If

                Next

            End If

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            odbCmd = Nothing
            odbCmdEstados = Nothing
            dSet = Nothing
        End Try

        Return bDocsRetirarSinRetirar

    End Function

    ''' <summary>
    ''' Returns True when some other document in the folder is Tramitado, has not reached
    ''' PreparadoParaRetirar, and has economic amounts according to ConceptosEconomicos. It resolves
    ''' the document and its folder the same way as the previous function.
    ''' </summary>
    Public Function bHayDocumentosEnCarpetaTramitadosSinPrepararParaRetirarConCantidadesEconomicas(ByVal iIdObjetoWorkflow As Integer) As Boolean
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim iIdCarpeta As Integer
        Dim dSet As DataSet
        Dim bDocsConCantEconomicas As Boolean
        Dim sCarpeta As String
        Dim dTableDocsCarpeta As DataTable
        Dim i As Integer
        Dim odbCmd As IDbCommand = Nothing
        Dim odbCmdEstados As IDbCommand
        Dim oConceptoEconomico As ConceptosEconomicos

        Try
            dSet = New DataSet
            odbCmd = dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(odbCmd, dSet, "InfoFromWorkflow")

            If dSet.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                oConceptoEconomico = New ConceptosEconomicos
                ' Tables(0) is the InfoFromWorkflow table, the only table in this freshly created
                ' DataSet.
                iIdExpediente = dSet.Tables(0).Rows(0)("id_expediente")
                iIdDocumento = dSet.Tables(0).Rows(0)("id_documento")
                Dim iIdTratamientoFormato As TiposFormatos = dSet.Tables(0).Rows(0)("id_tratamiento_Formato")

                'Sacamos la carpeta a la que pertenece el documento
                iIdCarpeta = DameCarpetaDeDocumento(iIdExpediente, iIdDocumento)
                'y sacamos todas las páginas de la carpeta
                If iIdTratamientoFormato = TiposFormatos.Tramitado Then
                    dTableDocsCarpeta = DameDocumentosDeCarpeta(iIdExpediente, iIdCarpeta)
                ElseIf iIdTratamientoFormato = TiposFormatos.NoTramitado Then
                    sCarpeta = DameNombreCarpetaDeDocumento(iIdExpediente, iIdDocumento)
                    dTableDocsCarpeta = DameDocumentosDeCarpeta(iIdExpediente, sCarpeta)
                End If


                'Por cada uno de los documentos miramos si está como Tramitado, pero no como PreparadoParaRetirar
                For i = 0 To dTableDocsCarpeta.Rows.Count - 1
                    If iIdDocumento <> dTableDocsCarpeta.Rows(i)("id_documento") Then
                        ' The three checks are nested, so the economic-amount query runs only for
                        ' documents that are Tramitado but not yet PreparadoParaRetirar. This
                        ' keeps the more expensive lookup to the fewest documents.
                        If Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelectEstadosDocumentos(iIdExpediente, CType(dTableDocsCarpeta.Rows(i)("id_documento"), Integer), New Constantes.EstadosDocumento() {EstadosDocumento.Tramitado})) > 0 Then

                            If Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelectEstadosDocumentos(iIdExpediente, CType(dTableDocsCarpeta.Rows(i)("id_documento"), Integer), New Constantes.EstadosDocumento() {EstadosDocumento.PreparadoParaRetirar})) = 0 Then
                                If oConceptoEconomico.bHayCantidadesEconomicasEnDocumento(iIdExpediente, CType(dTableDocsCarpeta.Rows(i)("id_documento"), Integer)) Then
                                    bDocsConCantEconomicas = True
                                End If
                            End If
                        End If
                    End If
                Next
            End If

        Catch eLogSaved As LogSavedException
            ' The flag is reset before rethrowing, but the function exits through the exception
            ' and never returns it.
            bDocsConCantEconomicas = False
            Throw eLogSaved
        Catch ex As Exception
            bDocsConCantEconomicas = False
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            odbCmd = Nothing
            odbCmdEstados = Nothing
            dSet = Nothing
            oConceptoEconomico = Nothing
        End Try

        Return bDocsConCantEconomicas

    End Function

    'Devuelve el profesional, el colegiado y el encargante que se materializan en el documento
    Public Function dSetGetDatosPegatinaVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        ' Builds the DataSet used for the visa sticker. It holds the work addresses, the
        ' document's colegiados, the expediente, the document, its encargantes and a summary of
        ' technical data, contributions and fees.
        Dim odbCmdExptes, odbCmdDoc, odbCmdColegiado, odbCmdEncargante As IDbCommand
        Dim DSet As DataSet
        Dim iTipoDireccion As Integer

        Try
            DSet = New DataSet
            Dim oExpediente As New Expediente

            ' The value 2 is passed through to GetDireccionesExpediente as the address type to
            ' load.
            iTipoDireccion = 2

            'Añadimos las direcciones de los trabajos
            oExpediente.GetDireccionesExpediente(iIdExpediente, DSet, iTipoDireccion)


            odbCmdExptes = dbCmdSelectExpedientes(iIdExpediente)
            odbCmdDoc = dbCmdSelectDocumento(iIdExpediente, iIdDocumento)
            ' Copy is needed because a DataTable that already belongs to another DataSet cannot be
            ' added to a second one. Passing Nothing as the first argument means no transaction.
            DSet.Tables.Add(DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento).Tables(0).Copy)

            odbCmdEncargante = dbCmdSelectEncargantesDocumento(iIdExpediente, iIdDocumento, False)

            ' Each query fills its own named table, so consumers find the data by the names
            ' Expediente, Documento and Encargantes.
            Database.Item("DBCentral").GetDataSetFromQuery(odbCmdExptes, DSet, "Expediente")
            Database.Item("DBCentral").GetDataSetFromQuery(odbCmdDoc, DSet, "Documento")
            Database.Item("DBCentral").GetDataSetFromQuery(odbCmdEncargante, DSet, "Encargantes")

            DSet.Tables.Add(dTableGetResumenDatosTecnicosAportacionesMinutasEnDocumento(iIdExpediente, iIdDocumento))

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

        ' The Finally block is empty, so none of the commands built here are disposed by this
        ' function.
        Return DSet

    End Function

    'Función que devuelve la carpeta a la que pertenece un documento
    Public Function DameCarpetaDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        ' Reads the folder id as a single scalar from the query and returns it as an Integer.
        Dim odbCmd As IDbCommand = Nothing
        Try
            Dim iIdCarpeta As Integer
            Dim dSet As New DataSet

            odbCmd = dbCmdSelectCarpetaDeDocumento(iIdExpediente, iIdDocumento)
            iIdCarpeta = Database.Item("DBCentral").GetScalarFromQuery(odbCmd)

            Return iIdCarpeta

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not odbCmd Is Nothing Then odbCmd.Dispose()
        End Try
    End Function

    'Función que devuelve los documentos que contiene una carpeta
    Public Function DameDocumentosDeCarpeta(ByVal iIdExpediente As Integer, ByVal iIdCarpeta As Integer) As DataTable
        ' Loads the documents of a folder identified by its id. The callers above read
        ' id_documento from each returned row.
        Dim odbCmd As IDbCommand = Nothing
        Dim dSet As DataSet

        Try
            dSet = New DataSet
            odbCmd = dbCmdSelectDocumentosDeCarpeta(iIdExpediente, iIdCarpeta)
            Database.Item("DBCentral").GetDataSetFromQuery(odbCmd, dSet, "DocumentosCarpeta")

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not odbCmd Is Nothing Then odbCmd.Dispose()
        End Try

        ' The DataSet is new, so Tables(0) is the DocumentosCarpeta table just filled.
        Return dSet.Tables(0)
    End Function

    ''' <summary>
    ''' Overload that finds the folder by name, used for unprocessed folders whose documents are
    ''' grouped by folder name rather than id.
    ''' </summary>
    Public Function DameDocumentosDeCarpeta(ByVal iIdExpediente As Integer, ByVal sCarpeta As String) As DataTable
        Dim odbCmd As IDbCommand = Nothing
        Dim dSet As DataSet

        Try
            dSet = New DataSet
            odbCmd = dbCmdSelectDocumentosDeCarpeta(iIdExpediente, sCarpeta)
            Database.Item("DBCentral").GetDataSetFromQuery(odbCmd, dSet, "DocumentosCarpeta")

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not odbCmd Is Nothing Then odbCmd.Dispose()
        End Try

        Return dSet.Tables(0)
    End Function
    'Añadimos de la misma manera que en el método dSetGetDocsColDadosDeLibFinal
    'No optimizado a conciencia, no tenemos tiempo.
    Public Function DameDocumentosDelColegiado(ByVal dTableDocumentos As DataTable, ByVal iIdColegiado As Integer) As DataSet
        ' Filters a list of expediente and document pairs down to those in which the given
        ' colegiado takes part, either directly or through a society.
        Dim sIdExptes_IdDocsColegiado As String
        Dim dSetResultado As DataSet
        Dim odbCmd As IDbCommand = Nothing
        Dim drExpte_Doc As DataRow
        Dim sCadena As String
        Try
            dSetResultado = New DataSet

            'Formamos una cadena sobre la que hacer filtro
            For Each drExpte_Doc In dTableDocumentos.Rows
                ' Each row becomes a quoted pair followed by a comma. For example, rows (10,1) and
                ' (10,2) give '10,1','10,2', once the final comma is cut below.
                sCadena &= "'" & drExpte_Doc("id_Expediente") & "," & drExpte_Doc("id_Documento") & "',"
            Next

            ' With no input rows, sCadena is still Nothing, which VB compares equal to the empty
            ' string. The Substring call is therefore skipped, and Nothing is passed to the query
            ' helpers.
            If sCadena <> "" Then
                sCadena = sCadena.Substring(0, sCadena.Length - 1)
            End If

            'Sacamos los docs del colegiado
            'Por aquí solo entrarán proyectos o colegiados de sociedades.

            odbCmd = dbCmdSelectColegiadosEnDocumentos(sCadena, iIdColegiado)
            ' Both queries load into the same table name, DocumentosColegiado, so direct
            ' participation and participation through a society end up under one name in the
            ' result.
            Database.Item("DBCentral").GetDataSetFromQuery(odbCmd, dSetResultado, "DocumentosColegiado")
            odbCmd = dbCmdSelectColegiadosDeSociedadesEnDocumentos(sCadena, iIdColegiado)
            Database.Item("DBCentral").GetDataSetFromQuery(odbCmd, dSetResultado, "DocumentosColegiado")

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            odbCmd = Nothing
        End Try

        Return dSetResultado

    End Function


    'Función que devuelve el nombre de la carpeta(no tramitada) al que pertenece un documento
    Public Function DameNombreCarpetaDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String
        ' Returns the folder name used for unprocessed folders. The callers pass it to the string
        ' overload of DameDocumentosDeCarpeta.
        Dim odbCmd As IDbCommand = Nothing
        Try
            Dim sNombreCarpeta As String
            Dim dSet As New DataSet

            odbCmd = dbCmdSelectNombreCarpetaDeDocumento(iIdExpediente, iIdDocumento)
            sNombreCarpeta = Database.Item("DBCentral").GetScalarFromQuery(odbCmd)
            Return sNombreCarpeta

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not odbCmd Is Nothing Then odbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Gives every encargante of the document the same percentage, 100 divided by their count. For
    ''' example, 3 encargantes get about 33.333334 each, since the value is held as a Single.
    ''' </summary>
    Public Sub ActualizaPorcentajeEquitativoEncargantes(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String)
        Dim dSet As DataSet
        Dim odbCmd As IDbCommand = Nothing
        Dim iIndice As Integer
        Dim fPorcentaje As Single

        Dim sUpdateAuditValues As String
        Dim oDbTransaction As IDbTransaction = Nothing
        Dim oDbConnection As IDbConnection = Nothing

        Try

            ' The user name feeds the audit column values appended to each UPDATE, and those
            ' values are added only when the audit columns exist.
            Dim oParameterValues() As Object = {sUsuario}
            sUpdateAuditValues = ""
            If Audit.IsAuditColumnsPresent() Then
                sUpdateAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oParameterValues)
            End If

            ' The encargantes are read using the caller's transaction, if there is one, before any
            ' transaction of this method is opened.
            dSet = DameEncargantesDeDocumento(dbtrans, iIdExpediente, iIdDocumento, True)

            ' Each row gets the same share. With no rows the update loop below never runs, so
            ' nothing is written.
            fPorcentaje = 100 / dSet.Tables(0).Rows.Count

            ' When the caller passes no transaction, this method owns one. It commits it, rolls it
            ' back on error and closes it together with its connection. A transaction passed in is
            ' left for the caller to finish.
            If dbtrans Is Nothing Then
                oDbTransaction = Database.Item("DBCentral").OpenTransaction
            Else
                oDbTransaction = dbtrans
            End If
            oDbConnection = oDbTransaction.Connection

            For iIndice = 0 To dSet.Tables(0).Rows.Count - 1
                ' The first column of each encargante row is the key passed to the update command.
                odbCmd = dbCmdUpdatePorcentajeEncargante(iIdExpediente, iIdDocumento, dSet.Tables(0).Rows(iIndice)(0), fPorcentaje, sUpdateAuditValues)
                odbCmd.Transaction = oDbTransaction
                Database.Item("DBCentral").ExecuteQuery(odbCmd)
            Next

            If dbtrans Is Nothing Then
                oDbTransaction.Commit()
            End If

        Catch eLogSaved As LogSavedException
            If dbtrans Is Nothing Then
                If Not oDbTransaction Is Nothing Then oDbTransaction.Rollback()
            End If
            Throw eLogSaved
        Catch ex As Exception
            If dbtrans Is Nothing Then
                If Not oDbTransaction Is Nothing Then oDbTransaction.Rollback()
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbtrans Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(oDbTransaction)
                Database.Item("DBCentral").CloseConnection(oDbConnection)
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Spreads 100 percent equally across only the architects among the document's professionals,
    ''' leaving other professional types untouched. For example, 2 architects and 1 other
    ''' professional give each architect 50.
    ''' </summary>
    Public Sub ActualizaPorcentajeEquitativoProfesionales(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String)
        Dim dSet As DataSet
        Dim odbCmd As IDbCommand = Nothing
        Dim iIndice As Integer
        Dim fPorcentaje As Single
        Dim iNumArquitectos As Integer

        Dim sUpdateAuditValues As String
        Dim oDbTransaction As IDbTransaction = Nothing
        Dim oDbConnection As IDbConnection = Nothing

        Try

            Dim oParameterValues() As Object = {sUsuario}
            sUpdateAuditValues = ""
            If Audit.IsAuditColumnsPresent() Then
                sUpdateAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oParameterValues)
            End If

            dSet = DameProfesionalesDeDocumento(dbtrans, iIdExpediente, iIdDocumento)

            For Each DR As DataRow In dSet.Tables(0).Rows
                If DR("id_tipo_profesional") = TiposProfesionales.Arquitecto Then
                    iNumArquitectos = iNumArquitectos + 1
                End If
            Next

            ' With no architects the share stays 0, and the loop below updates nothing because it
            ' only touches architect rows.
            If iNumArquitectos > 0 Then fPorcentaje = 100 / iNumArquitectos

            ' Transaction ownership follows the same rule as
            ' ActualizaPorcentajeEquitativoEncargantes: the method commits, rolls back and closes
            ' only a transaction it opened itself.
            If dbtrans Is Nothing Then
                oDbTransaction = Database.Item("DBCentral").OpenTransaction
            Else
                oDbTransaction = dbtrans
            End If
            oDbConnection = oDbTransaction.Connection

            For iIndice = 0 To dSet.Tables(0).Rows.Count - 1
                ' Rows are filtered again by professional type, so the share computed from the
                ' architect count is written only to architects.
                If dSet.Tables(0).Rows(iIndice)("id_tipo_profesional") = TiposProfesionales.Arquitecto Then
                    odbCmd = dbCmdUpdatePorcentajeProfesional(iIdExpediente, iIdDocumento, dSet.Tables(0).Rows(iIndice)(0), fPorcentaje, sUpdateAuditValues)
                    odbCmd.Transaction = oDbTransaction
                    Database.Item("DBCentral").ExecuteQuery(odbCmd)
                End If

            Next

            If dbtrans Is Nothing Then
                oDbTransaction.Commit()
            End If

        Catch eLogSaved As LogSavedException
            If dbtrans Is Nothing Then
                If Not oDbTransaction Is Nothing Then oDbTransaction.Rollback()
            End If
            Throw eLogSaved
        Catch ex As Exception
            If dbtrans Is Nothing Then
                If Not oDbTransaction Is Nothing Then oDbTransaction.Rollback()
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbtrans Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(oDbTransaction)
                Database.Item("DBCentral").CloseConnection(oDbConnection)
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Convenience overload that calls the five-argument version with Nothing as its first and last
    ''' arguments.
    ''' </summary>
    Public Sub ActualizaPorcentajeEquitativoColegiados(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String)
        Try
            ActualizaPorcentajeEquitativoColegiados(Nothing, iIdExpediente, iIdDocumento, sUsuario, Nothing)
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


End Class
