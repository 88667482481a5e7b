' Copies the colegiados and surfaces of an earlier document of a record onto a new document, and
' finds or creates the branch (rama) of a professional job that a document belongs to. The clone
' methods take the last row of a query of earlier documents as their source, check each copied
' item, and insert it under the new document id. CrearRamaDocumento reuses the branch that
' DameUltimaRamaDeExpedienteEnIdTipoRama finds or creates one, then links the document through
' InsertarRamasDocumentos. Most commands are enlisted in the caller's IDbTransaction, so commit or
' rollback belongs to whoever owns dbTrans. Each method's outer handler passes a
' Log.LogSavedException up unchanged, and writes any other exception to the server log before
' replacing it with a new LogSavedException.
Imports Generic
Imports Generic.Databases
Imports Generic.Resources.Utilidades
Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Documentos anteriores"


#Region "Clonados en Creación de visados"

    ''' <summary>
    ''' Se clonan los colegiados de un documento, desde su ultima versión, hasta la raiz 
    ''' </summary>
    ''' <remarks>Llamada en DatosGeneralesNavigator.CrearNuevoVisado</remarks>
    Public Sub ClonarColegiados(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Integer, ByVal oAuditValues() As Object, Optional ByVal iIdDocumentoFuente As Integer = 0, Optional ByVal iAplicacionOrigen As TiposAplicacionesOrigen = Nothing)
        Dim dbcmd As IDbCommand
        Dim dsColegiados_Documento As DataSet
        Dim dsColegiados_Colegiado As DataSet
        Dim dsDocumentosAnteriores As DataSet
        Dim dtFirmaAnterior As DataTable
        Dim dArquitecto As Arquitectos.Arquitecto
        Dim cGestionEconomica As New SolteVan.ComponentesDeServidor.GestionEconomica.Navision
        Dim iPos, iIdColegiado_Actual, iIdTitulo As Integer
        Dim bPuedeEstarFirmadoPorDigital As Boolean
        Dim iPorcentaje As Single
        Dim iTipoColegiado As Integer
        Dim iIdSociedad As Integer
        Dim oDelegacion As Integer


        Try

            dsDocumentosAnteriores = New DataSet
            ' Lists the earlier documents of this record relative to iIdDocumento. The last row of
            ' the result is the default source document for the clone.
            dbcmd = Consultas.dbCmdSelectDocumentosAnteriores(iIdExpediente, iIdDocumento)
            dbcmd.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsDocumentosAnteriores, "Documentos_Anteriores")
            ' With no earlier documents nothing is cloned, even when iIdDocumentoFuente is given,
            ' because the override is only read inside this block.
            If Not dsDocumentosAnteriores Is Nothing AndAlso dsDocumentosAnteriores.Tables.Count > 0 AndAlso dsDocumentosAnteriores.Tables(0).Rows.Count > 0 Then

                ' The delegation comes from the first two characters of the record's archive code,
                ' so a non-empty code needs at least two characters or Substring throws. An empty
                ' or Nothing code (VB compares Nothing equal to "") and TORNERA both fall
                ' back to 9.
                If Not TORNERA Then
                    Dim strCodArch As String
                    strCodArch = sCodigoArchivoExpedienteFromIdExpediente(iIdExpediente)
                    If strCodArch <> "" Then
                        oDelegacion = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectCodigoDelegacion(strCodArch.Substring(0, 2)))
                    Else
                        oDelegacion = 9
                    End If
                Else
                    oDelegacion = 9
                End If


                'Añadimos los colegiados a un visado
                Dim iIdDocumentoAnterior As Integer = dsDocumentosAnteriores.Tables(0).Rows(dsDocumentosAnteriores.Tables(0).Rows.Count - 1)("Id_Documento")
                ' A positive iIdDocumentoFuente replaces the last earlier document as the source.
                ' The default 0 keeps the last row, for example rows 5 and 8 give source 8 unless
                ' iIdDocumentoFuente is 12.
                If iIdDocumentoFuente > 0 Then
                    iIdDocumentoAnterior = iIdDocumentoFuente
                End If
                ' The source document's data must include a "Colegiados" table whose rows carry
                ' Id_Colegiado_Actual, Id_tipo_colegiado, firma, id_sociedad, porcentaje and
                ' Ids_funciones, all read below.
                dsColegiados_Documento = DameDatosBasicosDocumentoParaClonado(dbTrans, iIdioma, iIdExpediente, iIdDocumentoAnterior)

                If dsColegiados_Documento.Tables("Colegiados").Rows.Count > 0 Then
                    Dim iTipoDoc As Integer
                    Dim sTipoFirmado As Byte

                    ' Each colegiado of the source is checked against its current data as of Now.
                    ' A colegiado who is blocked at clone time is left off the new document even
                    ' though it was on the source.
                    For iPos = 0 To dsColegiados_Documento.Tables("Colegiados").Rows.Count - 1

                        iIdColegiado_Actual = dsColegiados_Documento.Tables("Colegiados").Rows(iPos)("Id_Colegiado_Actual")
                        iTipoDoc = dsColegiados_Documento.Tables("Colegiados").Rows(iPos)("Id_tipo_colegiado")
                        ' firma is converted to Integer and then narrowed to Byte. A value outside
                        ' 0 to 255 overflows, and the outer handler turns that into a
                        ' LogSavedException that aborts the whole clone.
                        sTipoFirmado = CInt(dsColegiados_Documento.Tables("Colegiados").Rows(iPos)("firma"))

                        dArquitecto = New Arquitectos.Arquitecto
                        ' A new Arquitecto is created for each row, and the same instance answers
                        ' DameTipoColegiado further down.
                        dsColegiados_Colegiado = dArquitecto.DameInfoParaAñadirColegiadoDocumento(iIdColegiado_Actual, Now)

                        If Not TORNERA Then
                            ' Copy detaches the table so Tables.Add accepts it even if the
                            ' returned table already belongs to another DataSet. Under
                            ' TORNERA this table is never added.
                            dsColegiados_Colegiado.Tables.Add(cGestionEconomica.dTableGetColegiadosVisadoBloqueadoTesoreria(iIdColegiado_Actual).Copy)
                        End If


                        ' Reset for every row so one colegiado's result never carries over to the
                        ' next.
                        bPuedeEstarFirmadoPorDigital = False
                        ' Any exception while evaluating, such as a missing table or an empty
                        ' Colegiados table, is swallowed and leaves the flag False, so the
                        ' colegiado is not copied. Outside TORNERA, having no
                        ' VisadoBloqueadoTesoreria row is enough on its own to set it True.
                        Try
                            ' The first part is True only when there are no incompatibility rows
                            ' and no sanction rows, the colegial status is not Baja, the labour
                            ' status is neither BajaLaboral nor BajaTemporal, and esTorneRa()
                            ' returns True. Under TORNERA a DBNull status is not compared and
                            ' counts as not Baja. For example, one InfoSanciones row makes the
                            ' first part False.
                            If Not (dsColegiados_Colegiado.Tables("InfoIncompatibilidades").Rows.Count <> 0 OrElse dsColegiados_Colegiado.Tables("InfoSanciones").Rows.Count <> 0 _
                                   OrElse (Not (TORNERA And dsColegiados_Colegiado.Tables("Colegiados").Rows(0).Item("id_Estatus_colegial") Is DBNull.Value) _
                                           AndAlso (dsColegiados_Colegiado.Tables("Colegiados").Rows(0).Item("id_Estatus_colegial") = TiposEstatusColegial.Baja)) _
                                   OrElse (Not (TORNERA And dsColegiados_Colegiado.Tables("Colegiados").Rows(0).Item("id_Estatus_laboral") Is DBNull.Value) _
                                           AndAlso (dsColegiados_Colegiado.Tables("Colegiados").Rows(0).Item("id_Estatus_laboral") = TiposEstatusLaboral.BajaLaboral Or dsColegiados_Colegiado.Tables("Colegiados").Rows(0).Item("id_Estatus_laboral") = TiposEstatusLaboral.BajaTemporal)) _
                                   OrElse Not esTorneRa()) _
                                OrElse (Not TORNERA AndAlso dsColegiados_Colegiado.Tables("VisadoBloqueadoTesoreria").Rows.Count = 0) Then
                                bPuedeEstarFirmadoPorDigital = True
                            End If
                        Catch ex As Exception

                        End Try
                        ' Rows(0) is read outside the inner Try, so a colegiado with no Colegiados
                        ' row throws here and aborts the clone. After the cutoff date in the
                        ' literal, a current id from 9000 to 9999 inclusive forces the flag to
                        ' False: 9050 gives False, while 8999 leaves the flag unchanged.
                        If (dsColegiados_Colegiado.Tables("Colegiados").Rows(0).Item("id_colegiado_actual") >= 9000 And dsColegiados_Colegiado.Tables("Colegiados").Rows(0).Item("id_colegiado_actual") <= 9999) AndAlso CDate(Now.ToShortDateString) > CDate("16/06/2008") Then
                            bPuedeEstarFirmadoPorDigital = False
                        End If

                        ' This runs after the range check, so a VenBas origin sets the flag True
                        ' even for ids 9000 to 9999, and even after a sanction or a baja. The
                        ' optional parameter's default Nothing is the enum's zero value.
                        If iAplicacionOrigen = ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.AplicacionVenBas Then
                            'Como colegiados de estudio se le permite estar firmado en el colegio
                            bPuedeEstarFirmadoPorDigital = True
                        End If
                        'Sólo permitido para los Colegiados de Estudio
                        If (bPuedeEstarFirmadoPorDigital AndAlso dsColegiados_Colegiado.Tables("Colegiados").Rows(0).Item("id_colegiado") >= 9000 And dsColegiados_Colegiado.Tables("Colegiados").Rows(0).Item("id_colegiado") <= 9999) AndAlso CDate(Now.ToShortDateString) > CDate("16/06/2008") Then
                            ' The insert and the society filter below then use id_colegiado_actual
                            ' from the colegiado's current data instead of the id read from the
                            ' source document.
                            iIdColegiado_Actual = dsColegiados_Colegiado.Tables("Colegiados").Rows(0).Item("id_colegiado_actual")
                        End If

                        ' Only rows with id_sociedad 0 are inserted directly. Rows that belong to
                        ' a society are copied only through the filter below, when their society
                        ' is itself inserted, so a society whose flag is False takes its members
                        ' out with it.
                        If bPuedeEstarFirmadoPorDigital AndAlso dsColegiados_Documento.Tables("Colegiados").Rows(iPos)("id_sociedad") = 0 Then

                            iPorcentaje = dsColegiados_Documento.Tables("Colegiados").Rows(iPos)("porcentaje")
                            Dim sIdsFunciones As String = dsColegiados_Documento.Tables("Colegiados").Rows(iPos)("Ids_funciones")
                            Try
                                ' A single function id, such as "12", is looked up for a
                                ' replacement among ids below 30. A list such as "3,12" is kept
                                ' unchanged. An empty or non-numeric value makes Integer.Parse
                                ' throw, and the swallowed error keeps the original string, as
                                ' does an empty or Nothing result.
                                If sIdsFunciones.Split(",").Length = 1 Then
                                    Dim sNueva As String = Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("select Equivalencia_Nuevas_Funciones from tipos_documentos_funciones_colegiados where id_funcion< " & 30 & " And id_funcion = " & Integer.Parse(sIdsFunciones).ToString & ""))
                                    If sNueva <> "" Then sIdsFunciones = sNueva
                                End If
                            Catch ex As Exception

                            End Try
                            ' Directly inserted colegiados always get type 1.
                            iTipoColegiado = 1
                            ' The row is inserted under the new document iIdDocumento with the
                            ' delegation worked out once before the loop and the firma value from
                            ' the source row.
                            InsertarColegiadoDeDocumento(dbTrans, iIdExpediente, iIdDocumento, iIdColegiado_Actual, sIdsFunciones, iPorcentaje, iTipoColegiado, oDelegacion, sTipoFirmado, oAuditValues)

                            ' The type is asked for the id actually inserted, which may have been
                            ' replaced above. Any value greater than 1 triggers copying of the
                            ' society's members.
                            iIdSociedad = dArquitecto.DameTipoColegiado(iIdColegiado_Actual)
                            'Es una sociedad construimos la rama de los colegiados
                            If iIdSociedad > 1 Then
                                Dim dvColegiados As DataView
                                dvColegiados = New DataView(dsColegiados_Documento.Tables("Colegiados"))
                                ' The filter uses the inserted id, so id 4512 selects source rows
                                ' with id_sociedad=4512. Those member rows are not run through
                                ' this loop's checks, and ToTable hands them over as a separate
                                ' table.
                                dvColegiados.RowFilter = "id_sociedad=" & iIdColegiado_Actual.ToString
                                InsertarColegiadosSociedadDeDocumento(dbTrans, iIdExpediente, iIdDocumento, dvColegiados.ToTable, 30, oAuditValues)
                            End If
                        End If
                    Next iPos
                End If
            End If
        Catch ExcepcionLog As Log.LogSavedException
            ' An exception that is already logged goes up unchanged, so it is not written to the
            ' log a second time.
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            ' Any other error is written to the server log file, and the caller receives only a
            ' new LogSavedException.
            Throw New Log.LogSavedException()
        Finally


        End Try

    End Sub


    ''' <summary>
    ''' Clonar la información referente a las superficies, Las cuales traemos del documento Asociado
    ''' </summary>
    ''' <remarks>Llamada en DatosGeneralesNavigator.CrearNuevoVisado y en Certificado.InsertarCertificado</remarks>
    Private Function ClonarSuperficies(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoDocumentoTitulo As Integer, ByVal oAuditValues() As Object)
        ' Declared with no return type and no Return, so callers always get Nothing. Its only
        ' effect is the inserts.
        Dim dbcmd As IDbCommand
        Dim dsSuperficies_Anteriores As DataSet
        Dim dtSuperficies_Anteriores As DataTable
        Dim dsSuperficies_Documento As DataSet
        Dim dDatosTecnicos As New DatosTecnicos
        Dim iPos, iIdDocumentoAnterior As Integer
        Dim iTitulo As Byte


        Try

            dsSuperficies_Anteriores = New DataSet
            ' Lists the earlier documents that have technical supervision surfaces. The last row
            ' is taken as the document to copy from.
            dbcmd = Consultas.dbCmdSelectDocumentosSuperficiesSupTecAnteriores(iIdExpediente, iIdDocumento)
            dbcmd.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsSuperficies_Anteriores, "Documentos_Anteriores")
            If Not dsSuperficies_Anteriores Is Nothing AndAlso dsSuperficies_Anteriores.Tables.Count > 0 AndAlso dsSuperficies_Anteriores.Tables(0).Rows.Count > 0 Then

                'Ultimo Documento con Datos Técnicos Rellenos
                iIdDocumentoAnterior = dsSuperficies_Anteriores.Tables(0).Rows(dsSuperficies_Anteriores.Tables(0).Rows.Count - 1)("Id_Documento")
                'Coger los Datos de Ese Último Documento con Datos Técnicos
                dsSuperficies_Documento = DameSuperficiesDeDocumentoClonado(iIdExpediente, iIdDocumentoAnterior)

            End If

            ' This stays Nothing when the query returned no rows, which skips the whole copy.
            If Not dsSuperficies_Documento Is Nothing Then

                ' The Tables indexer gives Nothing for a missing table name, so a source without
                ' "SuperficiesSupervisionTecnica" fails at Copy and reaches the caller as a
                ' LogSavedException.
                dtSuperficies_Anteriores = dsSuperficies_Documento.Tables("SuperficiesSupervisionTecnica").Copy
                If dtSuperficies_Anteriores.Rows.Count > 0 Then

                    'Si el documento Clonador es un Titulo Profesional
                    If iIdTipoDocumentoTitulo = TiposDocumentos.TituloProfesional Then
                        ' iTitulo starts at the Byte default 0 and becomes 1 only for a
                        ' TituloProfesional.
                        iTitulo = 1
                    End If

                    'Recorrido de Inserción de las Superficies
                    For iPos = 0 To dtSuperficies_Anteriores.Rows.Count - 1
                        'Si es cualquier documento que no es un TituloProfesional le mandamos iTitulo=0 (este es un valor por defecto)
                        'Si es TituloProfesional le mandamos iTitulo=1
                        dDatosTecnicos.InsertarSuperficieSupervisionTecnica(dtSuperficies_Anteriores.Rows(iPos)("Id_Expediente"), iIdDocumento, dtSuperficies_Anteriores.Rows(iPos)("Nivel"), iTitulo, 0, dtSuperficies_Anteriores.Rows(iPos)("Id_Tipo_Planta"), dtSuperficies_Anteriores.Rows(iPos)("Id_Fila_Transformacion"), dtSuperficies_Anteriores.Rows(iPos)("Numero_Plantas"), dtSuperficies_Anteriores.Rows(iPos)("Id_Uso"), dtSuperficies_Anteriores.Rows(iPos)("Superficie"), oAuditValues(0), dbTrans)
                    Next iPos
                End If
            End If

        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try

    End Function
