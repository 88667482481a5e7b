' Reads and writes the document structure of a case file (expediente) in the "DBCentral" database
' and hands the results back as untyped DataSets and DataTables. The read methods run several
' command builders from ConsultasEstructuras and Consultas, and each one adds a named table to a
' single DataSet. Helper objects such as Expediente, Documento and EstructuraDocumental then add
' to that DataSet in place. The write methods attach a transaction that the caller owns to the
' command and execute it, so the caller keeps commit and rollback. Every method handles errors the
' same way: a LogSavedException passes through, and any other exception is logged once and
' replaced by a new LogSavedException.
Imports System.Data
Imports SolteVan.ComponentesDeServidor
Imports Generic
Imports Generic.Databases
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.TiposGenericos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Configuration
Imports Generic.WorkFlow
Imports Generic.Reports
Imports SolteVan.ComponentesDeServidor.WorkFlow
Imports SolteVan.ComponentesDeServidor.GestionEconomica

''' <summary>
''' Clase que encapsula todas las funciones que interactuan con la BBDD del módulo de
''' Estructura Documental.
''' Es una clase interna (no devuelve datasets tipados, solo genéricos) y sin transacciones, con interacción directa contra BBDD
''' </summary>
''' <remarks>
''' Para que una funcionalidad esté en esta clase debe de cumplir los siguientes requisitos:
'''     - Requisito 1: Solo realiza contra BBDD
'''     - Requisito 2: Devuelve datatables
'''     - Requisito 3: No realiza transacciones
'''     - Requisito 4: No llama a otras clases, con la excepción de:
'''         Generic.Log.Server.LogServer
''' La mayoría de estas funciones son llamadas desde las funciones de tipo WebCe
''' </remarks>
Partial Friend Class EstructuraDocumentalBBDD

