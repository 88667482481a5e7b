' Copies a document's folder tree from a source version into the current document, records which
' structures belong to a new version, and closes, deletes or reads the actions and temporary
' phases tied to structures, all against the DBCentral database. The copy and consolidation paths
' start from a public method that finds one folder by documentation type with a scalar query. That
' id goes to a walker that loads the folder's children, handles file entries directly and recurses
' depth-first into subfolders. Each write here is bound to, or handed, the caller's
' IDbTransaction; this code never commits or rolls back, so the caller decides whether a whole
' walk persists. Every method logs an unexpected exception once and rethrows it as
' Log.LogSavedException, while an already logged LogSavedException passes through untouched.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Web

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Archivos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.ConstantesNTI
Imports SolteVan.ComponentesDeServidor.Datos

Imports Generic.Databases
Imports Generic.ExcelExport2003
Imports Generic.Log.Server
Imports Generic.Resources
Imports Generic.Reports
Imports Generic.WorkFlow
Imports Generic.Utils

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region "Métodos internos"

    ''' <summary>
    ''' Picks the display name of a directory row: the overriding name when that column holds a
    ''' non-empty value, otherwise nombredoc. For example, nombredoc_sobreescrito = "Planos" with
    ''' nombredoc = "Doc" gives "Planos", while an empty or null override gives "Doc". If nombredoc
    ''' itself is null, the cast to String fails and the caller gets a LogSavedException.
    ''' </summary>
    Private Function CompruebaNombreDirectorioSobreEscrito(ByVal drowDirectorio As DataRow) As String

        Try

            ' The inner Try lets rows from tables without the override column fall back to
            ' nombredoc, because asking a DataRow for an unknown column throws and lands in the
            ' inner Catch.
            Try
                If drowDirectorio("nombredoc_sobreescrito") IsNot DBNull.Value AndAlso drowDirectorio("nombredoc_sobreescrito") <> "" Then
                    Return CType(drowDirectorio("nombredoc_sobreescrito"), String)
                Else
                    Return CType(drowDirectorio("nombredoc"), String)
                End If
            Catch ex As Exception
                'Si no existe la columna nombredoc_sobreescrito, el nombre del directorio será el de drowDirectorio 
                Return CType(drowDirectorio("nombredoc"), String)
            End Try

        Catch exServerNET As Log.LogSavedException
            ' An exception already logged deeper in the call chain is rethrown as is, so it is
            ' written only once. Anything else is saved to the log file and replaced by an empty
            ' LogSavedException, so callers see only that type. The same pattern closes every
            ' method below.
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function

#End Region