#End Region

#End Region

    ''' <summary>
    ''' Under TORNERA, creates a job, links it to the record, creates its branch and links
    ''' the document. The order matters because each insert uses the id produced by the one before.
    ''' Otherwise it does nothing, and it returns no value.
    ''' </summary>
    Public Function CrearTrabajoProfesional(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoRama As Integer, ByVal oAuditValues() As Object)
        Dim dbcmd As IDbCommand
        Dim iIdTrabajoProfesional, iIdRama As Integer
        Dim dExpediente As New Expediente
        Try
            If TORNERA Then
                ' The sequence value is drawn first, because the job row, the record link and the
                ' new branch all need this same id.
                iIdTrabajoProfesional = Database.Item("DBCentral").Sequences.GetNextSequence(TiposSecuencias.TrabajosProfesional)
                dExpediente.InsertarTrabajoProfesional(dbTrans, iIdTrabajoProfesional, oAuditValues)
                dExpediente.InsertarExpedienteTrabajoProfesional(dbTrans, iIdTrabajoProfesional, iIdExpediente, oAuditValues)
                ' The branch id returned here is what links the document in the next call.
                iIdRama = dExpediente.CrearRamaTrabajoProfesional(dbTrans, iIdTrabajoProfesional, iIdTipoRama, oAuditValues)
                InsertarRamasDocumentos(dbTrans, iIdRama, iIdExpediente, iIdDocumento, oAuditValues)
            End If
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            ' Clears the Expediente reference whether the inserts succeeded or failed.
            dExpediente = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Declared with no return type, so it returns Nothing. It inserts the link between a branch
    ''' and a document inside the caller's transaction. Nothing here rolls back after a failure,
    ''' which is left to the owner of dbtrans.
    ''' </summary>
    Public Function InsertarRamasDocumentos(ByVal dbtrans As IDbTransaction, ByVal iIdRama As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oAuditValues() As Object)
        Dim dbcmd As IDbCommand
        Try
            dbcmd = Consultas.dbCmdInsertarTrabajoProfesionalRamaDocumento(iIdRama, iIdExpediente, iIdDocumento, oAuditValues)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmd)
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Writes iIdVersionProcedencia onto the document identified by the record and document ids,
    ''' inside the caller's transaction.
    ''' </summary>
    Friend Sub ActualizarDocumentoIdVersionProcedencia(ByVal dbtrans As IDbTransaction, _
                                                   ByVal iIdExpediente As Integer, _
                                                   ByVal iIdDocumento As Integer, _
                                                   ByVal iIdVersionProcedencia As Integer, _
                                                   ByVal oAuditValues() As Object)
        Dim dbcmd As IDbCommand
        Try
            dbcmd = Consultas.dbCmdUpdateDocumentoIdVersionProcedencia(iIdExpediente, _
                                                                                  iIdDocumento, _
                                                                                  iIdVersionProcedencia, _
                                                                                  oAuditValues)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmd)
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Same shape as the update above, but it sets the document's branch type to iIdTipoRama.
    ''' </summary>
    Friend Sub ActualizarDocumentoTipoRama(ByVal dbtrans As IDbTransaction, _
                                                   ByVal iIdExpediente As Integer, _
                                                   ByVal iIdDocumento As Integer, _
                                                   ByVal iIdTipoRama As Integer, _
                                                   ByVal oAuditValues() As Object)
        Dim dbcmd As IDbCommand
        Try
            dbcmd = Consultas.dbCmdUpdateDocumentoTipoRama(iIdExpediente, _
                                                                                  iIdDocumento, _
                                                                                  iIdTipoRama, _
                                                                                  oAuditValues)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmd)
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Returns the scalar from the branch query converted to Integer. CrearRamaDocumento and
    ''' DameUltimaRamaDeExpedienteEnIdTipoRama use it to find a document's branch.
    ''' </summary>
    Public Function DameRamaDeDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Dim dbcmd As IDbCommand
        Try
            dbcmd = Consultas.dbCmdSelectRamaDeDocumento(iIdExpediente, iIdDocumento)
            dbcmd.Transaction = dbtrans
            Return Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try
    End Function

    ''' <summary>
    ''' The scalar is converted to TiposRamas. DameUltimaRamaDeExpedienteEnIdTipoRama compares it
    ''' with 3 and with each branch's id_tipo_rama.
    ''' </summary>
    Public Function DameIdTipoRamaDeDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As TiposRamas
        Dim dbcmd As IDbCommand
        Try
            dbcmd = Consultas.dbCmdSelectIdTipoRamaDeDocumento(iIdExpediente, iIdDocumento)
            dbcmd.Transaction = dbtrans
            Return Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Runs the same dbCmdSelectRamaDeDocumento command as DameRamaDeDocumento, so it returns that
    ''' document's branch id.
    ''' </summary>
    Public Function DameVersionDeDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Dim dbcmd As IDbCommand
        Dim iRama As Integer
        Dim ds As DataSet
        Try
            dbcmd = Consultas.dbCmdSelectRamaDeDocumento(iIdExpediente, iIdDocumento)
            dbcmd.Transaction = dbtrans
            iRama = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
            Return iRama
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The three filters and the sort code go to the query builder, and the result is loaded into a
    ''' table named "VersionesDeRama". The Return sits after the Try, and any failure is rethrown
    ''' before it is reached, so callers never get a partly filled DataSet.
    ''' </summary>
    Public Function DameVersionesDeRama(ByVal dbtrans As IDbTransaction, ByVal iIdRama As Integer, ByVal bSoloActivas As Boolean, ByVal bExcluirsinEfecto As Boolean, ByVal iOrden As Byte) As DataSet
        Dim dbcmd As IDbCommand
        Dim dtsVersionesRama As New DataSet
        Try
            dbcmd = Consultas.dbCmdSelectVersionesRama(iIdRama, bSoloActivas, bExcluirsinEfecto, iOrden)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dtsVersionesRama, "VersionesDeRama")
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
        Return dtsVersionesRama
    End Function

    ''' <summary>
    ''' A short form of the overload above that fixes bExcluirsinEfecto to False and the order code
    ''' to 0.
    ''' </summary>
    Public Function DameVersionesDeRama(ByVal dbtrans As IDbTransaction, ByVal iIdRama As Integer, ByVal bSoloActivas As Boolean) As DataSet
        Dim dbcmd As IDbCommand
        Dim dtsVersionesRama As New DataSet
        Try
            dbcmd = Consultas.dbCmdSelectVersionesRama(iIdRama, bSoloActivas, False, 0)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dtsVersionesRama, "VersionesDeRama")
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
        Return dtsVersionesRama
    End Function



    ''' <summary>
    ''' Looks for an existing branch of the document's type and creates one under the record's job
    ''' if there is none. In either case it links the document to the branch and returns the branch
    ''' id.
    ''' </summary>
    Private Function CrearRamaDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oAuditValues() As Object) As Integer
        Dim drRama As DataRow
        Dim dExpediente As New Expediente
        Dim iIdRama, iIdTrabajoProfesional, iIdTipoRama As Integer
        Dim dtbRamas As DataTable
        Try
            iIdTrabajoProfesional = dExpediente.DameTrabajoProfesionalDeExpediente(dbtrans, iIdExpediente)
            ' A result of 0 means no branch of this type was found.
            iIdRama = DameUltimaRamaDeExpedienteEnIdTipoRama(dbtrans, iIdExpediente, iIdDocumento)
            iIdTipoRama = DameIdTipoRamaDeDocumento(dbtrans, iIdExpediente, iIdDocumento)
            If iIdRama = 0 Then
                iIdRama = dExpediente.CrearRamaTrabajoProfesional(dbtrans, iIdTrabajoProfesional, iIdTipoRama, oAuditValues)
                ' Writes "Rama Creada" with the new branch id through the error-log writer as a
                ' trace, not as a failure.
                Log.Server.LogServer.SaveErrorInLogFile("Rama Creada", New String() {iIdRama.ToString()})
                InsertarRamasDocumentos(dbtrans, iIdRama, iIdExpediente, iIdDocumento, oAuditValues)
            ElseIf iIdRama > 0 Then
                InsertarRamasDocumentos(dbtrans, iIdRama, iIdExpediente, iIdDocumento, oAuditValues)
            End If
            Return iIdRama
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
            Throw New Log.LogSavedException
        Finally
            dExpediente = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Branch type 3 follows the document this one modifies and returns that document's branch.
    ''' Every other type scans the job's branches, and the result is 0 when nothing matches.
    ''' </summary>
    Public Function DameUltimaRamaDeExpedienteEnIdTipoRama(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Dim drRama As DataRow
        Dim dExpediente As New Expediente
        Dim iIdRama, iIdTrabajoProfesional, iIdTipoRama As Integer
        Dim dtbRamas As DataTable
        Dim iIdExpedienteModificado As Integer
        Dim iIdDocumentoModificado As Integer
        Try
            iIdTrabajoProfesional = dExpediente.DameTrabajoProfesionalDeExpediente(dbtrans, iIdExpediente)
            iIdTipoRama = DameIdTipoRamaDeDocumento(dbtrans, iIdExpediente, iIdDocumento)
            If iIdTipoRama = 3 Then
                ' Without a complete modified-document reference, iIdRama stays 0, so
                ' CrearRamaDocumento creates a new branch.
                If bTieneDocumentoModificado(dbtrans, iIdExpediente, iIdDocumento, iIdExpedienteModificado, iIdDocumentoModificado) Then
                    iIdRama = DameRamaDeDocumento(dbtrans, iIdExpedienteModificado, iIdDocumentoModificado)
                End If
            Else
                ' The loop never stops early, so the last matching row wins. For example, rows
                ' (type 2, branch 10), (type 3, branch 11) and (type 2, branch 14) give 14 for
                ' type 2.
                dtbRamas = dExpediente.GetRamasTrabajoProfesional(dbtrans, iIdTrabajoProfesional, False).Tables(0)
                For Each drRama In dtbRamas.Rows
                    If iIdTipoRama = drRama.Item("id_tipo_rama") Then
                        iIdRama = drRama.Item("id_rama")
                    End If
                Next
            End If

            Return iIdRama
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
            Throw New Log.LogSavedException
        Finally
            dExpediente = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reports whether the document records the record and document it modifies, and returns those
    ''' ids through the ByRef parameters.
    ''' </summary>
    Public Function bTieneDocumentoModificado(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef iIdExpedienteModificado As Integer, ByRef iIdDocumentoModificado As Integer) As Boolean
        Dim dbcmd As IDbCommand
        Dim dsDocumentos As New DataSet
        Try
            dbcmd = Consultas.dbCmdSelectDocumentoTiposModificaciones(iIdExpediente, iIdDocumento)
            dbcmd.Transaction = dbtrans

            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsDocumentos, "TiposModificaciones")
            ' Only the first row of "TiposModificaciones" is considered.
            If Not dsDocumentos Is Nothing AndAlso dsDocumentos.Tables.Count > 0 AndAlso dsDocumentos.Tables("TiposModificaciones").Rows.Count > 0 Then
                ' A DBNull in either column returns False and leaves both ByRef values as the
                ' caller passed them.
                If (dsDocumentos.Tables("TiposModificaciones").Rows(0).Item("Id_Expediente_Modificado") Is DBNull.Value) OrElse (dsDocumentos.Tables("TiposModificaciones").Rows(0).Item("Id_Documento_Modificado") Is DBNull.Value) Then
                    Return False
                Else
                    ' The out values are assigned only on this True path.
                    iIdExpedienteModificado = dsDocumentos.Tables("TiposModificaciones").Rows(0).Item("Id_Expediente_Modificado")
                    iIdDocumentoModificado = dsDocumentos.Tables("TiposModificaciones").Rows(0).Item("Id_Documento_Modificado")
                    Return True
                End If
            Else
                Return False
            End If
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Reads the document's modification types: nuevo_documento equal to 1 gives False, and any
    ''' other value gives True.
    ''' </summary>
    Public Function bEsDocumentoModificado(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim dtTiposModif As DataTable
        Try
            dtTiposModif = GetDocumentoTiposModificaciones(dbtrans, iIdExpediente, iIdDocumento)
            ' With no rows the function ends without a Return, so it yields the Boolean default
            ' False.
            If Not dtTiposModif Is Nothing AndAlso dtTiposModif.Rows.Count > 0 Then
                ' IIf evaluates both of its arguments. Here they are plain constants, and the
                ' comparison alone chooses the result.
                Return IIf(dtTiposModif.Rows(0)("nuevo_documento") = 1, False, True)
            End If
        Catch ExcepcionLog As Log.LogSavedException
            Throw ExcepcionLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function


End Class
