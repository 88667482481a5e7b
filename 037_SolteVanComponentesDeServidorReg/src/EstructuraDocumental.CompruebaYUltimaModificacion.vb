' Checks and maintains the document structure of one document in an expediente. It tests whether a
' file is both registered in the database and present on disk, whether all files to be stamped are
' verified green, and when the files were last signed. The update methods turn the ids in the
' structure DataSets into WHERE clauses joined by OR. They pass these to ConsultasEstructuras
' update commands with Now, and run audit updates when the ActivarTraza setting is 1. A folder
' scan copies signed deliveries from the TORTAFEN out folder back into the structure. Every method
' logs unexpected errors with LogServer and throws a LogSavedException, while a LogSavedException
' that is already logged passes through unchanged.
Imports System.Configuration
Imports System.IO
Imports Generic.BaseDeDatos
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Text
Imports Generic.WorkFlow.Datos
Imports Generic.WorkFlow.Objetos.Implementaciones
Imports oModTipoDoc.Constantes
Imports oModTipoDoc.Datos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.Constantes
Imports SolteVan.Constantes.ConstantesRegistroDocumental
Imports SolteVan.Datos
Imports System.Web

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region "Comprueba"

    ''' <summary>
    ''' Comprueba si las declaraciones de compatibilidad de los colegiados firmantes en un documento estan generadas y firmadas en el disco duro
    ''' </summary>
    ''' <returns>Numero de ficheros encontrados; cero si no estan generadas</returns>
    ''' <remarks>Lanza un error si algo va mal</remarks>
    Private Function CompruebaDeclaracionesCompatibilidadColegiadosFirmantesEnDocumento(iIdExpediente As Integer, _
                                                                                         iIdDocumento As Integer, _
                                                                                         iIdColegiado As Integer) As Integer

        Try
            Dim oExpediente As Expediente = New Expediente
            Dim oEstructuraDocumentalBBDD As EstructuraDocumentalBBDD = New EstructuraDocumentalBBDD
            ' The last delivery name becomes a folder level in the searched path, so the check
            ' only looks at the newest delivery of the document and ignores earlier ones.
            Dim sUltimaEntrega As String = oEstructuraDocumentalBBDD.BuscarUltimaEntrega(iIdExpediente, iIdDocumento)
            Dim sRutaEstructuraDocumental As String = DameRutaBaseEstructuraDocumental()
            Dim sCodigoExpediente As String = oExpediente.DameExpedienteCodigo(iIdExpediente)

            Dim sRutaFicheroDeclaracionCompatibilidadColegiado As String = ""
            Dim sPrefijoDeclaracionCompatibilidad As String = ConfigurationSettings.AppSettings.Get(KEY_PREFIJO_DECLARACION_COMPATIBILIDAD)

            sRutaFicheroDeclaracionCompatibilidadColegiado &= sCodigoExpediente _
                                                             & "\" & iIdDocumento.ToString() & "\" & sUltimaEntrega _
                                                             & "\" & sPrefijoDeclaracionCompatibilidad _
                                                             & iIdColegiado.ToString()
            ' The path compared is the delivery folder, relative to the file's store as archivos.ruta
            ' holds it, followed by the configured prefix and the member id, e.g. prefix P and member
            ' 42 give "EXP\5\ENTREGA 1\P42". With the key missing, AppSettings.Get returns Nothing and
            ' the name is just "42".
            Dim iComproba As Integer = Me.CompruebaArchivoEnEstructuraDocumento(iIdExpediente, iIdDocumento, sRutaFicheroDeclaracionCompatibilidadColegiado)

            Return iComproba
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

    Private Function CompruebaTipoDocumentacionEnEstructuraDocumento(iIdExpediente As Integer, _
                                                                     iIdDocumento As Integer, _
                                                                     iIdTipoDocumentacion As Integer) As Integer
        Try
            ' Loads every structure row of the document into the "Estructura" table and then
            ' filters those rows in memory.
            Dim dbcmdSelect As IDbCommand = ConsultasEstructuras.dbCmdSelectEstructuraDocumental(iIdExpediente, iIdDocumento)
            Dim ds As DataSet
            Dim aRows() As DataRow
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, ds, "Estructura")
            ' The count is the number of structure rows whose id_documentacion equals the
            ' requested type. For example, two rows with type 12 give 2 for iIdTipoDocumentacion
            ' 12, and 0 means the type is absent.
            Dim iCon As Integer = ds.Tables("Estructura").Select("id_documentacion=" & iIdTipoDocumentacion).GetLength(0)
            Return iCon
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns how many registered files have exactly the relative path sRuta, or 0 when none match
    ''' or when the first match is not on disk. The other two overloads fill in -1 for the arguments
    ''' they do not use.
    ''' </summary>
    Private Function CompruebaArchivoEnEstructuraDocumento(iIdEstructura As Integer, _
                                                           iIdExpediente As Integer, _
                                                           iIdDocumento As Integer, _
                                                           sRuta As String) As Integer
        Try
            Dim dbcmdSelect As IDbCommand
            Dim ds As DataSet
            ' -1 is the marker for "no structure". With a real structure id, only that structure's
            ' files are loaded and the expediente and document ids are ignored. With -1, the files
            ' of all structures of the expediente and document are loaded.
            If Not iIdEstructura = -1 Then
                dbcmdSelect = ConsultasEstructuras.dbCmdSelectArchivoDeEstructura(iIdEstructura)
                Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, ds, "Archivos")
            Else
                dbcmdSelect = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuras(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, ds, "Archivos")
            End If
            Dim aRows() As DataRow
            ' The comparison is an exact string match on the ruta column, so the path must be
            ' built with the same separators and folder names as the stored value.
            aRows = ds.Tables("Archivos").Select("ruta='" & sRuta & "'")
            Dim iCon As Integer = aRows.GetLength(0)

            ' A matching database row is not enough. When the file is not on disk the count is
            ' forced to 0, so a non-zero result means the file is both registered and present.
            ' The stored path is relative to the file's store, as DameRutaArchivo joins them.
            If iCon = 0 OrElse Not File.Exists(DamerutaAbsolutaAlmacenArchivo(CInt(aRows(0)("id_archivo"))) & "\" & sRuta) Then
                iCon = 0
            End If

            Return iCon
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Searches across the whole document by passing -1 as the structure id.
    ''' </summary>
    Private Function CompruebaArchivoEnEstructuraDocumento(iIdExpediente As Integer, _
                                                           iIdDocumento As Integer, _
                                                           sRuta As String) As Integer
        Try
            Return Me.CompruebaArchivoEnEstructuraDocumento(-1, iIdExpediente, iIdDocumento, sRuta)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Searches inside one structure. The -1 expediente and document ids are never used, because
    ''' the structure id takes the first branch.
    ''' </summary>
    Private Function CompruebaArchivoEnEstructuraDocumento(ByVal iIdestructura As Integer, sRuta As String) As Integer
        Try
            Return Me.CompruebaArchivoEnEstructuraDocumento(iIdestructura, -1, -1, sRuta)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#Region "Dame"
    ''' <summary>
    ''' The three ids are typed Object and passed straight to the query builder. The result is the
    ''' Ruta column of the first row returned, or Nothing when the query finds no row.
    ''' </summary>
    Public Function DameRutaDeArchivo(iIdExpediente As Object, iIdDocumento As Object, iIdEstructura As Object) As String
        Dim ds As DataSet
        Dim dbcmdSelect As IDbCommand
        Dim sRuta As String

        Try
            ds = New DataSet()
            dbcmdSelect = Consultas.dbCmdSelectRutaArchivo(iIdExpediente, iIdDocumento, iIdEstructura)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, ds, "Ruta")
            If ds.Tables(0).Rows.Count > 0 Then
                ' Only the first row is read, even when the query returns several. The column
                ' value is converted implicitly to String.
                sRuta = ds.Tables(0).Rows(0).Item("Ruta")
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return sRuta
    End Function

#End Region

    ''' <summary>
    ''' Comprueba el estado de verificado de cada documento de la estructura documental
    ''' </summary>
    ''' <returns>TRUE si todos estan a verificado verde</returns>
    Public Function bCompruebaDocumentoArchivosVerificados(iIdExpediente As Integer, iIdDocumento As Integer) As Boolean
        Dim blnCorrecto As Boolean
        Dim objDocumento As New Documento()
        Dim blnComprobar As Boolean = True
        ' blnComprobar decides whether the verification state is checked at all. It is switched
        ' off only for the case tested on the next lines.
        Try
            'Verificar que no ha vuelto de tramitacion de visado publico a Galicia
            If objDocumento.ComprobarTramitacionVisadoFueraGalicia(iIdExpediente, iIdDocumento) Then
                blnComprobar = False
                blnCorrecto = True
            End If

            If blnComprobar Then
                Dim ds As DataSet = Me.DameEstructuraAVisar(iIdExpediente, iIdDocumento)
                ' A DataSet without an "Archivos" table means there is nothing to verify, and the
                ' result is True. An existing table with no rows also gives True, because the
                ' filter below matches nothing.
                If Not ds.Tables("Archivos") Is Nothing Then
                    ' One file with a state other than Verde makes the whole result False. For
                    ' example, states Verde, Verde and another value give one match, so the result
                    ' is False. Three Verde rows give zero matches, so the result is True.
                    If ds.Tables("Archivos").Select("id_estatus_verificado<>" & Constantes.EstadosVerificado.Verde).GetLength(0) > 0 Then
                        blnCorrecto = False
                    Else
                        blnCorrecto = True
                    End If
                Else
                    blnCorrecto = True
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objDocumento = Nothing
        End Try

        Return blnCorrecto
    End Function

    ''' <summary>
    ''' Devuelve la fecha en la que se firmaron por ultima vez todos los elementos de la fase actual de la estructura documental
    ''' </summary>
    Public Function DameFechaFirmaFicherosEnDocumento(iIdExpediente As Integer, iIdDocumento As Integer, Optional ByVal dbtrans As IDbTransaction = Nothing) As DateTime
        Try
            ' The return value starts as the current time, taken before the query runs. It stays
            ' that way when no row is found or when Fecha_Firma_Documento is null.
            DameFechaFirmaFicherosEnDocumento = Now
            Dim ds As DataSet = New DataSet()
            Dim dbCmdSelect As IDbCommand
            dbCmdSelect = ConsultasEstructuras.dbCmdSelectFechaFirmaFicheros(iIdExpediente, iIdDocumento)
            ' Joining the caller's transaction lets the query see rows the caller has written but
            ' not committed. Without it, the command runs outside that transaction.
            If Not dbtrans Is Nothing Then
                dbCmdSelect.Transaction = dbtrans
            End If
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, ds, "FechaFirma")
            If ds.Tables(0).Rows.Count > 0 Then
                ' Only the first row is used. A DBNull date leaves the starting Now in place
                ' instead of failing.
                If Not ds.Tables(0).Rows(0).Item("Fecha_Firma_Documento") Is DBNull.Value Then
                    DameFechaFirmaFicherosEnDocumento = ds.Tables(0).Rows(0).Item("Fecha_Firma_Documento")
                Else
                    'Esto no debería ocurrir nunca
                End If
            Else
                'No hay ningun estado visado verde, y por tanto devolvemos la fechaActual
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Actualiza la ultima_modificacion_fecha a la fecha de hoy de todos los elementos visados por ultima vez
    ''' </summary>
    Public Sub ActualizaUltimaModificacionFechaEstructuraDocumentalArchivosVisados(iIdExpediente As Object, iIdDocumento As Object)
        ' Stamps Now on the files, the structures and the file-structure links listed by
        ' DameEstructuraAVisar, and then on the index PDF certificate entries of the document. If
        ' the DataSet has no "Archivos" table, the Rows access fails and ends as a
        ' LogSavedException.
        Try
            Dim dbcmdUpdate As IDbCommand
            Dim ds As DataSet = DameEstructuraAVisar(iIdExpediente, iIdDocumento)

            Dim iCon As Integer

            Dim sCondincionArchivos = ""
            Dim sCondincionEstructuras = ""
            Dim sCondincionArchivoEstructuras = ""

            ' Three WHERE clauses are built together from each row. The first clause starts with "
            ' WHERE " and each later row adds " OR ". Rows (archivo 7, estructura 3) and (8, 3)
            ' give " WHERE  Id_Archivo = 7 OR  Id_Archivo = 8" and " WHERE  (Id_Archivo = 7 And
            ' Id_Estructura = 3) OR  (Id_Archivo = 8 And  Id_Estructura = 3)". A repeated
            ' structure id only repeats an OR term.
            If ds.Tables("Archivos").Rows.Count > 0 Then
                For iCon = 0 To ds.Tables("Archivos").Rows.Count - 1
                    If sCondincionArchivos = "" Then
                        sCondincionArchivos = " WHERE "
                    Else
                        sCondincionArchivos = sCondincionArchivos & " OR "
                    End If

                    If sCondincionEstructuras = "" Then
                        sCondincionEstructuras = " WHERE "
                    Else
                        sCondincionEstructuras = sCondincionEstructuras & " OR "
                    End If

                    If sCondincionArchivoEstructuras = "" Then
                        sCondincionArchivoEstructuras = " WHERE "
                    Else
                        sCondincionArchivoEstructuras = sCondincionArchivoEstructuras & " OR "
                    End If

                    ' The ids are joined into the SQL text as they come from the DataSet. The
                    ' clauses only hold numbers if the id_archivo and id_estructura columns hold
                    ' numbers.
                    sCondincionArchivos = sCondincionArchivos & " Id_Archivo = " & ds.Tables("Archivos").Rows(iCon).Item("id_archivo")
                    sCondincionEstructuras = sCondincionEstructuras & " Id_Estructura = " & ds.Tables("Archivos").Rows(iCon).Item("id_estructura")
                    sCondincionArchivoEstructuras = sCondincionArchivoEstructuras & " (Id_Archivo = " & ds.Tables("Archivos").Rows(iCon).Item("id_archivo") & " And " & _
                                                                                    " Id_Estructura = " & ds.Tables("Archivos").Rows(iCon).Item("id_estructura") & ")"
                Next

                If Not sCondincionArchivos = "" Then
                    ' Each of the three updates calls Now separately, so their timestamps can
                    ' differ by the time the earlier commands took.
                    Database.Item("DBCentral").ExecuteQuery(ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaArchivo(sCondincionArchivos, Now))
                End If
                If Not sCondincionEstructuras = "" Then
                    Database.Item("DBCentral").ExecuteQuery(ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaEstructuraDocumental(sCondincionEstructuras, Now))
                End If
                If Not sCondincionArchivoEstructuras = "" Then
                    Database.Item("DBCentral").ExecuteQuery(ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaEstructurasArchivos(sCondincionArchivoEstructuras, Now))
                End If
            End If

            ' These two certificate updates run even when no files were found to stamp. They use
            ' the file name held in the NombrePdfIndice setting.
            Dim sNombrePdfIndice As String = ConfigurationSettings.AppSettings.Get("NombrePdfIndice")
            Database.Item("DBCentral").ExecuteQuery(ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaArchivosDeCertificado(iIdExpediente, iIdDocumento, sNombrePdfIndice, Now))
            Database.Item("DBCentral").ExecuteQuery(ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaEstructuraDocumentalDeCertificado(iIdExpediente, iIdDocumento, sNombrePdfIndice, Now))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Actualiza la ultima_modificacion_fecha a Now para el documento indicado por el idExpediente+idDocumento
    ''' </summary>
    Public Sub ActualizaUltimaModificacionFechaEstructuraDocumentalArchivosDocumento(iIdExpediente As Object, iIdDocumento As Object)
        ' Unlike the method for stamped files, this one stamps every file and structure of the
        ' document, and also the signed elements linked to its files. It then runs the audit
        ' updates when tracing is switched on.
        Try
            Dim dbcmdUpdate As IDbCommand
            ' Recupera todos los ficheros de la estructura documental
            Dim ds As DataSet = DameEstructura(iIdExpediente, iIdDocumento)
            Dim iCon As Integer

            Dim sCondincionArchivos = ""
            Dim sCondincionEstructuras = ""
            Dim sCondincionFirmados = ""

            If ds.Tables("Archivos").Rows.Count > 0 Then
                For iCon = 0 To ds.Tables("Archivos").Rows.Count - 1
                    If sCondincionArchivos = "" Then
                        sCondincionArchivos = " WHERE "
                    Else
                        sCondincionArchivos = sCondincionArchivos & " OR "
                    End If
                    ' One condition on Id_Archivo serves two updates, the files table and the
                    ' file-structure links, so both touch exactly the same files.
                    sCondincionArchivos = sCondincionArchivos & " Id_Archivo = " & ds.Tables("Archivos").Rows(iCon).Item("id_archivo")
                    ' Only files with a linked signed element add to the signed-element clause. If
                    ' no file has one, that clause stays empty and both signed-element updates are
                    ' skipped.
                    If Not ds.Tables("Archivos").Rows(iCon).Item("id_elemento_firmado") Is DBNull.Value Then
                        If sCondincionFirmados = "" Then
                            sCondincionFirmados = " WHERE "
                        Else
                            sCondincionFirmados = sCondincionFirmados & " OR "
                        End If
                        sCondincionFirmados = sCondincionFirmados & " Id_elemento_firmado = " & ds.Tables("Archivos").Rows(iCon).Item("id_elemento_firmado")
                    End If
                Next 'iCon
                If Not sCondincionArchivos = "" Then
                    Database.Item("DBCentral").ExecuteQuery(ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaArchivo(sCondincionArchivos, Now))
                    Database.Item("DBCentral").ExecuteQuery(ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaEstructurasArchivos(sCondincionArchivos, Now))
                End If

                If Not sCondincionFirmados = "" Then
                    Database.Item("DBCentral").ExecuteQuery(ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaElementosFirmados(sCondincionFirmados, Now))
                    Database.Item("DBCentral").ExecuteQuery(ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaInstanciasNuevasFirmas(sCondincionFirmados, Now))
                End If
            End If

            ' Structure ids come from the separate "EstructuraDocumental" table, not from the file
            ' rows. The ids are prefixed with the table name Estructura_Documental, which the
            ' audit updates also receive as their filter.
            If ds.Tables("EstructuraDocumental").Rows.Count > 0 Then
                For iCon = 0 To ds.Tables("EstructuraDocumental").Rows.Count - 1
                    If sCondincionEstructuras = "" Then
                        sCondincionEstructuras = " WHERE "
                    Else
                        sCondincionEstructuras = sCondincionEstructuras & " OR "
                    End If
                    sCondincionEstructuras = sCondincionEstructuras & " Estructura_Documental.Id_Estructura = " & _
                                                                    ds.Tables("EstructuraDocumental").Rows(iCon).Item("id_estructura")
                Next
                If Not sCondincionEstructuras = "" Then
                    Database.Item("DBCentral").ExecuteQuery(ConsultasEstructuras.dbCmdUpdateUltimaModificacionFechaEstructuraDocumental(sCondincionEstructuras, Now))
                End If
            End If

            Dim Configuracion As System.Collections.Specialized.NameValueCollection = ConfigurationSettings.AppSettings
            ' Tracing runs only when the ActivarTraza setting converts to the number 1. The
            ' structure clause is passed as built, so it is an empty string when the document has
            ' no structure rows.
            If CDbl(Configuracion.Get("ActivarTraza")) = 1 Then
                ActualizaAuditoriaTablasTraza(iIdExpediente, iIdDocumento, sCondincionEstructuras)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Does not change any ultima_modificacion_fecha. It only builds the structure clause of the
    ''' document and runs the audit updates when ActivarTraza is 1. The structure query runs even
    ''' when tracing is off.
    ''' </summary>
    Public Sub ActualizaUltimaModificacionFechaTablasTraza(iIdExpediente As Object, iIdDocumento As Object)
        Try
            Dim dbcmdUpdate As IDbCommand
            Dim ds As DataSet = New DataSet
            Dim dbCmdSelect As IDbCommand
            dbCmdSelect = ConsultasEstructuras.dbCmdSelectEstructuraDocumental(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, ds, "EstructuraDocumental")

            Dim iCon As Integer
            Dim sCondincionEstructuras = ""
            ' Builds the same " WHERE ... OR ..." clause on Estructura_Documental.Id_Estructura as
            ' the method above. For example, structures 3 and 5 give " WHERE
            ' Estructura_Documental.Id_Estructura = 3 OR  Estructura_Documental.Id_Estructura =
            ' 5".
            If ds.Tables("EstructuraDocumental").Rows.Count > 0 Then
                For iCon = 0 To ds.Tables("EstructuraDocumental").Rows.Count - 1
                    If sCondincionEstructuras = "" Then
                        sCondincionEstructuras = " WHERE "
                    Else
                        sCondincionEstructuras = sCondincionEstructuras & " OR "
                    End If
                    sCondincionEstructuras = sCondincionEstructuras & " Estructura_Documental.Id_Estructura = " & _
                                                                    ds.Tables("EstructuraDocumental").Rows(iCon).Item("id_estructura")
                Next
            End If

            Dim Configuracion As System.Collections.Specialized.NameValueCollection = ConfigurationSettings.AppSettings
            If CDbl(Configuracion.Get("ActivarTraza")) = 1 Then
                ActualizaAuditoriaTablasTraza(iIdExpediente, iIdDocumento, sCondincionEstructuras)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Runs eight audit updates one after another, each as its own command with no shared
    ''' transaction. If one fails, the updates before it stay applied and the ones after it do not
    ''' run. sIdsEstructuras is a whole WHERE clause built by the callers, not a list of ids.
    ''' </summary>
    Public Sub ActualizaAuditoriaTablasTraza(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sIdsEstructuras As String)
        Try
            Dim dbcmdUpdate As IDbCommand

            ' The first two updates depend only on the expediente. The next four also depend on
            ' the document. The last two are filtered by the structure clause.
            dbcmdUpdate = Consultas.m_dbCmdUpdateAuditoriaTpTrabajosProfesionales(iIdExpediente)
            Dim ds As DataSet
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)
            dbcmdUpdate = Consultas.m_dbCmdUpdateAuditoriaTpTrabajosProfesionalesExpedientes(iIdExpediente)
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)
            dbcmdUpdate = Consultas.m_dbCmdUpdateAuditoriaTpRamas(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)
            dbcmdUpdate = Consultas.m_dbCmdUpdateAuditoriaTpRamasDocumentos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)
            dbcmdUpdate = Consultas.m_dbCmdUpdateAuditoriaTpVersiones(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)
            dbcmdUpdate = Consultas.m_dbCmdUpdateAuditoriaTpVersionesEstructuras(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)
            ' The structure-based updates receive the caller's clause text unchanged, including
            ' the empty string when the document has no structures.
            dbcmdUpdate = Consultas.m_dbCmdUpdateAuditoriaTpAccionesEstructuras(sIdsEstructuras)
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)
            dbcmdUpdate = Consultas.m_dbCmdUpdateAuditoriaTpFasesEstructuraDocumental(sIdsEstructuras)
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza la ultima_modificacion_fecha a la fecha de hoy de todos los elementos visados por ultima vez
    ''' </summary>
    Public Sub ActualizaUltimaModificacionFechaEstructuraDocumentalArchivosVisados(ByVal iIdObjetoWorkflow As Integer)
        ' Finds the expediente and document that belong to a workflow object, then stamps the same
        ' records as the two-argument overload.
        Try
            Dim dbcmdSelect As IDbCommand
            Dim ds As New DataSet
            dbcmdSelect = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, ds, "InfoFromWorkflow")
            ' When the workflow id matches no document, the method does nothing. When it matches
            ' several, only the first row is used.
            If ds.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                Dim iIdExpediente As Integer = ds.Tables(0).Rows(0).Item("id_expediente")
                Dim iIdDocumento As Integer = ds.Tables(0).Rows(0).Item("id_documento")
                Me.ActualizaUltimaModificacionFechaEstructuraDocumentalArchivosVisados(iIdExpediente, iIdDocumento)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#Region "Comprueba firma TORTAFEN"


    ''' <summary>
    ''' Walks the input folder as In\colegiado\expediente code\document id. Each document folder
    ''' that is found empty counts as finished. For it, the method copies the last delivery from the
    ''' matching Out folder into the document structure, records the CertificacionesRealizadas
    ''' state, and then deletes the In and Out folders of that document.
    ''' </summary>
    Public Sub CompruebaFirmaTortafenEnCarpetaIn(sCodDelegacionDigital As String)
        Dim oExp As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim oDoc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim oEstr As SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Dim iCountFicheros As Integer
        Try
            oExp = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
            oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            oEstr = New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
            Dim sIdEx As String
            Dim sCarpetaColegiado As String
            Dim sCodEx As String
            Dim sIdDoc As String
            Dim sIdUltimaEntrega As String
            Dim sRutaBaseEstructuraDocumental As String = DameRutaBaseEstructuraDocumental()
            Dim sRutaActualDoc As String
            Dim sRutaInFirmaTORTAFEN As String = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaInFirmaTortafen")
            Dim sRutaOutFirmaTORTAFEN As String = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaOutFirmaTortafen")
            Dim sRutaActualExp As String
            Dim sRutaActualExpOut As String

            ' A missing input folder means there is nothing to process, and the method returns
            ' without error.
            If IO.Directory.Exists(sRutaInFirmaTORTAFEN) Then
                For Each CarpetaColegiado As String In IO.Directory.GetDirectories(sRutaInFirmaTORTAFEN)
                    ' Keeps only the last path segment as the folder name. For example,
                    ' "...\In\123" gives "123", which then rebuilds the next level's path.
                    sCarpetaColegiado = CarpetaColegiado.Substring(CarpetaColegiado.LastIndexOf("\") + 1)

                    For Each carpetaCodEx As String In IO.Directory.GetDirectories(sRutaInFirmaTORTAFEN & "\" & sCarpetaColegiado)
                        sCodEx = carpetaCodEx.Substring(carpetaCodEx.LastIndexOf("\") + 1)
                        ' The folder name is an expediente code. Its id is looked up here and used
                        ' later for the delivery lookup and the state insert.
                        sIdEx = oExp.GetIdExpedienteCodigo(sCodEx)

                        Dim rutaCarpIn As String = sRutaInFirmaTORTAFEN & "\" & sCarpetaColegiado & "\" & sCodEx
                        Dim rutaCarpOut As String = sRutaOutFirmaTORTAFEN & "\" & sCarpetaColegiado & "\" & sCodEx
                        For Each carpetaDocumento As String In IO.Directory.GetDirectories(sRutaInFirmaTORTAFEN & "\" & sCarpetaColegiado & "\" & sCodEx)
                            sIdDoc = carpetaDocumento.Substring(carpetaDocumento.LastIndexOf("\") + 1)
                            sRutaActualExp = rutaCarpIn & "\" & sIdDoc

                            ' A document folder counts as processed only when it reports zero size
                            ' and zero files. A folder that still holds files is left for a later
                            ' run.
                            If (Generic.ServiceComponents.IOUtils.DirectorySize(sRutaActualExp) = 0) And (Generic.ServiceComponents.IOUtils.DirectoryFilesCount(sRutaActualExp) = 0) Then
                                ' Pauses the thread for 10 seconds for each empty document folder
                                ' before any copying starts. For example, three empty folders in
                                ' one run add 30 seconds.
                                Threading.Thread.Sleep(10000)
                                sIdUltimaEntrega = oEstr.BuscarUltimaEntrega(sIdEx, sIdDoc)
                                sRutaActualExpOut = rutaCarpOut & "\" & sIdDoc
                                sRutaActualDoc = sRutaBaseEstructuraDocumental & "\" & sCodEx & "\" & sIdDoc

                                ' Copies Out\colegiado\code\document\last delivery into the
                                ' structure's code\document\last delivery folder. The delivery is
                                ' the one BuscarUltimaEntrega returns now, not one read from the
                                ' folders.
                                Generic.ServiceComponents.IOUtils.CopyDirectories((sRutaActualExpOut & "\" & sIdUltimaEntrega), (sRutaActualDoc & "\" & sIdUltimaEntrega))
                                'Actualizamos los estado del documento de Certificaciones Realizadas
                                oDoc.InsertarEstadoDocumento(sIdDoc, sIdEx, Constantes.EstadosDocumento.CertificacionesRealizadas, New Object() {"sa"})

                                ' The Out and In folders of the document are deleted only after
                                ' the copy and the state insert. A failure in either step leaves
                                ' both folders in place.
                                Generic.ServiceComponents.IOUtils.DeleteDirectories(sRutaActualExpOut)
                                Generic.ServiceComponents.IOUtils.DeleteDirectories(sRutaActualExp)

                                ' When the last document folder of an expediente code is gone, the
                                ' code folder is also removed from In and from Out. The colegiado
                                ' folders above them are never removed here.
                                If IO.Directory.GetDirectories(rutaCarpIn).GetLength(0) = 0 Then
                                    Generic.ServiceComponents.IOUtils.DeleteDirectories(rutaCarpIn)
                                End If

                                If IO.Directory.GetDirectories(rutaCarpOut).GetLength(0) = 0 Then
                                    Generic.ServiceComponents.IOUtils.DeleteDirectories(rutaCarpOut)
                                End If
                            End If

                        Next
                    Next
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oExp Is Nothing Then
                oExp = Nothing
            End If

            If Not oDoc Is Nothing Then
                oDoc = Nothing
            End If

            If Not oEstr Is Nothing Then
                oEstr = Nothing
            End If

        End Try
    End Sub

#End Region

End Class