#Region "Carpetas básicas de documentos de Versión de Procedencia"

    ''' <summary>
    ''' Entry point for importing: maps a documentation type to the matching folder in the source
    ''' version, then copies that folder's whole subtree under the given basic folder of the current
    ''' document.
    ''' </summary>
    Public Sub ImportarCarpetaVersionProcedenciaEnCarpetaBasicaDeDocumentoActual(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructuraCarpetaBasicaDeDocumentoActual As Integer, ByVal iIdVersionProcedencia As Integer, ByVal iIdTipoDocumentacion As Integer, ByVal oAuditValues() As Object)

        Dim dbCmdSelect As IDbCommand
        Dim iIdEstructuraCarpetaEnVersionConTipoDocumentacion As Integer
        Dim dsBaseDatos As DataSet = New DataSet
        Dim oEstructuraDocumental As New EstructuraDocumental
        Try

            ' The scalar query yields the id_estructura in the source version whose
            ' id_documentacion equals iIdTipoDocumentacion. The query runs inside the caller's
            ' transaction, so it sees rows written earlier in that transaction.
            dbCmdSelect = Consultas.dbCmdSelectIdEstructuraDocumentalDeIdDocumentacionEnVersionAnterior(iIdVersionProcedencia, iIdTipoDocumentacion)
            dbCmdSelect.Transaction = dbtrans
            'Buscamos el id de la estructura cuyo campo id_documentacion es igual a iIdTipoDocumentacion
            iIdEstructuraCarpetaEnVersionConTipoDocumentacion = CType(Database.item("DBCentral").GetScalarFromQuery(dbCmdSelect), Integer)
            ImportarCarpetaVersionProcedenciaEnCarpetaDocumentoActual(dbtrans, iIdExpediente, iIdDocumento, iIdVersionProcedencia, iIdEstructuraCarpetaEnVersionConTipoDocumentacion, iIdEstructuraCarpetaBasicaDeDocumentoActual, oAuditValues)

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            dsBaseDatos = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors one folder level of the source version under a folder of the current document and
    ''' recurses for every subfolder. For example, a source folder A holding file f1 and subfolder B
    ''' with file f2 yields f1' under the target, a new B' under the target, then f2' under B'.
    ''' </summary>
    Public Function ImportarCarpetaVersionProcedenciaEnCarpetaDocumentoActual(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdVersionProcedencia As Integer, ByVal iIdEstructuraCarpetaEnVersionConTipoDocumentacion As Integer, ByVal iIdEstructuraCarpetaBasicaDocumentoActual As Integer, ByVal oAuditValues() As Object)

        Dim Valdo = Nothing
        Dim oEstructuraDocumental As New EstructuraDocumental
        Dim iIdEstructuraCopia As Integer
        Dim dbCmdSelectIdsEstructurasEnVersiondeProcedencia As IDbCommand
        Dim dsBaseDatos As DataSet
        Dim dtIdsEstructurasEnVersiondeProcedencia As DataTable

        Try

            dsBaseDatos = New DataSet
            dbCmdSelectIdsEstructurasEnVersiondeProcedencia = Consultas.dbCmdSelectIdsEstructurasDeIdEstructuraPadreEnVersiondeProcedencia(iIdVersionProcedencia, iIdEstructuraCarpetaEnVersionConTipoDocumentacion)
            dbCmdSelectIdsEstructurasEnVersiondeProcedencia.Transaction = dbtrans
            Database.item("DBCentral").GetDataSetFromQuery(dbCmdSelectIdsEstructurasEnVersiondeProcedencia, dsBaseDatos, "IdsEstructurasDeIdDocumentacionEnVersiondeProcedencia")
            ' Copy detaches the rows from the DataSet, so the loop walks a stable snapshot while
            ' the recursive calls below insert new rows.
            dtIdsEstructurasEnVersiondeProcedencia = dsBaseDatos.Tables("IdsEstructurasDeIdDocumentacionEnVersiondeProcedencia").Copy

            Dim drowCarpetaEstructuraEnVersionConTipoDocumentacion As DataRow
            For Each drowCarpetaEstructuraEnVersionConTipoDocumentacion In dtIdsEstructurasEnVersiondeProcedencia.Rows

                ' DataRow looks up column names without regard to case when the name is
                ' unambiguous, so "id_tipo_Estructura" reads the same column as
                ' "id_tipo_estructura" elsewhere.
                If drowCarpetaEstructuraEnVersionConTipoDocumentacion("id_tipo_Estructura") = TiposEstructuras.Fichero Then
                    InsertarEstructuraDeVersionProcedenciaEnDocumentoActual(dbtrans, iIdExpediente, iIdDocumento, iIdEstructuraCarpetaBasicaDocumentoActual, drowCarpetaEstructuraEnVersionConTipoDocumentacion, oAuditValues)
                Else
                    ' A non-file child becomes a new structure under the current target that keeps
                    ' its id_documentacion, type and title. Its new id becomes the target for the
                    ' recursive call, while the source child's id_estructura becomes the next
                    ' source parent.
                    iIdEstructuraCopia = oEstructuraDocumental.InsertarUnaEstructura(dbtrans, iIdExpediente, iIdDocumento, CStr(iIdEstructuraCarpetaBasicaDocumentoActual), CStr(drowCarpetaEstructuraEnVersionConTipoDocumentacion("id_documentacion")), CType(drowCarpetaEstructuraEnVersionConTipoDocumentacion("id_tipo_estructura"), Integer), CStr(drowCarpetaEstructuraEnVersionConTipoDocumentacion("titulo")), 0, oAuditValues)
                    ImportarCarpetaVersionProcedenciaEnCarpetaDocumentoActual(dbtrans, iIdExpediente, iIdDocumento, iIdVersionProcedencia, CType(drowCarpetaEstructuraEnVersionConTipoDocumentacion("id_estructura"), Integer), iIdEstructuraCopia, oAuditValues)
                End If

            Next

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oEstructuraDocumental = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Copies one file entry: creates a new structure under the target folder, links it to the same
    ''' archive as the source entry, and stores traceability back to where the content first came
    ''' from.
    ''' </summary>
    Public Function InsertarEstructuraDeVersionProcedenciaEnDocumentoActual(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructuraCarpetaDocumentoActual As Integer, ByVal drowIdEstructurasDeIdDocumentacionEnVersiondeProcedencia As DataRow, ByVal oAuditValues() As Object)

        Dim Valdo = Nothing
        Dim oEstructuraDocumental As New EstructuraDocumental
        Dim idFichero As Integer
        Dim idArchivo As Integer

        Try

            ' Inserted with type code 4 and no documentation id, taking only the title from the
            ' source row.
            idFichero = oEstructuraDocumental.InsertarUnaEstructura(dbtrans, iIdExpediente, iIdDocumento, CStr(iIdEstructuraCarpetaDocumentoActual), Nothing, 4, CStr(drowIdEstructurasDeIdDocumentacionEnVersiondeProcedencia("Titulo")), 0, oAuditValues)
            ' A result of 0 means the source entry has no archive, so no archive link is written
            ' for the copy.
            idArchivo = oEstructuraDocumental.DameIdArchivoDeEstructuraDocumental(dbtrans, CType(drowIdEstructurasDeIdDocumentacionEnVersiondeProcedencia("id_estructura"), Integer))
            If idArchivo <> 0 Then oEstructuraDocumental.InsertarEstructuraDocumentalArchivo(dbtrans, idArchivo, idFichero, oAuditValues)
            Dim idEstructuraACopiar As Integer
            ' Traceability always points at the first origin and never at an intermediate copy. If
            ' A has no original and is copied to B, then B gets A. If B is later copied to C, then
            ' C also gets A, because B's original is non-zero.
            If drowIdEstructurasDeIdDocumentacionEnVersiondeProcedencia("id_estructura_original") Is DBNull.Value OrElse drowIdEstructurasDeIdDocumentacionEnVersiondeProcedencia("id_estructura_original") = 0 Then
                idEstructuraACopiar = CType(drowIdEstructurasDeIdDocumentacionEnVersiondeProcedencia("id_estructura"), Integer)
            Else
                idEstructuraACopiar = CType(drowIdEstructurasDeIdDocumentacionEnVersiondeProcedencia("id_estructura_original"), Integer)
            End If
            ' A null orden on the source row is stored as 1. A non-null orden is kept, so the copy
            ' keeps its position among its siblings.
            oEstructuraDocumental.UpdateEstructuraDocumentalInformacionTraza(dbtrans, idFichero, 1, idEstructuraACopiar, CInt(IIf(drowIdEstructurasDeIdDocumentacionEnVersiondeProcedencia("orden") Is DBNull.Value, 1, drowIdEstructurasDeIdDocumentacionEnVersiondeProcedencia("orden"))), oAuditValues)

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oEstructuraDocumental = Nothing
        End Try

    End Function

#End Region

#Region "Nueva versión de expedientes"

    ''' <summary>
    ''' Locates the folder with the given documentation type in the latest delivery under the
    ''' current document folder and, if one exists, records its file entries in the new version.
    ''' Returns that folder's id, or 0 when none was found, so the caller can tell whether anything
    ''' was consolidated.
    ''' </summary>
    Public Function ConsolidarCarpetaDeDocumentoActualEnNuevaVersion(ByVal dbtrans As IDbTransaction, ByVal iIdNuevaVersion As Integer, ByVal iIdEstructuraCarpetaDeDocumentoActual As Integer, ByVal iIdTipoDocumentacion As Integer, ByVal oAuditValues() As Object) As Integer

        Dim dbCmdSelect As IDbCommand
        Dim iIdEstructuraCarpetaEnVersionConTipoDocumentacion As Integer
        Dim dsBaseDatos As DataSet
        Try

            'Buscamos el id de la estructura cuyo campo id_documentacion es igual a iIdTipoDocumentacion en la última entrega de la nueva versión (entrega y devolución anteriores)
            dbCmdSelect = Consultas.dbCmdSelectIdEstructuraDocumentalDeIdDocumentacionEnUltimaEntrega(iIdEstructuraCarpetaDeDocumentoActual, iIdTipoDocumentacion)
            dbCmdSelect.Transaction = dbtrans
            iIdEstructuraCarpetaEnVersionConTipoDocumentacion = CType(Database.item("DBCentral").GetScalarFromQuery(dbCmdSelect), Integer)
            ' Zero means no matching folder exists, so nothing is versioned and 0 is returned.
            If iIdEstructuraCarpetaEnVersionConTipoDocumentacion <> 0 Then
                ConsolidaEstructurasTipoArchivoDeCarpetaDeDocumentoActualEnNuevaVersion(dbtrans, iIdNuevaVersion, iIdEstructuraCarpetaEnVersionConTipoDocumentacion, oAuditValues)
            End If

            Return iIdEstructuraCarpetaEnVersionConTipoDocumentacion

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Recursively records in the new version every non-folder entry under a folder, along with
    ''' each folder that has at least one child. It also reassigns the entries' version-less actions
    ''' to that version.
    ''' </summary>
    Private Sub ConsolidaEstructurasTipoArchivoDeCarpetaDeDocumentoActualEnNuevaVersion(ByVal dbtrans As IDbTransaction, ByVal iIdNuevaVersion As Integer, ByVal iIdEstructuraCarpetaDeTipoDocumentacion As Integer, ByVal oAuditValues() As Object)

        Dim dbCmdSelect As IDbCommand
        Dim dtIdsEstructurasDeIdDocumentacion As DataTable
        Dim dsBaseDatos As New DataSet
        Dim iIdEstructuraCopia As Integer
        Dim dwEstructurasDeCarpetaDeTipoDocumentacion As DataRow

        Try

            dbCmdSelect = Consultas.dbCmdSelectEstructuraDocumentalDeIdEstructuraPadre(iIdEstructuraCarpetaDeTipoDocumentacion)
            dbCmdSelect.Transaction = dbtrans
            Database.item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dsBaseDatos, "IdsEstructurasDeIdDocumentacion")
            dtIdsEstructurasDeIdDocumentacion = dsBaseDatos.Tables("IdsEstructurasDeIdDocumentacion").Copy
            ' Only a folder with children is added to the new version. An empty folder, whether at
            ' the top or reached by recursion, gets no version row.
            If dtIdsEstructurasDeIdDocumentacion.Rows.Count > 0 Then
                InsertarVersionesEstructuraDocumental(dbtrans, iIdNuevaVersion, iIdEstructuraCarpetaDeTipoDocumentacion, oAuditValues)
            End If

            For Each dwEstructurasDeCarpetaDeTipoDocumentacion In dtIdsEstructurasDeIdDocumentacion.Rows

                ' Both Directorio and DirectorioBasico count as folders here and are descended
                ' into; every other type is versioned as a file. Because And evaluates both
                ' comparisons, the type column is read twice.
                If Not dwEstructurasDeCarpetaDeTipoDocumentacion("id_tipo_estructura") = TiposEstructuras.Directorio _
                            And Not dwEstructurasDeCarpetaDeTipoDocumentacion("id_tipo_estructura") = TiposEstructuras.DirectorioBasico Then

                    'Añadimos la versión de la estructura
                    InsertarVersionesEstructuraDocumental(dbtrans, iIdNuevaVersion, CType(dwEstructurasDeCarpetaDeTipoDocumentacion("id_estructura"), Integer), oAuditValues)
                    ActualizarAccionesDeEstructuraSinVersion(dbtrans, iIdNuevaVersion, CType(dwEstructurasDeCarpetaDeTipoDocumentacion("id_estructura"), Integer), oAuditValues)

                Else

                    ' The subfolder is not versioned here. Its own call versions it only if it
                    ' turns out to have children.
                    ConsolidaEstructurasTipoArchivoDeCarpetaDeDocumentoActualEnNuevaVersion(dbtrans, iIdNuevaVersion, CType(dwEstructurasDeCarpetaDeTipoDocumentacion("id_estructura"), Integer), oAuditValues)

                End If

            Next

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Same consolidation as for the current document, but the folder is looked up in the last
    ''' version that took effect and the walk reads that version's children.
    ''' </summary>
    Public Function ConsolidarCarpetaDeVersionDeProcedenciaEnNuevaVersion(ByVal dbtrans As IDbTransaction, ByVal iIdNuevaVersion As Integer, ByVal iIdUltimaVersionConEfecto As Integer, ByVal iIdTipoDocumentacion As Integer, ByVal oAuditValues() As Object) As DataSet

        Dim dbCmdSelect As IDbCommand
        Dim iIdEstructuraCarpetaEnVersion As Integer
        Dim dsBaseDatos As DataSet
        Try

            'Buscamos el id de la estructura cuyo campo id_documentacion es igual a iIdTipoDocumentacion en la versión de procedencia
            dbCmdSelect = Consultas.dbCmdSelectIdEstructuraDocumentalDeIdDocumentacionEnVersionAnterior(iIdUltimaVersionConEfecto, iIdTipoDocumentacion)
            dbCmdSelect.Transaction = dbtrans
            iIdEstructuraCarpetaEnVersion = CType(Database.item("DBCentral").GetScalarFromQuery(dbCmdSelect), Integer)
            ' The walk starts only for a positive folder id. A zero result means the previous
            ' version has no folder of this documentation type.
            If iIdEstructuraCarpetaEnVersion > 0 Then
                ConsolidaEstructurasTipoArchivoDeCarpetaDeVersionDeProcedenciaEnNuevaVersion(dbtrans, iIdUltimaVersionConEfecto, iIdNuevaVersion, iIdEstructuraCarpetaEnVersion, oAuditValues)
            End If

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Walks a folder of the previous effective version, adding the folder, when it has children,
    ''' and each non-folder entry to the new version. Version-less actions of those entries are
    ''' moved into the new version.
    ''' </summary>
    Private Sub ConsolidaEstructurasTipoArchivoDeCarpetaDeVersionDeProcedenciaEnNuevaVersion(ByVal dbtrans As IDbTransaction, ByVal iIdUltimaVersionConEfecto As Integer, ByVal iIdNuevaVersion As Integer, ByVal iIdEstructuraCarpetaEnVersion As Integer, ByVal oAuditValues() As Object)

        Dim dbCmdSelectIdsEstructurasEnVersiondeProcedencia As IDbCommand
        Dim dsBaseDatos As New DataSet
        Dim dtIdsEstructurasEnVersiondeProcedencia As DataTable
        Dim dwEstructurasCarpetaEnVersion As DataRow

        Try

            dbCmdSelectIdsEstructurasEnVersiondeProcedencia = Consultas.dbCmdSelectIdsEstructurasDeIdEstructuraPadreEnVersiondeProcedencia(iIdUltimaVersionConEfecto, iIdEstructuraCarpetaEnVersion)
            dbCmdSelectIdsEstructurasEnVersiondeProcedencia.Transaction = dbtrans
            Database.item("DBCentral").GetDataSetFromQuery(dbCmdSelectIdsEstructurasEnVersiondeProcedencia, dsBaseDatos, "IdsEstructurasDeIdDocumentacionEnVersiondeProcedencia")
            dtIdsEstructurasEnVersiondeProcedencia = dsBaseDatos.Tables("IdsEstructurasDeIdDocumentacionEnVersiondeProcedencia").Copy

            ' As in the current-document walk, an empty folder gets no version row.
            If dtIdsEstructurasEnVersiondeProcedencia.Rows.Count > 0 Then
                'Añadimos la versión de la estructura carpeta
                InsertarVersionesEstructuraDocumental(dbtrans, iIdNuevaVersion, iIdEstructuraCarpetaEnVersion, oAuditValues)
            End If

            For Each dwEstructurasCarpetaEnVersion In dtIdsEstructurasEnVersiondeProcedencia.Rows

                ' In this walk only Directorio recurses. A DirectorioBasico child goes through the
                ' file branch and is versioned and has its actions updated without being descended
                ' into.
                If dwEstructurasCarpetaEnVersion("id_tipo_estructura") <> TiposEstructuras.Directorio Then
                    'Añadimos la versión de la estructura archivo
                    InsertarVersionesEstructuraDocumental(dbtrans, iIdNuevaVersion, CType(dwEstructurasCarpetaEnVersion("id_estructura"), Integer), oAuditValues)
                    ActualizarAccionesDeEstructuraSinVersion(dbtrans, iIdNuevaVersion, CType(dwEstructurasCarpetaEnVersion("id_estructura"), Integer), oAuditValues)
                Else
                    ConsolidaEstructurasTipoArchivoDeCarpetaDeVersionDeProcedenciaEnNuevaVersion(dbtrans, iIdUltimaVersionConEfecto, iIdNuevaVersion, CType(dwEstructurasCarpetaEnVersion("id_estructura"), Integer), oAuditValues)
                End If

            Next

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try

    End Sub

#End Region

#Region "Acciones"

    ''' <summary>
    ''' Returns the actions of one type recorded against a structure, in a table named
    ''' AccionesEstructuraDocumental.
    ''' </summary>
    Public Function DameAccionesDeEstructura(ByVal iIdEstructura As Integer, ByVal iIdTipoAccion As ComponentesDeServidor.Constantes.TiposAcciones) As DataSet

        Dim dbCmdSelect As IDbCommand
        Dim dsAccionesDeEstructura As New DataSet
        Try

            ' No transaction is set on this command, so the read runs on its own and is not part
            ' of any open IDbTransaction.
            dbCmdSelect = Consultas.dbCmdSelectAccionesEstructuraDocumental(iIdEstructura, CInt(iIdTipoAccion))
            Database.item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dsAccionesDeEstructura, "AccionesEstructuraDocumental")

            Return dsAccionesDeEstructura

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Same as DameAccionesDeEstructura, but selects actions by the structure they were recorded
    ''' against as the previous structure. It fills a table with the same name, so callers can
    ''' handle both results alike.
    ''' </summary>
    Public Function DameAccionesDeEstructuraAnterior(ByVal iIdEstructuraAnterior As Integer, ByVal iIdTipoAccion As ComponentesDeServidor.Constantes.TiposAcciones) As DataSet

        Dim dbCmdSelect As IDbCommand
        Dim dsAccionesDeEstructuraAnterior As New DataSet
        Try

            dbCmdSelect = Consultas.dbCmdSelectAccionesEstructuraDocumentalAnterior(iIdEstructuraAnterior, CInt(iIdTipoAccion))
            Database.item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dsAccionesDeEstructuraAnterior, "AccionesEstructuraDocumental")

            Return dsAccionesDeEstructuraAnterior

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' The ids string is handed unchanged to the query builder, and the result is returned in a
    ''' table named AccionesEstructurasDocumentales.
    ''' </summary>
    Public Function DameEstructurasAnterioresDeEstructuras(ByVal sIdsEstructuras As String, ByVal iIdTipoAccion As ComponentesDeServidor.Constantes.TiposAcciones) As DataSet

        Dim dbCmdSelect As IDbCommand
        Dim dsAccionesDeEstructuraAnterior As New DataSet
        Try

            dbCmdSelect = Consultas.dbCmdSelectEstructurasAnterioresDeEstructurasDocumentales(sIdsEstructuras, CInt(iIdTipoAccion))
            Database.item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dsAccionesDeEstructuraAnterior, "AccionesEstructurasDocumentales")

            Return dsAccionesDeEstructuraAnterior

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Undoes a removal: updates the structure's baja data, then settles the pending actions of the
    ''' given type that point at it as a previous structure. Both steps share the caller's
    ''' transaction, so they persist or roll back together.
    ''' </summary>
    Public Sub RestaurarEstructura(ByVal dbtrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal iTipoAccion As ComponentesDeServidor.Constantes.TiposAcciones, ByVal sAuditUpdate As String)

        Dim dbCmd As IDbCommand
        Dim dsBaseDatos As New DataSet
        Dim dwEstructurasAnteriores As DataRow

        Try

            ' Nothing is passed as the second argument of the baja update, together with the audit
            ' text.
            dbCmd = ConsultasEstructuras.dbCmdUpdateBajaEstructura(iIdEstructura, Nothing, sAuditUpdate)
            dbCmd.Transaction = dbtrans
            Database.item("DBCentral").ExecuteQuery(dbCmd)

            ' The restored structure's own id is passed as the previous-structure id, so only
            ' actions that reference it in that role are affected.
            DarDeBajaAccionesDeEstructuraAnterior(dbtrans, iIdEstructura, iTipoAccion, sAuditUpdate)

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            dsBaseDatos = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Settles every action of one type whose previous structure is the given id. A positive
    ''' id_accion closes the actions by setting their end date, while zero or a negative id removes
    ''' them logically.
    ''' </summary>
    Public Sub DarDeBajaAccionesDeEstructuraAnterior(ByVal dbtrans As IDbTransaction, ByVal iIdEstructuraAnterior As Integer, ByVal iTipoAccion As ComponentesDeServidor.Constantes.TiposAcciones, ByVal sAuditUpdate As String)

        Dim dbCmd As IDbCommand
        Dim dsBaseDatos As New DataSet
        Dim dwAccionesDeEstructuraAnterior As DataRow
        Try

            ' This read is not bound to dbtrans, while the updates and deletes in the loop are.
            dbCmd = Consultas.dbCmdSelectAccionesEstructuraDocumentalAnterior(iIdEstructuraAnterior, CInt(iTipoAccion))
            Database.item("DBCentral").GetDataSetFromQuery(dbCmd, dsBaseDatos, "AccionesEstructuraDocumental")

            ' For each positive row, one update is issued for the whole previous-structure id.
            ' Each non-positive row issues one logical delete of the negative actions of that
            ' type.
            For Each dwAccionesDeEstructuraAnterior In dsBaseDatos.Tables("AccionesEstructuraDocumental").Rows
                'Damos de baja la acción de la estructura anterior
                If dwAccionesDeEstructuraAnterior("id_accion") > 0 Then
                    ' Sets the end date on the actions linked to iIdEstructuraAnterior, using the
                    ' audit text for the update.
                    dbCmd = ConsultasEstructuras.dbCmdUpdateAccionesEstructuraDocumentalFechaFinalDeIdEstructuraAnterior(iIdEstructuraAnterior, sAuditUpdate)
                    dbCmd.Transaction = dbtrans
                    Database.item("DBCentral").ExecuteQuery(dbCmd)
                Else
                    'Si es un id_acción negativo (acción anulada, pues no se ha realizado y nunca fue aceptada) eliminamos lógicamente la acción
                    dbCmd = Consultas.dbCmdDeleteAccionesNegativasEstructuraDocumentalAnterior(iIdEstructuraAnterior, CInt(iTipoAccion))
                    ' Bound to the caller's transaction like the update branch, so a rollback
                    ' reverts both kinds of change.
                    dbCmd.Transaction = dbtrans
                    Database.item("DBCentral").ExecuteQuery(dbCmd)
                End If
            Next

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            dsBaseDatos = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Like DarDeBajaAccionesDeEstructuraAnterior, but it always works on Eliminar actions and
    ''' selects them by the structure itself instead of by its previous structure.
    ''' </summary>
    Public Sub DarDeBajaAccionesDeEstructura(ByVal dbtrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal sAuditUpdate As String)

        Dim dbCmd As IDbCommand
        Dim dsBaseDatos As New DataSet
        Dim dwAccionesDeEstructura As DataRow

        Try

            ' The action type is fixed to Eliminar, so actions of other types on this structure
            ' are left as they are.
            dbCmd = Consultas.dbCmdSelectAccionesEstructuraDocumental(iIdEstructura, CInt(TiposAcciones.Eliminar))
            Database.item("DBCentral").GetDataSetFromQuery(dbCmd, dsBaseDatos, "AccionesEstructuraDocumental")

            ' An id_accion of exactly 0 takes the Else branch and is deleted logically, not
            ' closed.
            For Each dwAccionesDeEstructura In dsBaseDatos.Tables("AccionesEstructuraDocumental").Rows
                'Damos de baja la acción de la estructura
                If dwAccionesDeEstructura("id_accion") > 0 Then
                    ' Closes the actions of the structure by setting their end date; the command
                    ' runs once per positive row found.
                    dbCmd = ConsultasEstructuras.dbCmdUpdateAccionesEstructuraDocumentalFechaFinalDeIdEstructura(iIdEstructura, sAuditUpdate)
                    dbCmd.Transaction = dbtrans
                    Database.item("DBCentral").ExecuteQuery(dbCmd)
                Else
                    'Si es un id_acción negativo (acción anulada, pues no se ha realizado y nunca fue aceptada) eliminamos lógicamente la acción
                    dbCmd = Consultas.dbCmdDeleteAccionesNegativasEstructuraDocumental(iIdEstructura, CInt(TiposAcciones.Eliminar))
                    ' Removes only the negative Eliminar actions of this structure; the positive
                    ' ones are handled by the other branch.
                    dbCmd.Transaction = dbtrans
                    Database.item("DBCentral").ExecuteQuery(dbCmd)
                End If
            Next

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            dsBaseDatos = Nothing
        End Try

    End Sub

