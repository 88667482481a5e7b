' Fills a caller-supplied DataSet with the named tables needed for a renunciation notice and for a
' formal-note notice, reading all of them from the DBCentral database. Both methods follow the
' same path. First they build the commands that need only their parameters and load the Documento
' table. Then they take the delegation, file and document ids from its first row and run the
' queries keyed on those ids. Last, they append an InfoAdicional table stamped with today's date.
' If the caller passes a transaction every read joins it; otherwise the method opens, commits and
' closes its own, and any failure is logged once and surfaced as LogSavedException.
Imports SolteVan.ComponentesDeServidor
Imports Generic.Databases
Imports System.Xml
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports Generic.WorkFlow
Imports Generic.Resources
Imports System.Web
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.CustomExceptions
Imports System.Web.HttpContext
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Métodos obtener DataSet XML"

#Region "Renuncia"

    ''' <summary>
    ''' Fills dSetResult for a renunciation notice: the document, its file situation, the entity's
    ''' phones, faxes and notice address, the renouncing collegiate's addresses, the document's
    ''' collegiates and those of the assuming document, delegation data and the functions the
    ''' renouncing collegiate held. iIdEntidad picks whose contact data is read,
    ''' iIdEntidadColegiadoRenuncia whose addresses fill DireccionesColRenuncia, and
    ''' iIdDocumentoAsume which document's collegiates fill ColegiadosDocumentoAsume. dbTrans may be
    ''' Nothing, in which case the method runs its own transaction.
    ''' </summary>
    Private Sub ObtenDataSetXMLRenuncia(ByRef dbTrans As IDbTransaction, _
                                   ByVal iIdEntidad As Generic.ServiceComponents.Number, _
                                   ByRef dSetResult As DataSet, _
                                   ByVal iObjetoUnico As Integer, ByVal iIdEntidadColegiadoRenuncia As Integer, ByVal iIdDocumentoAsume As Integer)

        Dim oCmdDocumento As IDbCommand
        Dim oCmdTelefono As IDbCommand
        Dim oCmdDireccion As IDbCommand
        Dim oCmdDireccionColegiadoRenuncia As IDbCommand
        Dim oCmdFaxes As IDbCommand
        Dim oCmdDatosEncargados As IDbCommand
        Dim oCmdSituationFile As IDbCommand
        Dim oCmdDatosColegiados As IDbCommand
        Dim oCmdDatosColegiadosAsume As IDbCommand
        Dim oCmdDatosNif As IDbCommand
        Dim oCmdDatosDomiciliosDelegacion As IDbCommand
        Dim oCmdDatosTelefonosDelegacion As IDbCommand
        Dim oCmdConfiguracionDelegacion As IDbCommand
        Dim oCmdFuncionesRenuncia As IDbCommand
        Dim oTransDiligencia As IDbTransaction
        ' Set only after the method's own transaction commits, so the catch blocks never try to
        ' roll back a transaction that is already committed.
        Dim bTransDiligenciaConfirmada As Boolean
        Dim oConDiligencia As IDbConnection

        ' Variables del Expediente
        Dim iIdDelegacion As Integer
        ' These ids stay 0 unless the Documento query returns a row; in that case the dependent
        ' queries below still run, with 0 as their key.
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim iIdColegiado As Integer

        Try

            ' Commands that need only the incoming parameters are created before the branch; those
            ' keyed on ids read from the results are created inside it, once Documento and
            ' ColegiadosDocumento are loaded.
            oCmdDocumento = dbCmdSelectDatosXMLRetencion(iObjetoUnico)
            oCmdTelefono = dbCmdSelectDatosXMLTelefonos(iIdEntidad)
            ' No address type is passed here, unlike the next line, which limits the entity's
            ' addresses to the notice type.
            oCmdDireccionColegiadoRenuncia = dbCmdSelectDatosXMLDirecciones(New Generic.ServiceComponents.Number(iIdEntidadColegiadoRenuncia))
            oCmdDireccion = dbCmdSelectDatosXMLDirecciones(iIdEntidad, SolteVan.ComponentesDeServidor.Constantes.TiposDomicilios.Avisos)
            oCmdFaxes = dbCmdSelectDatosXMLFaxes(iIdEntidad)
            oCmdDatosEncargados = dbCmdSelectXMLEncargantesDocumento(iObjetoUnico)
            oCmdSituationFile = dbCmdSelectXMLSituacionExpediente(iObjetoUnico)
            oCmdDatosColegiados = dbCmdSelectXMLColegiadosSociedadesDocumento(iObjetoUnico)
            ' Keyed on iIdDocumentoAsume rather than iObjetoUnico, so ColegiadosDocumentoAsume
            ' lists the collegiates of that other document.
            oCmdDatosColegiadosAsume = dbCmdSelectXMLColegiadosDocumento(iIdDocumentoAsume)

            ' With a caller transaction every read is enlisted in it and this method neither
            ' commits nor rolls it back; the caller owns its outcome.
            If Not dbTrans Is Nothing Then

                oCmdDocumento.Transaction = dbTrans
                ' GetDataSetFromQuery loads the command's result into dSetResult under the given
                ' name; later lines look the tables up by these same names, so renaming one here
                ' means renaming every lookup.
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDocumento, dSetResult, "Documento")
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    ' Only the first Documento row is used; e.g. a row with id_delegacion_tramite
                    ' 7 makes the delegation NIF, address, phone and configuration queries below
                    ' all run for delegation 7.
                    iIdDelegacion = CInt(dSetResult.Tables("Documento").Rows(0)("id_delegacion_tramite"))
                    iIdExpediente = CInt(dSetResult.Tables("Documento").Rows(0)("id_expediente"))
                    iIdDocumento = CInt(dSetResult.Tables("Documento").Rows(0)("id_documento"))
                End If

                oCmdTelefono.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdTelefono, dSetResult, "Telefonos")

                oCmdDireccionColegiadoRenuncia.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDireccionColegiadoRenuncia, dSetResult, "DireccionesColRenuncia")

                oCmdDireccion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDireccion, dSetResult, "DireccionesEntidadAviso")

                ' Fallback: when the entity has no notice-type address, the notification-type ones
                ' are loaded under the same table name. DireccionesEntidadAviso therefore holds
                ' notice addresses if any exist and notification addresses otherwise.
                If dSetResult.Tables("DireccionesEntidadAviso").Rows.Count = 0 Then
                    oCmdDireccion = dbCmdSelectDatosXMLDirecciones(iIdEntidad, SolteVan.ComponentesDeServidor.Constantes.TiposDomicilios.Notificaciones)
                    oCmdDireccion.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(oCmdDireccion, dSetResult, "DireccionesEntidadAviso")
                End If

                oCmdFaxes.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdFaxes, dSetResult, "Faxes")

                oCmdDatosEncargados.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosEncargados, dSetResult, "Encargantes")

                oCmdSituationFile.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdSituationFile, dSetResult, "Situacion")

                oCmdDatosColegiados.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosColegiados, dSetResult, "ColegiadosDocumento")
                If dSetResult.Tables("ColegiadosDocumento").Rows.Count > 0 Then
                    ' Only the first collegiate of the document is taken, so FuncionesRenuncia
                    ' below is read for that one collegiate; with no rows iIdColegiado stays 0.
                    iIdColegiado = CInt(dSetResult.Tables("ColegiadosDocumento").Rows(0)("id_colegiado"))
                End If

                oCmdDatosColegiadosAsume.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosColegiadosAsume, dSetResult, "ColegiadosDocumentoAsume")

                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdDelegacion = CInt(dSetResult.Tables("Documento").Rows(0)("id_delegacion_tramite"))
                End If

                ' The delegation queries must follow the Documento read, because they are keyed on
                ' iIdDelegacion taken from it.
                oCmdDatosNif = dbCmdSelectXMLNifEntidad(iIdDelegacion)
                oCmdDatosNif.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosNif, dSetResult, "Delegacion")

                oCmdDatosDomiciliosDelegacion = dbCmdSelectXMLDomiciliosEntidad(iIdDelegacion, TiposDomicilios.Notificaciones, -1, False)
                oCmdDatosDomiciliosDelegacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosDomiciliosDelegacion, dSetResult, "DireccionDelegacion")


                oCmdDatosTelefonosDelegacion = dbCmdSelectXMLTelefonos(iIdDelegacion)
                oCmdDatosTelefonosDelegacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosTelefonosDelegacion, dSetResult, "TelefonoDelegacion")

                oCmdConfiguracionDelegacion = dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, TiposConfiguraciones.DatosDelegacion)
                oCmdConfiguracionDelegacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

                ' Obtengo las funciones que desarrollaba el colegiado que renuncia
                oCmdFuncionesRenuncia = dbCmdSelectRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado)
                ' Needs the file, document and collegiate ids read above, which is why it is the
                ' last query of the branch.
                oCmdFuncionesRenuncia.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdFuncionesRenuncia, dSetResult, "FuncionesRenuncia")

            Else
                ' Without a caller transaction the method opens its own on DBCentral; the
                ' connection is kept in oConDiligencia so the Finally block can close it.
                oTransDiligencia = Database.Item("DBCentral").OpenTransaction()
                oConDiligencia = oTransDiligencia.Connection

                ' Same sequence of reads as the caller-transaction branch, bound to the method's
                ' own transaction instead.
                oCmdDocumento.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDocumento, dSetResult, "Documento")
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdDelegacion = CInt(dSetResult.Tables("Documento").Rows(0)("id_delegacion_tramite"))
                    iIdExpediente = CInt(dSetResult.Tables("Documento").Rows(0)("id_expediente"))
                    iIdDocumento = CInt(dSetResult.Tables("Documento").Rows(0)("id_documento"))
                End If

                oCmdTelefono.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdTelefono, dSetResult, "Telefonos")


                oCmdDireccionColegiadoRenuncia.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDireccionColegiadoRenuncia, dSetResult, "DireccionesColRenuncia")

                oCmdDireccion.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDireccion, dSetResult, "DireccionesEntidadAviso")

                If dSetResult.Tables("DireccionesEntidadAviso").Rows.Count = 0 Then
                    oCmdDireccion = dbCmdSelectDatosXMLDirecciones(iIdEntidad, SolteVan.ComponentesDeServidor.Constantes.TiposDomicilios.Notificaciones)
                    oCmdDireccion.Transaction = oTransDiligencia
                    Database.Item("DBCentral").GetDataSetFromQuery(oCmdDireccion, dSetResult, "DireccionesEntidadAviso")
                End If

                oCmdFaxes.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdFaxes, dSetResult, "Faxes")

                oCmdDatosEncargados.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosEncargados, dSetResult, "Encargantes")


                oCmdDatosNif = dbCmdSelectXMLNifEntidad(iIdDelegacion)
                oCmdSituationFile.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdSituationFile, dSetResult, "Situacion")

                oCmdDatosColegiados.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosColegiados, dSetResult, "ColegiadosDocumento")
                If dSetResult.Tables("ColegiadosDocumento").Rows.Count > 0 Then
                    iIdColegiado = CInt(dSetResult.Tables("ColegiadosDocumento").Rows(0)("id_colegiado"))
                End If

                oCmdDatosColegiadosAsume.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosColegiadosAsume, dSetResult, "ColegiadosDocumentoAsume")

                oCmdDatosNif.Transaction = oTransDiligencia
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdDelegacion = CInt(dSetResult.Tables("Documento").Rows(0)("id_delegacion_tramite"))
                End If
                ' The delegation commands used for loading are built here, after iIdDelegacion has
                ' been read from the Documento row.
                oCmdDatosNif = dbCmdSelectXMLNifEntidad(iIdDelegacion)
                oCmdDatosNif.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosNif, dSetResult, "Delegacion")

                oCmdDatosDomiciliosDelegacion = dbCmdSelectXMLDomiciliosEntidad(iIdDelegacion, TiposDomicilios.Notificaciones, -1, False)
                oCmdDatosDomiciliosDelegacion.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosDomiciliosDelegacion, dSetResult, "DireccionDelegacion")

                oCmdDatosTelefonosDelegacion = dbCmdSelectXMLTelefonos(iIdDelegacion)
                oCmdDatosTelefonosDelegacion.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosTelefonosDelegacion, dSetResult, "TelefonoDelegacion")

                oCmdConfiguracionDelegacion = dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, TiposConfiguraciones.DatosDelegacion)
                oCmdConfiguracionDelegacion.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

                ' Obtengo las funciones que desarrollaba el colegiado que renuncia
                oCmdFuncionesRenuncia = dbCmdSelectRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado)
                oCmdFuncionesRenuncia.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdFuncionesRenuncia, dSetResult, "FuncionesRenuncia")

                ' Committed only after every table has loaded. If any read throws, control reaches
                ' a catch block while the flag below is still False, so the transaction is rolled
                ' back there.
                oTransDiligencia.Commit()
                bTransDiligenciaConfirmada = True
            End If

            'PASAR AHORA EL XML DE LA DELEGACION PERO DESPUES DE VER SI HAY QUE HACER ALGUNA DILIGENCIA

            Dim oTableAdicional As New DataTable("InfoAdicional")
            ' Both columns are typed as strings, so the count assigned below is stored in its text
            ' form.
            oTableAdicional.Columns.Add("Fecha_Aviso", System.Type.GetType("System.String"))
            oTableAdicional.Columns.Add("HayFuncionDireccionObra", System.Type.GetType("System.String"))

            Dim oRowAdicional As DataRow

            oRowAdicional = oTableAdicional.NewRow()
            ' Today's date on the server, formatted with the current culture's short date pattern.
            oRowAdicional.Item("Fecha_Aviso") = Now.ToShortDateString

            ' Counts the FuncionesRenuncia rows whose id_tipo_funcion equals
            ' TiposFunciones.DireccionDeObra. E.g. two matching rows store "2" and none stores
            ' "0". FuncionesRenuncia is loaded in both branches, so the table always exists by
            ' this point.
            oRowAdicional.Item("HayFuncionDireccionObra") = dSetResult.Tables("FuncionesRenuncia").Select("id_tipo_funcion= " & TiposFunciones.DireccionDeObra).GetLength(0)
            oTableAdicional.Rows.Add(oRowAdicional)

            ' Added after all database work; calling the method twice with the same dSetResult
            ' would fail here, because DataTableCollection rejects a second table named
            ' InfoAdicional.
            dSetResult.Tables.Add(oTableAdicional)

        Catch oLogEx As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown unchanged. Before
            ' that, the code rolls back only a transaction this method opened and has not yet
            ' committed.
            If Not (oTransDiligencia Is Nothing) AndAlso Not bTransDiligenciaConfirmada Then
                oTransDiligencia.Rollback()
            End If
            Throw oLogEx

        Catch ex As Exception
            If Not (oTransDiligencia Is Nothing) AndAlso Not bTransDiligenciaConfirmada Then
                oTransDiligencia.Rollback()
            End If
            ' Any other exception is written to the log here and replaced by a new
            ' LogSavedException, so callers see one exception type; the original exception is not
            ' attached to it.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs in both branches; oTransDiligencia and oConDiligencia are Nothing when the
            ' caller supplied the transaction.
            Database.Item("DBCentral").CloseTransaction(oTransDiligencia)
            Database.Item("DBCentral").CloseConnection(oConDiligencia)
            If Not (oCmdDocumento Is Nothing) Then
                oCmdDocumento.Dispose()
            End If
            oCmdDocumento = Nothing
            oCmdDatosNif = Nothing
            oCmdDatosDomiciliosDelegacion = Nothing
            oCmdDatosTelefonosDelegacion = Nothing
            oCmdConfiguracionDelegacion = Nothing
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Fills dSetResult with the tables for a formal note notice. On top of the common data it
    ''' adds Incidencias, DiligenciaBELLAREX, Profesionales, the note's attached files and the
    ''' email addresses of each collegiate. The transaction rules match ObtenDataSetXMLRenuncia.
    ''' </summary>
    Private Sub ObtenDataSetXMLDiligenciaTortafen(ByRef dbTrans As IDbTransaction, _
                                              ByVal iIdEntidad As Generic.ServiceComponents.Number, _
                                              ByRef dSetResult As DataSet, _
                                              ByVal iObjetoUnico As Integer)

        Dim oCmdDocumento As IDbCommand
        Dim oCmdTelefono As IDbCommand
        Dim oCmdDireccion As IDbCommand
        Dim oCmdFaxes As IDbCommand
        Dim oCmdDatosEncargados As IDbCommand
        Dim oCmdSituationFile As IDbCommand
        Dim oCmdDatosColegiados As IDbCommand
        Dim oCmdDatosNif As IDbCommand
        Dim oCmdDatosDomiciliosDelegacion As IDbCommand
        Dim oCmdDatosTelefonosDelegacion As IDbCommand
        Dim oCmdConfiguracionDelegacion As IDbCommand
        Dim oCmdDatosIncidencias As IDbCommand
        Dim oCmdDiligenciaBELLAREX As IDbCommand
        Dim oCmdProfesionales As IDbCommand
        Dim oCmdArchivosDiligencia As IDbCommand
        Dim oTransDiligencia As IDbTransaction
        Dim oConDiligencia As IDbConnection

        ' Variables del Expediente
        Dim iIdDelegacion As Integer
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim oTableInfoAdicional As DataTable

        Dim oRow As DataRow
        ' Scratch DataSet, recreated for each collegiate in the function-filtering loop and
        ' released in Finally.
        Dim dsDatos As DataSet

        Try

            ' As in the renunciation method, the parameter-only commands are built first;
            ' Incidencias is limited to incident addresses of the Aviso type.
            oCmdDocumento = dbCmdSelectDatosXMLRetencion(iObjetoUnico)
            oCmdTelefono = dbCmdSelectDatosXMLTelefonos(iIdEntidad)
            oCmdDireccion = dbCmdSelectDatosXMLDirecciones(iIdEntidad, SolteVan.ComponentesDeServidor.Constantes.TiposDomicilios.Avisos)
            oCmdDatosIncidencias = dbCmdSelectDatosXMLIncidencias(iObjetoUnico, SolteVan.ComponentesDeServidor.Constantes.TiposDireccionesIncidencias.Aviso)
            oCmdFaxes = dbCmdSelectDatosXMLFaxes(iIdEntidad)
            oCmdDatosEncargados = dbCmdSelectXMLEncargantesDocumento(iObjetoUnico)
            oCmdSituationFile = dbCmdSelectXMLSituacionExpediente(iObjetoUnico)
            ' Unlike the renunciation method, ColegiadosDocumento is loaded from
            ' dbCmdSelectXMLColegiadosDocumento instead of
            ' dbCmdSelectXMLColegiadosSociedadesDocumento. The same table name can therefore hold
            ' different rows depending on which notice is built.
            oCmdDatosColegiados = dbCmdSelectXMLColegiadosDocumento(iObjetoUnico)

            ' With a caller transaction every query joins it, this branch never commits, and
            ' ColegiadosDocumento is kept as loaded, with no filtering by function.
            If Not dbTrans Is Nothing Then

                oCmdDocumento.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDocumento, dSetResult, "Documento")

                oCmdDatosIncidencias.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosIncidencias, dSetResult, "Incidencias")

                oCmdTelefono.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdTelefono, dSetResult, "Telefonos")

                oCmdDireccion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDireccion, dSetResult, "DireccionesEntidadAviso")

                ' Same fallback as in the renunciation method: notification addresses are loaded
                ' only when no notice address was found.
                If dSetResult.Tables("DireccionesEntidadAviso").Rows.Count = 0 Then
                    oCmdDireccion = dbCmdSelectDatosXMLDirecciones(iIdEntidad, SolteVan.ComponentesDeServidor.Constantes.TiposDomicilios.Notificaciones)
                    oCmdDireccion.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(oCmdDireccion, dSetResult, "DireccionesEntidadAviso")
                End If

                oCmdFaxes.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdFaxes, dSetResult, "Faxes")

                oCmdDatosEncargados.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosEncargados, dSetResult, "Encargantes")

                oCmdSituationFile.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdSituationFile, dSetResult, "Situacion")

                oCmdDatosColegiados.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosColegiados, dSetResult, "ColegiadosDocumento")

                ' In this branch the ids are read after all the initial fills.
                ' DiligenciaBELLAREX, Profesionales, the note files and the delegation queries
                ' all depend on them, so they must stay after this block.
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdDelegacion = CInt(dSetResult.Tables("Documento").Rows(0)("id_delegacion_tramite"))
                    iIdExpediente = CInt(dSetResult.Tables("Documento").Rows(0)("id_expediente"))
                    iIdDocumento = CInt(dSetResult.Tables("Documento").Rows(0)("id_documento"))
                End If

                ' Built only once the ids are known; with no Documento row, this and the next two
                ' queries run with file and document 0.
                oCmdDiligenciaBELLAREX = dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento, False)
                oCmdDiligenciaBELLAREX.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDiligenciaBELLAREX, dSetResult, "DiligenciaBELLAREX")

                oCmdProfesionales = dbCmdSelectXMLProfesionalesDocumento(iIdExpediente, iIdDocumento)
                oCmdProfesionales.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdProfesionales, dSetResult, "Profesionales")

                ' Files attached to this file and document in the Diligencia category, for the
                ' Colegiado entity type.
                oCmdArchivosDiligencia = Consultas.dbCmdSelectArchivosCategorias(iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposEntidades.Colegiado, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Diligencia)
                oCmdArchivosDiligencia.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdArchivosDiligencia, dSetResult, "ArchivosCFODiligencia")
                ' Renamed after loading so the column appears as Id_Tipo_Archivo_CFO in the
                ' result. If the query stops returning that column, Columns(...) yields Nothing
                ' and this line throws, which the catch turns into a LogSavedException.
                dSetResult.Tables("ArchivosCFODiligencia").Columns("Id_tipo_archivo").ColumnName = "Id_Tipo_Archivo_CFO"

                oCmdDatosNif = dbCmdSelectXMLNifEntidad(iIdDelegacion)
                oCmdDatosNif.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosNif, dSetResult, "Delegacion")

                oCmdDatosDomiciliosDelegacion = dbCmdSelectXMLDomiciliosEntidad(iIdDelegacion, TiposDomicilios.Notificaciones, -1, False)
                oCmdDatosDomiciliosDelegacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosDomiciliosDelegacion, dSetResult, "DireccionDelegacion")


                oCmdDatosTelefonosDelegacion = dbCmdSelectXMLTelefonos(iIdDelegacion)
                oCmdDatosTelefonosDelegacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosTelefonosDelegacion, dSetResult, "TelefonoDelegacion")

                ' Miramos los correos electronicos de cada uno de los colegiados que constan en la solicitud para enviarles las diligencias
                For Each oRow In dSetResult.Tables("ColegiadosDocumento").Rows
                    ' One query per collegiate row, keyed on its id_entidad and limited to
                    ' notification addresses of the professional mail type. All results target the
                    ' single table name DireccionesMailColegiadosDocumento, and with no
                    ' collegiates no query runs at all.
                    oCmdDireccion = dbCmdSelectDatosXMLDireccionesMail(New Generic.ServiceComponents.Number(oRow.Item("id_entidad")), TiposDomicilios.Notificaciones, SolteVan.ComponentesDeServidor.Constantes.TiposMail.Profesionales)
                    oCmdDireccion.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(oCmdDireccion, dSetResult, "DireccionesMailColegiadosDocumento")
                Next

                oCmdConfiguracionDelegacion = dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, TiposConfiguraciones.DatosDelegacion)
                oCmdConfiguracionDelegacion.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

            Else
                ' Without a caller transaction the method opens its own and keeps its connection
                ' for the Finally block.
                oTransDiligencia = Database.Item("DBCentral").OpenTransaction()
                oConDiligencia = oTransDiligencia.Connection

                oCmdDocumento.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDocumento, dSetResult, "Documento")

                oCmdDatosIncidencias.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosIncidencias, dSetResult, "Incidencias")

                oCmdTelefono.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdTelefono, dSetResult, "Telefonos")

                oCmdDireccion.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDireccion, dSetResult, "DireccionesEntidadAviso")

                oCmdFaxes.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdFaxes, dSetResult, "Faxes")

                oCmdDatosEncargados.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosEncargados, dSetResult, "Encargantes")

                oCmdDatosNif = dbCmdSelectXMLNifEntidad(iIdDelegacion)
                oCmdSituationFile.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdSituationFile, dSetResult, "Situacion")

                oCmdDatosColegiados.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosColegiados, dSetResult, "ColegiadosDocumento")

                oCmdDatosNif.Transaction = oTransDiligencia
                ' In this branch the ids are read after the initial fills but still before every
                ' query that is keyed on them.
                If dSetResult.Tables("Documento").Rows.Count > 0 Then
                    iIdDelegacion = CInt(dSetResult.Tables("Documento").Rows(0)("id_delegacion_tramite"))
                    iIdExpediente = CInt(dSetResult.Tables("Documento").Rows(0)("id_expediente"))
                    iIdDocumento = CInt(dSetResult.Tables("Documento").Rows(0)("id_documento"))
                End If

                ' The notice-address fallback runs later here than in the other branch. It depends
                ' only on DireccionesEntidadAviso being empty, so it picks the same addresses.
                If dSetResult.Tables("DireccionesEntidadAviso").Rows.Count = 0 Then
                    oCmdDireccion = dbCmdSelectDatosXMLDirecciones(iIdEntidad, SolteVan.ComponentesDeServidor.Constantes.TiposDomicilios.Notificaciones)
                    oCmdDireccion.Transaction = oTransDiligencia
                    Database.Item("DBCentral").GetDataSetFromQuery(oCmdDireccion, dSetResult, "DireccionesEntidadAviso")
                End If

                oCmdDiligenciaBELLAREX = dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento, False)
                oCmdDiligenciaBELLAREX.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDiligenciaBELLAREX, dSetResult, "DiligenciaBELLAREX")

                oCmdArchivosDiligencia = Consultas.dbCmdSelectArchivosCategorias(iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposEntidades.Colegiado, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Diligencia)
                oCmdArchivosDiligencia.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdArchivosDiligencia, dSetResult, "ArchivosCFODiligencia")
                ' Same rename as in the other branch; the lower-case spelling still finds the
                ' column, because DataColumnCollection matches names case-insensitively when there
                ' is no exact match.
                dSetResult.Tables("ArchivosCFODiligencia").Columns("id_tipo_archivo").ColumnName = "Id_Tipo_Archivo_CFO"

                oCmdProfesionales = dbCmdSelectXMLProfesionalesDocumento(iIdExpediente, iIdDocumento)
                oCmdProfesionales.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdProfesionales, dSetResult, "Profesionales")

                oCmdDatosNif = dbCmdSelectXMLNifEntidad(iIdDelegacion)
                oCmdDatosNif.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosNif, dSetResult, "Delegacion")

                oCmdDatosDomiciliosDelegacion = dbCmdSelectXMLDomiciliosEntidad(iIdDelegacion, TiposDomicilios.Notificaciones, -1, False)
                oCmdDatosDomiciliosDelegacion.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosDomiciliosDelegacion, dSetResult, "DireccionDelegacion")

                oCmdDatosTelefonosDelegacion = dbCmdSelectXMLTelefonos(iIdDelegacion)
                oCmdDatosTelefonosDelegacion.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosTelefonosDelegacion, dSetResult, "TelefonoDelegacion")

                ' Miramos los correos electronicos de cada uno de los colegiados que constan en la solicitud para enviarles las diligencias
                For Each oRow In dSetResult.Tables("ColegiadosDocumento").Rows
                    ' Mail addresses are fetched for every collegiate before the filtering loop
                    ' below, so DireccionesMailColegiadosDocumento can include collegiates that
                    ' are later removed from ColegiadosDocumento.
                    oCmdDireccion = dbCmdSelectDatosXMLDireccionesMail(New Generic.ServiceComponents.Number(oRow.Item("id_entidad")), TiposDomicilios.Notificaciones, SolteVan.ComponentesDeServidor.Constantes.TiposMail.Profesionales)
                    oCmdDireccion.Transaction = oTransDiligencia
                    Database.Item("DBCentral").GetDataSetFromQuery(oCmdDireccion, dSetResult, "DireccionesMailColegiadosDocumento")
                Next

                ' Keeps only the collegiates holding the
                ' TiposFunciones.InstruccionArchivoDocumental function on this document; this
                ' filtering happens only when the method runs its own transaction.
                For Each oRow In dSetResult.Tables("ColegiadosDocumento").Rows
                    ' A fresh DataSet per collegiate keeps FuncionesColegiado limited to that one
                    ' collegiate's functions for this file and document.
                    dsDatos = New DataSet
                    oCmdDatosColegiados = Consultas.dbCmdSelectFuncionesColegiadoEnDocumento(iIdExpediente, iIdDocumento, CInt(oRow("id_colegiado")))
                    oCmdDatosColegiados.Transaction = oTransDiligencia
                    Database.Item("DBCentral").GetDataSetFromQuery(oCmdDatosColegiados, dsDatos, "FuncionesColegiado")

                    If dsDatos.Tables("FuncionesColegiado").Select("id_funcion=" & TiposFunciones.InstruccionArchivoDocumental).Length = 0 Then
                        ' Deleting inside For Each works for rows in the Unchanged state, because
                        ' Delete then only marks them. E.g. with three collegiates of which one
                        ' lacks the function, all three are visited and one is marked.
                        oRow.Delete()
                    End If
                Next
                ' AcceptChanges removes the marked rows, so ColegiadosDocumento keeps only the
                ' remaining collegiates (two in the example above) for whatever reads it next.
                dSetResult.Tables("ColegiadosDocumento").AcceptChanges()

                oCmdConfiguracionDelegacion = dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, TiposConfiguraciones.DatosDelegacion)
                oCmdConfiguracionDelegacion.Transaction = oTransDiligencia
                Database.Item("DBCentral").GetDataSetFromQuery(oCmdConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

                ' Committed after all reads; an exception before this line reaches a catch block,
                ' which rolls the transaction back.
                oTransDiligencia.Commit()
            End If

            'PASAR AHORA EL XML DE LA DELEGACION PERO DESPUES DE VER SI HAY QUE HACER ALGUNA DILIGENCIA

            oTableInfoAdicional = New DataTable("InfoAdicional")
            ' Unlike the renunciation notice, InfoAdicional here carries only the date column.
            oTableInfoAdicional.Columns.Add("Fecha_Aviso", System.Type.GetType("System.String"))
            oRow = oTableInfoAdicional.NewRow()
            oRow.Item("Fecha_Aviso") = Now.ToShortDateString

            oTableInfoAdicional.Rows.Add(oRow)

            dSetResult.Tables.Add(oTableInfoAdicional)

        Catch oLogEx As Generic.Log.LogSavedException
            ' Rolls back only a transaction this method opened; a caller-supplied one is left to
            ' the caller.
            If Not (oTransDiligencia Is Nothing) Then
                oTransDiligencia.Rollback()
            End If
            Throw oLogEx

        Catch ex As Exception
            If Not (oTransDiligencia Is Nothing) Then
                oTransDiligencia.Rollback()
            End If
            ' Other exceptions are logged here and replaced by a new LogSavedException, matching
            ' the renunciation method's error contract.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs in both branches; when the caller supplied the transaction, both local handles
            ' are still Nothing here.
            Database.Item("DBCentral").CloseTransaction(oTransDiligencia)
            Database.Item("DBCentral").CloseConnection(oConDiligencia)
            If Not (oCmdDocumento Is Nothing) Then
                oCmdDocumento.Dispose()
            End If
            dsDatos = Nothing
            oCmdDocumento = Nothing
            oCmdDatosNif = Nothing
            oCmdDatosDomiciliosDelegacion = Nothing
            oCmdDatosTelefonosDelegacion = Nothing
            oCmdConfiguracionDelegacion = Nothing
        End Try
    End Sub

#End Region

End Class
