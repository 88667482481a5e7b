' Reads and writes the data behind a document in the "DBCentral" database: links to related
' documents, the document's numbered incidents, its acceptance flag and the highest phase of its
' file. Each method builds an IDbCommand with a dbCmd... helper, runs it through
' Database.Item("DBCentral") and disposes it in Finally. Any failure reaches the caller as a
' LogSavedException: one that is already of that type is rethrown unchanged, and any other is
' first passed to SaveErrorInLogFile and then replaced. New incident numbers come from a scalar
' read for the document plus one, either in a transaction the method opens itself or in one the
' caller supplies. Old incidents and acceptance info are returned as text, made by running the
' DataSet XML through an XSLT template whose path comes from configuration.
#Region " Imports "

Imports System.Configuration
Imports Generic.Log
Imports Generic.Log.Server.LogServer
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.XmlUtils
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Databases
Imports Generic.Databases.Database
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.ServiceComponents.IOUtils
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento

#End Region

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region " from ByDocumento "

#Region " Documentos Relacionados "

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Recupera todos documentos relacionados
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iIdioma">Identificador del iIdioma</param>
    ''' --------------------------------------------------------------------------------------
    Public Function DameDocumentosRelacionados(ByVal iIdExpediente As Integer, _
                                               ByVal iIdDocumento As Integer, _
                                               ByVal iIdioma As Integer) As DataSet

        ' Declared outside Try so that Finally can reach it; if the helper throws before assigning
        ' it, it stays Nothing, which is why Finally checks before disposing.
        Dim cmdDocumentosRelacionados As IDbCommand
        Dim dstDocumentosRelacionados As DataSet

        Try

            dstDocumentosRelacionados = New DataSet
            cmdDocumentosRelacionados = _
         dbCmdSelectDocumentosRelacionados(iIdioma, _
                                           iIdExpediente, _
                                           iIdDocumento)
            ' The related documents go into a table named "DocumentosRelacionados", which callers
            ' can use to find them in the returned DataSet.
            Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentosRelacionados, _
         dstDocumentosRelacionados, _
         "DocumentosRelacionados")

            ' A second table, built by DameDelegacionTramite for the same file and document, is
            ' added to the same DataSet, so callers receive both tables in one call.
            dstDocumentosRelacionados.Tables.Add(DameDelegacionTramite(iIdExpediente, iIdDocumento))

        Catch exLogSaved As LogSavedException
            ' Rethrown as is, so an error that is already logged is not passed to
            ' SaveErrorInLogFile a second time.
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            ' The new LogSavedException is built with no arguments, so the caller learns only that
            ' the call failed; the original exception's details go only to SaveErrorInLogFile.
            Throw New LogSavedException
        Finally
            ' Finally runs on success and on failure, so the command is released either way.
            If (Not cmdDocumentosRelacionados Is Nothing) Then
                cmdDocumentosRelacionados.Dispose()
            End If
        End Try

        Return dstDocumentosRelacionados

    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Relaciona un documento con otro
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iIdDocumentoRel">Identificador del Documento relacionado</param>
    ''' <param name="iIdRelacion">Identificador de la relación</param>
    ''' --------------------------------------------------------------------------------------
    Public Sub InsertarDocumentoRelacionado(ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer, _
                                            ByVal iIdDocumentoRel As Integer, _
                                            ByVal iIdRelacion As Integer, _
                                            ByVal sUsuario As String)
        Dim cmdDocumentoRelacionado As IDbCommand

        Try
            ' A single statement with no explicit transaction; the user name goes to the helper
            ' together with the four identifiers.
            cmdDocumentoRelacionado = dbCmdInsertDocumentoRelacionado(iIdExpediente, iIdDocumento, _
                                                                      iIdDocumentoRel, iIdRelacion, sUsuario)
            Database.Item("DBCentral").ExecuteQuery(cmdDocumentoRelacionado)
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If cmdDocumentoRelacionado IsNot Nothing Then
                cmdDocumentoRelacionado.Dispose()
            End If
        End Try

    End Sub

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Borra la relación entre un documento y otro
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iIdDocumentoRel">Identificador del Documento relacionado</param>
    ''' --------------------------------------------------------------------------------------
    Public Sub BorrarDocumentoRelacionado(ByVal iIdExpediente As Integer, _
                                          ByVal iIdDocumento As Integer, _
                                          ByVal iIdDocumentoRel As Integer)
        Dim cmdDocumentoRelacionado As IDbCommand

        Try
            ' Only the file, document and related-document identifiers reach the delete helper;
            ' the relation identifier given on insert is not part of this call.
            cmdDocumentoRelacionado = dbCmdDeleteDocumentoRelacionado(iIdExpediente, iIdDocumento, iIdDocumentoRel)
            Database.Item("DBCentral").ExecuteQuery(cmdDocumentoRelacionado)
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If cmdDocumentoRelacionado IsNot Nothing Then
                cmdDocumentoRelacionado.Dispose()
            End If
        End Try

    End Sub

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Crea el mensaje en el caso de que este en formato antiguo
    ''' </summary>
    ''' <param name="sXML">XML agrupado de las Etiqueta</param>
    ''' <param name="sRutaXSL">Ruta del XSL</param>
    ''' --------------------------------------------------------------------------------------
    Private Function CrearMensaje(ByVal sXML As String, _
                          ByVal sRutaXSL As String) As String

        ' Builds display text from XML: either the XSLT result or, when no template path is given,
        ' the XML itself.
        Dim sRet As String
        Try
            ' A path that is Nothing, empty or only spaces skips the transform. For example, "   "
            ' trims to "", so the error is logged with the XML and the path, but nothing is thrown
            ' and sXML comes back unchanged.
            If sRutaXSL Is Nothing OrElse sRutaXSL.Trim = "" Then
                Dim exc As Exception = New BusinessException("Plantilla inexistente para componer la información antigua")
                SaveErrorInLogFile(exc, sXML, sRutaXSL)
                sRet = sXML
            Else
                ' The two callers in this file build the path by joining a directory and a file
                ' name with "\", so they never pass an empty path and always reach this transform.
                sRet = XSLTransformation(sXML, False, sRutaXSL, True)
            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            ' The XML and template path are logged with the exception, so a failed transform can
            ' be reproduced from the log.
            SaveErrorInLogFile(ex, sXML, sRutaXSL)
            Throw New LogSavedException
        End Try
        Return sRet
    End Function


    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Recupera todas las incidencias antiguas del documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' --------------------------------------------------------------------------------------
    Public Function DameIncidenciasAntiguasDocumento(ByVal iIdExpediente As Integer, _
                                     ByVal iIdDocumento As Integer) As String
        Dim cmdIncidencias As IDbCommand
        Dim dstIncidencias As DataSet
        Dim sRet As String

        Try
            dstIncidencias = New DataSet()
            ' Old incidents are loaded into a table named "IncidenciasAntiguas", which is the
            ' element name the template receives from GetXml below.
            cmdIncidencias = dbCmdSelectIncidenciasAntiguas(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdIncidencias, _
                                          dstIncidencias, _
                                         "IncidenciasAntiguas")

            'Construyendo la ruta absoluta del XSL
            Dim sRutaXsl As String

            ' The template directory comes from config key RutaPlantillasXslInfoAntigua and the
            ' file name from app setting PlantillaXslIncidenciasAntiguas. If that setting is
            ' missing, AppSettings.Get returns Nothing, which concatenates as "", so the path ends
            ' in "\" and the failure shows up later in the transform.
            Dim sRootPath As String = GetAbsoluteDirectoryFromRelativePathInConfig("RutaPlantillasXslInfoAntigua")
            sRutaXsl = sRootPath & "\" & ConfigurationSettings.AppSettings.Get("PlantillaXslIncidenciasAntiguas")

            ' No DataSetName is set, so the XML root is the DataSet's default name and each row
            ' becomes one "IncidenciasAntiguas" element for the template to match.
            sRet = CrearMensaje(dstIncidencias.GetXml(), sRutaXsl)

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmdIncidencias Is Nothing) Then
                cmdIncidencias.Dispose()
            End If
        End Try

        ' Reached only when no exception was thrown, so sRet holds either the transformed text or
        ' the raw XML from CrearMensaje.
        Return sRet
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Devuelve un string en XML con la información de Si o No Acepta de la tabla de docs
    ''' </summary>
    ''' <param name="dTableDocs">Tabla de documetos</param>        
    ''' --------------------------------------------------------------------------------------
    Public Function DameXmlStringInfoAcepta(ByVal dTableDocs As DataTable) As String

        Dim dsDatos As DataSet
        Dim sRet As String

        Try
            dsDatos = New DataSet
            ' The documents table is turned into a DataSet by ObtenDataSetXMLAcepta; its XML is
            ' what the acceptance template transforms.
            dsDatos = ObtenDataSetXMLAcepta(dTableDocs)

            'Construyendo la ruta absoluta del XSL
            Dim sRutaXsl As String

            ' Unlike the old-incidents case, only the directory comes from configuration (key
            ' RutaPlantillasXsl); the file name "Acepta.xslt" is fixed in code.
            Dim sRootPath As String = GetAbsoluteDirectoryFromRelativePathInConfig("RutaPlantillasXsl")
            sRutaXsl = sRootPath & "\" & "Acepta.xslt"


            ' Failures from the transform are logged and turned into LogSavedException by the
            ' Catch blocks below.
            sRet = CrearMensaje(dsDatos.GetXml(), sRutaXsl)


        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

        Return sRet
    End Function

#Region "Incidencias Documentos"

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Recupera todas las incidencias del documento informado
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iIdioma">Identificador del Idioma</param>
    ''' --------------------------------------------------------------------------------------
    Public Function DameIncidenciasDocumento(ByVal iIdExpediente As Integer, _
                                             ByVal iIdDocumento As Integer, _
                                             ByVal iIdioma As Integer) As DataSet
        ' Both commands are declared before Try so Finally can dispose whichever of them was
        ' created.
        Dim cmdIncidencias As IDbCommand
        Dim dstIncidencias As DataSet
        Dim cmdPendMod As IDbCommand

        Try
            dstIncidencias = New DataSet()
            cmdIncidencias = dbCmdSelectIncidenciasDocumento(iIdExpediente, _
                                                             iIdDocumento, _
                                                             iIdioma)
            ' The first of three tables in the result: the document's incidents in the requested
            ' language, under the name "Incidencias".
            Database.Item("DBCentral").GetDataSetFromQuery(cmdIncidencias, _
                                         dstIncidencias, _
                                         "Incidencias")

            ' The state filter is passed as an array with a single element,
            ' PendienteModificacionTecnica, so this query returns only that state's rows for the
            ' document.
            cmdPendMod = dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, _
                {Constantes.EstadosDocumento.PendienteModificacionTecnica})
            ' Filled into the same DataSet under its own table name, so callers can tell from this
            ' table whether the document is pending technical modification without a second call.
            Database.Item("DBCentral").GetDataSetFromQuery(cmdPendMod, _
                                        dstIncidencias, _
                                        "PendienteModificacionTecnica")

            ' The third table, from DameDelegacionTramite, is added just as in
            ' DameDocumentosRelacionados, so both methods return it next to their own data.
            dstIncidencias.Tables.Add(DameDelegacionTramite(iIdExpediente, iIdDocumento))

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmdIncidencias Is Nothing) Then
                cmdIncidencias.Dispose()
            End If
            ' If the first query fails, cmdPendMod was never assigned and stays Nothing, so only
            ' the incidents command is disposed.
            If (Not cmdPendMod Is Nothing) Then
                cmdPendMod.Dispose()
            End If
        End Try

        Return dstIncidencias
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Inserta la incidencia al documento informado
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iIdIncidencia">Código de la incidencia</param>
    ''' <param name="sTexto">Texto informado que indica la relación de la incidencia con el organismo</param>
    ''' --------------------------------------------------------------------------------------
    Public Function InsertarIncidenciaDocumento(ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal iIdIncidencia As Integer, _
                                                ByVal sTexto As String, _
                                                ByVal sUsuario As String) As Integer
        ' Opens and owns its own transaction, so reading the number and inserting the row commit
        ' or roll back together; use the overload taking an IDbTransaction when the insert must be
        ' part of a larger unit of work.
        Dim cmdIncidencias As IDbCommand
        Dim cmdIncidenciaNumero As IDbCommand
        Dim iNumIncidencia As Integer
        Dim oNumIncidencia As Object
        Dim Transaction As IDbTransaction
        Dim Connection As IDbConnection

        Try
            Transaction = Database.Item("DBCentral").OpenTransaction()
            ' The connection is kept in a local before commit or rollback because, with common
            ' ADO.NET providers, a transaction's Connection property is Nothing once it has
            ' finished, and Finally still needs to close the connection.
            Connection = Transaction.Connection

            'Obtenemos el número identificador de la incidencia dentro del documento
            cmdIncidenciaNumero = dbCmdSelectNumIncidenciaDocumento(iIdExpediente, iIdDocumento)
            ' The number query runs in the same transaction as the insert, so the value it reads
            ' and the row written from it belong to one unit of work.
            cmdIncidenciaNumero.Transaction = Transaction
            oNumIncidencia = Database.Item("DBCentral").GetScalarFromQuery(cmdIncidenciaNumero)

            ' Numbering per document starts at 1. A DBNull scalar gives 1; a value of 3 gives 4. A
            ' Nothing scalar also gives 1, because CInt(Nothing) is 0.
            If oNumIncidencia Is System.DBNull.Value Then
                iNumIncidencia = 1
            Else
                iNumIncidencia = CInt(oNumIncidencia) + 1
            End If

            cmdIncidencias = dbCmdInsertIncidenciasDocumento(iIdExpediente, _
                                                            iIdDocumento, _
                                                            iNumIncidencia, _
                                                            iIdIncidencia, _
                                                            sTexto, sUsuario)
            ' The insert joins the same transaction; without it, the row would not be committed or
            ' rolled back with the number read above.
            cmdIncidencias.Transaction = Transaction
            Database.Item("DBCentral").ExecuteQuery(cmdIncidencias)

            ' Commit happens only after both the read and the insert have succeeded.
            Transaction.Commit()
        Catch exLogSaved As LogSavedException
            ' Both catch paths roll back before rethrowing, so a failed insert leaves no row
            ' behind; the check covers the case where OpenTransaction itself threw.
            If Transaction IsNot Nothing Then Transaction.Rollback()
            Throw exLogSaved
        Catch ex As Exception
            If Transaction IsNot Nothing Then Transaction.Rollback()
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmdIncidencias Is Nothing) Then
                cmdIncidencias.Dispose()
            End If
            If (Not cmdIncidenciaNumero Is Nothing) Then
                cmdIncidenciaNumero.Dispose()
            End If
            ' The transaction and then the connection are closed on every path, after Commit or
            ' Rollback has already run in Try or Catch.
            Database.Item("DBCentral").CloseTransaction(Transaction)
            Database.Item("DBCentral").CloseConnection(Connection)
        End Try

        ' The number assigned within the document is returned; it is the value that
        ' ActualizarIncidenciaDocumento, DarDeAltaIncidenciaDeDocumento,
        ' DarDeBajaIncidenciaDeDocumento and BorrarIncidenciaDocumento later take as
        ' iNumIncidencia.
        Return iNumIncidencia

    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Inserta la incidencia al documento informado
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta en la que se inserta la incidencia</param>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iIdIncidencia">Código de la incidencia</param>
    ''' <param name="sTexto">Texto informado que indica la relación de la incidencia con el organismo</param>
    ''' --------------------------------------------------------------------------------------
    Public Function InsertarIncidenciaDocumento(ByVal dbTrans As IDbTransaction, _
                                                ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal iIdIncidencia As Integer, _
                                                ByVal sTexto As String, _
                                                ByVal sUsuario As String) As Integer
        ' Same numbering as the overload above, but the caller owns dbTrans: nothing here commits,
        ' rolls back or closes it, so on failure the caller must roll back after catching the
        ' LogSavedException.
        Dim cmdIncidencias As IDbCommand
        Dim cmdIncidenciaNumero As IDbCommand
        Dim iNumIncidencia As Integer
        Dim oNumIncidencia As Object

        Try
            'Obtenemos el número identificador de la incidencia dentro del documento
            cmdIncidenciaNumero = dbCmdSelectNumIncidenciaDocumento(iIdExpediente, iIdDocumento)
            ' Both commands join the caller's transaction, so the number read and the insert are
            ' seen together with the caller's other work in that transaction.
            cmdIncidenciaNumero.Transaction = dbTrans
            oNumIncidencia = Database.Item("DBCentral").GetScalarFromQuery(cmdIncidenciaNumero)

            ' Same rule as the other overload: DBNull or Nothing gives 1, and any other value n
            ' gives n + 1.
            If oNumIncidencia Is System.DBNull.Value Then
                iNumIncidencia = 1
            Else
                iNumIncidencia = CInt(oNumIncidencia) + 1
            End If

            cmdIncidencias = dbCmdInsertIncidenciasDocumento(iIdExpediente, _
                                                            iIdDocumento, _
                                                            iNumIncidencia, _
                                                            iIdIncidencia, _
                                                            sTexto, sUsuario)
            cmdIncidencias.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdIncidencias)

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmdIncidencias Is Nothing) Then
                cmdIncidencias.Dispose()
            End If
            If (Not cmdIncidenciaNumero Is Nothing) Then
                cmdIncidenciaNumero.Dispose()
            End If
        End Try

        ' Returned so the caller can refer to the new incident within the same transaction or
        ' later.
        Return iNumIncidencia

    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Modifica la aceptación del documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificardo del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iAcepta">Indica si se acepta o no</param>
    ''' --------------------------------------------------------------------------------------
    Public Function ActualizaDocumentoAceptado(ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal iAcepta As Byte, _
                                                ByVal sUsuario As String)

        ' The DataSet is created here and returned at the end without being filled; the function
        ' has no As clause, so its return type is Object.
        Dim dst As New DataSet
        Dim cmdDocumentoAceptado As IDbCommand
        Dim cmdDocumentoAceptadoInsert As IDbCommand
        Dim filasAfectadas As Integer

        Try

            ' Works as an update-or-insert: the document's acceptance value is updated first, and
            ' a row is added only when no existing row was changed.
            cmdDocumentoAceptado = _
             dbCmdUpdateDocumentoAceptado(iIdExpediente, _
                                    iIdDocumento, iAcepta)
            filasAfectadas = Database.Item("DBCentral").ExecuteQuery(cmdDocumentoAceptado)
            ' For example, a document that has never been accepted or rejected has no row, the
            ' update affects 0 rows and the insert creates one with iAcepta. When the update
            ' affects 1 row, nothing is inserted. The two statements run without a shared
            ' transaction.
            If filasAfectadas = 0 Then
                ' Only the insert receives the user, passed as a one-element Object array; the
                ' update is called with the file, the document and iAcepta only.
                cmdDocumentoAceptadoInsert = _
                       dbCmdInsertDocumentoAceptado(iIdExpediente, _
                                              iIdDocumento, iAcepta, _
                                              New Object() {sUsuario})
                Database.Item("DBCentral").ExecuteQuery(cmdDocumentoAceptadoInsert)
            End If

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmdDocumentoAceptado Is Nothing) Then
                cmdDocumentoAceptado.Dispose()
            End If
            ' This command exists only when the update affected 0 rows; in every other case it is
            ' Nothing and is skipped.
            If (Not cmdDocumentoAceptadoInsert Is Nothing) Then
                cmdDocumentoAceptadoInsert.Dispose()
            End If
        End Try

        Return dst
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Indica si el documento está aceptado
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' --------------------------------------------------------------------------------------
    Public Function bDameEstadoAceptacionDocumento(ByVal iIdExpediente As Integer, _
                                                   ByVal iIdDocumento As Integer) As Boolean

        Dim dst As New DataSet
        Dim dbcmdDocumentoAceptado As IDbCommand
        Dim iAcepta As Integer

        Try

            dbcmdDocumentoAceptado = dbCmdSelectDocumentoAceptado(iIdExpediente, iIdDocumento)

            ' The scalar is converted implicitly to Integer: Nothing becomes 0, while DBNull or a
            ' non-numeric value makes the conversion throw, and that error ends up as a
            ' LogSavedException.
            iAcepta = Database.Item("DBCentral").GetScalarFromQuery(dbcmdDocumentoAceptado)

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not dbcmdDocumentoAceptado Is Nothing) Then
                dbcmdDocumentoAceptado.Dispose()
            End If

            ' Clearing the local DataSet has no effect on the result, which depends only on
            ' iAcepta.
            dst = Nothing
        End Try


        ' Any value other than 0 gives True and 0 gives False; for example, 1 gives True, and an
        ' empty scalar that became 0 gives False.
        Return CType(iAcepta, Boolean)
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Actualiza una incidencia del documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iNumIncidencia">Número de la incidencia dentro del documento</param>
    ''' <param name="iIdIncidencia">Identificador de la incidencia del catálogo de incidencias</param>
    ''' <param name="sTexto">Texto que indica el último estado de la incidencia respecto del organismo</param>
    ''' --------------------------------------------------------------------------------------
    Public Sub ActualizarIncidenciaDocumento(ByVal iIdExpediente As Integer, _
                                   ByVal iIdDocumento As Integer, _
                                   ByVal iNumIncidencia As Integer, _
                                   ByVal iIdIncidencia As Integer, _
                                   ByVal sTexto As String, _
                                   ByVal sUsuario As String)
        Dim cmdIncidencias As IDbCommand

        Try
            ' The row is found by file, document and number within the document (the value
            ' returned by InsertarIncidenciaDocumento); the catalog identifier, text and user are
            ' the values written.
            cmdIncidencias = dbCmdUpdateIncidenciasDocumento(iIdExpediente, _
                                                              iIdDocumento, _
                                                              iNumIncidencia, _
                                                              iIdIncidencia, _
                                                             sTexto, sUsuario)
            Database.Item("DBCentral").ExecuteQuery(cmdIncidencias)

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmdIncidencias Is Nothing) Then
                cmdIncidencias.Dispose()
            End If
        End Try

    End Sub
