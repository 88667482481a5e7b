' Queries the central database for document structures, signatures and file records, and reads
' stored files from disk below the document-structure base folder, either whole or in fixed-size
' parts. Several methods turn an id array or result rows into a parenthesised list such as "(4,9)"
' by appending each id and a comma and then cutting at the last comma, and pass that list to a
' query builder. Every public method uses the same error handling: a LogSavedException is
' rethrown, and any other exception is written to the log file and replaced by a new
' LogSavedException. File readers report through the ByRef sResultado, with "00" for success and
' "24" when the stored path is empty or the file cannot be used. The download-code methods only
' gather and order file rows and then hand a DataTable to GetCodigoDescargaArchivosDeColeccion.
Option Strict Off
Imports System.Data.SqlClient
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server.LogServer
Imports Microsoft.Practices.EnterpriseLibrary
Imports Generic.Databases
Imports Generic.Databases.Database
Imports Generic.Multithread.Mthread
Imports Generic.Reports
Imports Generic.reports.Report
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Utilities
Imports Generic.ServiceComponents.IOUtils
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Arquitectos.Usuarios
Imports SolteVan.ComponentesDeServidor.GestionEconomica.ClasesBBDD
Imports System.Workflow
Imports System.Xml
Imports SolteVan.ComponentesDeServidor.Seguridad.UsuariosBD
Imports Generic.Resources.Resources
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Pdf.SignInfoReader


Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region "Consultas de información"

#Region "Documentos"

    ''' <summary>
    ''' Only reads the TpFase rows of the given phase into a DataSet table named "TpFase" and
    ''' returns it. Setting oRes to Nothing in Finally clears only the local variable. The value to
    ''' return has already been taken, so the caller still receives the DataSet.
    ''' </summary>
    Public Function GuardarFaseTemporal(ByVal iIdFase As Integer) As DataSet
        Dim oCmd As IDbCommand
        Dim oRes As New DataSet
        Try
            oCmd = ConsultasEstructuras.dbCmdSelectTpFase(iIdFase)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oRes, "TpFase")
            Return oRes
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            oRes = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Collects structure rows into dSet one parent level per call, going down through folders when
    ''' bRecursivo is set. dSet is ByRef, so a caller passing Nothing gets back a DataSet created
    ''' here.
    ''' </summary>
    Private Sub DameEstructurasDeDocumentoSegunFiltro(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, _
                                                      ByVal iIdDocumento As Integer, ByVal iIdEstructuraPadre As Integer, _
                                                      ByVal sFiltro As String, ByVal bRecursivo As Boolean, _
                                                      ByRef dSet As DataSet)


        Dim dSetNew As New DataSet
        Try
            ' The parent condition is appended to the caller's filter, so each query returns only
            ' the direct children of iIdEstructuraPadre. For example, sFiltro "x>0" with parent 15
            ' becomes "x>0 And Id_estructura_padre=15". sFiltro must therefore be a complete
            ' condition fragment.
            Dim oCmd As IDbCommand = ConsultasEstructuras.dbCmdSelectEstructurasDeDocumentoSegunFiltro(iIdExpediente, iIdDocumento, sFiltro & " And Id_estructura_padre=" & iIdEstructuraPadre)
            ' dbtrans may be Nothing, as it is from DameEstructurasArchivosEnCarpeta, and then the
            ' query runs outside any transaction.
            oCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSetNew, "Estructuras")
            ' Evitar que falle en caso de que no exista la tabla Estructuras en dSet
            If dSet Is Nothing OrElse Not dSet.Tables.Contains("Estructuras") Then
                If dSet Is Nothing Then dSet = New DataSet
                dSet.Tables.Add(dSetNew.Tables("Estructuras").Copy())
            Else
                Utilities.AppendRowsToDataTable(dSet.Tables("Estructuras"), dSetNew.Tables("Estructuras"))
            End If

            ' Only this level's freshly fetched rows are walked, not the accumulated table, so
            ' each child folder is visited exactly once.
            For Each fila As DataRow In dSetNew.Tables("Estructuras").Rows

                ' Descends only for rows typed Directorio or DirectorioBasico. All rows of a level
                ' are appended before any of its folders is expanded, and then each folder's
                ' subtree is added depth-first.
                If bRecursivo AndAlso (fila("Id_tipo_estructura") = TiposEstructuras.Directorio _
                Or fila("Id_tipo_estructura") = TiposEstructuras.DirectorioBasico Or fila("Id_tipo_estructura") = TiposEstructuras.Directorio Or fila("Id_tipo_estructura") = TiposEstructuras.Directorio) Then
                    DameEstructurasDeDocumentoSegunFiltro(dbtrans, iIdExpediente, iIdDocumento, fila("id_estructura"), _
                                                             sFiltro, True, dSet)
                End If

            Next
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    Public Sub ActualizarTpEstructuraDocumentalHistoRentenciones(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdEstructura As Integer, ByVal iIdEstructuraEntrega As Integer, ByVal iIdEstructuraNuevaEntrega As Integer, ByVal iIdEstructuraEnNuevaEntrega As Integer, ByVal oAuditValues() As Object)
        Try
            ' Delegates to m_oEstructuraDocBBDD inside the caller's transaction and adds only the
            ' log-and-wrap error handling.
            m_oEstructuraDocBBDD.ActualizarTpEstructuraDocumentalHistoRentenciones(dbtrans, iIdEstructura, iIdEstructuraEntrega, iIdEstructuraNuevaEntrega, iIdEstructuraEnNuevaEntrega, oAuditValues)

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#End Region