#Region "Declaraciones de tablas leidas por esta clase"
#End Region
    'Versión nueva que trae las direcciones de los documentos del trabajo

    Public Function DameDatosExpediente(ByVal iIdExpediente As Integer, Optional ByVal iIdioma As LanguagesClass.Languages = LanguagesClass.Languages.Spanish) As DataSet

        ' Read from the ActivarTraza app setting; it decides whether the professional-work branch
        ' tables are loaded. A value that cannot convert to Boolean throws and ends as a
        ' LogSavedException.
        Dim bActivarTraza As Boolean
        ' Fills the work addresses into ds; when tracing is on, it is replaced by a fresh instance
        ' that supplies the versions table.
        Dim trabajosporfesionales As New Expediente
        Dim documentos As New Documento

        Try
            bActivarTraza = CType(System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza"), Boolean)

            Dim ds As System.Data.DataSet = Nothing
            Dim dbOrden As IDbCommand = Nothing
            Dim dbCommandDocumentos As IDbCommand = Nothing
            Dim dbCommandCarpetas As IDbCommand = Nothing
            Dim dbCommandEstados As IDbCommand = Nothing
            Dim dRow As DataRow
            Dim dbCommandTpExpedientes As IDbCommand = Nothing
            Dim dbCommandTpRamas As IDbCommand = Nothing
            Dim dbCommandTpRamasDocumentos As IDbCommand = Nothing
            Dim DcExpedienteTp As DataSet

            ' Every query below adds its own table to this one DataSet, and callers read the
            ' tables by name.
            ds = New DataSet
            'Creamos los SqlCommand
            dbOrden = ConsultasEstructuras.dbCmdSelectExpedienteEstructuraDocumental(iIdExpediente)
            dbCommandDocumentos = ConsultasEstructuras.dbCmdSelectDocumentosEstructuraDocumental(iIdExpediente)
            dbCommandCarpetas = ConsultasEstructuras.dbCmdSelectCarpetasEstructuraDocumental(iIdExpediente)
            dbCommandEstados = ConsultasEstructuras.dbCmdSelectEstadosDocumentosEstructuraDocumental(iIdExpediente)

            'Ejecutamos los comandos y los metemos en el DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbOrden, ds, TABLA_EXPEDIENTE)
            ' The expediente table is filled first because the physical-documentation block
            ' further down reads expediente_codigo from its first row.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommandDocumentos, ds, TABLA_DOCUMENTOS)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommandCarpetas, ds, TABLA_CARPETAS)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommandEstados, ds, TABLA_ESTADOS)

            ' Expediente adds the addresses of the work's documents to ds in place; the literal 2
            ' is passed as it stands.
            trabajosporfesionales.GetDireccionesExpediente(iIdExpediente, ds, 2)

            If bActivarTraza Then
                ' A new Expediente instance is used for the versions call, separate from the one
                ' that loaded the addresses.
                trabajosporfesionales = New Expediente
                '*****************************************************************************
                ' RAMAS PROFESION 
                '*****************************************************************************
                ' TrProfExpediente
                dbCommandTpExpedientes = Consultas.dbCmdSelectTrabajoProfesionalExpediente(iIdExpediente)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCommandTpExpedientes, ds, "TPTrabajosProfesionalesExpedientes")

                ' The branch tables are loaded only when the case has at least one
                ' professional-work row. Otherwise TpRamasExpedientes, TpRamasDocumentos and the
                ' versions table are missing from ds, so consumers must check with
                ' Tables.Contains.
                If (ds.Tables("TPTrabajosProfesionalesExpedientes").Rows.Count > 0) Then
                    ' TpEstructuraRama (IdRama <> nothing)
                    dbCommandTpRamas = CType(ConsultasEstructuras.dbCmdSelectTpEstructuraDocumentalTematica(iIdExpediente, iIdioma), System.Data.IDbCommand)
                    ' iIdioma is passed to the branch query, so the branch data comes back in the
                    ' requested language.
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCommandTpRamas, ds, "TpRamasExpedientes")

                    ' TpDocumentosRama (IdRama <> nothing)
                    dbCommandTpRamasDocumentos = Consultas.dbCmdSelectRamasDocumentoDeExpediente(iIdExpediente)
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCommandTpRamasDocumentos, ds, "TpRamasDocumentos")

                    ' Añado !
                    ds.Tables.Add(trabajosporfesionales.DameExpedienteTrabajoProfesionalVersiones(iIdExpediente).Copy)

                End If
            End If
            ' *****************   fin TP

            '---------Incidencias
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectNumIncidenciasAbiertasDocumento(iIdExpediente), ds, "Incidencias")

            '---------
            Dim dsAgentes As New DataSet
            ' Documento writes the agent data straight into ds for this expediente.
            documentos.DameAgentesDocumento(Nothing, ds, iIdExpediente, 0)
            'Si no se configura path de documentacion fisica no pasa...
            Try
                ' Errors in this block never reach the outer handler, so ds is still returned,
                ' possibly without the DocumentacionNumero values or the DocumentacionFisica
                ' table.
                If Not Constantes.TORNERA Then

                    Dim entidad As New Entidad
                    ' The column is added only when it is missing. It is typed as String, so the
                    ' file counts are stored as text.
                    If Not ds.Tables(TABLA_DOCUMENTOS).Columns.Contains("DocumentacionNumero") Then
                        ds.Tables(TABLA_DOCUMENTOS).Columns.Add("DocumentacionNumero", System.Type.GetType("System.String"))
                    End If
                    ' If the expediente table has no rows, Rows(0) throws, and the inner catch
                    ' skips the rest of the block.
                    Dim expediente_codigo As String = ds.Tables(TABLA_EXPEDIENTE).Rows(0)("expediente_codigo")
                    Dim pathDocumentacion As String = entidad.GetPathConfig("DocumentacionDocumentos")
                    For Each dr As DataRow In ds.Tables(TABLA_DOCUMENTOS).Rows
                        ' Every document starts at "0", so a document with no folder on disk shows
                        ' zero.
                        dr("DocumentacionNumero") = "0"
                        ' The folder is pathDocumentacion\expediente_codigo\id_documento. For
                        ' example, "D:\Doc", "E1" and 42 give "D:\Doc\E1\42", and three files
                        ' directly inside it give "3". Subfolders are not counted.
                        If IO.Directory.Exists(pathDocumentacion & "\" & expediente_codigo & "\" & dr("id_documento").ToString) Then
                            dr("DocumentacionNumero") = IO.Directory.GetFiles(pathDocumentacion & "\" & expediente_codigo & "\" & dr("id_documento").ToString).GetLength(0)
                        End If
                    Next

                    ' The arguments -1 and 2 are passed as they stand; the result becomes the
                    ' DocumentacionFisica table.
                    Dim dbcomDocFisica As IDbCommand = Consultas.dbCmdSelectDatosDocumentacionFisica(iIdExpediente, -1, 2)
                    Database.Item("DBCentral").GetDataSetFromQuery(dbcomDocFisica, ds, "DocumentacionFisica")
                End If

            Catch ex As Exception

            End Try


            '----------
            Return ds
            '--------

        Catch ex As Generic.Log.LogSavedException
            ' An exception that was already logged goes up unchanged, so it is not written to the
            ' log a second time.
            Throw ex

        Catch ex As Exception
            ' The original exception is logged here, and the caller only receives a
            ' LogSavedException without it chained.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            ' Runs on both success and failure, dropping the helper references.
            trabajosporfesionales = Nothing
            documentos = Nothing
        End Try


    End Function


    ''' <summary>
    '''     IMPORTANTE: Recibe como parámetro un tipo LanguagesClass.Languages y envía
    '''     a BBDD los valores numéricos 1 o 2 (LanguagesClassDB.Languages). No mandar valores 
    '''     directamente, siempre invocar con LanguagesClass.Languages 
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameDatosExpedienteMinimos(ByVal iIdExpediente As Integer, ByVal iIdioma As LanguagesClass.Languages) As DataSet

        Dim bActivarTraza As Boolean

        Dim oDocumento As New Documento
        Dim oEstructuraDocumental As New EstructuraDocumental
        Try
            bActivarTraza = CType(System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza"), Boolean)

            Dim ds As System.Data.DataSet = Nothing

            Dim dbOrden As IDbCommand = Nothing
            Dim dbCommandDocumentos As IDbCommand = Nothing
            Dim dbCommandCarpetas As IDbCommand = Nothing
            Dim dbCommandEstados As IDbCommand = Nothing

            Dim dRow As DataRow

            ' Loads the same first three tables as DameDatosExpediente, but without states,
            ' branches, incidents or physical documentation.
            ds = New DataSet
            'Creamos los SqlCommand
            dbOrden = ConsultasEstructuras.dbCmdSelectExpedienteEstructuraDocumental(iIdExpediente)
            dbCommandDocumentos = ConsultasEstructuras.dbCmdSelectDocumentosEstructuraDocumental(iIdExpediente)
            dbCommandCarpetas = ConsultasEstructuras.dbCmdSelectCarpetasEstructuraDocumental(iIdExpediente)

            'Ejecutamos los comandos y los metemos en el DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbOrden, ds, TABLA_EXPEDIENTE)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommandDocumentos, ds, TABLA_DOCUMENTOS)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommandCarpetas, ds, TABLA_CARPETAS)

            ' Rewrites the document titles in the table in place according to the procedure type,
            ' so it must run after the documents table has been filled.
            oEstructuraDocumental.FormateaTituloDocumentoSegunTipoTramite(ds.Tables(TABLA_DOCUMENTOS))

            Dim dsAgentes As New DataSet
            ' Agent data is added to the same ds, as in the full version.
            oDocumento.DameAgentesDocumento(Nothing, ds, iIdExpediente, 0)


            Return ds

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oDocumento = Nothing
            oEstructuraDocumental = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Returns only the documents table and the states table for the expediente.
    ''' </summary>
    Public Function DameDatosDocumentosEnEstructuraDocumental(ByVal iIdExpediente As Integer) As DataSet
        Try
            Dim ds As System.Data.DataSet = Nothing

            Dim dbCommandDocumentos As System.Data.IDbCommand = Nothing

            ds = New DataSet

            'Creamos los SqlCommand
            dbCommandDocumentos = ConsultasEstructuras.dbCmdSelectDocumentosEstructuraDocumental(iIdExpediente)

            'Ejecutamos los comandos y los metemos en el DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommandDocumentos, ds, TABLA_DOCUMENTOS)

            ' The states are loaded into the same DataSet so that they can be matched to the
            ' documents table.
            Dim dbCommadEstados As System.Data.IDbCommand = ConsultasEstructuras.dbCmdSelectEstadosDocumentosEstructuraDocumental(iIdExpediente)
            'Ejecutamos los comandos y los metemos en el DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommadEstados, ds, TABLA_ESTADOS)

            Return ds

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Sets the orden value of one structure, for example a folder, inside the caller's
    ''' transaction.
    ''' </summary>
    Public Function ActualizarOrdenEstructura(ByVal dbtrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal iOrden As Integer) As DataSet

        Try
            'Actualizar el orden de las carpetas
            Dim dbCommand As System.Data.IDbCommand

            dbCommand = ConsultasEstructuras.dbCmdUpdateOrdenEstructura(iIdEstructura, iOrden)
            ' Binding the command to dbtrans makes this update part of the caller's unit of work;
            ' committing or rolling back stays with the caller.
            dbCommand.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbCommand)

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Copies the digital signatures of each file in the original delivery onto the file with the
    ''' same title in the final delivery. Titles are compared after replacing apostrophes with
    ''' hyphens.
    ''' </summary>
    Public Sub ClonarFirmasEnDocumentoDeUltimaEntregaCerradaEnEntregaAbiertaNuevasFirmas(ByVal dbtrans As IDbTransaction,
                                                                           ByVal iIdEntregaOriginal As Integer, ByVal iIdEntregaFinal As Integer)
        Try
            Dim oEstr As New EstructuraDocumental
            Dim dsAFirmarOriginal As DataSet = oEstr.DameEstructuraAFirmar(dbtrans, iIdEntregaOriginal)
            Dim dsAFirmarFinal As DataSet = oEstr.DameEstructuraAFirmar(dbtrans, iIdEntregaFinal)
            Dim dr As DataRow
            ' The final delivery's titles are normalized the same way as the filter built below.
            ' For example, "Plano 'A'" becomes "Plano -A-", which matches the filter and keeps
            ' quotes out of the Select expression.
            For Each dr In dsAFirmarFinal.Tables("Archivos").Rows
                dr("titulo") = dr("titulo").ToString.Replace("'", "-")
            Next
            ' Accepting the changes keeps the rewritten titles from being left as pending row
            ' changes.
            dsAFirmarFinal.Tables("Archivos").AcceptChanges()
            'Recorremos cada documento de la carpeta.
            Dim oDC As New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
            For Each dr In dsAFirmarOriginal.Tables("Archivos").Rows
                Dim dtFirmas As DataTable = oDC.DameFirmasDeArchivoNuevasFirmas(dbtrans, dr("id_archivo"))
                Dim sFiltro As String = "Titulo='" & dr("titulo").ToString.Replace("'", "-") & "'"
                Try
                    ' Takes the first file with a matching title. If there is none, the indexing
                    ' throws, and the inner catch handles it.
                    Dim iIdArchivoFinal As Integer = dsAFirmarFinal.Tables("Archivos").Select(sFiltro)(0)("id_archivo")
                    If dtFirmas.Rows.Count > 0 Then
                        ' Signatures are cloned only into a file that has no signed element yet,
                        ' so a file that is already signed is left as it is and a repeated call
                        ' adds nothing.
                        If dsAFirmarFinal.Tables("Archivos").Select(sFiltro)(0)("id_elemento_firmado") Is DBNull.Value Then
                            ' One new signed element is created for each target file, and every
                            ' signature of the source file is attached to it; "sa" is passed as it
                            ' stands.
                            Dim iIdElementoFirma As Integer = oDC.InsertarElementoFirmado(dbtrans, "sa")
                            For Each drf As DataRow In dtFirmas.Rows
                                ' DBNull values in the optional fields are turned into Nothing
                                ' before saving; the certificate number, names and validity dates
                                ' are copied from the source row.
                                oDC.GuardaNuevaFirmaDigital(iIdElementoFirma, drf("Id_entidad"), drf("Id_entidad_certificadora"), IIf(drf("numero_serie") Is DBNull.Value, Nothing, drf("numero_serie")), drf("Fecha_Firma"), IIf(drf("nif_en_archivo") Is DBNull.Value, Nothing, drf("nif_en_archivo")), IIf(drf("nombre_en_archivo") Is DBNull.Value, Nothing, drf("nombre_en_archivo")), IIf(drf("nombreca_en_archivo") Is DBNull.Value, Nothing, drf("nombreca_en_archivo")), IIf(drf("Fecha_Inicio_Validez_Certificado") Is DBNull.Value, Nothing, drf("Fecha_Inicio_Validez_Certificado")), IIf(drf("Fecha_Fin_Validez_Certificado") Is DBNull.Value, Nothing, drf("Fecha_Fin_Validez_Certificado")), 0, New Object() {drf("ultima_modificacion_usuario")}, dbtrans)
                                ' Records the retention data for this signature with the audit
                                ' value "workflow".
                                oDC.ActualizarNuevaFirmaDigitalRetencion(iIdElementoFirma, drf("Id_entidad"), drf("Fecha_Firma"), New Object() {"workflow"}, dbtrans)
                                ' Links the target file to the shared signed element, with an
                                ' audit value of "workflow" followed by the original user.
                                oEstr.FirmarArchivo(dbtrans, iIdArchivoFinal, iIdElementoFirma, New Object() {"workflow " & drf("ultima_modificacion_usuario")})
                            Next
                        End If
                    End If

                Catch ex As Exception
                    ' When the new delivery has no file with this title, the exception is only
                    ' logged and the loop goes on. Other failures, such as saving signatures,
                    ' are rethrown; rolling back dbtrans stays with the caller.
                    If dsAFirmarFinal.Tables("Archivos").Select(sFiltro).Length > 0 Then Throw
                    ' Records which source title had no counterpart in the new delivery.
                    Log.Server.LogServer.SaveErrorInLogFile("No se encuentra id_archivo en nueva carpeta para " & dr("titulo"))
                End Try
            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Adds a RutaAcceso column holding the store root joined with each row's ruta. The column
    ''' is added unconditionally, so a table that already has it throws and the call ends in
    ''' LogSavedException. When TORNERA is set, the table is left untouched.
    ''' </summary>
    Friend Sub ComponerRutadeFichero(ByRef dTableFicheros As DataTable, ByVal iTipoDestino As Byte)
        Dim sRutaAlmacen As String = ""
        Dim dRow As DataRow
        Try
            If Not Constantes.TORNERA Then
                dTableFicheros.Columns.Add("RutaAcceso", System.Type.GetType("System.String"))
                dTableFicheros.Columns("RutaAcceso").MaxLength = 500
                ' Accepting here keeps the schema change from leaving rows in a modified state.
                dTableFicheros.AcceptChanges()
                If dTableFicheros.Rows.Count > 0 Then
                    ' The store root comes only from the first row's id_archivo, and every row is
                    ' combined with that one root.
                    sRutaAlmacen = DameRutaAlmacenArchivo(dTableFicheros.Rows(0)("id_archivo"))
                    ' A missing root becomes "", so Path.Combine returns ruta alone. With the root
                    ' "C:\Almacen", "exp1\a.pdf" becomes "C:\Almacen\exp1\a.pdf"; if ruta is
                    ' already an absolute path, the root is dropped.
                    If sRutaAlmacen Is Nothing Then sRutaAlmacen = ""
                    ' All three cases perform the same combination, so iTipoDestino does not
                    ' change the result.
                    Select Case iTipoDestino
                        Case 1
                            For Each dRow In dTableFicheros.Rows
                                dRow("rutaacceso") = IO.Path.Combine(sRutaAlmacen, dRow("ruta"))
                            Next
                        Case 2
                            For Each dRow In dTableFicheros.Rows
                                dRow("rutaacceso") = IO.Path.Combine(sRutaAlmacen, dRow("ruta"))
                            Next
                        Case Else
                            For Each dRow In dTableFicheros.Rows
                                dRow("rutaacceso") = IO.Path.Combine(sRutaAlmacen, dRow("ruta"))
                            Next
                    End Select
                    ' Accepting the filled values leaves the rows unchanged as far as later change
                    ' tracking is concerned.
                    dTableFicheros.AcceptChanges()
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Links an existing file to a structure inside the caller's transaction and returns the same
    ''' iIdArchivo it received.
    ''' </summary>
    Public Function InsertarEstructuraDocumentalArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer, ByVal iIdEstructura As Integer, ByVal oAuditValues As Object()) As Integer
        Try
            Dim dbCommand As System.Data.IDbCommand = ConsultasEstructuras.dbCmdInsertEstructuraDocArchivos(iIdEstructura, iIdArchivo, oAuditValues)
            dbCommand.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCommand)

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        Return iIdArchivo
    End Function

    ''' <summary>
    ''' A positive iIdElementoFirmado adds the signature to that existing element, with MinValue
    ''' certificate dates and 0 in place of iFirmaCertificacion. Otherwise a new element is created
    ''' and its id is written back through ByRef. Example: the caller passes 0, gets back the new
    ''' id, and a later call with that id adds to the same element.
    ''' </summary>
    Public Function WebCeGuardarFirma(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, ByRef iIdElementoFirmado As Integer,
                                      ByVal iIdEntidadCertificadora As Integer, ByVal sNumeroSerie As String, ByVal dFechaFirma As DateTime,
                                      ByVal sNifEnArchivo As String, ByVal sNombreEnArchivo As String, ByVal sAutoridadCertificadoraEnArchivo As String,
                                      ByVal iFirmaCertificacion As Integer, ByVal oAuditValues As Object) As Boolean
        Try
            Dim oFirma As New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
            If iIdElementoFirmado > 0 Then
                oFirma.GuardaNuevaFirmaDigital(iIdElementoFirmado, iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, dFechaFirma, sNifEnArchivo, sNombreEnArchivo, sAutoridadCertificadoraEnArchivo, DateTime.MinValue, DateTime.MinValue, 0, oAuditValues, dbTrans)
            Else
                iIdElementoFirmado = oFirma.GuardaNuevaFirmaDeElementoAunNoFirmado(iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, dFechaFirma, sNifEnArchivo, sNombreEnArchivo, sAutoridadCertificadoraEnArchivo, iFirmaCertificacion, oAuditValues, dbTrans)
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        ' True is the only value returned; a failure arrives as a LogSavedException.
        Return True
    End Function

    ''' <summary>
    ''' This shortcut takes the latest delivery and reads it recursively, not historically, with all
    ''' files, no file detail, language 2 and only current items. iIdTrabajo is passed in as the
    ''' document id.
    ''' </summary>
    Friend Function WebCeGetEstructurasDocumentales(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer) As DataSet
        Try
            Return WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, 0, True, False, False, False, 2, True)

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Friend Function WebCeGetArchivosUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable
        Dim dTableEstructuras As DataTable
        Dim ds As New DataSet
        Dim nIdUltimaEntrega As Generic.ServiceComponents.Number
        Dim iIdUltimaEntrega As Integer = 0
        Try
            ' When no delivery is found, the id stays 0 and that 0 is passed on to the structure
            ' lookup.
            nIdUltimaEntrega = BuscarUltimaEntrega(Nothing, iIdExpediente, iIdDocumento)
            If Not nIdUltimaEntrega.IsNothing Then iIdUltimaEntrega = CInt(nIdUltimaEntrega.Value)
            ' Collects the delivery's child structures together with their folder information; the
            ' file query then takes these structures as its scope.
            dTableEstructuras = WebCeObtenerEstructurasHijasConInfoCarpetaDe(iIdUltimaEntrega, True)

            ' Selects the files of the given structures for this expediente and document; the
            ' literal False is passed as it stands.
            Dim dbCommand As System.Data.IDbCommand = ConsultasEstructuras.dbCmdSelectWebCeArchivosDeEstructuras(iIdExpediente, iIdDocumento, dTableEstructuras, False)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, ds, "Archivos")

            Return ds.Tables("Archivos")

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' dTableArchivos is ByRef. When it is Nothing, the latest delivery's files are loaded into it.
    ''' When a filter in DataView RowFilter syntax matches rows, the caller's table is replaced with
    ''' a copy holding only the matching rows; with no match, it keeps the unfiltered rows.
    ''' </summary>
    Friend Function WebCeCompruebaHayArchivos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer,
                                              Optional ByVal sFiltroNombreArchivos As String = "",
                                              Optional ByRef dTableArchivos As DataTable = Nothing) As Boolean
        Dim bHayArchivos As Boolean = False
        Try
            If dTableArchivos Is Nothing Then dTableArchivos = WebCeGetArchivosUltimaEntrega(iIdExpediente, iIdDocumento)

            If sFiltroNombreArchivos <> "" Then
                Dim dView As New DataView(dTableArchivos)
                dView.RowFilter = sFiltroNombreArchivos
                ' The filter result decides the answer: at least one matching row means there are
                ' files.
                If dView.ToTable.Rows.Count > 0 Then
                    bHayArchivos = True
                    dTableArchivos = dView.ToTable.Copy
                End If
            Else
                If dTableArchivos.Rows.Count > 0 Then bHayArchivos = True
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        Return bHayArchivos
    End Function

    Friend Function WebCeGetEstructurasDocumentales(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer,
                                                    Optional ByVal iIdEstructura As Integer = 0,
                                                    Optional ByVal bModoRecursivo As Boolean = True,
                                                    Optional ByVal bModoHistorico As Boolean = False,
                                                    Optional ByVal bSoloArchivos As Boolean = False,
                                                    Optional ByVal bAnexarDetalleArchivo As Boolean = False,
                                                    Optional ByVal iIdioma As Byte = 2,
                                                    Optional ByVal bIncluirSoloVigentes As Boolean = True) As DataSet
        Dim ds As DataSet
        Dim dsArchivos As DataSet
        Dim dTableEstructuras As DataTable
        Dim dTableOrdenada As DataTable
        Dim dbCommandEstructuras As IDbCommand = Nothing
        Dim dbCommandArchivos As IDbCommand = Nothing
        Dim dbCommandFirmas As IDbCommand = Nothing
        Dim iIdUltimaEntrega As Integer
        Dim dRow As DataRow
        Dim oDocumento As New Documento
        Dim oExpediente As New Expediente
        Dim iNumEntrega As Byte = 0
        Dim bUltimaEntrega As Boolean = False
        Dim dView As DataView

        Try
            ds = New DataSet

            ' Historical mode applies only to a recursive read with no specific structure; a given
            ' structure or a non-recursive read turns it off.
            If iIdEstructura > 0 Then bModoHistorico = False
            If Not bModoRecursivo Then bModoHistorico = False

            If Not bModoHistorico Then
                ' With no structure given, the latest delivery becomes the root, and
                ' bUltimaEntrega tells the completion step about this.
                If iIdEstructura = 0 Then
                    iIdUltimaEntrega = BuscarIdUltimaEntrega(Nothing, iIdExpediente, iIdDocumento)
                    iIdEstructura = iIdUltimaEntrega
                    bUltimaEntrega = True
                End If

                If bModoRecursivo Then
                    ' A recursive read takes every child structure under the root; otherwise only
                    ' the structure itself with its folder and parent is read.
                    dTableEstructuras = WebCeObtenerEstructurasHijasConInfoCarpetaDe(iIdExpediente, iIdDocumento, iIdEstructura, bIncluirSoloVigentes)
                Else
                    dTableEstructuras = WebCeObtenerEstructuraConInfoCarpetaYPadre(iIdEstructura)
                End If
                dTableEstructuras.TableName = "EstructuraDocumental"

                ' The view drops rows with id_estructura <= 0 and sorts by orden_documentacion,
                ' then id_tipo_estructura, then titulo.
                dView = New DataView(dTableEstructuras, "id_estructura>0", "orden_documentacion, id_tipo_estructura, titulo", DataViewRowState.CurrentRows)
                dTableOrdenada = dView.ToTable
                dTableOrdenada.AcceptChanges()

                ' Fills in the remaining structure columns and returns a DataSet with the Archivos
                ' table, plus FirmasDigitales when there is signature data.
                dsArchivos = WebCeCompletarTablaDeEstructurasDocumentalesYObtenerTablasDeArchivos(iIdExpediente, iIdDocumento, iIdEstructura, dTableOrdenada, False, bModoRecursivo, bSoloArchivos, bAnexarDetalleArchivo, iIdioma, bUltimaEntrega)

                ds.Tables.Add(dTableOrdenada)
                ' A copy is added because a DataTable can belong to only one DataSet.
                ' dTableOrdenada comes from ToTable and belongs to none, so it can be added
                ' directly.
                ds.Tables.Add(dsArchivos.Tables("Archivos").Copy)
                If dsArchivos.Tables.Contains("FirmasDigitales") Then ds.Tables.Add(dsArchivos.Tables("FirmasDigitales").Copy)
            Else
                ' Historical mode walks every delivery in the order DameEntregas returns them. The
                ' first delivery creates the three output tables, and each later one appends its
                ' rows to them.
                For Each dRow In DameEntregas(Nothing, iIdExpediente, iIdDocumento).Tables(0).Rows
                    iNumEntrega += 1
                    dTableEstructuras = WebCeObtenerEstructurasHijasConInfoCarpetaDe(CInt(dRow("id_estructura")), True)
                    dTableEstructuras.TableName = "EstructuraDocumental"

                    Dim dViewEntrega As New DataView(dTableEstructuras, "id_estructura>0", "orden_documentacion, id_tipo_estructura, titulo", DataViewRowState.CurrentRows)
                    dTableOrdenada = dViewEntrega.ToTable

                    ' Each delivery is completed with structure 0 and bUltimaEntrega set to False,
                    ' since no delivery here is treated as the latest.
                    dsArchivos = WebCeCompletarTablaDeEstructurasDocumentalesYObtenerTablasDeArchivos(iIdExpediente, iIdDocumento, 0, dTableOrdenada, bModoHistorico, True, bSoloArchivos, bAnexarDetalleArchivo, iIdioma, False)

                    If iNumEntrega = 1 Then
                        ds.Tables.Add(dTableOrdenada)
                        ds.Tables.Add(dsArchivos.Tables("Archivos").Copy)
                        If dsArchivos.Tables("FirmasDigitales") IsNot Nothing Then ds.Tables.Add(dsArchivos.Tables("FirmasDigitales").Copy)
                    Else
                        Generic.ServiceComponents.Utilities.AppendRowsToDataTable(ds.Tables("EstructuraDocumental"), dTableOrdenada)
                        Generic.ServiceComponents.Utilities.AppendRowsToDataTable(ds.Tables("Archivos"), dsArchivos.Tables("Archivos").Copy)
                        ' The signatures are appended only when this delivery returned a
                        ' FirmasDigitales table; if the first delivery had none,
                        ' ds.Tables("FirmasDigitales") is Nothing at this point.
                        If dsArchivos.Tables("FirmasDigitales") IsNot Nothing Then Generic.ServiceComponents.Utilities.AppendRowsToDataTable(ds.Tables("FirmasDigitales"), dsArchivos.Tables("FirmasDigitales").Copy)
                    End If
                Next
            End If

            ' Permitir_Archivos_No_Firmados is removed from the returned structure table.
            If ds.Tables("EstructuraDocumental").Columns.Contains("Permitir_Archivos_No_Firmados") Then ds.Tables("EstructuraDocumental").Columns.Remove("Permitir_Archivos_No_Firmados")
            ' Callers receive the structures under the plural name EstructurasDocumentales, not
            ' the name used while the tables were being built.
            ds.Tables("EstructuraDocumental").TableName = "EstructurasDocumentales"
            ds.Tables("EstructurasDocumentales").AcceptChanges()

            dsArchivos = Nothing

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oDocumento = Nothing
            oExpediente = Nothing
            If dbCommandEstructuras IsNot Nothing Then
                dbCommandEstructuras.Dispose()
                dbCommandEstructuras = Nothing
            End If
            If dbCommandArchivos IsNot Nothing Then
                dbCommandArchivos.Dispose()
                dbCommandArchivos = Nothing
            End If
            If dbCommandFirmas IsNot Nothing Then
                dbCommandFirmas.Dispose()
                dbCommandFirmas = Nothing
            End If
        End Try

        ' Both the latest-delivery path and the historical path return the same set of table
        ' names.
        Return ds
    End Function

End Class