#End Region

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Dar de baja una incidencia del docmuento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iNumIncidencia">Número de la incidencia dentro del documento</param>
    ''' <param name="dtFechaDesactivacion">Fecha en el que se da de baja la incidencia</param>
    ''' --------------------------------------------------------------------------------------
    Public Sub DarDeBajaIncidenciaDeDocumento(ByVal iIdExpediente As Integer, _
                                               ByVal iIdDocumento As Integer, _
                                               ByVal iNumIncidencia As Integer, _
                                               ByVal dtFechaDesactivacion As Date, _
                                               ByVal sUsuario As String)
        Dim cmdIncidencias As IDbCommand

        Try
            ' This overload has no catalog identifier, so -1 is passed as the last argument to
            ' dbCmdUpdateBajaIncidenciaDocumento; it runs outside any caller transaction.
            cmdIncidencias = dbCmdUpdateBajaIncidenciaDocumento(iIdExpediente, iIdDocumento, _
                                                        iNumIncidencia, _
                                                        dtFechaDesactivacion, sUsuario, -1)
            Database.Item("DBCentral").ExecuteQuery(cmdIncidencias)

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmdIncidencias Is Nothing) Then
                cmdIncidencias.Dispose()
            End If
        End Try
    End Sub

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Dar de baja una incidencia del documento dentro de una transacción
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta en la que se da de baja la incidencia</param>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iNumIncidencia">Número de la incidencia dentro del documento</param>
    ''' <param name="dtFechaDesactivacion">Fecha en el que se da de baja la incidencia</param>
    ''' <param name="iIdIncidencia">Identificador del catálogo de incidencia</param>
    ''' --------------------------------------------------------------------------------------
    Public Sub DarDeBajaIncidenciaDeDocumento(ByVal dbTrans As IDbTransaction, _
                                               ByVal iIdExpediente As Integer, _
                                               ByVal iIdDocumento As Integer, _
                                               ByVal iNumIncidencia As Integer, _
                                               ByVal dtFechaDesactivacion As Date, _
                                               ByVal sUsuario As String, _
                                               ByVal iIdIncidencia As Integer)

        Dim cmdIncidencias As IDbCommand

        Try
            ' Unlike the other overloads, this one passes the caller's iIdIncidencia through to
            ' the helper instead of -1.
            cmdIncidencias = dbCmdUpdateBajaIncidenciaDocumento(iIdExpediente, iIdDocumento, _
                                                        iNumIncidencia, _
                                                        dtFechaDesactivacion, sUsuario, iIdIncidencia)
            ' Runs in the caller's transaction; committing or rolling back after a
            ' LogSavedException is left to the caller.
            cmdIncidencias.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdIncidencias)

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmdIncidencias Is Nothing) Then
                cmdIncidencias.Dispose()
            End If
        End Try
    End Sub

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Dar de baja una incidencia del documento dentro de una transacción
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta en la que se da de baja la incidencia</param>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iNumIncidencia">Número de la incidencia dentro del documento</param>
    ''' <param name="dtFechaDesactivacion">Fecha en el que se da de baja la incidencia</param>
    ''' --------------------------------------------------------------------------------------
    Public Sub DarDeBajaIncidenciaDeDocumento(ByVal dbTrans As IDbTransaction, _
                                              ByVal iIdExpediente As Integer, _
                                              ByVal iIdDocumento As Integer, _
                                              ByVal iNumIncidencia As Integer, _
                                              ByVal dtFechaDesactivacion As Date, _
                                              ByVal sUsuario As String)

        Dim cmdIncidencias As IDbCommand

        Try
            ' Same as the overload above but without a catalog identifier, so -1 is passed in its
            ' place while still joining the caller's transaction.
            cmdIncidencias = dbCmdUpdateBajaIncidenciaDocumento(iIdExpediente, iIdDocumento, _
                                                        iNumIncidencia, _
                                                        dtFechaDesactivacion, sUsuario, -1)
            ' Nothing here commits or closes dbTrans; the caller keeps ownership of it.
            cmdIncidencias.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdIncidencias)

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmdIncidencias Is Nothing) Then
                cmdIncidencias.Dispose()
            End If
        End Try
    End Sub

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Dar de baja una incidencia del docmuento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="dtFechaDesactivacion">Fecha en el que se da de baja la incidencia</param>
    ''' --------------------------------------------------------------------------------------
    Public Sub DarDeBajaIncidenciaDeDocumento(ByVal iIdExpediente As Integer, _
                                              ByVal iIdDocumento As Integer, _
                                              ByVal dtFechaDesactivacion As Date, _
                                              ByVal sUsuario As String)
        Dim cmdIncidencias As IDbCommand

        Try
            ' No incident number is given to this overload, so -1 is passed both as the number and
            ' as the catalog identifier; which rows are affected then depends on
            ' dbCmdUpdateBajaIncidenciaDocumento.
            cmdIncidencias = dbCmdUpdateBajaIncidenciaDocumento(iIdExpediente, iIdDocumento, -1, _
                                                        dtFechaDesactivacion, sUsuario, -1)
            Database.Item("DBCentral").ExecuteQuery(cmdIncidencias)

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmdIncidencias Is Nothing) Then
                cmdIncidencias.Dispose()
            End If
        End Try
    End Sub

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Dar de alta una incidencia del documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iNumIncidencia">Número de la incidencia dentro del documento</param>
    ''' --------------------------------------------------------------------------------------
    Public Sub DarDeAltaIncidenciaDeDocumento(ByVal iIdExpediente As Integer, _
                                               ByVal iIdDocumento As Integer, _
                                               ByVal iNumIncidencia As Integer, _
                                               ByVal sUsuario As String)
        Dim cmdIncidencias As IDbCommand

        Try
            ' Undoes a removal for one numbered incident; no date is passed, only the identifiers
            ' and the user.
            cmdIncidencias = dbCmdUpdateAltaIncidenciaDocumento(iIdExpediente, iIdDocumento, _
                                                        iNumIncidencia, sUsuario)
            Database.Item("DBCentral").ExecuteQuery(cmdIncidencias)

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmdIncidencias Is Nothing) Then
                cmdIncidencias.Dispose()
            End If
        End Try
    End Sub

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Borrar una incidencia del documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <param name="iNumIncidencia">Número de la incidencia dentro del documento</param>
    ''' --------------------------------------------------------------------------------------
    Public Sub BorrarIncidenciaDocumento(ByVal iIdExpediente As Integer, _
                                         ByVal iIdDocumento As Integer, _
                                         ByVal iNumIncidencia As Integer)
        Dim cmdIncidencias As IDbCommand

        Try
            ' Deletes by file, document and number, whereas the DarDeBaja overloads update the row
            ' with a date and user instead.
            cmdIncidencias = dbCmdDeleteIncidenciaDocumento(iIdExpediente, iIdDocumento, iNumIncidencia)
            Database.Item("DBCentral").ExecuteQuery(cmdIncidencias)

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If (Not cmdIncidencias Is Nothing) Then
                cmdIncidencias.Dispose()
            End If
        End Try
    End Sub