#Region "Métodos Auxiliares"

    ''' <summary>
    ''' Dado el identificador de un documento devuelve la información de las firmas del mismo
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    Public Function GetInfoFirmaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Dim dSet As New DataSet
            Dim oCmd As IDbCommand = ConsultasEstructuras.dbCmdSelectInfoFirmaDocumento(iIdExpediente, iIdDocumento)
            ' The signature rows are returned in a table named "Firmas".
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSet, "Firmas")
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region "Documento"

    Public Function GetFirmasDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim iNumEntrega As Integer
        Dim vValParam() As Object
        Try
            ' For a positive document id, the latest delivery number is taken late-bound from the
            ' first element that BuscarUltimaEntrega puts in vValParam, which relies on Option
            ' Strict Off. For an id of 0 or less, iNumEntrega stays 0.
            If iIdDocumento > 0 Then
                BuscarUltimaEntrega(iIdExpediente, iIdDocumento, vValParam)
                iNumEntrega = vValParam(0).value
            End If

            Dim oCmd As IDbCommand = Consultas.dbCmdSelectEstructurasTipoCarpeta(iIdExpediente, iIdDocumento, iNumEntrega)
            Dim filtro As String = "("
            Dim dSetRes As New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSetRes, "CarpetasDocumento")
            ' When no folder rows come back, the method returns Nothing instead of an empty
            ' DataSet.
            If Not dSetRes Is Nothing AndAlso dSetRes.Tables.Count = 1 AndAlso dSetRes.Tables("CarpetasDocumento").Rows.Count > 0 Then
                Dim oFila As DataRow

                For Each oFila In dSetRes.Tables("CarpetasDocumento").Rows
                    filtro = filtro & oFila("Id_Estructura") & ","
                Next

                ' Removes the trailing comma. For example, folder ids 4 and 9 give "(4,9," and
                ' then "(4,9)".
                filtro = filtro.Substring(0, filtro.LastIndexOf(",")) & ")"

                oCmd = Consultas.dbCmdSelectFirmasEstructuras(filtro)
                ' The signature rows are added to the same DataSet as table "ArchivosDocumento",
                ' so the result holds both "CarpetasDocumento" and "ArchivosDocumento".
                Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSetRes, "ArchivosDocumento")
            Else
                Return Nothing
            End If

            Return dSetRes
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    Public Sub DameEstructurasArchivosEnCarpeta(ByVal dset As DataSet, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructuraPadre As Integer)
        Try
            ' Runs without recursion and without a transaction, so only the direct children of
            ' iIdEstructuraPadre that have a positive id_estructura_original are appended. dset is
            ' passed ByVal, so the caller sees the rows only if it passed an existing DataSet. A
            ' DataSet created inside for a Nothing argument stays local.
            DameEstructurasDeDocumentoSegunFiltro(Nothing, iIdExpediente, iIdDocumento, iIdEstructuraPadre, "id_estructura_original Is Not null And id_estructura_original>0", False, dset)
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try

    End Sub

    Public Function DameNumeroEstructurasEnVersion(ByVal iIdVersion As Integer) As Integer
        Try
            ' The count scalar is converted implicitly to Integer under Option Strict Off.
            Return Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectCountIdEstructurasDeVersion(iIdVersion))
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

