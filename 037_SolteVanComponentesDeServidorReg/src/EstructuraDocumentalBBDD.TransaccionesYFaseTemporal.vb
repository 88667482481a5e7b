' Reads delivery, file-state and document-type data from the DBCentral database and writes file
' and temporal-phase changes there, as part of EstructuraDocumentalBBDD. The write methods and
' some readers take an IDbTransaction. The caller opens it with AbreTransaccion, ends it with
' CommitTransaccion or RollbackTransaccion and releases it with CerrarTransaccion. The remaining
' readers run with no transaction. Each method builds its command through ConsultasEstructuras or
' Consultas and runs it through Database.Item("DBCentral"). Every method lets a LogSavedException
' pass unchanged, and logs any other exception before replacing it with a new LogSavedException,
' so an error already logged further down is not logged again.
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor
Imports System.Data
Partial Friend Class EstructuraDocumentalBBDD

    ''' <summary>
    ''' Finds the latest delivery by title (EsEntregaPosterior) and returns it through the ByRef array as
    ''' {Number of id_estructura, title}, reading inside the caller's transaction. With no
    ''' deliveries the pair is an empty Number and a Nothing title.
    ''' </summary>
    Public Sub BuscarUltimaEntrega(ByVal dbTrans As IDbTransaction, _
                                   ByVal iIdExpediente As Integer, _
                                   ByVal iIdDocumento As Integer, _
                                   ByRef sIdentificadorNombreUltimaEntrega() As Object)
        Try

            Dim dbCmdSelect As IDbCommand
            Dim dsEntregas As New DataSet
            Dim nNumeroEntrega As Number
            Dim sNombreEntrega, sNombreUltimaEntrega As String
            Dim i As Integer
            Dim oAuxValue As Object

            ' Reads inside the caller's transaction, so delivery rows written earlier in that same
            ' transaction are already visible here.
            dsEntregas = Me.DameEntregas(dbTrans, iIdExpediente, iIdDocumento)

            If dsEntregas.Tables("Entregas").Rows.Count > 0 Then
                ' The first row seeds the result before any title is checked, so it stays the
                ' answer when no later title ranks higher. "entregas" finds the "Entregas" table
                ' because DataSet table lookup ignores case when only one table matches.
                sNombreUltimaEntrega = dsEntregas.Tables("entregas").Rows(0)("titulo")
                nNumeroEntrega = New Number(dsEntregas.Tables("entregas").Rows(0)("id_estructura"))

                For i = 0 To dsEntregas.Tables("Entregas").Rows.Count - 1
                    sNombreEntrega = dsEntregas.Tables("entregas").Rows(i)("titulo")
                    ' String.Compare with two arguments is case-sensitive, so only a title spelled
                    ' exactly "ENTREGA" is skipped, while "entrega" still reaches
                    ' EsEntregaPosterior.
                    If Not String.Compare(sNombreEntrega, "ENTREGA") = 0 Then
                        ' Titles with the same text and a trailing number compare by that number,
                        ' so "A10" wins over "A9" (EsEntregaPosterior).
                        If EsEntregaPosterior(sNombreEntrega, sNombreUltimaEntrega) Then
                            sNombreUltimaEntrega = dsEntregas.Tables("entregas").Rows(i)("titulo")
                            nNumeroEntrega = New Number(dsEntregas.Tables("entregas").Rows(i)("id_estructura"))
                        End If
                    End If
                Next
            Else
                nNumeroEntrega = New Number(Nothing)
            End If
            ' The ByRef parameter receives a new two-element array, so the array the caller passed
            ' in is not written to. Element 0 holds the Number and element 1 holds the title.
            sIdentificadorNombreUltimaEntrega = New Object() {nNumeroEntrega, sNombreUltimaEntrega}
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Runs the same search as BuscarUltimaEntrega, but outside any transaction, and first drops
    ''' the in-progress delivery row from the loaded table. The result is therefore the latest
    ''' delivery other than the one titled "entrega". Only the in-memory DataTable changes; nothing
    ''' is deleted in the database.
    ''' </summary>
    Public Sub BuscarUltimaEntregaCerrada(ByVal iIdExpediente As Integer, _
                                    ByVal iIdDocumento As Integer, _
                                    ByRef sIdentificadorNombreUltimaEntrega() As Object)
        Try

            Dim dbCmdSelect As IDbCommand
            Dim dsEntregas As DataSet
            Dim nNumeroEntrega As Number
            Dim sNombreEntrega, sNombreUltimaEntrega As String
            Dim i As Integer
            Dim oAuxValue As Object

            ' Buscamos el ultimo identificador de la ultima entrega
            dsEntregas = Me.DameEntregas(Nothing, iIdExpediente, iIdDocumento)

            ' Borramos la entrega en proceso (si existe)
            Dim dr() As DataRow = dsEntregas.Tables("Entregas").Select("titulo='entrega'")
            ' DataTable.Select compares strings following the table's CaseSensitive setting, which
            ' is false by default, so "ENTREGA" matches this filter too; only the first match is
            ' removed.
            If dr.GetLength(0) > 0 Then
                dr(0).Delete()
            End If
            ' Delete only marks the row as deleted. It stays in Rows, is still counted by
            ' Rows.Count, and reading its fields throws. AcceptChanges removes it, so the count
            ' and the indexes below cover only the remaining rows.
            dsEntregas.Tables("Entregas").AcceptChanges()

            ' If the in-progress row was the only one, the table is now empty and the result is an
            ' empty Number with a Nothing title.
            If dsEntregas.Tables("Entregas").Rows.Count > 0 Then
                sNombreUltimaEntrega = dsEntregas.Tables("entregas").Rows(0)("titulo")
                nNumeroEntrega = New Number(dsEntregas.Tables("entregas").Rows(0)("id_estructura"))

                For i = 0 To dsEntregas.Tables("Entregas").Rows.Count - 1
                    sNombreEntrega = dsEntregas.Tables("entregas").Rows(i)("titulo")
                    If Not String.Compare(sNombreEntrega, "ENTREGA") = 0 Then
                        If EsEntregaPosterior(sNombreEntrega, sNombreUltimaEntrega) Then
                            sNombreUltimaEntrega = dsEntregas.Tables("entregas").Rows(i)("titulo")
                            nNumeroEntrega = New Number(dsEntregas.Tables("entregas").Rows(i)("id_estructura"))
                        End If
                    End If
                Next
            Else
                nNumeroEntrega = New Number(Nothing)
            End If
            sIdentificadorNombreUltimaEntrega = New Object() {nNumeroEntrega, sNombreUltimaEntrega}
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Counts every delivery row for the expediente and document, including one titled "entrega",
    ''' because no row is filtered out here.
    ''' </summary>
    Public Function DameNumeroEntregas(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Dim dsEntregas As New DataSet
        Try
            ' Buscamos el ultimo identificador de la ultima entrega
            dsEntregas = Me.DameEntregas(dbTrans, iIdExpediente, iIdDocumento)
            Return dsEntregas.Tables("Entregas").Rows.Count

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Loads all deliveries of the expediente and document into a new DataSet under the table name
    ''' "Entregas", and every caller reads that table back by name. When dbTrans is Nothing, as
    ''' BuscarUltimaEntregaCerrada passes, the command carries no transaction.
    ''' </summary>
    Private Function DameEntregas(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet

        Dim dbCmdSelect As IDbCommand
        Dim dsEntregas As New DataSet

        Try

            ' Buscamos el ultimo identificador de la ultima entrega
            dbCmdSelect = ConsultasEstructuras.dbCmdSelectTodasEntregas(iIdExpediente, iIdDocumento)
            dbCmdSelect.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dsEntregas, "Entregas")
            Return dsEntregas

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Returns True when the scalar from the verified-state query for this path is 1 or less, and
    ''' False from 2 upwards. For example, a result of 1 gives True and 2 gives False. The scalar is
    ''' converted to Integer on assignment.
    ''' </summary>
    Public Function bCompruebaEstadoVerificadoArchivo(ByVal sPath As String) As Boolean

        Dim dbCmdSelect As IDbCommand
        Dim iResultado As Integer

        Try

            dbCmdSelect = Consultas.dbCmdSelectEstadoVerificadoArchivo(sPath)
            iResultado = Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect)
            If iResultado <= 1 Then
                Return True
            Else
                Return False
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Applies the same 1-or-less rule as the path overload, keyed by file id instead of path; the
    ''' two overloads differ only in the query they build.
    ''' </summary>
    Public Function bCompruebaEstadoVerificadoArchivo(ByVal iIdArchivo As Integer) As Boolean

        Dim dbCmdSelect As IDbCommand
        Dim iResultado As Integer

        Try

            dbCmdSelect = Consultas.dbCmdSelectEstadoVerificadoArchivo(iIdArchivo)
            iResultado = Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect)
            If iResultado <= 1 Then
                Return True
            Else
                Return False
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Opens a transaction on DBCentral and hands it to the caller, who owns it. The caller must
    ''' end it with CommitTransaccion or RollbackTransaccion and then release it with
    ''' CerrarTransaccion.
    ''' </summary>
    Public Function AbreTransaccion() As IDbTransaction
        Try
            Dim dbTrans As IDbTransaction
            dbTrans = Database.Item("DBCentral").OpenTransaction
            Return dbTrans

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Makes permanent every command that the write methods ran on dbTrans. A Nothing transaction
    ''' fails here with a NullReferenceException, which surfaces as a LogSavedException.
    ''' </summary>
    Public Sub CommitTransaccion(ByVal dbTrans As IDbTransaction)
        Try
            dbTrans.Commit()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Undoes every command run on dbTrans since it was opened. This is how a multi-step write such
    ''' as ActualizarArchivo or BorrarCarpetaFaseTemporal is undone as a whole when a later step
    ''' fails.
    ''' </summary>
    Public Sub RollbackTransaccion(ByVal dbTrans As IDbTransaction)
        Try
            dbTrans.Rollback()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the transaction first and then the connection the caller passes in. Call it only
    ''' after commit or rollback, since disposing the connection ends its use.
    ''' </summary>
    Public Sub CerrarTransaccion(ByVal dbTrans As IDbTransaction, ByVal dbCon As IDbConnection)
        Try
            dbTrans.Dispose()
            dbCon.Dispose()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reads the relation id for the expediente and document outside any transaction. It returns
    ''' the first column of the first row, or -1 when no row matches.
    ''' </summary>
    Private Function ObtenerIdRelacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Try

            Dim dbCmdSelect As IDbCommand
            Dim dsDatos As New DataSet
            Dim iRetorno As Integer

            'Buscamos el Identificador de la Relacion y el tipo de Trabajo del expediente
            dbCmdSelect = ConsultasEstructuras.dbCmdSelectIdRelacion(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dsDatos, "Relaciones")
            If dsDatos.Tables(0).Rows.Count > 0 Then
                iRetorno = dsDatos.Tables(0).Rows(0)(0)
            Else
                iRetorno = -1
            End If
            dsDatos.Dispose()

            Return iRetorno

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Returns the work type id, or -1 when no row is found. The "TipoTrabajo" table name is only a
    ''' label, since the value is read through Tables(0).
    ''' </summary>
    Private Function ObtenerTipoTrabajo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Try

            Dim dbCmdSelect As IDbCommand
            Dim dsDatos As New DataSet
            Dim iRetorno As Integer

            'Buscamos el Identificador de la Relacion y el tipo de Trabajo del expediente
            dbCmdSelect = ConsultasEstructuras.dbCmdSelectTipoTrabajo(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dsDatos, "TipoTrabajo")
            If dsDatos.Tables(0).Rows.Count > 0 Then
                iRetorno = dsDatos.Tables(0).Rows(0)(0)
            Else
                iRetorno = -1
            End If
            dsDatos.Dispose()

            Return iRetorno

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Keyed by expediente only, so every document of one expediente yields the same value; returns
    ''' -1 when no row is found.
    ''' </summary>
    Private Function ObtenerTipologia(ByVal iIdExpediente As Integer) As Integer
        Try

            Dim dbCmdSelect As IDbCommand
            Dim dsDatos As New DataSet
            Dim iRetorno As Integer

            dbCmdSelect = ConsultasEstructuras.dbCmdSelectTipologia(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dsDatos, "Tipologia")
            If dsDatos.Tables(0).Rows.Count > 0 Then
                iRetorno = dsDatos.Tables(0).Rows(0)(0)
            Else
                iRetorno = -1
            End If
            dsDatos.Dispose()

            Return iRetorno

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads a single scalar within dbtrans. The query builder takes the document before the
    ''' expediente, the reverse of this method's parameter order.
    ''' </summary>
    Private Function DameIdTituloDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iDocumento As Integer) As Integer
        Try
            Dim iId As Integer
            Dim dbCmdSelect As IDbCommand

            'Buscamos el Identificador de la linea de presentacion de datos del documento
            dbCmdSelect = Consultas.dbCmdSelectIdTituloDocumento(iDocumento, iIdExpediente)
            dbCmdSelect.Transaction = dbtrans

            iId = Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect)

            Return iId


        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reduces the stored Modalidad_Presentacion field to 0 or 1: 0 stays 0, and any positive
    ''' value, such as 3, becomes 1.
    ''' </summary>
    Private Function DameDocumentoModalidadPresentacion(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iDocumento As Integer) As Byte
        Dim Documento As New Documento
        Try
            Dim Modalidad_Presentacion As Byte
            Modalidad_Presentacion = Documento.DameValorCampoEnDocumento(dbtrans, iIdExpediente, iDocumento, "Modalidad_Presentacion")
            If Modalidad_Presentacion > 0 Then
                Modalidad_Presentacion = 1
            End If
            Return Modalidad_Presentacion
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the first row's codigo_grupo_fases with surrounding spaces trimmed, so "AB  "
    ''' becomes "AB". With no row it returns the string "-1", mirroring the -1 of the integer
    ''' lookups.
    ''' </summary>
    Private Function ObtenerCodigoGrupoFases(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String
        Try

            Dim dbCmdSelect As IDbCommand
            Dim dsDatos As New DataSet
            Dim sCodigoGrupoFases As String

            dbCmdSelect = ConsultasEstructuras.dbCmdSelectCodigoGrupoFases(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dsDatos, "CodigoFases")
            If dsDatos.Tables(0).Rows.Count > 0 Then
                sCodigoGrupoFases = Trim(dsDatos.Tables(0).Rows(0)("codigo_grupo_fases"))
            Else
                sCodigoGrupoFases = "-1"
            End If
            dsDatos.Dispose()

            Return sCodigoGrupoFases

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Resolves a document type from the four values the lookups above produce. The builder takes
    ''' them in the order tipología, work type, relation, code. A -1 or "-1" input is passed through
    ''' unchanged, and no matching row gives -1.
    ''' </summary>
    Private Function ObtenerTipoDocumento(ByVal iIdRelacion As Integer, ByVal iIdTipoTrabajo As Integer, ByVal iIdTipologia As Integer, ByVal sCodigoGrupoFases As String) As Integer
        Try

            Dim dbCmdSelect As IDbCommand
            Dim dsDatos As New DataSet
            Dim iRetorno As Integer

            dbCmdSelect = ConsultasEstructuras.dbCmdSelectTipoDocumento(iIdTipologia, iIdTipoTrabajo, iIdRelacion, sCodigoGrupoFases)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dsDatos, "TipoDocumento")
            If dsDatos.Tables(0).Rows.Count > 0 Then
                iRetorno = dsDatos.Tables(0).Rows(0)(0)
            Else
                iRetorno = -1
            End If
            dsDatos.Dispose()

            Return iRetorno

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the basic folder rows for a document type, language and presentation mode in a table
    ''' named "CarpetasBasicas", read inside dbtrans. The Return sits after the Try, so it is
    ''' reached only when no exception was thrown.
    ''' </summary>
    Private Function DameEstructuraSegunTipo(ByVal dbtrans As IDbTransaction, _
                                             ByVal iIdTipoDocumento As Integer, _
                                             ByVal iIdIdiomaActual As Integer, _
                                             ByVal iModalidadPresentacion As Byte) As DataSet

        Dim dbCmdSelect As IDbCommand
        Dim dsGruposDocumentales As DataSet
        Try
            dsGruposDocumentales = New DataSet
            'Buscamos el Grupo Documental asociado
            dbCmdSelect = ConsultasEstructuras.dbCmdSelectGruposDocumentales(iIdTipoDocumento, iIdIdiomaActual, iModalidadPresentacion)
            dbCmdSelect.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dsGruposDocumentales, "CarpetasBasicas")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return dsGruposDocumentales
    End Function

    ''' <summary>
    ''' Calls the same query builder name as DameEstructuraSegunTipo, but passes a group id, the
    ''' language enum cast to its Integer value, and the fixed arguments True and 0. It runs without
    ''' a transaction and fills "CarpetasOpcionales".
    ''' </summary>
    Public Function DameEstructuraOpcionalDeTipoDocumentoEnGrupoDocumental(ByVal iIdTipoDocumento As Integer, _
                                                                           ByVal iIdGrupoDocumental As Integer, _
                                                                           ByVal iIdIdioma As Generic.Resources.LanguagesClass.Languages) As DataSet
        Dim dbCmdSelect As IDbCommand
        Dim dsCarpetasOpcionales As DataSet
        Try
            dsCarpetasOpcionales = New DataSet
            'Buscamos el Grupo Documental asociado
            dbCmdSelect = ConsultasEstructuras.dbCmdSelectGruposDocumentales(iIdTipoDocumento, iIdGrupoDocumental, CInt(iIdIdioma), True, 0)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dsCarpetasOpcionales, "CarpetasOpcionales")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return dsCarpetasOpcionales
    End Function

    ''' <summary>
    ''' Replaces the file linked to an estructura in four steps: it finds the current file id,
    ''' writes the history row, updates the main file row, and then records the change through
    ''' InsertarArchivo. All steps run on dbTrans, so they commit or roll back together.
    ''' </summary>
    Public Function ActualizarArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object) As Integer
        Try

            Dim dbCmdUpdate As IDbCommand
            Dim iNumeroRegistros As Integer
            Dim iIdArchivo As Integer

            iIdArchivo = Me.ObtenerIdArchivo(dbTrans, iIdEstructura)

            'Insertamos en la tabla de historico de archivos el valor antiguo
            dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateArchivosHistorico(iIdArchivo, oAuditValues)
            dbCmdUpdate.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)

            'Modificamos la tabla principal de archivos con los nuevos datos
            dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateEstructuraDocumentalArchivos(iIdArchivo, oAuditValues)
            dbCmdUpdate.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)

            'Insertamos un Registro en la BBDD
            'Insertamos el registro en las tablas historico y relación con la estructura documental.
            Return Me.InsertarArchivo(dbTrans, iIdEstructura, iIdArchivo, oAuditValues)


        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Updates a temporal phase's description, ordinal and end date, with Date.MinValue in
    ''' dtFechaFinal meaning no end date. With a real end date, the phase is also closed on its
    ''' estructura links and its id is cleared from the estructura documental. The return counts
    ''' only rows hit by the first update; with dtFechaFinal = Date.MinValue that update is the only
    ''' statement run.
    ''' </summary>
    Public Function ActualizarCarpetaFaseTemporal(ByVal dbTrans As IDbTransaction, ByVal iIdFase As Integer, _
                                                   ByVal sDescripcion As String, ByVal sOrdinal As String, ByVal dtFechaFinal As DateTime, ByVal oAuditValues() As Object) As Integer
        Try
            Dim dbCmdUpdate As IDbCommand
            Dim iNumeroRegistros As Integer

            'Actualizamos la informacion
            dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateTpFases(iIdFase, sDescripcion, sOrdinal, dtFechaFinal, oAuditValues)
            dbCmdUpdate.Transaction = dbTrans
            iNumeroRegistros = Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)

            If dtFechaFinal.Equals(Date.MinValue) = False Then
                'Actualizamos la informacion
                dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateTpFasesEstructuraDocumental(iIdFase, dtFechaFinal, oAuditValues)
                dbCmdUpdate.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)

                ' Borramos el id de la fase de la estructura documental
                dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateEstructuraDocumentalIdFase(iIdFase, _
                                                         New Number(Nothing), _
                                                         oAuditValues)
                dbCmdUpdate.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
            End If
            Return iNumeroRegistros

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Sets or clears the phase id of one estructura. iIdFase is a Number so that an empty Number
    ''' can be passed to clear it. Returns the affected row count.
    ''' </summary>
    Public Function ActualizarIdFaseEnEstructuraDocumental(ByVal dbTrans As IDbTransaction, ByVal iIdFase As Number, ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object) As Integer
        Try
            Dim dbCmdUpdate As IDbCommand
            Dim iNumeroRegistros As Integer

            dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateIdFaseDeEstructuraDocumental(iIdFase, iIdEstructura, oAuditValues)
            dbCmdUpdate.Transaction = dbTrans
            iNumeroRegistros = Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
            Return iNumeroRegistros
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Deletes a temporal phase on dbTrans in three steps: its estructura links, then the phase id
    ''' held in estructura documental, then the phase row itself. This order means no row still
    ''' refers to the phase when it is removed. Only the last delete's row count is returned, so 0
    ''' means no phase row with that id was found.
    ''' </summary>
    Public Function BorrarCarpetaFaseTemporal(ByVal dbTrans As IDbTransaction, ByVal iIdFase As Integer, _
                                              ByVal dtFechaFinal As DateTime, ByVal oAuditValues() As Object) As Integer
        Try
            Dim dbCmdDelete As IDbCommand
            Dim iNumeroRegistros As Integer

            'Eliminamos en la tablas de fases
            dbCmdDelete = ConsultasEstructuras.dbCmdDeleteTpFasesEstructuraDocumental(iIdFase)
            dbCmdDelete.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdDelete)

            ' Borramos la fase de la estructura documental
            dbCmdDelete = ConsultasEstructuras.dbCmdUpdateEstructuraDocumentalIdFase(iIdFase, _
                                                 New Number(Nothing), _
                                                 oAuditValues)

            dbCmdDelete.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdDelete)

            dbCmdDelete = ConsultasEstructuras.dbCmdDeleteTpFases(iIdFase)
            dbCmdDelete.Transaction = dbTrans
            iNumeroRegistros = Database.Item("DBCentral").ExecuteQuery(dbCmdDelete)

            Return iNumeroRegistros
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Updates the link between one phase and one estructura. When dtFechaFinal is a real date
    ''' rather than Date.MinValue, it also clears the phase id on the parent estructura of
    ''' iIdEstructura. The return is the row count of the first update only.
    ''' </summary>
    Public Function ActualizarCarpetaFaseTemporalEstructuraDocumental(ByVal dbTrans As IDbTransaction, ByVal iIdFase As Integer, _
                                                                      ByVal iIdEstructura As Integer, ByVal dtFechaFinal As DateTime, ByVal oAuditValues() As Object) As Integer
        Try
            Dim dbCmdUpdate As IDbCommand
            Dim iNumeroRegistros As Integer

            dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateTpFasesEstructuraDocumental(iIdFase, iIdEstructura, dtFechaFinal, oAuditValues)
            dbCmdUpdate.Transaction = dbTrans
            iNumeroRegistros = Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)

            If Not dtFechaFinal.Equals(Date.MinValue) Then
                ' Borramos el id de la fase de la estructura documental padre
                dbCmdUpdate = ConsultasEstructuras.dbCmdUpdateEstructuraDocumentalIdFaseDeEstructuraPadre(iIdEstructura,
                                                     iIdFase,
                                                     New Number(Nothing), _
                                                     oAuditValues)
                dbCmdUpdate.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
            End If
            Return iNumeroRegistros
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Creates a new file record for an estructura and returns its id. The id is taken from the
    ''' "Archivos" sequence before any insert, so all three commands can carry it.
    ''' </summary>
    Public Function InsertarArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object) As Integer

        Try

            Dim dbCmdInsert As IDbCommand
            Dim dbCmdInsertEstructura As IDbCommand
            Dim dbCmdInsertHistorico As IDbCommand
            Dim iIdArchivo As Integer


            'Insertamos el Archivo en la BBDD
            iIdArchivo = Database.Item("DBCentral").Sequences.GetNextSequence("Archivos")
            dbCmdInsert = ConsultasEstructuras.dbCmdInsertArchivo(iIdArchivo, oAuditValues)
            dbCmdInsert.Transaction = dbTrans

            'Insertamos el registro en las tablas historico y relación con la estructura documental.
            dbCmdInsertEstructura = ConsultasEstructuras.dbCmdInsertEstructuraDocArchivos(iIdEstructura, iIdArchivo, oAuditValues)
            dbCmdInsertEstructura.Transaction = dbTrans
            dbCmdInsertHistorico = ConsultasEstructuras.dbCmdInsertHistoricoEnvios(iIdArchivo, oAuditValues)
            dbCmdInsertHistorico.Transaction = dbTrans

            ' The file row is inserted before the link and history rows that carry its id. All
            ' three share dbTrans, so if a later insert fails, the earlier ones are undone only by
            ' the caller's rollback.
            Database.Item("DBCentral").ExecuteQuery(dbCmdInsert)
            Database.Item("DBCentral").ExecuteQuery(dbCmdInsertEstructura)
            Database.Item("DBCentral").ExecuteQuery(dbCmdInsertHistorico)

            Return iIdArchivo

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

End Class