#End Region

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Se queda el número de fase mayor a la hora de insertar un edificio
    ''' </summary>
    ''' <param name="Id_Expediente">Identificador de expediente</param>
    ''' <param name="Id_Documento">Identificador del Documento</param>
    ''' --------------------------------------------------------------------------------------
    Public Function DameMaximaFaseEdificacion(ByVal Id_Expediente As Integer, ByVal Id_Documento As Integer) As Integer
        ' Declared outside Try so Finally can dispose it even when the query fails.
        Dim cmdFaseMaxima As IDbCommand
        Dim iIdFase As Integer
        Try

            ' Only Id_Expediente reaches the query; Id_Documento is not used, so every document of
            ' the same file gets the same result.
            cmdFaseMaxima = dbCmdSelectMaximoIdFase(Id_Expediente)

            ' As in bDameEstadoAceptacionDocumento, the scalar is converted implicitly to Integer:
            ' Nothing becomes 0, and DBNull makes the conversion throw, which surfaces as a
            ' LogSavedException.
            iIdFase = Database.Item("DBCentral").GetScalarFromQuery(cmdFaseMaxima)

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            If (Not cmdFaseMaxima Is Nothing) Then
                cmdFaseMaxima.Dispose()
            End If
        End Try
        ' Reached only when the query and conversion succeeded; 0 here can mean either a stored 0
        ' or a Nothing scalar.
        Return iIdFase
    End Function

#End Region


End Class