#End Region

    Public Function GetFirmasArchivo(ByVal iIdArchivo As Integer) As DataSet
        Try
            Dim oCmd As IDbCommand
            Dim dset As New DataSet
            oCmd = Consultas.dbCmdSelectFirmasArchivo(iIdArchivo)
            ' The file's signatures are returned in a table named "Firmas".
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dset, "Firmas")

            Return dset
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds one serialized XML description of the requested files and returns it as a string,
    ''' with sResultado set to "00". With an empty id array, LastIndexOf returns -1 and Substring
    ''' throws, which surfaces as LogSavedException.
    ''' </summary>
    Public Function GetInfoPropiedadesArchivosColeccion(ByVal iIdsArchivos() As Integer, ByRef sResultado As String) As String
        Dim filtro As String = "("
        Dim iIdArchivo As Integer
        Dim oManager As New PdfManager
        Dim oAsientoCtrl As New Expediente
        Dim oConcellos As New Expediente.Archivos_Info_Propiedades
        Try
            For Each iIdArchivo In iIdsArchivos
                filtro = filtro & iIdArchivo & ","
            Next
            filtro = filtro.Substring(0, filtro.LastIndexOf(",")) & ")"

            Dim dSet As New DataSet
            Dim oCmd As IDbCommand = Consultas.dbCmdSelectInfoArchivosParaConcellos(filtro)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSet, "Archivos")
            ' Works on a copy of the table, detached from the query's DataSet.
            Dim dSetResult As DataTable = dSet.Tables("Archivos").Copy()


            Dim oRow As DataRow
            Dim sRuta As String
            Dim aux() As String
            Dim i As Integer
            ' The array has one slot per row, and i fills it in row order.
            Dim aFiles(dSetResult.Rows.Count - 1) As Expediente.Archivo
            Dim value As Expediente.Archivo

            For Each oRow In dSetResult.Rows
                aux = oRow.Item("ruta").ToString.Split("\")
                sRuta = aux(0) & "\" & aux(1)

                value = New Expediente.Archivo()
                ' GetPropiedadesArchivo is called with the stored path and the new entry's Hash,
                ' Size and Formato members, with True as the last argument.
                GetPropiedadesArchivo(oRow.Item("ruta"), value.Hash, value.Size, value.Formato, True)
                value.Clave_Desproteccion = ""
                value.Identificador_Archivo = oRow.Item("id_archivo")
                value.Nombre_Archivo = IOUtils.GetFileNameFromPath(oRow.Item("ruta"))
                ' Database nulls become an empty string for cve and Nothing for fecha_cve. IIf
                ' evaluates both branches, but each branch only reads the column.
                value.Cve = IIf(oRow.Item("cve") Is DBNull.Value, "", oRow.Item("cve"))
                value.Fecha_Cve = IIf(oRow.Item("fecha_cve") Is DBNull.Value, Nothing, oRow.Item("fecha_cve"))
                value.Cumple_Politica_Firma = True
                value.Version_Anterior_Comparada = ""
                aFiles(i) = value
                i += 1
            Next
            oConcellos.Archivos = aFiles

            Dim xmlName As String
            ' The temporary XML goes into the folder configured under "CompressionPathConcellos".
            xmlName = GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPathConcellos")

            'selecciono un nombre aleatorio para el xml
            Dim dteDate As DateTime = Now
            ' The date parts are joined without padding and then hashed together with a new GUID.
            ' The first 12 characters of the hash become the file name, so concurrent calls write
            ' to different files.
            Dim DateString As String = dteDate.Year & dteDate.Month & dteDate.Day _
            & dteDate.Hour & dteDate.Minute & dteDate.Second & dteDate.Millisecond
            DateString = Utilities.GeneraHash(DateString & System.Guid.NewGuid().ToString())

            xmlName = System.IO.Path.Combine(xmlName, DateString.Substring(0, 12) & ".xml")

            Dim xmlSerial As New System.Xml.Serialization.XmlSerializer(GetType(Expediente.Archivos_Info_Propiedades))
            Dim fstm As New System.IO.StreamWriter(xmlName)
            ' The object is serialized to a file and read back into an XmlDocument, so the
            ' returned text is the XmlDocument's OuterXml of that file.
            xmlSerial.Serialize(fstm, oConcellos)
            fstm.Close()

            'cargo el xml
            Dim oXmlDoc As New Xml.XmlDocument
            oXmlDoc.Load(xmlName)
            ' The temporary file is deleted as soon as it has been loaded, so none is left behind
            ' after a successful call.
            IO.File.Delete(xmlName)
            sResultado = "00"
            Return oXmlDoc.OuterXml

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            oManager = Nothing
        End Try
    End Function

#Region "Obtención de archivos"

    Public Function GetArchivo(ByVal iIdArchivo As Integer, ByRef sResultado As String) As Byte()
        Dim aBytes As Byte()
        Dim sRutaTmp As String
        Dim sAux As String
        Dim oFichero As System.IO.FileStream
        Dim oCmd As IDbCommand = Nothing
        Try
            oCmd = Consultas.dbCmdSelectRutaArchivo(iIdArchivo)
            ' The table stores a path relative to the document-structure base folder. An empty
            ' result is reported as "24" without touching the disk.
            sRutaTmp = Database.Item("DBCentral").GetScalarFromQuery(oCmd)
            If sRutaTmp = String.Empty Then
                sResultado = "24"
                Return Nothing
            End If

            sAux = DameRutaBaseEstructuraDocumental()
            sAux = System.IO.Path.Combine(sAux, sRutaTmp)

            If System.IO.File.Exists(sAux) Then
                oFichero = New System.IO.FileStream(sAux, _
                    System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                ' The whole file is loaded into one array sized from the stream length with a
                ' single Read.
                ReDim aBytes(oFichero.Length - 1)
                oFichero.Read(aBytes, 0, oFichero.Length)
                oFichero.Close()
                sResultado = "00"
                Return aBytes
            Else
                sResultado = "24"
                Return Nothing
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            ' Finally disposes the command and closes the stream again. A FileStream accepts
            ' repeated Close calls, so the earlier Close on success does no harm.
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            If Not oFichero Is Nothing Then oFichero.Close()
            oFichero = Nothing
        End Try
    End Function

    Public Function GetArchivoParte(ByVal iIdArchivo As Integer, ByVal iNumParte As Integer, ByVal iSizeParte As Integer, ByRef sResultado As String) As Byte()
        Dim sRutaTmp As String
        Dim sAux As String
        Dim oFichero As System.IO.FileStream
        Dim oCmd As IDbCommand
        Try
            oCmd = Consultas.dbCmdSelectRutaArchivo(iIdArchivo)
            ' Resolves the stored path the same way GetArchivo does, then delegates the slicing.
            ' sResultado is set by GetBytesArchivoParte.
            sRutaTmp = Database.Item("DBCentral").GetScalarFromQuery(oCmd)
            If sRutaTmp = String.Empty Then
                sResultado = "24"
                Return Nothing
            End If

            sAux = DameRutaBaseEstructuraDocumental()
            sAux = System.IO.Path.Combine(sAux, sRutaTmp)

            Return GetBytesArchivoParte(sAux, iNumParte, iSizeParte, sResultado)

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    Public Function GetArchivoParte(ByVal sRutaAbsArchivo As String, ByVal iNumParte As Integer, ByVal iSizeParte As Integer) As Byte()
        Try
            Dim sResultado As String = ""
            ' The result code is discarded here. Callers see only Nothing when the path lies
            ' outside the base folder or the file does not exist.
            Return GetBytesArchivoParte(sRutaAbsArchivo, iNumParte, iSizeParte, sResultado)
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns one 1-based slice of a file. It reads only when RutaDentroDeCarpeta places the path
    ''' under the base folder and the file exists. Otherwise it sets "24" and returns Nothing.
    ''' </summary>
    Private Function GetBytesArchivoParte(ByVal sRutaAbsArchivo As String, ByVal iNumParte As Integer, ByVal iSizeParte As Integer, ByRef sResultado As String) As Byte()
        Dim oFichero As System.IO.FileStream
        Dim oCmd As IDbCommand = Nothing
        Try
            ' Controlar que la ruta es la correcta

            If RutaDentroDeCarpeta(DameRutaBaseEstructuraDocumental(), sRutaAbsArchivo) AndAlso System.IO.File.Exists(sRutaAbsArchivo) Then
                oFichero = New System.IO.FileStream(sRutaAbsArchivo, _
                    System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)

                ' Calculo el tamaño de la parte que debo mandar
                Dim iTamMax As Integer = iSizeParte * 1024 * 1024
                ' This buffer is used only to consume the bytes before the requested part, so the
                ' next Read starts at iOffset.
                Dim aBytesTmp(oFichero.Length) As Byte
                ' Parts are numbered from 1. With 2 MB parts, part 1 starts at 0 and part 3 starts
                ' at 4,194,304.
                Dim iOffset As Integer = (iNumParte - 1) * iTamMax
                Dim iTam As Integer
                oFichero.Read(aBytesTmp, 0, iOffset)
                ' Gives the part count. A 5 MB file with 2 MB parts gives 5\2+1 = 3 parts, and the
                ' last part holds 5-4 = 1 MB. A 4 MB file also gives 3 parts, and its third part
                ' is a zero-length array.
                Dim iNumPartes As Integer = oFichero.Length \ iTamMax + 1
                If iNumPartes = iNumParte Then
                    iTam = oFichero.Length - iOffset
                Else
                    iTam = iTamMax
                End If
                ' The buffer has exactly iTam bytes: a full part for every part except the last,
                ' which gets the remainder.
                Dim aBytes(iTam - 1) As Byte
                oFichero.Read(aBytes, 0, iTam)
                oFichero.Close()
                sResultado = "00"
                Return aBytes
            Else
                sResultado = "24"
                Return Nothing
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            If Not oFichero Is Nothing Then oFichero.Close()
            oFichero = Nothing
        End Try
    End Function

    Public Function GetCodigoDescargaArchivosDocumento(ByVal sExpedienteCodigo As Integer, ByVal iIdDocumento As Integer, ByVal iSize As Integer, ByRef sResultado As String) As String
        Dim dSet As DataSet
        Dim iNumEntrega As Integer
        Dim iIdExpediente As Integer
        Dim oExpediente As New Expediente
        Try
            ' The numeric file code is translated to the internal id, and the files of the latest
            ' delivery are prepared through WebCePreparadSetEstructurasArchivos.
            iIdExpediente = oExpediente.GetIdExpedienteCodigo(sExpedienteCodigo)
            iNumEntrega = BuscarIdUltimaEntrega(Nothing, iIdExpediente, iIdDocumento)
            dSet = WebCePreparadSetEstructurasArchivos(iIdExpediente, iIdDocumento, iNumEntrega, Nothing)

            Dim dv As New DataView(dSet.Tables("archivos"))
            ' Sorting by ruta makes the file rows reach GetCodigoDescargaArchivosDeColeccion in
            ' path order. Folders are not placed in the zip here.
            dv.Sort = "ruta"
            Return GetCodigoDescargaArchivosDeColeccion(dv.ToTable(), iSize, sResultado, False)

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    Public Function GetCodigoDescargaArchivosColeccion(ByVal iIdsArchivos() As Integer, _
                                                       ByVal iSize As Integer, _
                                                       ByRef sResultado As String) As String
        Try
            ' This overload fixes bCarpetasEnZip to False.
            Return GetCodigoDescargaArchivosColeccion(iIdsArchivos, iSize, sResultado, False)
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function


    Public Function GetCodigoDescargaArchivosColeccion(ByVal iIdsArchivos() As Integer, _
                                                       ByVal iSize As Integer, _
                                                       ByRef sResultado As String, _
                                                       ByVal bCarpetasEnZip As Boolean) As String
        Dim filtro As String = "("
        Dim dSetResult As DataTable
        Dim iIdArchivo As Integer
        Try
            For Each iIdArchivo In iIdsArchivos
                filtro = filtro & iIdArchivo & ","
            Next

            ' As in the other list builders, an empty id array makes Substring throw, so no query
            ' is run.
            filtro = filtro.Substring(0, filtro.LastIndexOf(",")) & ")"

            Dim dSet As New DataSet
            Dim oCmd As IDbCommand = Consultas.dbCmdSelectInfoArchivosParaConcellos(filtro)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, dSet, "Archivos")
            dSetResult = dSet.Tables("Archivos").Copy()

            ' A detached copy of the rows is passed on together with the size, the folder flag and
            ' sResultado, which the called method sets.
            Return GetCodigoDescargaArchivosDeColeccion(dSetResult, iSize, sResultado, bCarpetasEnZip)

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try
    End Function

#End Region


End Class
