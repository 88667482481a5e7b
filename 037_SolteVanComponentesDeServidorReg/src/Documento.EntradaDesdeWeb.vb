' Creates a new document in a dossier by cloning the basic data of an existing one for a web
' entry, and copies digital signatures from a dossier's last closed delivery onto its open
' delivery. CopiarDocumentoParaEntradaDesdeWeb reads the original's data and passes it to
' GuardarDocumentoNuevoClonado, which writes the document row, its folder, attributes and delivery
' group. The caller then adds fields, phases, colegiados and encargantes to the new document. All
' these writes share one transaction, which is either supplied by the caller or opened locally.
' Only a locally opened transaction is committed here, and OperacionesAltaDocumento runs only
' after that commit. The TORNERA flag switches several branches, and errors are logged once and
' rethrown as LogSavedException.
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Transactions
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Utilidades
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Web
Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Atributos y Propiedades"
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Clones iIdDocumentoOriginal into a new document in the same dossier and returns the new id.
    ''' If dbTrans is Nothing, the method owns the transaction: it opens, commits, rolls back and
    ''' closes it itself. If the caller passes a transaction, the method only writes within it. An
    ''' iIdTipoDocumentoTitulo of -1 or an empty sTitulo means the value is taken from the original.
    ''' sColegiados(0) must hold a comma-separated list of integer ids.
    ''' </summary>
    Public Function CopiarDocumentoParaEntradaDesdeWeb(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumentoOriginal As Integer, ByVal iIdioma As Integer, ByVal iIdTipoDocumentoTitulo As Number, ByVal sTitulo As String, ByVal sTituloComplementario As String, ByVal dtFechaEntrada As DateTime, ByVal sColegiados() As Object, ByVal oAuditValues() As Object) As Integer
        Dim oNavision As New Navision
        Dim bTransactionNotOpened As Boolean
        Dim dbCon As System.Data.IDbConnection
        Try
            ' bTransactionNotOpened records whether this method owns the transaction; commit,
            ' rollback, closing and the post-commit OperacionesAltaDocumento call all depend on
            ' it.
            If dbTrans Is Nothing Then
                bTransactionNotOpened = True
                dbTrans = Database.Item("DBCentral").OpenTransaction
                dbCon = dbTrans.Connection
            Else
                bTransactionNotOpened = False
            End If

            Dim ds As New DataSet
            ' Later steps read the tables "Documento", "Atributos" and "Encargantes" from this
            ' DataSet by name.
            ds = DameDatosBasicosDocumentoParaClonado(dbTrans, iIdioma, iIdExpediente, iIdDocumentoOriginal)

            Dim iIdDocumentoNuevo As Integer
            Dim iTratamientoFormato As Integer
            Dim iIdObjetoWorkflow As Integer
            Dim sObservaciones As String
            Dim iIdTipoTrabajo As Number
            Dim iIdVisadoTramite As Integer
            Dim iIdCarpeta As Integer
            Dim iIdDelegacionTramite As Integer
            Dim sCarpeta As String
            Dim iIdEncargante As Integer
            Dim iPorcentaje As Double
            Dim iIdEstado, iFirma As Integer
            If Not ds Is Nothing Then
                If ds.Tables("Documento").Rows.Count > 0 Then
                    ' Only row 0 of "Documento" is read. Observations and visado tramite start
                    ' empty and zero for the clone rather than being copied.
                    iTratamientoFormato = ds.Tables("Documento").Rows(0).Item("Id_Tratamiento_Formato")
                    sObservaciones = ""
                    iIdVisadoTramite = 0
                    iIdCarpeta = ds.Tables("Documento").Rows(0).Item("id_carpeta")
                    iIdDelegacionTramite = ds.Tables("Documento").Rows(0).Item("id_delegacion_tramite")

                    ' Example: a caller passing Number(-1) first gets
                    ' CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE, then the original's title type if
                    ' that column is not null.
                    If iIdTipoDocumentoTitulo.Value = -1 Then
                        iIdTipoDocumentoTitulo = New Number(CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE)
                        If ds.Tables("Documento").Rows(0).Item("Id_Tipo_Documento_Titulo") IsNot DBNull.Value Then
                            iIdTipoDocumentoTitulo = New Number(ds.Tables("Documento").Rows(0).Item("Id_Tipo_Documento_Titulo"))
                        End If
                    End If
                    If sTitulo = "" Then
                        sTitulo = ds.Tables("Documento").Rows(0).Item("Titulo")
                    End If

                    ' The work type is not copied; it is looked up from the resolved title type,
                    ' so it changes whenever the title type is overridden.
                    iIdTipoTrabajo = New Number(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectTiposDocumentosTitulosIdTrabajo(CInt(iIdTipoDocumentoTitulo.Value))))

                    ' The folder name is fixed as "Provisional" under TORNERA. Otherwise it is
                    ' "Entrega " followed by the entry date formatted as dd/MM/yyyy.
                    If TORNERA Then
                        sCarpeta = "Provisional"
                    Else
                        sCarpeta = "Entrega " & dtFechaEntrada.ToString("dd/MM/yyyy")
                    End If
                End If
                ' Copy keeps the column schema of the original's attributes, and Rows.Clear then
                ' empties it, so the clone is saved with no attribute rows.
                Dim dTableAtributos As DataTable = ds.Tables("Atributos").Copy
                dTableAtributos.Rows.Clear()

                ' iIdObjetoWorkflow is passed ByRef and receives the workflow object id allocated
                ' inside; the field updates that follow are keyed on it. This overload leaves the
                ' delivery delegation null.
                iIdDocumentoNuevo = GuardarDocumentoNuevoClonado(dbTrans, iIdExpediente, iTratamientoFormato, CInt(iIdTipoDocumentoTitulo.Value), _
                    sTitulo, sTituloComplementario, sObservaciones, CInt(iIdTipoTrabajo.Value), iIdVisadoTramite, dtFechaEntrada, iIdCarpeta, sCarpeta, iIdDelegacionTramite, iIdObjetoWorkflow, dTableAtributos, Nothing, oAuditValues)

                ' Sets three workflow fields to the fixed value "1", recording the first audit
                ' value as the user.
                UpdateValorCampoEnDocumento(dbTrans, iIdObjetoWorkflow, "id_tipo_grupo_obra", "1", oAuditValues(0))
                UpdateValorCampoEnDocumento(dbTrans, iIdObjetoWorkflow, "id_tipo_autorizacion_municipal", "1", oAuditValues(0))
                UpdateValorCampoEnDocumento(dbTrans, iIdObjetoWorkflow, "id_tipo_fase", "1", oAuditValues(0))

                UpdateValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumentoNuevo, "presentado", "1", oAuditValues(0))

                InsertarFasesSegunDocumentoTitulo(dbTrans, iIdExpediente, iIdDocumentoNuevo, CInt(iIdTipoDocumentoTitulo.Value), oAuditValues)

                ' Runs only for format treatment 2 and when the dossier passes the administration
                ' agreement check. The original's envio_administracion value is copied, with null
                ' becoming 0.
                If iTratamientoFormato = 2 AndAlso bCompruebaDocumentoConvenioAdministracion(iIdExpediente) Then
                    ActualizarDocumentoEnvioAdministracion(dbTrans, iIdExpediente, iIdDocumentoNuevo, IIf(ds.Tables("documento").Rows(0).Item("envio_administracion") IsNot DBNull.Value, ds.Tables("documento").Rows(0).Item("envio_administracion"), 0), oAuditValues)
                End If

                'COLEGIADOS
                Dim aColegiados As String() = CStr(sColegiados(0)).Split(","c)
                ' A non-numeric entry makes CInt throw; the outer catch then rolls back an owned
                ' transaction and no colegiado is kept.
                For i As Integer = 0 To aColegiados.GetLength(0) - 1
                    Dim iIdColegiado As Integer = CInt(aColegiados(i))

                    Dim arquitecto As New Arquitecto
                    Dim dsColegiado As DataSet = arquitecto.DameInfoParaAñadirColegiadoDocumento(iIdColegiado, dtFechaEntrada)
                    ' The treasury block table is copied before Tables.Add because a DataTable can
                    ' belong to only one DataSet.
                    dsColegiado.Tables.Add(oNavision.dTableGetColegiadosVisadoBloqueadoTesoreria(iIdColegiado).Copy)
                    Dim bAbono As Boolean = False
                    Try
                        ' bAbono is True only when there are no incompatibilities and no
                        ' sanctions, the colegial status is not JUBILADO, the labour status is
                        ' PARADO or DESEMPLEADO, and there is no treasury block. Any exception,
                        ' such as a missing table or a null column, leaves it False through the
                        ' empty catch.
                        If dsColegiado.Tables("InfoIncompatibilidades").Rows.Count = 0 _
                            AndAlso dsColegiado.Tables("InfoSanciones").Rows.Count = 0 _
                            AndAlso dsColegiado.Tables("Colegiados").Rows(0).Item("id_Estatus_colegial") <> TiposEstatusColegial.JUBILADO _
                            AndAlso (dsColegiado.Tables("Colegiados").Rows(0).Item("id_Estatus_laboral") = TiposEstatusLaboral.PARADO _
                                Or dsColegiado.Tables("Colegiados").Rows(0).Item("id_Estatus_laboral") = TiposEstatusLaboral.DESEMPLEADO) _
                            AndAlso dsColegiado.Tables("VisadoBloqueadoTesoreria").Rows.Count = 0 Then
                            bAbono = True
                        End If
                    Catch ex As Exception

                    End Try

                    ' When the current registration number falls in 9000 to 9999 and the entry is
                    ' after the fixed cutoff date, the colegiado is excluded regardless of the
                    ' checks above.
                    If dsColegiado.Tables("Colegiados").Rows(0).Item("id_colegiado_actual") >= 9000 _
                            And dsColegiado.Tables("Colegiados").Rows(0).Item("id_colegiado_actual") <= 9999 _
                            AndAlso CDate(dtFechaEntrada.ToShortDateString) > CDate("16/06/2008") Then
                        bAbono = False
                    End If
                    ' Example: with id_colegiado 9005, id_colegiado_actual 1234 and an entry after
                    ' the cutoff, the check above does not fire and the current number 1234 is
                    ' inserted instead of 9005.
                    If bAbono AndAlso dsColegiado.Tables("Colegiados").Rows(0).Item("id_colegiado") >= 9000 _
                            And dsColegiado.Tables("Colegiados").Rows(0).Item("id_colegiado") <= 9999 _
                            AndAlso CDate(dtFechaEntrada.ToShortDateString) > CDate("16/06/2008") Then
                        iIdColegiado = dsColegiado.Tables("Colegiados").Rows(0).Item("id_colegiado_actual")
                    End If
                    ' Only colegiados with bAbono are inserted; the rest are skipped without an
                    ' error. Each is inserted with fixed state 31, percentage 0 and signature 1,
                    ' and the percentages are spread afterwards.
                    If bAbono Then
                        iPorcentaje = 0
                        iIdEstado = 31
                        iFirma = 1
                        InsertarColegiadoDeDocumento(dbTrans, iIdExpediente, iIdDocumentoNuevo, iIdColegiado, iIdEstado, iPorcentaje, iFirma, iIdDelegacionTramite, 1, oAuditValues)
                        Dim iId_Municipal_Licencia As Integer = arquitecto.DameTipoColegiado(iIdColegiado)
                        ' For collective, temporary or society colegiados, the members of the
                        ' society at the entry date are also attached to the document.
                        If iId_Municipal_Licencia = TiposColegiado.CLG_COLECTIVO Or iId_Municipal_Licencia = TiposColegiado.CLG_TEMPORAL Or iId_Municipal_Licencia = TiposColegiado.SOCIEDAD _
                            Then
                            Dim dTableColegiadosDeSociedad As DataTable = arquitecto.GetColegiadosDeSociedad(iIdColegiado, dtFechaEntrada).Copy
                            ' The third argument of Columns.Add is an expression, so "Firma"
                            ' becomes a computed column that evaluates to 1 on every member row.
                            dTableColegiadosDeSociedad.Columns.Add("Firma", Type.GetType("System.Int16"), 1)
                            InsertarColegiadosSociedadDeDocumento(dbTrans, iIdExpediente, iIdDocumentoNuevo, dTableColegiadosDeSociedad, oAuditValues)
                        End If
                    End If

                Next

            End If

            ' Runs after all colegiado inserts so that the even split counts every colegiado that
            ' was added.
            ActualizaPorcentajeEquitativoColegiados(dbTrans, iIdExpediente, iIdDocumentoNuevo, oAuditValues(0), Nothing)

            ''ENCARGANTE
            If Not TORNERA Then
                ' Encargantes are copied from the original only outside TORNERA.
                If ds.Tables("Encargantes").Rows.Count > 0 Then
                    For i As Integer = 0 To ds.Tables("Encargantes").Rows.Count - 1
                        iIdEncargante = ds.Tables("Encargantes").Rows(i).Item("Id_Encargante")
                        iPorcentaje = CSng(ds.Tables("Encargantes").Rows(i).Item("porcentaje"))
                        ' An Id_Representante of 0 means a direct encargante inserted with its
                        ' percentage. Any other value inserts the representative link, and the
                        ' percentage is not passed.
                        If ds.Tables("Encargantes").Rows(i).Item("Id_Representante") = 0 Then
                            InsertarEncarganteDeDocumento(dbTrans, iIdExpediente, iIdDocumentoNuevo, iIdEncargante, iPorcentaje, oAuditValues)
                        Else
                            Dim iIdRepresentante1 As Integer = ds.Tables("Encargantes").Rows(i).Item("Id_Representante")
                            InsertarRepresentanteDeDocumento(dbTrans, iIdExpediente, iIdDocumentoNuevo, iIdEncargante, iIdRepresentante1, oAuditValues)
                        End If
                    Next
                End If
            End If

            ' OperacionesAltaDocumento runs only after the commit succeeds, and only for an owned
            ' transaction; with a caller transaction it is not called here.
            If bTransactionNotOpened Then
                dbTrans.Commit()
                OperacionesAltaDocumento(iIdExpediente, iIdObjetoWorkflow)
            End If
            Return CInt(iIdDocumentoNuevo)

        Catch lse As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged, so it is only rethrown after any
            ' rollback. Other exceptions below are logged first and then wrapped in a
            ' LogSavedException.
            If Not dbTrans Is Nothing AndAlso Not dbTrans.Connection Is Nothing Then If bTransactionNotOpened Then dbTrans.Rollback()
            Throw lse
        Catch ex As Exception
            If Not dbTrans Is Nothing AndAlso Not dbTrans.Connection Is Nothing Then If bTransactionNotOpened Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            ' Owned resources are closed on every path, including after a successful commit.
            If bTransactionNotOpened Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbCon)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Copies the signatures of each file in the dossier's last closed delivery onto the file with
    ''' the same title in the latest delivery. Nothing is written unless the latest group is of type
    ''' "entrega".
    ''' </summary>
    Public Function ClonarFirmasEnDocumentoDeUltimaEntregaCerradaEnEntregaAbierta(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim odbTrans As IDbTransaction
        Dim odbCon As IDbConnection
        Try
            Dim EstructuraDocumental As New EstructuraDocumental
            Dim sTipoUltimoGrupoCerrado As String
            Dim iIdVersionUltimoGrupoCerrado As Integer
            Dim aValoresUltimoGrupoCerrado() As Object
            ' The search fills the array ByRef: element 0 holds the version id, read through
            ' .value, and element 1 holds the group type.
            EstructuraDocumental.BuscarUltimaEntregaCerrada(iIdExpediente, iIdDocumento, aValoresUltimoGrupoCerrado)
            sTipoUltimoGrupoCerrado = aValoresUltimoGrupoCerrado(1)
            iIdVersionUltimoGrupoCerrado = aValoresUltimoGrupoCerrado(0).value
            Dim sTipoUltimoGrupoAbierto As String
            Dim iIdVersionUltimoGrupoAbierto As Integer
            Dim aValoresUltimoGrupoAbierto() As Object
            EstructuraDocumental.BuscarUltimaEntrega(iIdExpediente, iIdDocumento, aValoresUltimoGrupoAbierto)
            sTipoUltimoGrupoAbierto = aValoresUltimoGrupoAbierto(1)
            iIdVersionUltimoGrupoAbierto = aValoresUltimoGrupoAbierto(0).value

            ' ToLower makes the group type comparison case-insensitive.
            If (sTipoUltimoGrupoAbierto.ToLower = "entrega") Then
                Dim dsVersionAFirmar As DataSet = EstructuraDocumental.DameEstructuraAFirmar(iIdVersionUltimoGrupoCerrado)
                Dim dsVersionAFirmarVersionAbierta As DataSet = EstructuraDocumental.DameEstructuraAFirmar(iIdVersionUltimoGrupoAbierto)
                Dim Firmas(,) As String
                Dim iIdArchivo As Integer
                Dim iIdElementoFirmado As Integer
                Dim sCriterioSeleccion As String

                'Para evitar que se intenten firmar archivos cuyo título contenga ' es porque no se permite en este tipo de documentos, tipo 529
                For Each dr As DataRow In dsVersionAFirmarVersionAbierta.Tables("Archivos").Rows
                    dr("titulo") = dr("titulo").ToString.Replace("'", "-")
                Next
                ' AcceptChanges only settles the title edits inside the DataSet; nothing is
                ' written to the database.
                dsVersionAFirmarVersionAbierta.Tables("Archivos").AcceptChanges()

                Dim FirmaDigital As New FirmaDigital
                ' Both structures are read before the transaction opens. A file with no match
                ' in the open delivery is caught below and skipped, and any other failure rolls
                ' back every copied signature.
                odbTrans = Database.Item("DBCentral").OpenTransaction
                odbCon = odbTrans.Connection

                For Each dr As DataRow In dsVersionAFirmar.Tables("Archivos").Rows
                    Firmas = FirmaDigital.DameFirmasDeArchivo(dr.Item("id_archivo"))
                    ' Example: a closed-version title O'Brien.pdf becomes the filter
                    ' Titulo='O-Brien.pdf', which matches the open-version title after the same
                    ' replacement.
                    sCriterioSeleccion = "Titulo='" & dr("titulo").ToString.Replace("'", "-") & "'"
                    ' Files without signatures are skipped before any lookup is made in the open
                    ' version.
                    If Firmas Is Nothing OrElse Firmas.GetLength(0) = 0 Then Continue For
                    Try
                        ' Select(...)(0) throws IndexOutOfRangeException when no file with that
                        ' title exists; the catch below turns this into a log entry and a skip.
                        iIdArchivo = dsVersionAFirmarVersionAbierta.Tables("Archivos").Select(sCriterioSeleccion)(0).Item("id_archivo")
                        ' Any signed element already on the target file is deleted before copying,
                        ' so running the method again replaces signatures instead of adding to
                        ' them.
                        If Not dsVersionAFirmarVersionAbierta.Tables("Archivos").Select(sCriterioSeleccion)(0).Item("id_elemento_firmado") Is DBNull.Value Then
                            FirmaDigital.BorrarElementoFirmadoInstanciasFirmasArchivo(dsVersionAFirmarVersionAbierta.Tables("Archivos").Select(sCriterioSeleccion)(0).Item("id_elemento_firmado"))
                        End If
                        ' Each row of Firmas is one signature, read from columns 0 and 1. Row 0
                        ' creates a new signed element and yields its id, later rows add
                        ' signatures made with other certificates to that element, and every
                        ' signature is flagged for forced sending.
                        For i As Integer = 0 To Firmas.GetLength(0) - 1
                            If i = 0 Then
                                iIdElementoFirmado = FirmaDigital.GuardaFirmaDeElementoAunNoFirmado(Firmas(0, 0), Firmas(0, 1), New Object() {"sa"}, odbTrans)
                            Else
                                FirmaDigital.GuardaOtraFirmaSobreElementoFirmadoConOtroCertificado(iIdElementoFirmado, Firmas(i, 0), Firmas(i, 1), New Object() {"sa"}, odbTrans)
                            End If
                            FirmaDigital.ActualizaEnInstanciasFirmasElementoFirmadoParaEnvioForzado(odbTrans, iIdElementoFirmado, Firmas(i, 0))
                        Next
                        ' Links the target file to the newly built signed element.
                        EstructuraDocumental.FirmarArchivo(odbTrans, iIdArchivo, iIdElementoFirmado, New Object() {"sa"})
                    Catch ex As IndexOutOfRangeException
                        ' Only this file is skipped; the loop continues and the transaction stays
                        ' open for the remaining files.
                        LogServer.SaveErrorInLogFile("No se encuentra id_archivo en nueva carpeta para " & dr("titulo") & " " & iIdArchivo.ToString)
                    End Try
                Next

                ' A single commit covers the signatures copied for every file.
                odbTrans.Commit()
            End If
        Catch lse As Generic.Log.LogSavedException
            If Not odbTrans Is Nothing Then odbTrans.Rollback()
            Throw lse
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            If Not odbTrans Is Nothing Then odbTrans.Rollback()
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs on every path, including when the latest group is not "entrega" and no
            ' transaction was opened.
            Database.Item("DBCentral").CloseTransaction(odbTrans)
            Database.Item("DBCentral").CloseConnection(odbCon)
            If Not odbTrans Is Nothing Then odbTrans.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Writes a new document row and its dependent records within dbTrans and returns the new
    ''' document number. Allocated ids come from sequences, and the workflow object id is handed
    ''' back ByRef. The order matters: the delegation and ids are resolved first, then the document
    ''' row is inserted, and only then are the attributes, modifications and delivery group added.
    ''' </summary>
    Private Function GuardarDocumentoNuevoClonado(ByRef dbTrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal iTratamientoFormato As Integer, _
                               ByVal iIdTipoDocumentoTitulo As Integer, ByVal sTitulo As String, ByVal sTituloComplementario As String, ByVal sObservaciones As String, _
                               ByVal iIdTipoTrabajo As Integer, ByVal iIdVisadoTramite As Integer, ByVal dtFechaEntrada As DateTime, ByVal iIdCarpeta As Integer, _
                               ByVal sCarpeta As String, ByVal iIdDelegacionTramite As Integer, ByRef iIdObjetoWorkflow As Integer, ByVal dTableAtributos As DataTable, _
                               ByVal dTableDocumentoTiposModificaciones As DataTable, ByVal iIdDelegacionEntrega As Number, ByVal oAuditValues() As Object) As Integer
        Try
            If Not TORNERA Then
                Dim sCodigoArchivo As String = sCodigoArchivoExpedienteFromIdExpediente(dbTrans, iIdExpediente)
                ' Outside TORNERA, the delegation passed in is replaced by the one found
                ' from the first two characters of the file code. That code must therefore be at
                ' least two characters long.
                iIdDelegacionTramite = CInt(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectCodigoDelegacion(sCodigoArchivo.Substring(0, 2))))
            End If
            Dim iIdFaseWorkflow As Integer
            Dim iIdDelegacionEconomica As Integer
            ' The economic delegation is derived from the dossier and the delegation, which may
            ' already have been replaced above.
            iIdDelegacionEconomica = DameDelegacionEconomicaDeDocumento(iIdExpediente, iIdDelegacionTramite)

            ' The workflow object and phase ids are drawn from two separate database sequences
            ' before the insert; iIdObjetoWorkflow also reaches the caller through ByRef.
            iIdObjetoWorkflow = Database.Item("DBCentral").Sequences.GetNextSequence(15)
            iIdFaseWorkflow = Database.Item("DBCentral").Sequences.GetNextSequence(25)

            ' The document number depends on the dossier, the title type and the delegation in
            ' effect at this point.
            Dim iIdDocumentoNuevo As Integer = CInt(GetIdDocumentoNuevo(iIdExpediente, iIdTipoDocumentoTitulo, iIdDelegacionTramite))

            Dim ds_tipo_docuumento As New DataSet
            Dim cmd_select_tipo_doc As IDbCommand = Consultas.dbCmdSelectTipoDocumentosTitulos(iIdTipoDocumentoTitulo)
            Database.Item("DBCentral").GetDataSetFromQuery(cmd_select_tipo_doc, ds_tipo_docuumento, "Tipo_Documento")
            Dim bTramitacionExclusivaFisica As Boolean
            ' A missing title type row or a non-numeric flag falls back to False through the
            ' catch.
            Try
                bTramitacionExclusivaFisica = CInt(ds_tipo_docuumento.Tables("Tipo_Documento").Rows(0).Item("Tramitacion_Exclusiva_Fisica")) = 1
            Catch ex As Exception
                bTramitacionExclusivaFisica = False
            End Try

            ' Physical-only processing forces format treatment 1 outside TORNERA, which in turn
            ' sets the medium to Analogico below.
            If bTramitacionExclusivaFisica And Not TORNERA Then
                iTratamientoFormato = 1
            End If

            'Carpeta
            If sCarpeta <> Nothing And Not String.Equals(sCarpeta, "") Then
                iIdCarpeta = InsertarCarpeta(dbTrans, iIdExpediente, sCarpeta, oAuditValues)
            End If
            Dim iMedida As Integer
            ' Treatment 1 gives Analogico, and treatment 2 gives Desconocido under TORNERA and
            ' Analogico otherwise. Any other value leaves iMedida at 0.
            If iTratamientoFormato = 1 Then
                iMedida = TiposMedidas.Analogico
            ElseIf iTratamientoFormato = 2 Then
                If TORNERA Then
                    iMedida = TiposMedidas.Desconocido
                Else
                    iMedida = TiposMedidas.Analogico
                End If
            End If
            ' Fallback title built from the new number; for example, document 17 gets "Documento
            ' 17".
            If sTitulo = "" Then
                sTitulo = "Documento " & iIdDocumentoNuevo
            End If
            ' The round trip through ToShortDateString and CDate drops the time of day from the
            ' entry date.
            Dim cmdInsertarDocumento As IDbCommand = Consultas.dbCmdInsertDocumento(iIdExpediente, iIdTipoDocumentoTitulo, sTitulo, sTituloComplementario, iTratamientoFormato, _
                                                              iIdTipoTrabajo, sObservaciones, iIdObjetoWorkflow, iIdFaseWorkflow, iIdVisadoTramite, CDate(dtFechaEntrada.ToShortDateString), _
                                                              iIdCarpeta, iMedida, iIdDocumentoNuevo, iIdDelegacionTramite, iIdDelegacionEconomica, oAuditValues)
            cmdInsertarDocumento.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdInsertarDocumento)
            If Not TORNERA Then
                ' The command variable is reused for unrelated updates, each assigned to dbTrans
                ' before it runs.
                cmd_select_tipo_doc = Consultas.dbCmdUpdateDocumentoAuditoriaUsuarioInicial(iIdExpediente, iIdDocumentoNuevo, oAuditValues(0), TiposAplicacionesOrigen.Expedientes, 0)
                cmd_select_tipo_doc.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(cmd_select_tipo_doc)
            End If
            ' When called from CopiarDocumentoParaEntradaDesdeWeb, the attribute table is empty
            ' and the modifications table is Nothing.
            InsertaAtributosDocumentoNuevoClonado(iIdExpediente, iIdDocumentoNuevo, dTableAtributos, dbTrans, oAuditValues)
            ActualizarDocumentoTiposModificaciones(dbTrans, iIdExpediente, iIdDocumentoNuevo, dTableDocumentoTiposModificaciones, oAuditValues)

            If bTramitacionExclusivaFisica And Not TORNERA Then
                cmd_select_tipo_doc = Consultas.dbCmdUpdateDocumentoDescargable(iIdExpediente, iIdDocumentoNuevo, 0, oAuditValues)
                cmd_select_tipo_doc.Transaction = dbTrans
                Database.Item("DBCentral").ExecuteQuery(cmd_select_tipo_doc)
            End If
            'Delegación de entrega
            If Not TORNERA Then
                ' The delivery delegation comes from the caller; the shorter overload passes a
                ' null Number.
                ActualizarDocumentoDelegacionEntrega(dbTrans, iIdExpediente, iIdDocumentoNuevo, iIdDelegacionEntrega, oAuditValues)
            End If
            '(Temporal) Actualizar contador de número de entregas para el documento
            Try
                ' The counter is written only under TORNERA, no transaction is assigned
                ' to it here, and any error is ignored.
                If TORNERA Then _
                    Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdInsertDocumentoContadores(iIdExpediente, iIdDocumentoNuevo, oAuditValues))
            Catch
            End Try

            'Crear el Grupo de la entrega
            Dim oEstructuraDocumental As New EstructuraDocumental
            ' The delivery group is created only after the document row exists in the same
            ' transaction.
            oEstructuraDocumental.CrearEntrega(dbTrans, iIdExpediente, iIdDocumentoNuevo, oAuditValues)

            If Not TORNERA Then
                ' Outside TORNERA, final works certificate documents start their procedure
                ' immediately within the same transaction.
                If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iIdTipoDocumentoTitulo) Then
                    IniciarCFOTramitePorTORTAFEN(dbTrans, iIdExpediente, iIdDocumentoNuevo, oAuditValues(0))
                End If
            End If
            Return iIdDocumentoNuevo
        Catch lse As Generic.Log.LogSavedException
            Throw lse
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Overload without a delivery delegation. It forwards every argument to the full version with
    ''' New Number(DBNull.Value) and keeps the same logging and rethrow behaviour.
    ''' </summary>
    Private Function GuardarDocumentoNuevoClonado(ByRef dbTrans As System.Data.IDbTransaction, _
                                ByVal iIdExpediente As Integer, ByVal iTratamientoFormato As Integer, _
                                 ByVal iIdTipoDocumentoTitulo As Integer, ByVal sTitulo As String, ByVal sTituloComplementario As String, ByVal sObservaciones As String, _
                                 ByVal iIdTipoTrabajo As Integer, ByVal iIdVisadoTramite As Integer, ByVal dtFechaEntrada As DateTime, ByVal iIdCarpeta As Integer, _
                                 ByVal sCarpeta As String, ByVal iIdDelegacionTramite As Integer, ByRef iIdObjetoWorkflow As Integer, ByVal dTableAtributos As DataTable, _
                                 ByVal dTableDocumentoTiposModificaciones As DataTable, ByVal oAuditValues() As Object) As Integer
        Try
            Return GuardarDocumentoNuevoClonado(dbTrans, iIdExpediente, iTratamientoFormato, iIdTipoDocumentoTitulo, sTitulo, _
                                                sTituloComplementario, sObservaciones, iIdTipoTrabajo, iIdVisadoTramite, _
                                                dtFechaEntrada, iIdCarpeta, sCarpeta, iIdDelegacionTramite, iIdObjetoWorkflow, _
                                                dTableAtributos, dTableDocumentoTiposModificaciones, New Number(DBNull.Value), oAuditValues)
        Catch lse As Generic.Log.LogSavedException
            Throw lse
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function


#End Region
End Class