#End Region

#Region "Fases de estructuras"

    ''' <summary>
    ''' Loads one temporary phase and the folders assigned to it into one DataSet, in tables TpFase
    ''' and TpFasesDeIdsEstructurasPadre.
    ''' </summary>
    Public Function DameFaseTemporal(ByVal iIdFase As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dsFase As New DataSet

        Try

            ' The phase row is loaded first, into table TpFase.
            dbCmd = ConsultasEstructuras.dbCmdSelectTpFase(iIdFase)
            Database.item("DBCentral").GetDataSetFromQuery(dbCmd, dsFase, "TpFase")

            ' Fills a second table in the same DataSet, so the caller receives the phase and its
            ' folders in a single object.
            dbCmd = ConsultasEstructuras.dbCmdSelectTpFasesDeEstructuras(iIdFase, True)
            Database.item("DBCentral").GetDataSetFromQuery(dbCmd, dsFase, "TpFasesDeIdsEstructurasPadre")

            Return dsFase

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' The Return value is evaluated before Finally runs, so clearing the local variable
            ' here leaves the returned DataSet intact.
            dsFase = Nothing
        End Try
    End Function

    ''' <summary>
    ''' What the temporary phases screen shows for one document: its open phases (TpFases: id_fase, Nombre, id_ordinal),
    ''' its folders (EstructurasDirectorio) and the folders each open phase holds (TpFasesDeIdsEstructurasPadre).
    ''' </summary>
    Public Function DameInfoParaGestionFasesTemporales(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dsInfo As New DataSet

        Try

            ' Loads the document's phases into TpFases with the flag set to True.
            dbCmd = ConsultasEstructuras.dbCmdSelectTpFases(iIdExpediente, iIdDocumento, True)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsInfo, "TpFases")

            ' The filter is built from the enum values, so it stays correct if their numbers
            ' change. It keeps only folders of either type that have no end date, meaning folders
            ' still in force.
            dbCmd = ConsultasEstructuras.dbCmdSelectEstructurasDeDocumentoSegunFiltro(iIdExpediente, iIdDocumento, _
                        "(id_tipo_estructura = " & CInt(TiposEstructuras.DirectorioBasico) & " OR id_tipo_estructura = " & CInt(TiposEstructuras.Directorio) & ") AND fecha_final IS NULL")
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsInfo, "EstructurasDirectorio")

            ' Loads the folders assigned to each phase, using the same expediente and document ids
            ' and flag as the phase query.
            dbCmd = ConsultasEstructuras.dbCmdSelectTpFasesDeEstructuras(iIdExpediente, iIdDocumento, True)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsInfo, "TpFasesDeIdsEstructurasPadre")

            ' All three tables live in dsInfo, which is returned as one DataSet; any query error
            ' ends in a LogSavedException instead of a partly filled result.
            Return dsInfo

        Catch exServerNET As Log.LogSavedException
            Throw exServerNET
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

#End Region

End Class
