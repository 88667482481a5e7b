' Clones a stored document, with its header, colegiados, encargantes, fases and optionally its
' surfaces, into the same or another expediente in one transaction on "DBCentral". The three
' public overloads all delegate to the private ClonarDocumento and supply defaults: target
' expediente 0 (the original's expediente), no modification-type table and no delivery delegation,
' and in the shortest overload title type -1 and empty titles so everything is inherited. The
' private method reads the original's data, inserts the new header, then its child rows under the
' same transaction, commits, and only then runs OperacionesAltaDocumento. Any error other than
' Log.LogSavedException is logged and replaced by one; that exception passes through every layer
' unchanged.
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.GestionCentralizada
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Variables privadas"

#End Region

#Region "Métodos privados"

    ''' <summary>
    ''' Returns the id produced by GuardarDocumentoNuevoClonado, which every later insert uses as
    ''' its key. The data set read from the original must hold the tables "Documento", "Atributos",
    ''' "Colegiados", "Encargantes" and "Fases". When that data set is Nothing, no rows are written,
    ''' the empty transaction commits and 0 is returned. Caller-supplied fases and atributos replace
    ''' the original's rather than being merged with them.
    ''' </summary>
    Private Function ClonarDocumento(ByVal iIdExpedienteOriginal As Integer,
                                     ByVal iIdExpedienteNuevo As Integer,
                                     ByVal iIdDocumentoOriginal As Integer,
                                     ByVal iIdioma As Integer,
                                     ByVal iIdTipoDocumentoTitulo As Number,
                                     ByVal sTitulo As String,
                                     ByVal sTituloComplementario As String,
                                     ByVal dtFechaEntrada As Date,
                                     ByVal dtableFases As DataTable,
                                     ByVal dTableAtributos As DataTable,
                                     ByVal bsuperficies As Boolean,
                                     ByVal dTableTiposModifcacionesDocumento As DataTable,
                                     ByVal iIdDelegacionEntrega As Integer,
                                     ByVal oAuditValues As Object()) As Integer
        Dim iIdDocumentoNuevo As Integer
        Dim oTransaccion As IDbTransaction = Nothing
        Dim dSetDocumento As DataSet
        Dim dSetSuperficies As DataSet = Nothing
        Dim dTableColegiadosSociedad As DataTable
        Dim oConexion As IDbConnection = Nothing
        ' iIdRegistro is never reassigned here, so GuardarDocumentoNuevoClonado and
        ' OperacionesAltaDocumento both receive 0.
        Dim iIdTratamientoFormato As Integer = 0
        Dim iIdRegistro As Integer = 0
        Dim iIdSubtipoTrabajo As Integer = 0
        Dim iIdCarpeta As Integer = 0
        Dim iIdDelegacionTramite As Integer = 0
        Dim i As Integer
        Dim iIdColegiado As Integer
        Dim iFirma As Integer
        Dim sIdsFunciones As String
        Dim sPorcentaje As Single
        Dim sObservaciones As String = Nothing
        Dim sDescripcionEntrega As String = Nothing
        Dim iIdEncargante As Integer
        Dim iIdRepresentante As Integer
        Dim iIdFase As Integer
        Dim iIdSuperficie As Integer
        Dim iPlanta As Integer
        Dim iIdTipoPlanta As Integer
        Dim iIdCoeficienteUsoCt As Integer
        Dim iIdCoeficienteUsoCu As Integer
        Dim iNumeroPlantas As Integer
        Dim iIdTipoSuperficie As Integer
        Dim dCt As Double
        Dim dCu As Double
        Dim dSuperficie As Double
        Dim iIdFaseDocumento As Integer
        Dim iGrupo As Integer
        Dim dPorcentajeFase As Double
        Dim bInstalacion As Boolean
        Dim nIdTrabajo As Number = Nothing
        Dim oArquitecto As Arquitecto
        Dim dTableFasesClonado As DataTable
        Dim dTableAtributosClonado As DataTable
        Dim dSetInfoColegiado As DataSet
        Dim bInsertarColegiado As Boolean
        Dim iTipoColegiado As Integer
        Dim oNavision As New Navision()
        Dim oDatosTecnicos As DatosTecnicos
        Dim dTableSuperficiesSupervision As DataTable
        Dim btObra As Byte = 0

        Try
            ' 0 means "same expediente", which is what two of the public overloads pass.
            If iIdExpedienteNuevo = 0 Then iIdExpedienteNuevo = iIdExpedienteOriginal
            ' The connection is kept separately so the Finally block can close both the
            ' transaction and its connection on every path.
            oTransaccion = Database.Item("DBCentral").OpenTransaction()
            oConexion = oTransaccion.Connection

            dSetDocumento = New DataSet()
            dSetDocumento = DameDatosBasicosDocumentoParaClonado(iIdioma, iIdExpedienteOriginal, iIdDocumentoOriginal)

            ' Surfaces are read only on request. Otherwise dSetSuperficies stays Nothing and the
            ' whole surface block below is skipped.
            If bsuperficies Then
                dSetSuperficies = New DataSet()
                dSetSuperficies = DameSuperficiesDeDocumentoClonado(iIdExpedienteOriginal, iIdDocumentoOriginal)
            End If

            ' Header fields are taken only when a "Documento" row exists. The child tables are
            ' processed whenever the data set is present.
            If dSetDocumento IsNot Nothing Then
                If dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                    ' Formato, carpeta and delegación de trámite are copied from the original,
                    ' while observaciones and subtipo de trabajo are reset to empty and 0 rather
                    ' than copied.
                    iIdTratamientoFormato = CInt(dSetDocumento.Tables("Documento").Rows(0)("Id_Tratamiento_Formato"))
                    sObservaciones = ""
                    iIdSubtipoTrabajo = 0
                    iIdCarpeta = CInt(dSetDocumento.Tables("Documento").Rows(0)("id_carpeta"))
                    iIdDelegacionTramite = CInt(dSetDocumento.Tables("Documento").Rows(0)("id_delegacion_tramite"))

                    ' -1 means "inherit". The type starts as
                    ' CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE and is replaced by the original's
                    ' type only when that column is not null. For example, an original of type 53
                    ' yields a clone of type 53, while a null column yields the constant.
                    If iIdTipoDocumentoTitulo.Value = -1 Then
                        iIdTipoDocumentoTitulo = New Number(CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE)
                        If Not dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo") Is DBNull.Value Then iIdTipoDocumentoTitulo = New Number(dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo"))
                    End If

                    ' An empty title inherits the original's. A non-empty caller title always
                    ' wins.
                    If sTitulo = "" Then sTitulo = CStr(dSetDocumento.Tables("Documento").Rows(0)("Titulo"))

                    ' The trabajo id is looked up from the resolved title type. An overriding
                    ' title type therefore also changes the trabajo stored on the clone.
                    nIdTrabajo = New Number(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectTiposDocumentosTitulosIdTrabajo(CInt(iIdTipoDocumentoTitulo.Value))))

                    ' Only trabajo 1 with a caller fase table sets iIdFase, to the first row's
                    ' Id_Fase, or 0 when that table is empty. Trabajo 10 and any other value leave
                    ' it unchanged.
                    Select Case nIdTrabajo.Value
                        Case 10
                        Case 1
                            If dtableFases IsNot Nothing Then
                                If dtableFases.Rows.Count > 0 Then
                                    iIdFase = CInt(dtableFases.Rows(0)("Id_Fase"))
                                Else
                                    iIdFase = 0
                                End If
                            End If
                    End Select

                    ' Outside TORNERA the delivery description embeds the entry date formatted as
                    ' day/month/year.
                    If Constantes.TORNERA Then
                        sDescripcionEntrega = "Provisional"
                    Else
                        sDescripcionEntrega = "Entrega " & dtFechaEntrada.ToString("dd/MM/yyyy")
                    End If
                End If

                ' Copy() keeps the caller's table, or the data set's table, from being altered by
                ' the save.
                If dTableAtributos Is Nothing Then
                    dTableAtributosClonado = dSetDocumento.Tables("Atributos").Copy()
                Else
                    dTableAtributosClonado = dTableAtributos.Copy()
                End If

                ' Creates the header row inside the transaction. Everything inserted afterwards
                ' hangs from the returned id.
                iIdDocumentoNuevo = GuardarDocumentoNuevoClonado(oTransaccion, iIdExpedienteNuevo, iIdTratamientoFormato, CInt(iIdTipoDocumentoTitulo.Value), sTitulo, sTituloComplementario, sObservaciones, CInt(nIdTrabajo.Value), iIdSubtipoTrabajo, dtFechaEntrada, iIdCarpeta, sDescripcionEntrega, iIdDelegacionTramite, iIdRegistro, dTableAtributosClonado, dTableTiposModifcacionesDocumento, oAuditValues)

                ' Applies only to tratamiento formato 2 when the new expediente passes
                ' bCompruebaDocumentoConvenioAdministracion. A null envio_administracion is copied
                ' as 0.
                If iIdTratamientoFormato = 2 AndAlso bCompruebaDocumentoConvenioAdministracion(iIdExpedienteNuevo) Then ActualizarDocumentoEnvioAdministracion(oTransaccion, iIdExpedienteNuevo, iIdDocumentoNuevo, CByte(IIf(Not dSetDocumento.Tables("documento").Rows(0)("envio_administracion") Is DBNull.Value, dSetDocumento.Tables("documento").Rows(0)("envio_administracion"), 0)), oAuditValues)

                ' The overloads that pass 0 never reach this update, and under TORNERA it is
                ' skipped regardless of the value.
                If Not Constantes.TORNERA AndAlso iIdDelegacionEntrega > 0 Then ActualizarDocumentoDelegacionEntrega(oTransaccion, iIdExpedienteNuevo, iIdDocumentoNuevo, New Number(iIdDelegacionEntrega), oAuditValues)

                'Colegiados
                If dSetDocumento.Tables("Colegiados").Rows.Count > 0 Then
                    ' Each original colegiado is re-checked against the entry date before being
                    ' copied. Failing colegiados are skipped without any error.
                    For i = 0 To dSetDocumento.Tables("Colegiados").Rows.Count - 1
                        iIdColegiado = CInt(dSetDocumento.Tables("Colegiados").Rows(i)("Id_Colegiado_Actual"))
                        oArquitecto = New Arquitecto()
                        dSetInfoColegiado = oArquitecto.DameInfoParaAñadirColegiadoDocumento(iIdColegiado, dtFechaEntrada)
                        ' Outside TORNERA the "VisadoBloqueadoTesoreria" table is added so the
                        ' eligibility test below can find it by name.
                        If Not Constantes.TORNERA Then dSetInfoColegiado.Tables.Add(oNavision.dTableGetColegiadosVisadoBloqueadoTesoreria(iIdColegiado).Copy())

                        ' Starts false, and any exception inside the test is swallowed, so a
                        ' missing table or row means the colegiado is not copied.
                        bInsertarColegiado = False
                        Try
                            ' Under TORNERA a colegiado needs no incompatibilities, no sanctions,
                            ' a colegial status other than Baja and a laboral status of Ejerciente
                            ' or EjercienteYAsalariado. Otherwise the only requirement is an empty
                            ' "VisadoBloqueadoTesoreria" table.
                            If (dSetInfoColegiado.Tables("InfoIncompatibilidades").Rows.Count = 0 AndAlso
                                dSetInfoColegiado.Tables("InfoSanciones").Rows.Count = 0 AndAlso
                                dSetInfoColegiado.Tables("Colegiados").Rows(0)("id_Estatus_colegial") <> ComponentesDeServidor.Constantes.TiposEstatusColegial.Baja AndAlso
                                (dSetInfoColegiado.Tables("Colegiados").Rows(0)("id_Estatus_laboral") = ComponentesDeServidor.Constantes.TiposEstatusLaboral.Ejerciente Or dSetInfoColegiado.Tables("Colegiados").Rows(0)("id_Estatus_laboral") = ComponentesDeServidor.Constantes.TiposEstatusLaboral.EjercienteYAsalariado) AndAlso
                                Constantes.TORNERA) OrElse
                               (Not Constantes.TORNERA AndAlso dSetInfoColegiado.Tables("VisadoBloqueadoTesoreria").Rows.Count = 0) Then
                                bInsertarColegiado = True
                            End If
                        Catch exColegiado As Exception
                        End Try

                        ' An id_colegiado_actual from 9000 to 9999 excludes the colegiado when the
                        ' entry date, taken without its time part, is after the fixed cutoff date.
                        If dSetInfoColegiado.Tables("Colegiados").Rows(0)("id_colegiado_actual") >= 9000 And dSetInfoColegiado.Tables("Colegiados").Rows(0)("id_colegiado_actual") <= 9999 AndAlso CDate(dtFechaEntrada.ToShortDateString()) > CDate("16/06/2008") Then bInsertarColegiado = False

                        ' If the colegiado is still eligible and id_colegiado is in that range,
                        ' the current id is used instead. For example, id_colegiado 9500 with
                        ' id_colegiado_actual 1234 is inserted as 1234.
                        If bInsertarColegiado AndAlso dSetInfoColegiado.Tables("Colegiados").Rows(0)("id_colegiado") >= 9000 And dSetInfoColegiado.Tables("Colegiados").Rows(0)("id_colegiado") <= 9999 AndAlso CDate(dtFechaEntrada.ToShortDateString()) > CDate("16/06/2008") Then iIdColegiado = CInt(dSetInfoColegiado.Tables("Colegiados").Rows(0)("id_colegiado_actual"))

                        ' Only rows with id_sociedad 0 are inserted directly, copying porcentaje
                        ' and Ids_funciones with firma fixed at 1.
                        If bInsertarColegiado AndAlso dSetDocumento.Tables("Colegiados").Rows(i)("id_sociedad") = 0 Then
                            sPorcentaje = CSng(dSetDocumento.Tables("Colegiados").Rows(i)("porcentaje"))
                            sIdsFunciones = CStr(dSetDocumento.Tables("Colegiados").Rows(i)("Ids_funciones"))
                            iFirma = 1
                            InsertarColegiadoDeDocumento(oTransaccion, iIdExpedienteNuevo, iIdDocumentoNuevo, iIdColegiado, sIdsFunciones, sPorcentaje, iFirma, iIdDelegacionTramite, 1, oAuditValues)

                            ' For colegiado types 2, 3 and 4, the sociedad's members at the entry
                            ' date are also inserted.
                            iTipoColegiado = oArquitecto.DameTipoColegiado(iIdColegiado)
                            If iTipoColegiado = 2 Or iTipoColegiado = 3 Or iTipoColegiado = 4 Then
                                dTableColegiadosSociedad = oArquitecto.GetColegiadosDeSociedad(iIdColegiado, dtFechaEntrada).Copy()
                                ' The expression column gives every member row a Firma of 1
                                ' without touching the rows one by one.
                                dTableColegiadosSociedad.Columns.Add("Firma", Type.GetType("System.Int16"), CStr(1))
                                InsertarColegiadosSociedadDeDocumento(oTransaccion, iIdExpedienteNuevo, iIdDocumentoNuevo, dTableColegiadosSociedad, oAuditValues)
                            End If
                        End If
                    Next
                End If

                'Encargantes
                If iIdExpedienteNuevo = iIdExpedienteOriginal Or Not Constantes.TORNERA Then
                    ' Reached only when cloning within the same expediente or outside TORNERA.
                    ' Otherwise encargantes are not copied.
                    If dSetDocumento.Tables("Encargantes").Rows.Count > 0 Then
                        For i = 0 To dSetDocumento.Tables("Encargantes").Rows.Count - 1
                            iIdEncargante = CInt(dSetDocumento.Tables("Encargantes").Rows(i)("Id_Encargante"))
                            sPorcentaje = CSng(dSetDocumento.Tables("Encargantes").Rows(i)("porcentaje"))
                            ' Id_Representante 0 inserts a plain encargante with its porcentaje.
                            ' Any other value inserts a representante link, which does not carry
                            ' the porcentaje.
                            If dSetDocumento.Tables("Encargantes").Rows(i)("Id_Representante") = 0 Then
                                InsertarEncarganteDeDocumento(oTransaccion, iIdExpedienteNuevo, iIdDocumentoNuevo, iIdEncargante, sPorcentaje, oAuditValues)
                            Else
                                iIdRepresentante = CInt(dSetDocumento.Tables("Encargantes").Rows(i)("Id_Representante"))
                                InsertarRepresentanteDeDocumento(oTransaccion, iIdExpedienteNuevo, iIdDocumentoNuevo, iIdEncargante, iIdRepresentante, oAuditValues)
                            End If
                        Next
                    End If
                End If

                'Fases
                If dtableFases Is Nothing Then
                    ' Caller-supplied fases take precedence over the original's fases.
                    dTableFasesClonado = dSetDocumento.Tables("Fases").Copy()
                Else
                    dTableFasesClonado = dtableFases.Copy()
                End If

                If dTableFasesClonado.Rows.Count > 0 Then
                    For i = 0 To dTableFasesClonado.Rows.Count - 1
                        iIdFaseDocumento = CInt(dTableFasesClonado.Rows(i)("Id_Fase"))
                        ' A null Instalacion is stored as False.
                        bInstalacion = CBool(IIf(Not dTableFasesClonado.Rows(i)("Instalacion") Is DBNull.Value, dTableFasesClonado.Rows(i)("Instalacion"), 0))
                        dPorcentajeFase = CDbl(dTableFasesClonado.Rows(i)("Porcentaje"))
                        ' Grupo passes through Single before CInt, which rounds half to even: 2.5
                        ' becomes 2 and 3.5 becomes 4.
                        iGrupo = CInt(CSng(dTableFasesClonado.Rows(i)("Grupo")))
                        GuardarFaseDeDocumento(oTransaccion, iIdExpedienteNuevo, iIdDocumentoNuevo, iIdFaseDocumento, bInstalacion, New Number(dPorcentajeFase), iGrupo, oAuditValues)
                    Next
                End If

                'Superficies
                If bsuperficies Then
                    ' Every supervision insert made through this instance is given the same
                    ' transaction, so it commits or rolls back with the document.
                    oDatosTecnicos = New DatosTecnicos()
                    If dSetSuperficies IsNot Nothing Then
                        If dSetSuperficies.Tables("Superficies").Rows.Count > 0 Then
                            ' Each surface row is re-saved under the new expediente and document
                            ' with its planta, types, coefficients and area.
                            For i = 0 To dSetSuperficies.Tables("Superficies").Rows.Count - 1
                                iIdSuperficie = CInt(dSetSuperficies.Tables("Superficies").Rows(i)("Id_Superficie"))
                                iPlanta = CInt(dSetSuperficies.Tables("Superficies").Rows(i)("Planta"))
                                iIdTipoPlanta = CInt(dSetSuperficies.Tables("Superficies").Rows(i)("Id_Tipo_Planta"))
                                iIdCoeficienteUsoCt = CInt(dSetSuperficies.Tables("Superficies").Rows(i)("Id_Coeficiente_Uso_Ct"))
                                dCt = CDbl(dSetSuperficies.Tables("Superficies").Rows(i)("Ct"))
                                iIdCoeficienteUsoCu = CInt(dSetSuperficies.Tables("Superficies").Rows(i)("Id_Coeficiente_Uso_Cu"))
                                dCu = CDbl(dSetSuperficies.Tables("Superficies").Rows(i)("Cu"))
                                iNumeroPlantas = CInt(dSetSuperficies.Tables("Superficies").Rows(i)("Numero_Plantas"))
                                dSuperficie = CDbl(dSetSuperficies.Tables("Superficies").Rows(i)("Superficie"))
                                iIdTipoSuperficie = CInt(dSetSuperficies.Tables("Superficies").Rows(i)("Id_Tipo_Superficie"))
                                GuardarSuperficieDeDocumento(oTransaccion, iIdExpedienteNuevo, iIdDocumentoNuevo, iPlanta, iIdTipoPlanta, iIdTipoSuperficie, iIdCoeficienteUsoCt, New Number(dCt), iIdCoeficienteUsoCu, New Number(dCu), iNumeroPlantas, New Number(dSuperficie), oAuditValues)
                            Next
                        End If

                        ' btObra is 1 only when the resolved title type is 53 and 0 otherwise. The
                        ' audit user passed on is the first element of oAuditValues.
                        dTableSuperficiesSupervision = dSetSuperficies.Tables("SuperficiesSupervisionTecnica").Copy()
                        If dTableSuperficiesSupervision.Rows.Count > 0 Then
                            If iIdTipoDocumentoTitulo.Value = 53 Then btObra = 1
                            For i = 0 To dTableSuperficiesSupervision.Rows.Count - 1
                                oDatosTecnicos.InsertarSuperficieSupervisionTecnica(iIdExpedienteNuevo, iIdDocumentoNuevo, CStr(dTableSuperficiesSupervision.Rows(i)("Nivel")), btObra, 0, CInt(dTableSuperficiesSupervision.Rows(i)("Id_Tipo_Planta")), CInt(dTableSuperficiesSupervision.Rows(i)("Id_Fila_Transformacion")), CInt(dTableSuperficiesSupervision.Rows(i)("Numero_Plantas")), CInt(dTableSuperficiesSupervision.Rows(i)("Id_Uso")), CDbl(dTableSuperficiesSupervision.Rows(i)("Superficie")), CStr(oAuditValues(0)), oTransaccion)
                            Next
                        End If
                    End If

                    ' Extra supervision data is cloned only when the first row of the modification
                    ' table has modificaciones = 1. The overloads that pass Nothing skip this
                    ' step.
                    If dTableTiposModifcacionesDocumento IsNot Nothing AndAlso dTableTiposModifcacionesDocumento.Rows.Count > 0 AndAlso dTableTiposModifcacionesDocumento.Rows(0)("modificaciones") = 1 Then oDatosTecnicos.ClonarDatosSupervisionTecnicaAdicionales(oTransaccion, iIdExpedienteOriginal, iIdDocumentoOriginal, iIdExpedienteNuevo, iIdDocumentoNuevo, oAuditValues)
                    oDatosTecnicos = Nothing
                End If
            End If

            ' OperacionesAltaDocumento runs after the commit and receives no transaction, so a
            ' failure there does not undo the rows already committed.
            oTransaccion.Commit()

            OperacionesAltaDocumento(iIdExpedienteNuevo, iIdRegistro)

            Return iIdDocumentoNuevo
        Catch exLog As Log.LogSavedException
            ' The Connection check skips Rollback when the transaction has already completed. The
            ' exception was logged earlier, so it is rethrown without logging again.
            If oTransaccion IsNot Nothing AndAlso oTransaccion.Connection IsNot Nothing Then oTransaccion.Rollback()
            Throw exLog
        Catch ex As Exception
            ' Any other error is rolled back, logged once here and replaced by LogSavedException
            ' so that outer layers do not log it again.
            If oTransaccion IsNot Nothing AndAlso oTransaccion.Connection IsNot Nothing Then oTransaccion.Rollback()
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oNavision = Nothing
            ' Runs on success as well as on failure, releasing the transaction and then its
            ' connection.
            Database.Item("DBCentral").CloseTransaction(oTransaccion)
            Database.Item("DBCentral").CloseConnection(oConexion)
        End Try
    End Function

#End Region

#Region "Métodos públicos"

    ''' <summary>Clona un documento</summary>
    ''' <param name="iIdExpedienteOriginal">Identificador del expediente original</param>
    ''' <param name="iIdDocumentoOriginal">Identificador del documento original</param>
    ''' <param name="iIdioma">Identificador del idioma de los títulos</param>
    ''' <param name="iIdTipoDocumentoTitulo">Identificador del tipo de documento titulo a clonar. Utilizar 53 para clonar
    ''' documentos del expediente de obras, 37 para clonar documentos del expediente de reaparcelación</param>
    ''' <param name="sTituloDocumento">Titulo del documento a clonar. En caso de ser vacío, equivale a heredar el título del documento original</param>
    ''' <param name="sTituloComplementarioDocumento">Titulo complementario del documento a clonar</param>
    ''' <param name="dtFechaEntrada">Fecha de entrada en el registro del documento</param>
    ''' <param name="oAuditValues">Datos para auditar la creación del documento</param>
    ''' <returns>Identificador del nuevo documento creado</returns>
    Public Function ClonarDocumento(ByVal iIdExpedienteOriginal As Integer,
                                    ByVal iIdDocumentoOriginal As Integer,
                                    ByVal iIdioma As Integer,
                                    ByVal iIdTipoDocumentoTitulo As Number,
                                    ByVal sTituloDocumento As String,
                                    ByVal sTituloComplementarioDocumento As String,
                                    ByVal dtFechaEntrada As Date,
                                    ByVal dTableFases As DataTable,
                                    ByVal dTableAtributos As DataTable,
                                    ByVal bsuperficies As Boolean,
                                    ByVal oAuditValues As Object()) As Integer
        Try
            ' Clones into the same expediente (0), with no modification-type table and no delivery
            ' delegation.
            Return ClonarDocumento(iIdExpedienteOriginal, 0, iIdDocumentoOriginal, iIdioma, iIdTipoDocumentoTitulo, sTituloDocumento, sTituloComplementarioDocumento, dtFechaEntrada, dTableFases, dTableAtributos, bsuperficies, Nothing, 0, oAuditValues)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>Clona un documento</summary>
    ''' <param name="iIdExpedienteOriginal">Identificador del expediente original</param>
    ''' <param name="iIdDocumentoOriginal">Identificador del documento original</param>
    ''' <param name="iIdioma">Identificador del idioma de los títulos</param>
    ''' <param name="iIdTipoDocumentoTitulo">Identificador del tipo de documento titulo a clonar. Utilizar 53 para clonar
    ''' documentos del expediente de obras, 37 para clonar documentos del expediente de reaparcelación</param>
    ''' <param name="sTituloDocumento">Titulo del documento a clonar. En caso de ser vacío, equivale a heredar el título del documento original</param>
    ''' <param name="sTituloComplementarioDocumento">Titulo complementario del documento a clonar</param>
    ''' <param name="dtFechaEntrada">Fecha de entrada en el registro del documento</param>
    ''' <param name="dTableDocumentoTiposModificaciones">Datatable con el modelo de tipos de modificaciones</param>
    ''' <param name="iIdDelegacionEntrega">Delegación de entrega</param>
    ''' <param name="oAuditValues">Datos para auditar la creación del documento</param>
    ''' <returns>Identificador del nuevo documento creado</returns>
    Public Function ClonarDocumento(ByVal iIdExpedienteOriginal As Integer,
                                    ByVal iIdDocumentoOriginal As Integer,
                                    ByVal iIdioma As Integer,
                                    ByVal iIdTipoDocumentoTitulo As Number,
                                    ByVal sTituloDocumento As String,
                                    ByVal sTituloComplementarioDocumento As String,
                                    ByVal dtFechaEntrada As Date,
                                    ByVal dTableFases As DataTable,
                                    ByVal dTableAtributos As DataTable,
                                    ByVal bsuperficies As Boolean,
                                    ByVal dTableDocumentoTiposModificaciones As DataTable,
                                    ByVal iIdDelegacionEntrega As Integer,
                                    ByVal oAuditValues As Object()) As Integer
        Try
            ' Clones into the same expediente, passing the modification-type table and the
            ' delivery delegation through.
            Return ClonarDocumento(iIdExpedienteOriginal, 0, iIdDocumentoOriginal, iIdioma, iIdTipoDocumentoTitulo, sTituloDocumento, sTituloComplementarioDocumento, dtFechaEntrada, dTableFases, dTableAtributos, bsuperficies, dTableDocumentoTiposModificaciones, iIdDelegacionEntrega, oAuditValues)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>Clona un documento. Si no se indica expediente nuevo, guarda el documento nuevo en el mismo expediente.</summary>
    ''' <param name="iIdExpedienteOriginal">Identificador del expediente original</param>
    ''' <param name="iIdExpedienteNuevo">Identificador del expediente en el que se va a crear el documento</param>
    ''' <param name="iIdDocumentoOriginal">Identificador del documento original</param>
    ''' <param name="iIdioma">Identificador del idioma de los títulos</param>
    ''' <param name="dtFechaEntrada">Fecha de entrada en el registro del documento</param>
    ''' <param name="bSuperficies">Indica si deben clonarse las superficies</param>
    ''' <param name="oAuditValues">Datos para auditar la creación del documento</param>
    ''' <returns>Identificador del nuevo documento creado</returns>
    Public Function ClonarDocumento(ByVal iIdExpedienteOriginal As Integer,
                                    ByVal iIdExpedienteNuevo As Integer,
                                    ByVal iIdDocumentoOriginal As Integer,
                                    ByVal iIdioma As Integer,
                                    ByVal dtFechaEntrada As Date,
                                    ByVal bSuperficies As Boolean,
                                    ByVal oAuditValues As Object()) As Integer
        Try
            ' Title type -1 and empty titles inherit the original's. Nothing for fases and
            ' atributos makes the clone take the original's tables.
            Return ClonarDocumento(iIdExpedienteOriginal, iIdExpedienteNuevo, iIdDocumentoOriginal, iIdioma, New Number(-1), "", "", dtFechaEntrada, Nothing, Nothing, bSuperficies, Nothing, 0, oAuditValues)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally

        End Try
    End Function
#End Region

End Class
